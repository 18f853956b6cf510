' Formatting and lenient parsing helpers shared across the program. The date formatters build
' day-first strings, and Date2AccessDate builds a time-first #…# literal. The numeric parsers
' catch conversion errors and return 0 instead, and the overloads taking a TCSEdit2005 just parse
' its Text.
Imports System.Globalization
Imports Microsoft.VisualBasic.Logging
Imports TCS

Namespace Conv
Public Module Conversions
    Public Function Date2String(ByVal data As Date) As String
        ' No zero padding, so day 5 of month 3 gives "5/3/" followed by the full year.
        Return String.Format("{0}/{1}/{2}", data.Day, data.Month, data.Year)
    End Function

    Public Function DateTime2String(ByVal data As Date) As String
        Return String.Format("{0}/{1}/{2} {3}:{4}:{5}", data.Day, data.Month, data.Year, data.Hour, data.Minute, data.Second)
    End Function

    Public Function DateTime2String2(ByVal data As Date) As String
        ' The year stays four digits, since "00" only sets a minimum width; no seconds are
        ' included.
        Return String.Format("{0:00}/{1:00}/{2:00} {3:00}:{4:00}", data.Day, data.Month, data.Year, data.Hour, data.Minute)
    End Function

    Public Function Date2StringMinusSep(ByVal data As Date) As String
        Return String.Format("{0}-{1}-{2}", data.Day, data.Month, data.Year)
    End Function

    Public Function Time2String(ByVal data As Date) As String
        Return String.Format("{0}:{1}:{2}", data.Hour, data.Minute, data.Second)
    End Function

    Public Function ToInt32(ByVal tb As TCSEdit2005) As Int32
        Return ToInt32(tb.Text)
    End Function

    Public Function ToInt32(ByVal ob As Object) As Int32
        Return ToInt32(ob.ToString())
    End Function

    Public Function ToInt32(ByVal str As String) As Int32
        Dim s As String = ""
        str = str.Trim()
        For i As Integer = 0 To str.Length - 1
            ' Keeps a leading "-" only at position 0, then digits up to the first other character:
            ' " -12a3" gives -12. A lone "-" or an overflowing value fails in Convert and yields
            ' 0.
            If (Not Char.IsDigit(str.Chars(i)) And i > 0) Or (i = 0 And str.Chars(i) <> "-"c And Not Char.IsDigit(str.Chars(i))) Then
                Exit For
            Else
                s = s + str.Chars(i)
            End If
        Next

        Try
            If (s.Length = 0) Then Return 0
            Return Convert.ToInt32(s)
        Catch ex As Exception
            Return 0
        End Try

    End Function


    Public Function ToUInt32(ByVal tb As TCSEdit2005) As UInt32
        Return ToUInt32(tb.Text)
    End Function

    Public Function ToUInt32(ByVal str As String) As UInt32
        Dim s As String = ""
        str = str.Trim()
        For i As Integer = 0 To str.Length - 1
            ' No sign is accepted, so "-5" leaves s empty, Convert throws, and the result is 0.
            If (Not Char.IsDigit(str.Chars(i))) Then
                Exit For
            Else
                s = s + str.Chars(i)
            End If
        Next

        Try
            Return Convert.ToUInt32(s)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function ToInt64(ByVal tb As TCSEdit2005) As Int64
        Return ToInt64(tb.Text)
    End Function

    Public Function ToInt64(ByVal str As String) As Int64
        Dim s As String = ""
        str = str.Trim()
        For i As Integer = 0 To str.Length - 1
            ' As in ToUInt32, a negative input yields 0 rather than a negative value.
            If (Not Char.IsDigit(str.Chars(i))) Then
                Exit For
            Else
                s = s + str.Chars(i)
            End If
        Next

        Try
            Return Convert.ToInt64(s)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function ToDouble(ByVal tb As TCSEdit2005) As Double
        Return ToDouble(tb.Text)
    End Function

    Public Function ToDouble(ByVal str As String) As Double
        Try
            ' Both ',' and '.' become the current decimal separator, so "1,5" and "1.5" both give
            ' 1.5; a number that also has a thousands separator ends up with two decimal
            ' separators, fails and returns 0.
            str = str.Replace(",", Application.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            str = str.Replace(".", Application.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            Return Convert.ToDouble(str)
        Catch ex As Exception
            Return 0
        End Try
    End Function

	Public Function ToSingle(ByVal tb As TCSEdit2005) As Single
		Return ToSingle(tb.Text)
	End Function

	Public Function ToSingle(ByVal str As String) As Single
		Try
			Return Convert.ToSingle(str)
		Catch ex As Exception
			Return 0
		End Try
	End Function


    ' es. con d = 12.345:
    'ToString(d) => 12
    'ToString(d, 1) => 12.3
    'ToString(d, 2) => 12.35
    Public Function ToString(ByVal Dbl As Double, Optional ByVal NrDec As Int32=0) As String
        Dim st As String 
        ' NrDec = 2 builds "{0:0.00}"; zero or negative gives "{0:0}", which rounds to a whole
        ' number.
        If (NrDec > 0) Then
            st = "{0:0." + StrDup(NrDec, "0") + "}"
        Else
            st = "{0:0}"
        End If
        Return string.Format(st, Dbl)
    End Function

    Public Function CStr2Date(ByVal Data As String) As Date
        Try
            ' Parsed with Italian, day-first rules; unparsable text returns the current time
            ' instead of raising an error.
            Return date.Parse(Data, new CultureInfo("it-IT", true))
        Catch ex As Exception
            Return Date.Now
        End Try
    End Function

    Public Function CDate2Str(ByVal dd As Date) As String
        ' Right takes the last two characters of the year, and the "00" format has no effect on
        ' that string.
        Return String.Format("{0:00}/{1:00}/{2:00}", dd.Day, dd.Month, Right(dd.Year.ToString(), 2))
    End Function

    Public Function CDateTime2Str(ByVal dd As Date) As String
        Return String.Format("{0:00}/{1:00}/{2:00} {3:00}:{4:00}:{5:00}", dd.Day, dd.Month, Right(dd.Year.ToString(), 2), dd.Hour, dd.Minute, dd.Second)
    End Function

    '-----------------------------------------------------------------------------
    ' ritorna una Data/Ora nel formato stringa utilizzato da MDB
    '-----------------------------------------------------------------------------
    Public Function Date2AccessDate(ByVal data As Date) As String
        ' Time first, then month/day/year inside #: hour 14, minute 5, second 0, month 3, day 7
        ' give "#14:5:0 3/7/" plus the year and a closing #.
        Return String.Format("#{0}:{1}:{2} {3}/{4}/{5}#", data.Hour, data.Minute, data.Second, data.Month, data.Day, data.Year)
    End Function

End Module
End Namespace
