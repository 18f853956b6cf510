' Implements the Crystal Reports ICachedReport contract for the RptEventi report: CreateReport
' builds a new RptEventi each call, and the caching settings are fixed values. Every property
' setter discards its value, so the reported settings cannot be changed from outside.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared


<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedRptEventi
    Inherits System.ComponentModel.Component
    Implements ICachedReport

    Public Sub New()
    End Sub

    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport

        Dim report As New RptEventi()
        ' Hands this component's Site to the new report, so the report is placed in the same
        ' container context as this component.
        report.Site = MyBase.Site
        Return report

    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' The request is never inspected, so the key returned is always Nothing whatever the
        ' request contains.
        Dim key As String = Nothing


        Return key
    End Function

    ''' <summary>
    ''' Always reports True, and assigning a value has no effect.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Always reports False, and assignments are ignored.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Always returns CachedReportConstants.DEFAULT_TIMEOUT, and assignments are ignored.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)

        End Set
    End Property

End Class
