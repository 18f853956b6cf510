Imports System.IO
Imports System.Reflection

''' <summary>
''' Test environment: a fresh database copied from the empty one that the build makes, the
''' program's messages, and the modal windows answered and recorded while an action runs.
''' </summary>
Friend Module Ambiente

    Public Messaggi As New List(Of String)

    Public ReadOnly Property Impostazioni As SW700NETClient.My.MySettings
        Get
            Return SW700NETClient.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Opens MainCn on a new copy of the empty database, which also becomes DBPath for the
    ''' panels' own connections, and reloads the event types.
    ''' </summary>
    Public Function NuovoDb() As String
        Dim vuoto As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "src", "bin", "Debug", "SW700Net.accdb")
        Dim db As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".accdb")
        File.Copy(vuoto, db)
        ' Under the test runner the application settings keep their defaults, so the stand-in
        ' is named here as the exe config names it.
        Impostazioni("AccessProvider") = "SW700.AccessDb"
        Globale.ResMan = New Resources.ResourceManager("SW700NETClient.Messaggi", GetType(Globale).Assembly)
        If Globale.MainCn IsNot Nothing Then Globale.MainCn.CloseDatabase()
        Globale.MainCn = New SW700NETClient.TCSDB.Connection()
        Assert.True(Globale.MainCn.OpenAccessDatabase(db, "YOUR_DB_PASSWORD"))
        Impostazioni.DBPath = db
        Globale.TipiEvento.Clear()
        Globale.GetTipiEvento()
        Globale.Centrali.Clear()
        Messaggi.Clear()
        Return db
    End Function

    Public Function Valore(ByVal sql As String) As Object
        Using rs As New SW700NETClient.TCSDB.Recordset(Globale.MainCn, sql, False, True)
            If rs.EOF Then Return Nothing
            Return rs(0)
        End Using
    End Function

    ''' <summary>
    ''' Runs azione on this thread while a timer answers every modal window that it opens: a
    ''' message box has its text added to Messaggi and the button named risposta (or its only
    ''' button) pressed; any other window is handed to altre, or closed.
    ''' </summary>
    Public Sub Rispondi(ByVal azione As Action, Optional ByVal risposta As String = "Yes", Optional ByVal altre As Action(Of Form) = Nothing)
        Dim visti As New List(Of Form)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If visti.Contains(f) Or Not f.Modal Then Continue For
                                   visti.Add(f)
                                   If f.GetType().FullName.EndsWith("MessageBoxForm") Then
                                       Messaggi.Add(CStr(Campo(f, "msgbox_text")))
                                       Dim tasti() As Button = CType(Campo(f, "buttons"), Button())
                                       Dim tasto As Button = tasti.FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = risposta)
                                       If tasto Is Nothing Then tasto = tasti.First(Function(b) b IsNot Nothing)
                                       tasto.PerformClick()
                                   ElseIf altre IsNot Nothing Then
                                       altre(f)
                                   Else
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            azione()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to secondi while the windows are served; True when cond holds.
    ''' </summary>
    Public Function Attendi(ByVal cond As Func(Of Boolean), ByVal secondi As Double) As Boolean
        Dim fine As Date = Date.UtcNow.AddSeconds(secondi)
        Do Until cond()
            If Date.UtcNow > fine Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    Public Function Campo(ByVal o As Object, ByVal nome As String) As Object
        Dim tipo As Type = o.GetType()
        Do
            Dim fi As FieldInfo = tipo.GetField(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            tipo = tipo.BaseType
        Loop While tipo IsNot Nothing
        Throw New MissingFieldException(nome)
    End Function

    ''' <summary>
    ''' Calls a private method of the program's own classes, as its event handlers do.
    ''' </summary>
    Public Function Chiama(ByVal o As Object, ByVal nome As String, ParamArray argomenti() As Object) As Object
        Dim tipo As Type = If(TypeOf o Is Type, DirectCast(o, Type), o.GetType())
        Do
            Dim mi As MethodInfo = tipo.GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).FirstOrDefault(Function(m) m.Name = nome And m.GetParameters().Length = argomenti.Length)
            If mi IsNot Nothing Then Return mi.Invoke(If(TypeOf o Is Type, Nothing, o), argomenti)
            tipo = tipo.BaseType
        Loop While tipo IsNot Nothing
        Throw New MissingMethodException(nome)
    End Function

End Module
