' Stand-in for the report engine: no report file is read; Load remembers the name, the formulas and
' the data source are kept for CrystalReportViewer, and printing does nothing.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data

Namespace CrystalDecisions.Shared

    Public Enum PaperOrientation
        DefaultPaperOrientation = 0
        Portrait = 1
        Landscape = 2
    End Enum

    Public Enum ConnectionInfoType
        CRQE = 1
    End Enum

    Public Class ConnectionInfo
        Public Property DatabaseName As String
        Public Property Type As ConnectionInfoType
        Public Property IntegratedSecurity As Boolean
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo()
    End Class

    Public Class ExportOptions
    End Class

    Public Class RequestContext
    End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Friend FileName As String
        Friend DataSource As DataSet
        Public ReadOnly Property DataDefinition As New DataDefinition()
        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property PrintOptions As New PrintOptions()

        ''' <summary>
        ''' Nothing is checked here, whereas the library's Load throws when the report file cannot
        ''' be loaded.
        ''' </summary>
        Public Sub Load(ByVal filename As String)
            Me.FileName = filename
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            DataSource = dataSet
        End Sub

        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
        End Sub

        Public Sub Close()
            DataSource = Nothing
        End Sub

    End Class

    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
        Public ReadOnly Property ReportDefinition As New ReportDefinition()
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New List(Of Section)
    End Class

    Public Class Section
    End Class

    Public Class DataDefinition
        Public Property RecordSelectionFormula As String
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions()
    End Class

    Public Class FormulaFieldDefinitions
        Friend ReadOnly Elenco As New List(Of FormulaFieldDefinition)

        ' A report file would list its formulas; here a name is added the first time it is asked for.
        Default Public ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Dim f As FormulaFieldDefinition = Elenco.Find(Function(x) x.Nome = name)
                If f Is Nothing Then
                    f = New FormulaFieldDefinition With {.Nome = name}
                    Elenco.Add(f)
                End If
                Return f
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinition
        Friend Nome As String
        Public Property Text As String
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class Table
        Public ReadOnly Property LogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo()

        ''' <summary>
        ''' Empty in this stub, whereas the library's ApplyLogOnInfo applies the given connection
        ''' details to the table, so a wrong database name or login goes unnoticed here.
        ''' </summary>
        Public Sub ApplyLogOnInfo(ByVal logOnInfo As CrystalDecisions.Shared.TableLogOnInfo)
        End Sub
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String
        Public Property PaperOrientation As CrystalDecisions.Shared.PaperOrientation
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource

    Public Interface ICachedReport
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
    End Interface

    Public Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromHours(6)
    End Class

End Namespace
