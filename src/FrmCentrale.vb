''' <summary>
''' Shows one dial for each configured sensor of the station picked by NCen and keeps the dials in
''' step with that station's data. On load it builds the dials, paints every sensor once and then
''' subscribes to the station's update event. The handler passes each update to the form's thread
''' through a cached delegate. The update method refreshes the dials in the reported index range,
''' and once a batch reaches MAX_SENSORI it recounts alarms and faults for the status label. When
''' the line drops or a sensor has latched an alarm, the form and its parent are brought back from
''' minimized to the last state seen on resize. The user cannot close the form unless AutoClosing is
''' True, and closing unsubscribes from the station.
''' </summary>
Public Class FrmCentrale
    Inherits TCS.TCSForm2008


    ''' <summary>
    ''' Last non-minimized window state, kept by the Resize handler and used by MostraFinestra as
    ''' the state to restore.
    ''' </summary>
    Dim winState As FormWindowState = FormWindowState.Normal


    Private _nCen As Integer
    Public Property NCen() As Integer
        Get
            Return _nCen
        End Get
        Set(ByVal Value As Integer)
            _nCen = Value
        End Set
    End Property

    Private Sub FrmCentrale_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' NCen must be set before the form loads, because every lookup indexes Centrali with it.
        Me.Text = Centrali(NCen).Descrizione
        CreaIndicatori()
        ' A first refresh over the whole range also reaches the alarm section, so the counters are
        ' filled and latched alarm flags are cleared before any event arrives.
        AggiornaCentraleMethod(0, MAX_SENSORI)
        ' The delegate is created before subscribing, so the event handler never invokes an unset
        ' delegate.
        myDelegate = New AggiornaCentrale(AddressOf AggiornaCentraleMethod)

        'Aggancio la procedura agli eventi della classe Centrale
        AddHandler Centrali(NCen).EventoAggiornaCentrale, AddressOf EventoAggiornaCentrale
    End Sub


    Private Sub EventoAggiornaCentrale(ByVal primoSensoreLetto As Integer, ByVal ultimoSensoreLetto As Integer)
        ' Invoke runs the update on the thread that owns the form and blocks the caller until it
        ' finishes, so the station event can be raised from any thread.
        Me.Invoke(myDelegate, New Object() {primoSensoreLetto, ultimoSensoreLetto})
    End Sub

    Public Delegate Sub AggiornaCentrale(ByVal primoSensoreLetto As Integer, ByVal ultimoSensoreLetto As Integer)
    Private myDelegate As AggiornaCentrale

    ''' <summary>
    ''' Both bounds are inclusive; indices with no dial are skipped, so a range may extend past the
    ''' configured sensors.
    ''' </summary>
    Private Sub AggiornaCentraleMethod(ByVal primoSensoreLetto As Integer, ByVal ultimoSensoreLetto As Integer)
        Dim numAllarme As Integer = 0
        Dim numManomissione As Integer = 0
        Try
            'Stato linea
            If Centrali(Me.NCen).Online Then
                Me.LblStato.Text = "ONLINE"
            Else
                ' Only a change from another text to OFFLINE calls MostraFinestra, so a lasting
                ' outage restores the window once, not on every update.
                If Me.LblStato.Text <> "OFFLINE" Then
                    Me.LblStato.Text = "OFFLINE"
                    Me.MostraFinestra()
                End If
            End If

            'Aggiorno i controlli
            For i As Integer = primoSensoreLetto To ultimoSensoreLetto
                ' Dials are found by the name given in CreaIndicatori, and only configured sensors
                ' have one.
                If Me.Pannello.Controls.ContainsKey(String.Format("Indicatore{0}", i)) Then
                    Dim Indicatore As AGauge = CType(Pannello.Controls.Item(String.Format("Indicatore{0}", i)), AGauge)
                    Indicatore.Value = Centrali(Me.NCen).Sensori(i).Valore
                    ' GaugeLabels(1) is the value label built second in ImpostaGauge; two
                    ' decimals, so 12.345 is shown as 12.35.
                    Indicatore.GaugeLabels(1).Text = String.Format("{0:0.00}", Indicatore.Value)
                    ' An AbilFlag of zero draws the dial as disabled; any other value enables it.
                    If Centrali(Me.NCen).Sensori(i).AbilFlag <> 0 Then
                        Indicatore.Disabilitato = False
                    Else
                        Indicatore.Disabilitato = True
                    End If

                    ' Fault and off-scale both show as tampering; only StateAlarm shows as alarm,
                    ' and every other state clears both flags.
                    Select Case Centrali(Me.NCen).Sensori(i).Stato

                        Case ClSensore.StatoEnum.fault, ClSensore.StatoEnum.offScale
                            Indicatore.InAllarme = False
                            Indicatore.InManomissione = True

                        Case ClSensore.StatoEnum.StateAlarm
                            Indicatore.InManomissione = False
                            Indicatore.InAllarme = True

                        Case Else
                            Indicatore.InManomissione = False
                            Indicatore.InAllarme = False
                    End Select

                    Indicatore = Nothing
                End If
            Next

            ' gestione Allarmi 
            If ultimoSensoreLetto >= MAX_SENSORI Then
                For i As Integer = 0 To 199
                    If Centrali(Me.NCen).Sensori(i).Allarmato <> 0 Then
                        Me.MostraFinestra()
                    End If
                    ' Allarmato is read and then reset to 0, so each latched alarm restores the
                    ' window once; this applies to every index, configured or not.
                    Centrali(Me.NCen).Sensori(i).Allarmato = 0
                    If Centrali(Me.NCen).Sensori(i).Configurato Then
                        Select Case Centrali(Me.NCen).Sensori(i).Stato
                            Case ClSensore.StatoEnum.StateAlarm
                                numAllarme += 1
                            Case ClSensore.StatoEnum.fault, ClSensore.StatoEnum.offScale
                                numManomissione += 1
                        End Select
                    End If
                Next
                ' STATION_BAR receives the alarm count as {0} and the fault count as {1}; for
                ' example, two sensors in alarm plus one off scale gives 2 and 1.
                Me.LblErrori.Text = String.Format(ResMan.GetString("STATION_BAR"), numAllarme, numManomissione)
            End If
        Catch ex As Exception
            ' The error is logged and not rethrown, so the code that raised the event through
            ' Invoke never sees it.
            ClTrace.PutMessage("AggiornaCentrale", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub FrmCentrale_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Minimized is never stored, so MostraFinestra always restores to Normal or Maximized.
        If Me.WindowState = FormWindowState.Minimized Then Return
        winState = Me.WindowState
    End Sub

    Public AutoClosing As Boolean

    Private Sub FrmCentrale_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close is cancelled while AutoClosing is False; the owner must set it to True before
        ' closing the form.
        If Not Me.AutoClosing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Unsubscribing here stops the station from invoking a closed form.
    ''' </summary>
    Private Sub FrmCentrale_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'sgancio la procedura dagli eventi della classe centrale 
        RemoveHandler Centrali(Me.NCen).EventoAggiornaCentrale, AddressOf EventoAggiornaCentrale
    End Sub

#Region "Gestione contenitore e indicatori"

    ''' <summary>
    ''' Public, so it can be called again to rebuild; the old dials are removed first.
    ''' </summary>
    Public Sub CreaIndicatori()
        'Crea tanti indicatori quanti sono i sensori configurati
        Try
            ' IndicatoreDemo is the layout sample; it is hidden and later removed so that only
            ' real dials remain.
            IndicatoreDemo.Visible = False
            EliminaControlli()
            Dim Indicatore As AGauge
            Dim i As Integer
            For i = 0 To 199
                If Centrali(Me.NCen).Sensori(i).Configurato Then
                    Indicatore = New AGauge()
                    ImpostaGauge(Indicatore)
                    AddHandler Indicatore.DoubleClick, AddressOf CtrlDoubleClick
                    With Indicatore
                        .Name = String.Format("Indicatore{0}", i)
                        .Tag = i
                        .GaugeLabels(0).Name = String.Format("LblDidascalia{0}", i)
                        .GaugeLabels(0).Text = Centrali(Me.NCen).Sensori(i).Nome
                        .GaugeLabels(1).Name = String.Format("LblValore{0}", i)
                        .GaugeLabels(1).UM = Centrali(Me.NCen).Sensori(i).Unita
                        .GaugeRanges(0).Name = String.Format("RangeNormal{0}", i)
                        .GaugeRanges(1).Name = String.Format("RangePreAlarm1{0}", i)
                        .GaugeRanges(2).Name = String.Format("RangePreAlarm2{0}", i)
                        .GaugeRanges(3).Name = String.Format("RangeAlarm{0}", i)
                        .MinValue = Centrali(Me.NCen).Sensori(i).FsMin
                        .MaxValue = Centrali(Me.NCen).Sensori(i).FsMax
                        ' The major step is a tenth of full scale, so an FsMax of 500 gives 50; if
                        ' FsMax is zero or below, the default of 100 from ImpostaGauge stays.
                        If .MaxValue / 10 > 0 Then .ScaleLinesMajorStepValue = .MaxValue / 10
                        ' Normale sensors alarm high: FsMin–S0 green, S0–S1 yellow, S1–S2 orange,
                        ' S2–FsMax red, with thresholds rising, such as 300, 500, 800 on 0–1000.
                        ' Other types alarm low, so the bands mirror: FsMin–S2 red up to S0–FsMax
                        ' green, with thresholds falling, such as 70, 50, 20.
                        If Centrali(Me.NCen).Sensori(i).Tipo = ClSensore.TipoEnum.Normale Then
                            .GaugeRanges(0).StartValue = Centrali(Me.NCen).Sensori(i).FsMin
                            .GaugeRanges(0).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(0)
                            .GaugeRanges(1).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(0)
                            .GaugeRanges(1).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(1)
                            .GaugeRanges(2).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(1)
                            .GaugeRanges(2).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(2)
                            .GaugeRanges(3).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(2)
                            .GaugeRanges(3).EndValue = Centrali(Me.NCen).Sensori(i).FsMax
                        Else
                            .GaugeRanges(0).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(0)
                            .GaugeRanges(0).EndValue = Centrali(Me.NCen).Sensori(i).FsMax
                            .GaugeRanges(1).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(1)
                            .GaugeRanges(1).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(0)
                            .GaugeRanges(2).StartValue = Centrali(Me.NCen).Sensori(i).Soglie(2)
                            .GaugeRanges(2).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(1)
                            .GaugeRanges(3).StartValue = Centrali(Me.NCen).Sensori(i).FsMin
                            .GaugeRanges(3).EndValue = Centrali(Me.NCen).Sensori(i).Soglie(2)
                        End If
                        ' The needle rests at the bottom of the scale until the first update sets
                        ' a real value.
                        .Value = Centrali(Me.NCen).Sensori(i).FsMin
                        .Visible = True
                    End With
                    Pannello.Controls.Add(Indicatore)
                End If
            Next i
            Pannello.Controls.RemoveByKey("IndicatoreDemo")
        Catch ex As Exception
            ClTrace.PutMessage("CreaIndicatori", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Removing a control inside For Each would break the enumeration, so each pass removes one
    ''' dial, leaves the loop and rescans until a pass removes nothing.
    ''' </summary>
    Private Sub EliminaControlli()
        Dim dovereLeggere As Boolean = True
        Do While dovereLeggere = True
            dovereLeggere = False
            For Each ctrl As Control In Me.Pannello.Controls
                If TypeOf (ctrl) Is AGauge Then
                    If ctrl.Name <> "IndicatoreDemo" Then
                        Me.Pannello.Controls.Remove(ctrl)
                        ' The handler added in CreaIndicatori is detached before disposal so the
                        ' dial holds no reference back to the form.
                        RemoveHandler ctrl.DoubleClick, AddressOf CtrlDoubleClick
                        ctrl.Dispose()
                        dovereLeggere = True
                        Exit For
                    End If
                End If
            Next
        Loop
    End Sub

    Private Sub CtrlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        'Mostra l'andamento storico della grandezza selezionata
        Using frm As New FrmGrafico()
            frm.NCen = Me.NCen
            ' Tag holds the sensor index stored in CreaIndicatori, which picks the quantity whose
            ' history the modal chart shows.
            frm.NSen = CType(CType(sender, Control).Tag, Integer)
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub MostraFinestra()
        Try
            ' The parent form is restored first, because a child restored inside a minimized
            ' parent would stay hidden.
            If Me.ParentForm.WindowState = FormWindowState.Minimized Then
                Me.ParentForm.WindowState = Me.winState
            End If
            ' Se la FinestraCentrale e' minimizzata la ripristino
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = Me.winState
            End If
        Catch ex As Exception
            ClTrace.PutMessage("MostraFinestra", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    ''' <summary>
    ''' Every radius, size and offset in ImpostaGauge is reduced by this value; with 10, the base
    ''' arc radius is 69 and the dial measures 150 by 150.
    ''' </summary>
    Private scala As Integer = 10

    ''' <summary>
    ''' Builds a dial with a fixed order that the other methods rely on: label 0 is the caption,
    ''' label 1 the value, and ranges 0–3 are normal, pre-alarm 1, pre-alarm 2 and alarm. The 0–1000
    ''' values are placeholders that CreaIndicatori replaces.
    ''' </summary>
    Private Sub ImpostaGauge(ByVal g As AGauge)
        g.BaseArcColor = System.Drawing.Color.Gray
        g.BaseArcRadius = 79 - scala
        ' The arc starts at 135 degrees and sweeps 270, which leaves a 90-degree gap at the
        ' bottom.
        g.BaseArcStart = 135
        g.BaseArcSweep = 270
        g.BaseArcWidth = 2
        g.Center = New System.Drawing.Point(106, 104)
        g.Disabilitato = False
        Dim l1 As New AGaugeLabel()
        l1.BackColor = System.Drawing.Color.White
        l1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        l1.Color = System.Drawing.SystemColors.WindowText
        l1.Font = New Font("Arial", 12.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        l1.InBasso = True
        l1.Name = "LblDidascalia"
        l1.Size = New System.Drawing.Size(100, 30 - scala)
        l1.Position = New System.Drawing.Point(35, 200 - scala)
        l1.Text = "aa"
        g.GaugeLabels.Add(l1)
        'AGaugeLabel2 
        Dim l2 As New AGaugeLabel()
        l2.BackColor = System.Drawing.SystemColors.Control
        l2.BorderStyle = System.Windows.Forms.BorderStyle.None
        l2.Color = System.Drawing.SystemColors.WindowText
        l2.Font = New Font("Arial", 9.75!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        l2.InBasso = False
        l2.Name = "LblValore"
        l2.Size = New System.Drawing.Size(90 - scala, 30 - scala)
        l2.Position = New System.Drawing.Point(35, 115 - scala)
        l2.Text = ""
        g.GaugeLabels.Add(l2)
        'AGaugeRange5
        Dim r5 As New AGaugeRange
        r5.Color = System.Drawing.Color.Lime
        r5.EndValue = 300.0!
        r5.InnerRadius = 67 - scala
        r5.InRange = True
        r5.Name = "RangeNormal"
        r5.OuterRadius = 77 - scala
        r5.StartValue = 0.0!
        g.GaugeRanges.Add(r5)
        'AGaugeRange6
        Dim r6 As New AGaugeRange
        r6.Color = System.Drawing.Color.Yellow
        r6.EndValue = 500.0!
        r6.InnerRadius = 67 - scala
        r6.InRange = False
        r6.Name = "RangePreAlarm1"
        r6.OuterRadius = 77 - scala
        r6.StartValue = 300.0!
        g.GaugeRanges.Add(r6)
        'AGaugeRange7 
        Dim r7 As New AGaugeRange
        r7.Color = System.Drawing.Color.DarkOrange
        r7.EndValue = 800.0!
        r7.InnerRadius = 67 - scala
        r7.InRange = False
        r7.Name = "RangePreAlarm2"
        r7.OuterRadius = 77 - scala
        r7.StartValue = 500.0!
        g.GaugeRanges.Add(r7)
        'AGaugeRange8 
        Dim r8 As New AGaugeRange
        r8.Color = System.Drawing.Color.Red
        r8.EndValue = 1000.0!
        r8.InnerRadius = 67 - scala
        r8.InRange = False
        r8.Name = "RangeAlarm"
        r8.OuterRadius = 77 - scala
        r8.StartValue = 800.0!
        g.GaugeRanges.Add(r8)
        g.InAllarme = False
        g.InManomissione = False
        g.Margin = New System.Windows.Forms.Padding(1)
        g.Location = New System.Drawing.Point(0, 0)
        g.MaxValue = 1000.0!
        g.MinValue = 0.0!
        ' A placeholder name; CreaIndicatori renames each dial after its sensor index.
        g.Name = "Indicatore0"
        g.NeedleColor1 = System.Windows.Forms.AGaugeNeedleColor.Gray
        g.NeedleColor2 = System.Drawing.Color.DimGray
        g.NeedleRadius = 79 - scala
        g.NeedleType = System.Windows.Forms.NeedleType.Advance
        g.NeedleWidth = 2
        g.ScaleLinesInterColor = System.Drawing.Color.Black
        g.ScaleLinesInterInnerRadius = 73 - scala
        g.ScaleLinesInterOuterRadius = 80 - scala
        g.ScaleLinesInterWidth = 1
        g.ScaleLinesMajorColor = System.Drawing.Color.Black
        g.ScaleLinesMajorInnerRadius = 70 - scala
        g.ScaleLinesMajorOuterRadius = 80 - scala
        g.ScaleLinesMajorStepValue = 100.0!
        g.ScaleLinesMajorWidth = 2
        g.ScaleLinesMinorColor = System.Drawing.Color.Gray
        g.ScaleLinesMinorInnerRadius = 75 - scala
        g.ScaleLinesMinorOuterRadius = 80 - scala
        ' Nine minor ticks split each major step into ten, so a step of 100 has a tick every 10.
        g.ScaleLinesMinorTicks = 9
        g.ScaleLinesMinorWidth = 1
        g.ScaleNumbersColor = System.Drawing.Color.Black
        g.ScaleNumbersFormat = Nothing
        g.ScaleNumbersRadius = 94 - scala
        g.ScaleNumbersRotation = 0
        g.ScaleNumbersStartScaleLine = 0
        g.ScaleNumbersStepScaleLines = 1
        g.NumeriVisibili = False
        g.Size = New System.Drawing.Size(170 - scala * 2, 180 - scala * 3)
        g.TabIndex = 202
        g.Text = "AGauge"
        g.Value = 0.0!
    End Sub

    Public Sub ShowSintetico()
        For Each c As Control In Me.Pannello.Controls
            ' Every panel control is cast to AGauge; the compact height is 20 when scala is 10.
            DirectCast(c, AGauge).Height = 30 - scala
            DirectCast(c, AGauge).Sintetico = True
        Next
    End Sub

    Public Sub ShowNormal()
        For Each c As Control In Me.Pannello.Controls
            DirectCast(c, AGauge).Sintetico = False
            ' Restores the height given in ImpostaGauge, 150 when scala is 10.
            DirectCast(c, AGauge).Height = 180 - scala * 3
        Next
    End Sub

#End Region

End Class
