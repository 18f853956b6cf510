Imports System.Runtime.InteropServices
Imports System.Text
''' <summary>
''' License strings are 24 hex characters: 8 for the volume serial, 8 for the activation code (zeros
''' in a demo), and 8 for the demo expiry date (zeros once activated).
''' </summary>
Public Class Licenza

    'Restituice l'id volume per l'attivazione
    Private Declare Function GetVolumeInformation Lib "kernel32.dll" Alias _
    "GetVolumeInformation" (ByVal lpRootPathName As String, _
    ByVal lpVolumeNameBuffer As StringBuilder, _
    ByVal nVolumeNameSize As Integer, _
    ByRef lpVolumeSerialNumber As UInteger, _
    ByRef lpMaximumComponentLength As UInteger, _
    ByRef lpFileSystemFlags As UInteger, _
    ByVal lpFileSystemNameBuffer As StringBuilder, _
    ByVal nFileSystemNameSize As Integer) As Boolean

    ''' <summary>
    ''' Reads the serial of the last fixed drive the loop meets and returns it as 8 upper-case hex
    ''' digits padded with leading zeros.
    ''' </summary>
    Public Shared Function GetVolumeID() As String
        Dim sb As New StringBuilder(100)
        Dim sb2 As New StringBuilder(100)
        Dim volumeSerial, maxComponentLength, fileSystemFlags As UInteger
        Dim Success As Boolean
        Dim dr As IO.DriveInfo
        Dim Vol As String = ""

        'Per sicurezza ricerca l'hard disk di sistema (SYSTEMROOT)
        For Each dr In My.Computer.FileSystem.Drives
            If dr.DriveType = IO.DriveType.Fixed Then 'SYSTEMROOT
                Vol = dr.RootDirectory.FullName
            End If
        Next

        Success = GetVolumeInformation(Vol, sb, 100, volumeSerial, maxComponentLength, fileSystemFlags, sb2, 100)
        Return Right("00000000" & Hex(volumeSerial), 8)
    End Function

    ''' <summary>
    ''' Packs a date as the decimal number year*10000 + month*100 + day, written as 8 hex digits.
    ''' Hex2Date reverses this by dividing the value back out.
    ''' </summary>
    Public Shared Function Date2Hex(ByVal d As Date) As String
        Dim v As Long
        v = DatePart("yyyy", d) * 10000 + DatePart("m", d) * 100 + DatePart("d", d)
        Date2Hex = Right("00000000" & Hex(v), 8)
    End Function

    Public Shared Function Byte2Hex(ByVal v As Integer) As String
        Byte2Hex = Right("00" & Hex(v), 2)
    End Function


    Public Shared Function Hex2Date(ByVal d As String) As Date
        Dim v As Long, giorno, mese, anno As Integer
        v = CInt("&H" & d)
        giorno = v Mod 100
        v = v \ 100
        mese = v Mod 100
        anno = v \ 100
        Hex2Date = CDate(DateSerial(anno, mese, giorno))
    End Function

    Public Shared Function CreaLicenzaDemo() As String
        CreaLicenzaDemo = GetVolumeID() & "00000000" & Date2Hex(DateAdd("d", 30, Date.Today))
    End Function

    ''' <summary>
    ''' Shifts v left one bit, feeds bit 7 back in as bit 0, XORs the result with v and keeps the
    ''' low byte. For &amp;H81 that is &amp;H103 Xor &amp;H81 = &amp;H182, masked to &amp;H82.
    ''' </summary>
    Public Shared Function RotateLeft(ByVal v As Integer) As Integer
        Dim r As Integer
        If (v And &H80) <> 0 Then
            r = (v * 2) + 1
        Else
            r = v * 2
        End If
        r = (r Xor v) And &HFF
        RotateLeft = r
    End Function

    ''' <summary>
    ''' Applies RotateLeft to each two-character hex pair, so an 8-digit input gives an 8-digit
    ''' output.
    ''' </summary>
    Public Shared Function RotateLeftString(ByVal str As String) As String
        Dim r As String = ""
        For i As Integer = 1 To Len(str) Step 2
            r = r & Byte2Hex(RotateLeft(CInt("&H" & Mid(str, i, 2))))
        Next
        RotateLeftString = r
    End Function


    ''' <summary>
    ''' The code must equal the transformed volume serial. Hex output is upper-case, so upper-casing
    ''' lets a lower-case entry match. On success the stored string has the code in the middle and
    ''' zeros for the date.
    ''' </summary>
    Public Shared Function AttivaLicenza(ByVal lic As String) As Boolean
        lic = UCase(lic)
        If lic <> RotateLeftString(GetVolumeID()) Then
            AttivaLicenza = False
            Exit Function
        End If
        SaveSetting("Explorer2Settings", "ID", "Hash", GetVolumeID() & lic & "00000000")
        AttivaLicenza = True
    End Function

    Public Shared Function ReadLicenza() As String
        Dim lic As String = GetSetting("Explorer2Settings", "ID", "Hash", "")
        If lic = "" Then
            lic = CreaLicenzaDemo()
            SaveSetting("Explorer2Settings", "ID", "Hash", lic)
        End If
        Return lic
    End Function

    ''' <summary>
    ''' An activated license ends in zeros and reports 0. A demo reports the days from today to its
    ''' expiry, which turns negative once that date has passed.
    ''' </summary>
    Public Shared Function GiorniDemoRimanenti() As Integer
        Dim lic As String
        Dim res As Integer
        lic = ReadLicenza()
        If Right(lic, 8) = "00000000" Then
            res = 0
        Else
            Dim d2 As Date = Date.Today
            Dim d1 As Date = Hex2Date(Mid(lic, 17, 8))
            res = DateDiff("d", d2, d1)
        End If
        Return res
    End Function

    Public Shared Function CheckLicenza() As Boolean
        Dim lic As String
        lic = ReadLicenza()

        If Left(lic, 8) <> GetVolumeID() Then
            CheckLicenza = False
            'Licenza is not valid, computer mismatch
            Exit Function
        End If
        If Mid(lic, 9, 8) = "00000000" Then
            ' The stored date converts to midnight while Now includes the time of day, so a demo
            ' is already rejected during its expiry day.
            If Hex2Date(Mid(lic, 17, 8)) < Now() Then
                CheckLicenza = False
                'Licenza is not valid, expire date exceeded
                Exit Function
            End If
        ElseIf Mid(lic, 9, 8) <> RotateLeftString(Mid(lic, 1, 8)) Then
            CheckLicenza = False
            'Licenza is not valid, checksum error
            Exit Function
        End If
        CheckLicenza = True
    End Function

End Class
