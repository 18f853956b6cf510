' Stand-in for the gauge control of FrmCentrale: dial with coloured bands, scale, needle and labels,
' state colours (alarm red, tamper orange, disabled grey) and a one-line compact form (Sintetico).
Imports System.Drawing.Drawing2D

Namespace Global.System.Windows.Forms

''' <summary>
''' OnPaint turns the member's name into the needle fill with Color.FromName, so each member must
''' spell a known colour name; Gray gives a grey needle.
''' </summary>
Public Enum AGaugeNeedleColor
    Gray
End Enum

Public Enum NeedleType
    Advance
End Enum

''' <summary>
''' Base of labels and ranges. Owner is set by AGaugeCollection when the item is added, so Ridisegna
''' does nothing for an item that is not yet in a gauge's collection.
''' </summary>
Public MustInherit Class AGaugeItem
    Friend Owner As Control
    Public Property Name As String

    Protected Sub Ridisegna()
        If Owner IsNot Nothing Then Owner.Invalidate()
    End Sub
End Class

'Elenco di etichette o fasce: ogni aggiunta ridisegna il quadrante
Public Class AGaugeCollection(Of T As AGaugeItem)
    Inherits ObjectModel.Collection(Of T)
    ''' <summary>
    ''' The gauge that owns the items. Each inserted item gets it as Owner, and each insertion
    ''' invalidates it.
    ''' </summary>
    Private ReadOnly owner As Control

    Friend Sub New(ByVal o As Control)
        owner = o
    End Sub

    ''' <summary>
    ''' Collection(Of T).Add and Insert both go through InsertItem, so every item added either way
    ''' gets its Owner before it is stored, and the dial repaints once for each addition.
    ''' </summary>
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
        item.Owner = owner
        MyBase.InsertItem(index, item)
        owner.Invalidate()
    End Sub
End Class

''' <summary>
''' A label with InBasso set is drawn centred along the bottom edge in the state colour. Any other
''' label is drawn in the rectangle given by Position and Size. In the compact form the last InBasso
''' label is the caption and the last other label is the value.
''' </summary>
Public Class AGaugeLabel
    Inherits AGaugeItem

    Public Property UM As String
    Public Property InBasso As Boolean
    Public Property Position As Point
    Public Property Size As Size
    Public Property Font As Font = Control.DefaultFont
    Public Property Color As Color = SystemColors.WindowText
    Public Property BackColor As Color = Color.Transparent
    Public Property BorderStyle As BorderStyle

    ''' <summary>
    ''' Only Text repaints the gauge when set. A change to any other label property shows only after
    ''' the next repaint.
    ''' </summary>
    Private _text As String
    Public Property Text As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
            Ridisegna()
        End Set
    End Property

    'Testo seguito dall'unita' di misura
    Friend ReadOnly Property Testo As String
        Get
            ' Trim drops the joining space when UM or Text is empty. For example, Text "12.5" with
            ' UM "ppm" gives "12.5 ppm", and Text "12.5" with no UM gives "12.5".
            Return Trim(Text & " " & UM)
        End Get
    End Property
End Class

''' <summary>
''' A coloured band of the dial between InnerRadius and OuterRadius, from the angle of StartValue to
''' that of EndValue. Setting its properties does not repaint the gauge.
''' </summary>
Public Class AGaugeRange
    Inherits AGaugeItem

    Public Property Color As Color
    Public Property StartValue As Single
    Public Property EndValue As Single
    Public Property InnerRadius As Integer
    Public Property OuterRadius As Integer
    Public Property InRange As Boolean
End Class

Public Class AGauge
    Inherits Control

    ''' <summary>
    ''' Both collections are created in the constructor with this control as owner. Adding a label
    ''' or range there repaints the gauge.
    ''' </summary>
    Public ReadOnly Property GaugeLabels As AGaugeCollection(Of AGaugeLabel)
    Public ReadOnly Property GaugeRanges As AGaugeCollection(Of AGaugeRange)

    Public Sub New()
        ' UserPaint with AllPaintingInWmPaint lets OnPaint draw the whole surface. ResizeRedraw
        ' repaints on every resize, which matters because the dial's scale and centring are worked
        ' out from ClientSize on each paint.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        DoubleBuffered = True
        GaugeLabels = New AGaugeCollection(Of AGaugeLabel)(Me)
        GaugeRanges = New AGaugeCollection(Of AGaugeRange)(Me)
    End Sub

    'Impostazioni del quadrante, lette a ogni disegno
    Public Property BaseArcColor As Color
    Public Property BaseArcRadius As Integer
    ''' <summary>
    ''' BaseArcStart and BaseArcSweep are in degrees and follow the GDI+ convention: 0 points right,
    ''' and positive angles turn clockwise because y grows downward.
    ''' </summary>
    Public Property BaseArcStart As Integer
    Public Property BaseArcSweep As Integer
    Public Property BaseArcWidth As Integer
    Public Property Center As Point
    Public Property MinValue As Single
    Public Property MaxValue As Single
    Public Property NeedleColor1 As AGaugeNeedleColor
    Public Property NeedleColor2 As Color
    Public Property NeedleRadius As Integer
    Public Property NeedleType As NeedleType
    Public Property NeedleWidth As Integer
    Public Property ScaleLinesInterColor As Color
    Public Property ScaleLinesInterInnerRadius As Integer
    Public Property ScaleLinesInterOuterRadius As Integer
    Public Property ScaleLinesInterWidth As Integer
    Public Property ScaleLinesMajorColor As Color
    Public Property ScaleLinesMajorInnerRadius As Integer
    Public Property ScaleLinesMajorOuterRadius As Integer
    ''' <summary>
    ''' Value distance between two major scale lines. If it is 0 or less, OnPaint draws no scale
    ''' lines and no numbers.
    ''' </summary>
    Public Property ScaleLinesMajorStepValue As Single
    Public Property ScaleLinesMajorWidth As Integer
    Public Property ScaleLinesMinorColor As Color
    Public Property ScaleLinesMinorInnerRadius As Integer
    Public Property ScaleLinesMinorOuterRadius As Integer
    ''' <summary>
    ''' Number of minor lines between two major ones. A negative value counts as 0.
    ''' </summary>
    Public Property ScaleLinesMinorTicks As Integer
    Public Property ScaleLinesMinorWidth As Integer
    Public Property ScaleNumbersColor As Color
    Public Property ScaleNumbersFormat As String
    Public Property ScaleNumbersRadius As Integer
    Public Property ScaleNumbersRotation As Integer
    ''' <summary>
    ''' Index of the first major line that gets a number, counted from MinValue.
    ''' ScaleNumbersStepScaleLines then numbers every n-th major line from it, with values below 1
    ''' taken as 1.
    ''' </summary>
    Public Property ScaleNumbersStartScaleLine As Integer
    Public Property ScaleNumbersStepScaleLines As Integer
    Public Property NumeriVisibili As Boolean

    Private _value As Single
    ''' <summary>
    ''' Value, InAllarme, InManomissione, Disabilitato and Sintetico each repaint the gauge when
    ''' set. The plain settings above do not.
    ''' </summary>
    Public Property Value As Single
        Get
            Return _value
        End Get
        Set(ByVal value As Single)
            _value = value
            Invalidate()
        End Set
    End Property

    Private _inAllarme As Boolean
    ''' <summary>
    ''' When several states are set, the gauge shows only one: Disabilitato wins over InAllarme,
    ''' which wins over InManomissione.
    ''' </summary>
    Public Property InAllarme As Boolean
        Get
            Return _inAllarme
        End Get
        Set(ByVal value As Boolean)
            _inAllarme = value
            Invalidate()
        End Set
    End Property

    Private _inManomissione As Boolean
    Public Property InManomissione As Boolean
        Get
            Return _inManomissione
        End Get
        Set(ByVal value As Boolean)
            _inManomissione = value
            Invalidate()
        End Set
    End Property

    Private _disabilitato As Boolean
    Public Property Disabilitato As Boolean
        Get
            Return _disabilitato
        End Get
        Set(ByVal value As Boolean)
            _disabilitato = value
            Invalidate()
        End Set
    End Property

    Private _sintetico As Boolean
    ''' <summary>
    ''' Sintetico replaces the dial with a single line holding the caption on the left and the value
    ''' on the right.
    ''' </summary>
    Public Property Sintetico As Boolean
        Get
            Return _sintetico
        End Get
        Set(ByVal value As Boolean)
            _sintetico = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Converts a polar point (angle a in degrees, radius r) around the origin to Cartesian
    ''' coordinates. With y growing downward, Pt(90, 10) is about (0, 10), straight below the
    ''' centre.
    ''' </summary>
    Private Shared Function Pt(ByVal a As Single, ByVal r As Single) As PointF
        Return New PointF(CSng(r * Math.Cos(a * Math.PI / 180)), CSng(r * Math.Sin(a * Math.PI / 180)))
    End Function

    'Angolo del valore, limitato tra MinValue e MaxValue
    Private Function Angolo(ByVal v As Single) As Single
        ' With an empty or inverted value range, every value maps to the start of the arc, which
        ' also avoids dividing by zero.
        If MaxValue <= MinValue Then Return BaseArcStart
        v = Math.Max(MinValue, Math.Min(MaxValue, v))
        ' Clamped values are mapped linearly onto the sweep. For example, with MinValue 0,
        ' MaxValue 100, BaseArcStart 135 and BaseArcSweep 270, a value of 50 gives 135 + 0.5 × 270
        ' = 270, straight up, and a value of 150 is clamped to 100 and gives 405.
        Return BaseArcStart + (v - MinValue) / (MaxValue - MinValue) * BaseArcSweep
    End Function

    ''' <summary>
    ''' Draws one radial line at angle a from radius r1 to radius r2, in the current transform.
    ''' </summary>
    Private Shared Sub Linea(ByVal g As Graphics, ByVal c As Color, ByVal w As Integer, ByVal a As Single, ByVal r1 As Integer, ByVal r2 As Integer)
        Using p As New Pen(c, w)
            g.DrawLine(p, Pt(a, r1), Pt(a, r2))
        End Using
    End Sub

    ''' <summary>
    ''' Fills the rectangle with the background, draws a frame when BorderStyle is not None, then
    ''' writes t vertically centred. LineLimit shows only whole lines, and text that does not fit
    ''' ends in an ellipsis.
    ''' </summary>
    Private Shared Sub Scrivi(ByVal g As Graphics, ByVal l As AGaugeLabel, ByVal t As String, ByVal r As Rectangle, ByVal fondo As Color, ByVal al As StringAlignment)
        Using b As New SolidBrush(fondo), tb As New SolidBrush(l.Color), sf As New StringFormat(StringFormatFlags.LineLimit)
            g.FillRectangle(b, r)
            If l.BorderStyle <> BorderStyle.None Then g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width - 1, r.Height - 1)
            sf.Alignment = al
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.EllipsisCharacter
            g.DrawString(t, l.Font, tb, r, sf)
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        ' Color.Empty means no special state. In that case the labels keep their own background
        ' and no frame is drawn.
        Dim stato As Color = If(Disabilitato, Color.DarkGray, If(InAllarme, Color.Red, If(InManomissione, Color.Orange, Color.Empty)))
        Dim W As Integer = ClientSize.Width, H As Integer = ClientSize.Height, hb As Integer = 0
        Dim cap As AGaugeLabel = Nothing, val As AGaugeLabel = Nothing
        For Each l As AGaugeLabel In GaugeLabels
            ' Scans all labels before any drawing. cap ends as the last InBasso label and val as
            ' the last other label. hb is the height of the tallest bottom label, which is
            ' reserved below the dial.
            If l.InBasso Then cap = l : hb = Math.Max(hb, l.Size.Height) Else val = l
        Next

        If Sintetico Then
            'Una riga: didascalia a sinistra, valore e unita' a destra
            Using b As New SolidBrush(If(stato.IsEmpty, Color.White, stato))
                g.FillRectangle(b, ClientRectangle)
            End Using
            Dim wv As Integer = 0
            If val IsNot Nothing Then
                ' The value is measured and placed first, with 6 pixels of padding, so the caption
                ' gets the rest. For example, with W = 200 and text 50 pixels wide, wv = 56: the
                ' value goes at x 144 with width 54, and the caption gets width 144.
                wv = CInt(g.MeasureString(val.Testo, val.Font).Width) + 6
                Scrivi(g, val, val.Testo, New Rectangle(W - wv, 0, wv - 2, H), Color.Transparent, StringAlignment.Far)
            End If
            ' Math.Max keeps the caption rectangle at least 1 pixel wide when the value text is
            ' wider than the control.
            If cap IsNot Nothing Then Scrivi(g, cap, cap.Text, New Rectangle(0, 0, Math.Max(1, W - wv), H), Color.Transparent, StringAlignment.Near)
            g.DrawRectangle(Pens.Black, 0, 0, W - 1, H - 1)
            Return
        End If

        'Ingombro del quadrante; se non sta sopra le etichette in basso lo si centra e, se serve, lo si riduce
        Dim R As Single = Math.Max(BaseArcRadius + BaseArcWidth / 2, NeedleRadius)
        For Each x As Single In New Single() {ScaleLinesMajorOuterRadius, ScaleLinesInterOuterRadius, ScaleLinesMinorOuterRadius, If(NumeriVisibili, ScaleNumbersRadius + Font.Height, 0)}
            R = Math.Max(R, x)
        Next
        For Each rg As AGaugeRange In GaugeRanges
            R = Math.Max(R, rg.OuterRadius)
        Next
        ' The bounds start at 0, so the centre point always lies inside the box. Sampling 37
        ' points of the circle of radius R across the sweep (every 7.5° for a 270° sweep) gives
        ' the box around the dial.
        Dim x1, x2, y1, y2 As Single
        For i As Integer = 0 To 36
            Dim q As PointF = Pt(BaseArcStart + BaseArcSweep * i / 36.0F, R)
            x1 = Math.Min(x1, q.X) : x2 = Math.Max(x2, q.X) : y1 = Math.Min(y1, q.Y) : y2 = Math.Max(y2, q.Y)
        Next
        Dim k As Single = 1, cx As Single = Center.X, cy As Single = Center.Y
        ' If the box placed at Center spills outside the area above the bottom labels, the dial is
        ' centred in that area and shrunk to fit. k never exceeds 1, so the dial is never
        ' enlarged. For example, with W = 200, H − hb = 180, x from −100 to 100 and y from −100 to
        ' 70: k = 1, cx = 100 and cy = 90 + 15 = 105.
        If cx + x1 < 0 OrElse cx + x2 > W OrElse cy + y1 < 0 OrElse cy + y2 > H - hb Then
            k = Math.Min(1, Math.Min(W / (x2 - x1), (H - hb) / (y2 - y1)))
            cx = W / 2 - (x1 + x2) / 2 * k
            cy = (H - hb) / 2 - (y1 + y2) / 2 * k
        End If
        ' From here on, dial coordinates have the centre at (0, 0), and all radii are multiplied
        ' by k.
        g.TranslateTransform(cx, cy)
        g.ScaleTransform(k, k)

        For Each rg As AGaugeRange In GaugeRanges
            Dim a1 As Single = Angolo(rg.StartValue), a2 As Single = Angolo(rg.EndValue), ro As Integer = rg.OuterRadius, ri As Integer = rg.InnerRadius
            ' A band whose two values clamp to the same angle, or whose outer radius is not
            ' positive, is skipped.
            If a1 <> a2 AndAlso ro > 0 Then
                Using gp As New GraphicsPath(), b As New SolidBrush(rg.Color)
                    ' The outer arc runs forward from a1 to a2 and the inner arc back from a2 to
                    ' a1, which closes a ring segment. The 0.01 keeps the inner rectangle from
                    ' being zero-sized when InnerRadius is 0, in which case the band is drawn as a
                    ' pie slice.
                    gp.AddArc(-ro, -ro, 2 * ro, 2 * ro, a1, a2 - a1)
                    gp.AddArc(-ri, -ri, 2 * ri + 0.01F, 2 * ri + 0.01F, a2, a1 - a2)
                    g.FillPath(b, gp)
                End Using
            End If
        Next
        Using p As New Pen(BaseArcColor, BaseArcWidth)
            g.DrawArc(p, -BaseArcRadius, -BaseArcRadius, 2 * BaseArcRadius, 2 * BaseArcRadius, BaseArcStart, BaseArcSweep)
        End Using

        'Tacche: principali ogni ScaleLinesMajorStepValue, tra due principali ScaleLinesMinorTicks minori, l'intermedia a meta'
        Dim m As Integer = Math.Max(0, ScaleLinesMinorTicks) + 1, passo As Single = ScaleLinesMajorStepValue / m
        If passo > 0 Then
            ' The 0.001 absorbs float rounding so that a line falling exactly on MaxValue is still
            ' drawn. For example, the range 0 to 100 with passo 2 gives i from 0 to 50, which is
            ' 51 lines.
            For i As Integer = 0 To CInt(Math.Floor((MaxValue - MinValue) / passo + 0.001))
                Dim v As Single = MinValue + i * passo, a As Single = Angolo(v)
                If i Mod m = 0 Then
                    Linea(g, ScaleLinesMajorColor, ScaleLinesMajorWidth, a, ScaleLinesMajorInnerRadius, ScaleLinesMajorOuterRadius)
                    Dim j As Integer = i \ m - ScaleNumbersStartScaleLine
                    ' j counts major lines from ScaleNumbersStartScaleLine. For example, with
                    ' start 1 and step 2, the majors with index 1, 3, 5 and so on are numbered.
                    If NumeriVisibili AndAlso j >= 0 AndAlso j Mod Math.Max(1, ScaleNumbersStepScaleLines) = 0 Then
                        Dim t As String = If(String.IsNullOrEmpty(ScaleNumbersFormat), v.ToString(), v.ToString(ScaleNumbersFormat))
                        ' The number is centred on the point at ScaleNumbersRadius along the
                        ' line's angle. It is written with the control's Font.
                        Dim q As PointF = Pt(a, ScaleNumbersRadius), sz As SizeF = g.MeasureString(t, Font)
                        Using b As New SolidBrush(ScaleNumbersColor)
                            g.DrawString(t, Font, b, q.X - sz.Width / 2, q.Y - sz.Height / 2)
                        End Using
                    End If
                ElseIf m Mod 2 = 0 AndAlso i Mod m = m \ 2 Then
                    Linea(g, ScaleLinesInterColor, ScaleLinesInterWidth, a, ScaleLinesInterInnerRadius, ScaleLinesInterOuterRadius)
                Else
                    Linea(g, ScaleLinesMinorColor, ScaleLinesMinorWidth, a, ScaleLinesMinorInnerRadius, ScaleLinesMinorOuterRadius)
                End If
            Next
        End If

        'Lancetta
        Dim an As Single = Angolo(Value), nw As Single = Math.Max(1, NeedleWidth)
        Using b As New SolidBrush(Color.FromName(NeedleColor1.ToString())), p As New Pen(NeedleColor2), b2 As New SolidBrush(NeedleColor2)
            ' The needle is a kite: the tip lies at NeedleRadius along the value's angle, the
            ' sides lie 2 × NeedleWidth out at ±90°, and the tail lies 15% of NeedleRadius behind
            ' the centre. NeedleWidth below 1 counts as 1.
            Dim pts() As PointF = {Pt(an, NeedleRadius), Pt(an + 90, nw * 2), Pt(an + 180, NeedleRadius * 0.15F), Pt(an - 90, nw * 2)}
            g.FillPolygon(b, pts)
            g.DrawPolygon(p, pts)
            ' The hub is a circle of diameter 6 × NeedleWidth, filled with NeedleColor2 over the
            ' needle's base.
            g.FillEllipse(b2, -nw * 3, -nw * 3, nw * 6, nw * 6)
        End Using
        ' Labels are placed in control pixels, so the dial's translation and scale must be undone
        ' first.
        g.ResetTransform()

        'Etichette: quelle InBasso in fondo al controllo, col colore dello stato
        For Each l As AGaugeLabel In GaugeLabels
            If l.InBasso Then
                ' Bottom labels are capped to the control's width and centred horizontally on the
                ' bottom edge. Other labels use Position and Size as given, unscaled and not moved
                ' with the dial.
                Dim lw As Integer = Math.Min(W, l.Size.Width)
                Scrivi(g, l, l.Testo, New Rectangle((W - lw) \ 2, H - l.Size.Height, lw, l.Size.Height), If(stato.IsEmpty, l.BackColor, stato), StringAlignment.Center)
            Else
                Scrivi(g, l, l.Testo, New Rectangle(l.Position, l.Size), l.BackColor, StringAlignment.Center)
            End If
        Next
        ' In any state, the whole control also gets a 4-pixel frame in the state colour.
        If Not stato.IsEmpty Then
            Using p As New Pen(stato, 4)
                g.DrawRectangle(p, 2, 2, W - 4, H - 4)
            End Using
        End If
    End Sub

End Class
End Namespace
