''' <summary>
''' Attributo per assegnare un nome agli elementi di un enumerato
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Field)> _
Public Class EnumElementName
    Inherits Attribute
    Public ElementName As String
    Public Sub New(ByVal name As String)
        ElementName = name
    End Sub
    ''' <summary>
    ''' Restituisce il nome associato ad un valore dell'enumerato
    ''' </summary>
    ''' <param name="cls"></param>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ElementText(ByVal cls As Type, ByVal val As Integer) As String
        Dim attrs() As Object
        Dim attr As EnumElementName = Nothing
        Dim fi As System.Reflection.FieldInfo
        For Each fi In cls.GetFields()
            ' Only fields carrying the attribute are read, which skips the enum's instance field
            ' value__; reading that field through GetValue here would throw.
            attrs = fi.GetCustomAttributes(GetType(EnumElementName), False)
            If attrs.Length > 0 Then
                attr = DirectCast(attrs(0), EnumElementName)
                ' Enum members are static fields, so the object given to GetValue is ignored.
                ' Values outside the Int32 range make Convert.ToInt32 throw.
                If Convert.ToInt32(fi.GetValue(fi)) = val Then Return attr.ElementName
            End If
        Next
        ' Returned when no attributed field has this value, including values the enum does not
        ' define.
        Return "???"
    End Function
End Class
''' <summary>
''' Elemento per riempimento comboBox
''' </summary>
''' <remarks></remarks>
Public Class Elemento
    ''' <summary>
    ''' Each item gets only one tag. A string-tagged item keeps IntTag at 0, and an integer-tagged
    ''' one keeps TextTag at Nothing.
    ''' </summary>
    Public DisplayedText, TextTag As String
    Public IntTag As Integer
    Public Sub New()
    End Sub
    Public Sub New(ByVal n As Integer, ByVal msg As String)
        IntTag = n
        DisplayedText = msg
    End Sub
    ''' <summary>
    ''' Restituisce il testo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return DisplayedText
    End Function
    ''' <summary>
    ''' Riempie Combo
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <param name="rs"></param>
    ''' <remarks></remarks>
    Public Shared Sub FillCombo(ByVal cmb As ComboBox, ByVal rs As TCSDB.Recordset)
        Dim item As Elemento
        cmb.Items.Clear()
        ' Rows before the current position are skipped, and the recordset is left at EOF.
        Do Until rs.EOF
            item = New Elemento()
            ' The tag type is checked on each row, so one list can mix string and integer tags.
            If TypeOf rs("Tag") Is String Then    ' se stringa
                item.TextTag = rs.FieldsStr("Tag")
            Else    ' Se intero
                item.IntTag = rs.FieldsInt("Tag")
            End If
            item.DisplayedText = rs.FieldsStr("Testo")
            cmb.Items.Add(item)
            rs.MoveNext()
        Loop
    End Sub
    ''' <summary>
    ''' Riempie lista
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <param name="rs"></param>
    ''' <remarks></remarks>
    Public Shared Sub FillListBox(ByVal cmb As Windows.Forms.ListBox, ByVal rs As TCSDB.Recordset)
        Dim item As Elemento
        cmb.Items.Clear()
        Do Until rs.EOF
            item = New Elemento()
            If TypeOf rs("Tag") Is String Then    ' se stringa
                item.TextTag = rs.FieldsStr("Tag")
            Else    ' Se intero
                item.IntTag = rs.FieldsInt("Tag")
            End If
            item.DisplayedText = rs.FieldsStr("Testo")
            cmb.Items.Add(item)
            rs.MoveNext()
        Loop
    End Sub
    ''' <summary>
    ''' Permette di selezionare la riga corrispondente ad un certo tag
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <param name="tag"></param>
    ''' <remarks></remarks>
    Public Shared Sub SelectComboElement(ByVal cmb As ComboBox, ByVal tag As Integer)
        Dim n As Integer
        For n = 0 To cmb.Items.Count - 1
            ' The first item with this tag wins. Every item must be an Elemento or DirectCast
            ' throws. String-tagged items match tag 0.
            If DirectCast(cmb.Items(n), Elemento).IntTag = tag Then
                cmb.SelectedIndex = n
                Exit Sub
            End If
        Next
        cmb.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Permette di selezionare la riga corrispondente ad un certo tag
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <param name="tag"></param>
    ''' <remarks></remarks>
    Public Shared Sub SelectComboElement(ByVal cmb As ComboBox, ByVal tag As String)
        Dim n As Integer
        For n = 0 To cmb.Items.Count - 1
            ' VB treats Nothing as equal to "", so an empty tag selects the first integer-tagged
            ' item.
            If DirectCast(cmb.Items(n), Elemento).TextTag = tag Then
                cmb.SelectedIndex = n
                Exit Sub
            End If
        Next
        cmb.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Restituisce Tag selezionato
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedValueInteger(ByVal cmb As ComboBox) As Integer
        ' -1 also means no selection, so a real tag of -1 cannot be told apart from it.
        If cmb.SelectedIndex < 0 Then
            Return -1
        Else
            Return DirectCast(cmb.Items(cmb.SelectedIndex), Elemento).IntTag
        End If
    End Function
    ''' <summary>
    ''' Restituisce Tag selezionato
    ''' </summary>
    ''' <param name="cmb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedValueString(ByVal cmb As ComboBox) As String
        If cmb.SelectedIndex < 0 Then
            ' "" means no selection, while an integer-tagged item returns Nothing instead.
            Return ""
        Else
            Return DirectCast(cmb.Items(cmb.SelectedIndex), Elemento).TextTag
        End If
    End Function
    ''' <summary>
    ''' Restituisce Tag selezionato
    ''' </summary>
    ''' <param name="lb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedValueInteger(ByVal lb As ListBox) As Integer
        If lb.SelectedIndex < 0 Then
            Return -1
        Else
            Return DirectCast(lb.Items(lb.SelectedIndex), Elemento).IntTag
        End If
    End Function
    ''' <summary>
    ''' Restituisce Tag selezionato
    ''' </summary>
    ''' <param name="lb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedValueString(ByVal lb As ListBox) As String
        If lb.SelectedIndex < 0 Then
            Return ""
        Else
            Return DirectCast(lb.Items(lb.SelectedIndex), Elemento).TextTag
        End If
    End Function
End Class
