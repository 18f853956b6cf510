' Loads a query's result into an in-memory DataSet and offers a row cursor, typed field readers,
' write-back to the database and binding to form controls. The constructor fills the table while
' holding the connection's mutex. When the recordset is updatable, it also builds insert, update
' and delete commands inside the connection's transaction, and Update and Delete take the same
' mutex before pushing changes. Position, EOF and BOF are shared cursor state: position -1 means
' there is no current row, and the two flags tell which side it fell off. Every field accessor
' indexes Rows(m_position) directly, so callers must check EOF/BOF before reading or writing.
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Globalization
Imports System.Data.Common
Imports System.Reflection

Namespace TCSDB
Public Class Recordset
	Implements IDisposable

	''' <summary>
	''' Taken from the connection, so every recordset on that connection waits on the same mutex for
	''' fills and writes.
	''' </summary>
	Private m_mtx As Mutex		'Sincronizzazione

	Private m_da As DbDataAdapter
	Private m_ds As DataSet
	Private m_position As Integer
	Private m_eof As Boolean
	Private m_bof As Boolean
	''' <summary>
	''' Ordinal of the first autoincrement column found by FillSchema. It is only set for SQL Server
	''' connections and is used by Handle_RowUpdated.
	''' </summary>
	Private m_autoincrementcolumnindex As Integer
	Private m_connection As Connection
	''' <summary>
	''' True from AddNew until an Update succeeds; a failed Update leaves it True.
	''' </summary>
	Private m_addnew As Boolean = False

	''' <summary>
	''' Errors are caught here rather than thrown: the recordset is left empty-positioned (position
	''' -1, EOF and BOF both set). The message is shown only when showerror is True, and the mutex
	''' is released either way.
	''' </summary>
	Public Sub New(ByVal Cn As Connection, ByVal Query As String, ByVal Updatable As Boolean, Optional ByVal showerror As Boolean = True)
		Dim cb As DbCommandBuilder
		Try
			m_mtx = Cn.Mtx

			'sincronizza
			m_mtx.WaitOne()

			m_connection = Cn

			' Adapter and commands come from the connection's provider factory, so the same code
			' serves whichever ADO.NET provider the connection uses.
			m_da = Cn.Factory.CreateDataAdapter()
			m_ds = New DataSet()

			m_da.SelectCommand = Cn.Factory.CreateCommand()
			m_da.SelectCommand.Connection = Cn.Db
			m_da.SelectCommand.CommandType = CommandType.Text
			m_da.SelectCommand.CommandText = Query
			m_da.SelectCommand.Transaction = Cn.Tr

			' The result table is named "Tabella" and becomes table 0, which every other member
			' reads; Update writes back through the same name.
			m_da.Fill(m_ds, "Tabella")

			If Updatable Then
				cb = Cn.Factory.CreateCommandBuilder()
				cb.DataAdapter = m_da
				' The command builder derives the write statements from the select text; each
				' statement is tied to the same transaction as the fill.
				m_da.InsertCommand = cb.GetInsertCommand()
				m_da.InsertCommand.Transaction = Cn.Tr
				m_da.DeleteCommand = cb.GetDeleteCommand()
				m_da.DeleteCommand.Transaction = Cn.Tr
				m_da.UpdateCommand = cb.GetUpdateCommand()
				m_da.UpdateCommand.Transaction = Cn.Tr
				' Adds a second table, "Schema" (table 1), carrying column metadata such as
				' AutoIncrement and MaxLength; Bind reads MaxLength from it, so Bind needs an
				' updatable recordset.
				m_da.FillSchema(m_ds, SchemaType.Source, "Schema")


				'Try to Manage identity columns (autoincrement)
				'Note: works for SqlServer but not tested for other
				If TypeOf Cn.Db Is SqlClient.SqlConnection Then

					' Only the first autoincrement column is tracked, and the RowUpdated handler
					' is attached once.
					For Each col As DataColumn In m_ds.Tables("Schema").Columns
						If col.AutoIncrement Then
							m_autoincrementcolumnindex = col.Ordinal
							AddHandler DirectCast(m_da, SqlClient.SqlDataAdapter).RowUpdated, AddressOf Handle_RowUpdated
							Exit For
						End If
					Next

				End If
			End If

			If RecordCount = 0 Then
				m_position = -1
				m_eof = True
				m_bof = True
			Else
				m_position = 0
				m_eof = False
				m_bof = False
			End If

		Catch ex As Exception
			m_position = -1
			m_eof = True
			m_bof = True

			If showerror Then
				MessageBox.Show(String.Format("{0}" & vbCr & "'{1}'", ex.Message, Query), "OBDAVIORecordset::Constructor", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		Finally
			m_mtx.ReleaseMutex()
		End Try

	End Sub

	Public ReadOnly Property Connection As Connection
		Get
			Return m_connection
		End Get
	End Property

	''' <summary>
	''' An empty table leaves the cursor at -1 with both EOF and BOF set.
	''' </summary>
	Public Sub MoveFirst()
		If RecordCount <> 0 Then
			m_position = 0
			m_eof = False
			m_bof = False
		Else
			m_eof = True
			m_bof = True
			m_position = -1
		End If

	End Sub

	Public Sub MoveLast()
		If RecordCount <> 0 Then
			m_position = RecordCount - 1
			m_eof = False
			m_bof = False
		Else
			m_eof = True
			m_bof = True
			m_position = -1
		End If


	End Sub

	''' <summary>
	''' Past the last row the cursor goes to -1 with only EOF set, but from there a further call
	''' lands on row 0 again. With 3 rows: position 2 goes to -1 (EOF), then -1 goes to 0.
	''' </summary>
	Public Sub MoveNext()
		If RecordCount = 0 Then
			Return
		End If

		'il valore massimo di m_position e' m_ds.Tables(0).Rows.Count - 1

		If m_position < RecordCount - 1 Then
			m_position += 1
			m_eof = False
			m_bof = False
		Else
			m_position = -1
			m_eof = True
			m_bof = False
		End If
	End Sub

	Public Sub MovePrevious()
		If RecordCount = 0 Then
			Return
		End If

		' Past the last row (EOF) the step goes back to the last row; at BOF it stays there.
		If m_position = -1 Then m_position = If(m_eof, RecordCount, 0)
		' With 3 rows, position 1 steps to 0; from 0 it goes to -1 with only BOF set.
		If m_position <> 0 Then
			'il valore minimo e' 0
			m_position -= 1
			m_eof = False
			m_bof = False
		Else
			'position == 0
			m_position = -1
			m_bof = True
			m_eof = False
		End If
	End Sub

	''' <summary>
	''' Reads and writes go straight to the current DataRow; at position -1 the row index is out of
	''' range and throws. A write marks the row modified, and the change reaches the database only
	''' on Update.
	''' </summary>
	Default Public Property Field(ByVal str As String) As Object
		Get
			Return m_ds.Tables(0).Rows(m_position)(str)
		End Get
		Set(ByVal value As Object)
			m_ds.Tables(0).Rows(m_position)(str) = value
		End Set
	End Property

	Default Public Property Field(ByVal idx As Integer) As Object
		Get
			Return m_ds.Tables(0).Rows(m_position)(idx)
		End Get
		Set(ByVal value As Object)
			m_ds.Tables(0).Rows(m_position)(idx) = value
		End Set
	End Property

	Public Function FieldIsNull(ByVal str As String) As Boolean
		Return m_ds.Tables(0).Rows(m_position).IsNull(str)
	End Function

	Public Function FieldIsNull(ByVal idx As Integer) As Boolean
		Return m_ds.Tables(0).Rows(m_position).IsNull(idx)
	End Function

	Public Function FieldsStr(ByVal fieldname As String) As String
		Return Me(fieldname).ToString()
	End Function

	''' <summary>
	''' Chooses a language-suffixed column by the UI culture: for field "Descr", an Italian UI reads
	''' "DescrITA" and any other language reads "DescrENG".
	''' </summary>
	Public Function FieldsStrAuto(ByVal fieldname As String) As String
		If CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "it" Then
			Return Me(fieldname & "ITA").ToString()
		Else
			Return Me(fieldname & "ENG").ToString()
		End If
	End Function

	Public Function FieldsStr(ByVal idx As Integer) As String
		Return Me(idx).ToString()
	End Function

	''' <summary>
	''' A null column returns the current time, so the caller cannot tell a null apart from a stored
	''' value.
	''' </summary>
	Public Function FieldsDate(ByVal fieldname As String) As Date
		If FieldIsNull(fieldname) Then
			Return Date.Now
		End If
		Return CDate(Me(fieldname))
	End Function

	Public Function FieldsDate(ByVal idx As Integer) As Date
		If FieldIsNull(idx) Then
			Return Date.Now
		End If
		Return CDate(Me(idx))
	End Function


	''' <summary>
	''' Null gives 0; other values go through Convert, which throws if the value cannot be converted
	''' or does not fit.
	''' </summary>
	Public Function FieldsInt(ByVal fieldname As String) As Integer
		If FieldIsNull(fieldname) Then
			Return 0
		End If
		Return Convert.ToInt32(Me(fieldname))
	End Function

	Public Function FieldsDecimal(ByVal fieldname As String) As Decimal
		If FieldIsNull(fieldname) Then
			Return 0.0
		End If
		Return Convert.ToDecimal(Me(fieldname))
	End Function

	Public Function FieldsInt(ByVal idx As Integer) As Integer
		If FieldIsNull(idx) Then
			Return 0
		End If
		Return Convert.ToInt32(Me(idx))
	End Function

	Public Function FieldsSingle(ByVal fieldname As String) As Single
		If FieldIsNull(fieldname) Then
			Return 0
		End If
		Return Convert.ToSingle(Me(fieldname))
	End Function

	Public Function FieldsSingle(ByVal idx As Integer) As Single
		If FieldIsNull(idx) Then
			Return 0
		End If
		Return Convert.ToSingle(Me(idx))
	End Function

	Public Function FieldsDouble(ByVal fieldname As String) As Double
		If FieldIsNull(fieldname) Then
			Return 0
		End If
		Return Convert.ToDouble(Me(fieldname))
	End Function

	Public Function FieldsDouble(ByVal idx As Integer) As Double
		If FieldIsNull(idx) Then
			Return 0
		End If
		Return Convert.ToDouble(Me(idx))
	End Function

	Public Function FieldsByte(ByVal fieldname As String) As Byte
		If FieldIsNull(fieldname) Then
			Return 0
		End If
		Return Convert.ToByte(Me(fieldname))
	End Function

	Public Function FieldsByte(ByVal idx As Integer) As Byte
		If FieldIsNull(idx) Then
			Return 0
		End If
		Return Convert.ToByte(Me(idx))
	End Function

	''' <summary>
	''' The value is converted to Byte, so 0 or null gives "NO" and any other value from 1 to 255
	''' gives "SI"; values outside that range make Convert throw.
	''' </summary>
	Public Function FieldsStrBool(ByVal fieldname As String) As String
		If FieldIsNull(fieldname) Then
			Return "NO"
		End If
		If Convert.ToByte(Me(fieldname)) = 0 Then
			Return "NO"
		End If
		Return "SI"
	End Function

	Public Function FieldsStrBool(ByVal idx As Integer) As String
		If FieldIsNull(idx) Then
			Return "NO"
		End If
		If Convert.ToByte(Me(idx)) = 0 Then
			Return "NO"
		End If
		Return "SI"
	End Function

	''' <summary>
	''' Same rule as FieldsStrBool: null or 0 is False, and any other byte value is True.
	''' </summary>
	Public Function FieldsBoolean(ByVal fieldname As String) As Boolean
		If FieldIsNull(fieldname) Then
			Return False
		End If
		If Convert.ToByte(Me(fieldname)) = 0 Then
			Return False
		End If
		Return True
	End Function

	Public Function FieldsBoolean(ByVal idx As Integer) As Boolean
		If FieldIsNull(idx) Then
			Return False
		End If
		If Convert.ToByte(Me(idx)) = 0 Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Returns the column's Caption, which equals the column name unless a caption was set.
	''' </summary>
	Public Function FieldsName(ByVal idx As Integer) As String
		Return m_ds.Tables(0).Columns(idx).Caption
	End Function

	Public Function FieldsCount() As Integer
		Return m_ds.Tables(0).Columns.Count
	End Function

	''' <summary>
	''' A case-insensitive linear scan over the column names of table 0.
	''' </summary>
	Public Function FieldExist(ByVal fieldname As String) As Boolean
		Dim i As Integer
		For i = 0 To m_ds.Tables(0).Columns.Count - 1
			If [String].Compare(fieldname, m_ds.Tables(0).Columns(i).ColumnName, True) = 0 Then
				Return True
			End If
		Next

		Return False
	End Function

	Public ReadOnly Property IsAddNew As Boolean
		Get
			Return m_addnew
		End Get
	End Property

	''' <summary>
	''' The blank row joins the table at once, in the Added state, and becomes current. EOF/BOF are
	''' not touched, and nothing reaches the database until Update.
	''' </summary>
	Public Sub AddNew()
		m_ds.Tables(0).Rows.Add(m_ds.Tables(0).NewRow())
		m_position = m_ds.Tables(0).Rows.Count - 1
		m_addnew = True
	End Sub

	''' <summary>
	''' Returns False without touching the database when there is no current row. Otherwise it ends
	''' the current row's edit and sends every pending change in the table, not only that row's. On
	''' failure the error is shown and rethrown, and the mutex is still released.
	''' </summary>
	Public Function Update() As Boolean
		If m_position = -1 Then
			Return False
		End If

		Try
			m_mtx.WaitOne()

			m_ds.Tables(0).Rows(m_position).EndEdit()
			m_da.Update(m_ds, "Tabella")

			m_addnew = False
		Catch ee As Exception
			MessageBox.Show(ee.Message, "Update", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Throw ee
		Finally
			m_mtx.ReleaseMutex()
		End Try

		Return True
	End Function

	Public Sub Delete()
		If m_position = -1 Then
			Return
		End If
		Try
			m_mtx.WaitOne()

			m_ds.Tables(0).Rows(m_position).Delete()
			' After a successful update the deleted row leaves Rows, so the same position now
			' holds the next row. On an error the row is restored, and the error is shown and
			' rethrown.
			m_da.Update(m_ds, "Tabella")
			'dopo delete
			If RecordCount = 0 Then
				m_position = -1
				m_eof = True
				m_bof = True
			Else
				' With 3 rows at position 2, the delete leaves 2 rows, so position 2 is past the
				' end and the cursor goes to EOF.
				If m_position >= RecordCount Then
					m_position = -1
					m_eof = True
					m_bof = False
				Else
					m_eof = False
					m_bof = False
				End If
			End If
		Catch ee As Exception
			m_ds.Tables(0).Rows(m_position).RejectChanges()
			MessageBox.Show(ee.Message, "Delete", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Throw ee
		Finally
			m_mtx.ReleaseMutex()
		End Try
	End Sub

	Public ReadOnly Property Ds As DataSet
		Get
			Return m_ds
		End Get
	End Property

	''' <summary>
	''' Counts the rows of table 0, including rows added by AddNew that have not yet been saved.
	''' </summary>
	Public ReadOnly Property RecordCount As Integer
		Get
			Return m_ds.Tables(0).Rows.Count
		End Get
	End Property

	Public ReadOnly Property Position As Integer
		Get
			Return m_position
		End Get
	End Property

	Public ReadOnly Property EOF As Boolean
		Get
			Return m_eof
		End Get
	End Property

	Public ReadOnly Property BOF As Boolean
		Get
			Return m_bof
		End Get
	End Property

	''' <summary>
	''' Copies object fields into the current row by reflection over its public fields. Each field
	''' carrying a TableField attribute with Scrivi set writes its value to the column named by
	''' FieldName. The method returns True whenever it does not throw.
	''' </summary>
	Public Function SaveClass(ByVal cls As Object) As Boolean
		Dim tableinfo As TableField = Nothing
        Dim attribute As Object()
		Dim field As FieldInfo

		For Each field In cls.[GetType]().GetFields()
			attribute = field.GetCustomAttributes(GetType(TableField), False)
			If attribute.Length > 0 Then
				tableinfo = TryCast(attribute(0), TableField)

				If tableinfo.Scrivi Then
					Me(tableinfo.FieldName) = cls.[GetType]().GetField(field.Name).GetValue(cls)
				End If
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' The reverse of SaveClass for attributes with Leggi set. The raw column value is assigned, so
	''' a null column passes DBNull, and the target field's type must accept it.
	''' </summary>
	Public Function LoadClass(ByVal cls As Object) As Boolean
		Dim tableinfo As TableField = Nothing
        Dim attribute As Object()
		Dim field As FieldInfo

		For Each field In cls.[GetType]().GetFields()
			attribute = field.GetCustomAttributes(GetType(TableField), False)
			If attribute.Length > 0 Then
				tableinfo = TryCast(attribute(0), TableField)

				If tableinfo.Leggi Then
					cls.[GetType]().GetField(field.Name).SetValue(cls, Me(tableinfo.FieldName))
				End If
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Writes table 0 with a header of column names. Non-string values use ToString, so the current
	''' culture formats dates and numbers. On error the failure goes to Trace and the method returns
	''' False, possibly leaving a partly written file.
	''' </summary>
	Public Function ExportCSV(ByVal filename As String) As Boolean
		Try

			Using sw As New StreamWriter(filename)
				For Each col As DataColumn In Ds.Tables(0).Columns
					' Every header and value ends with ";", including the last in a row. Only strings
					' are quoted, with their own quotes doubled.
					sw.Write("""" & col.ColumnName & """")
					sw.Write(";")

				Next

				sw.WriteLine()

				For i As Integer = 0 To RecordCount - 1

					For Each dato As Object In Ds.Tables(0).Rows(i).ItemArray
						If TypeOf dato Is String Then
							sw.Write("""" & dato.ToString().Replace("""", """""") & """")
						Else
							sw.Write(dato.ToString())
						End If
						sw.Write(";")
					Next
					sw.WriteLine()

				Next
				sw.Close()
			End Using
		Catch ex As Exception
			Trace.WriteLine("ExportCSV: " & filename & ": " & ex.Message)
			Return False
		End Try
		Return True
	End Function

	Public Function GetLastIdentity(ByVal cn As SqlClient.SqlConnection, ByVal tr As SqlClient.SqlTransaction) As Integer
		Dim cmd As New SqlClient.SqlCommand("SELECT @@IDENTITY AS LastIdentity", cn)
		cmd.Transaction = tr
		Try
			Dim result As Object = cmd.ExecuteScalar()
			If TypeOf result Is DBNull Then
				Return -1
			Else
				Return CInt(result)
			End If
		Catch ex As Exception
			Return -1
		End Try
	End Function

	''' <summary>
	''' After each successfully inserted row, copies the new identity into the tracked column.
	''' AcceptChanges then keeps that written value from counting as a pending change.
	''' </summary>
	Private Sub Handle_RowUpdated(ByVal sender As Object, ByVal e As SqlClient.SqlRowUpdatedEventArgs)
		If e.StatementType = StatementType.Insert And e.Status = UpdateStatus.Continue Then
			e.Row(m_autoincrementcolumnindex) = GetLastIdentity(e.Command.Connection, e.Command.Transaction)
			e.Row.AcceptChanges()
		End If
	End Sub

	''' <summary>
	''' Minimum text length per TextBox name; filled by Bind and read by TextBox_Validating.
	''' </summary>
	Private m_minlen_list As Dictionary(Of String, Integer)
	''' <summary>
	''' Trims the text, then cancels the focus change while the text is shorter than the minimum
	''' registered for that control's name.
	''' </summary>
	Private Sub TextBox_Validating(sender As Object, e As CancelEventArgs)
		Dim txtbox As TextBox = CType(sender, TextBox)
		txtbox.Text = txtbox.Text.Trim()
		If txtbox.Text.Length < m_minlen_list(txtbox.Name) Then
			e.Cancel = True
		End If
	End Sub

	''' <summary>
	''' A null column is first set to "" so the Text binding receives a string. The minimum length
	''' is keyed by the control's name, so binding two controls with the same name makes
	''' Dictionary.Add throw.
	''' </summary>
	Public Sub Bind(ByVal txt As TextBox, ByVal fieldname As String, Optional ByVal minlength As Integer = 0)
		If FieldIsNull(fieldname) Then
			Me(fieldname) = ""
		End If
		AddHandler txt.Validating, AddressOf TextBox_Validating
		' Bound to the current row, not to the form's position in the table.
		txt.DataBindings.Add(New Binding("Text", Ds.Tables(0).DefaultView(m_position), fieldname))

		txt.MaxLength = Ds.Tables(1).Columns(fieldname).MaxLength

		If m_minlen_list Is Nothing Then
			m_minlen_list = New Dictionary(Of String, Integer)
		End If
		m_minlen_list.Add(txt.Name, minlength)
	End Sub

	''' <summary>
	''' A null column is filled with defval before binding, so the Value binding always receives a
	''' date.
	''' </summary>
	Public Sub Bind(ByVal dt As DateTimePicker, ByVal fieldname As String, ByVal defval As Date)
		If FieldIsNull(fieldname) Then
			Me(fieldname) = defval
		End If

		dt.DataBindings.Add(New Binding("Value", Ds.Tables(0).DefaultView(m_position), fieldname))
	End Sub

#Region "IDisposable Support"

	' Per rilevare chiamate ridondanti
	Private disposedValue As Boolean = False

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		' Frees only the DataSet and adapter; the mutex and connection came from the Connection
		' object and are left untouched.
		If Not Me.disposedValue Then
			If disposing Then
				If m_ds IsNot Nothing Then
					m_ds.Dispose()
					m_ds = Nothing
				End If
				If m_da IsNot Nothing Then
					m_da.Dispose()
					m_da = Nothing
				End If
			End If
		End If
		Me.disposedValue = True
	End Sub

	' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
End Namespace
