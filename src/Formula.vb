''' <summary>
''' Holds a name and a value as two public string fields, with no behaviour of its own.
''' </summary>
Public Structure Formula
	Dim Nome As String
	Dim Valore As String
End Structure
