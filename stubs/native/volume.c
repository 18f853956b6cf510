/* Stand-in for kernel32's GetVolumeInformation (Licenza.GetVolumeID): the serial number is the
   statvfs file system id of the root path, folded to 32 bits. */
#include <sys/statvfs.h>

int GetVolumeInformation(const char *root, char *name, int nameSize, unsigned int *serial,
	unsigned int *maxComponentLength, unsigned int *flags, char *fsName, int fsNameSize)
{
	struct statvfs st;

	if (statvfs(root && *root ? root : "/", &st) != 0)
		return 0;
	*serial = (unsigned int)(st.f_fsid ^ ((unsigned long long)st.f_fsid >> 32));
	*maxComponentLength = st.f_namemax;
	*flags = 0;
	if (name && nameSize > 0)
		name[0] = 0;
	if (fsName && fsNameSize > 0)
		fsName[0] = 0;
	return 1;
}
