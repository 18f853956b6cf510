Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SW700NETClient.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private Function GetBitmap(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property accept() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("accept")
            End Get
        End Property

        Friend ReadOnly Property back() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("back")
            End Get
        End Property

        Friend ReadOnly Property blog_post_accept() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("blog_post_accept")
            End Get
        End Property

        Friend ReadOnly Property database_next() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("database_next")
            End Get
        End Property

        Friend ReadOnly Property LOGO_2016_VELVIREX() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("LOGO_2016_VELVIREX")
            End Get
        End Property

        Friend ReadOnly Property mail_edit() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("mail_edit")
            End Get
        End Property

        Friend ReadOnly Property process() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("process")
            End Get
        End Property

        Friend ReadOnly Property remove() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("remove")
            End Get
        End Property

        Friend ReadOnly Property repeat() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("repeat")
            End Get
        End Property

        Friend ReadOnly Property StampaConfigurazione() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("StampaConfigurazione")
            End Get
        End Property
    End Module
End Namespace
