Imports System.Globalization
Imports System.Text.RegularExpressions

' ValraNix.Data: formats the value of a formula (a number, date, boolean, string or ColumnValue) with a .NET format
' string such as "c", "d", "G", "P0" or "$#,##0.00;($#,##0.00)", or a "True text,False text" pair for booleans.
Namespace Global.ValraNix.Data

    Public Class BaseFormulaUtils

        Public Shared Function Format(value As Object, fmt As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If TypeOf value Is BaseClasses.Data.ColumnValue Then
                Dim cv As BaseClasses.Data.ColumnValue = DirectCast(value, BaseClasses.Data.ColumnValue)
                If cv.IsNull() Then Return ""
                value = cv.ToString()
            End If
            If String.IsNullOrEmpty(fmt) Then Return value.ToString()
            Dim culture As CultureInfo = CultureInfo.CurrentCulture
            If TypeOf value Is Boolean Then
                Dim parts() As String = fmt.Split(","c)
                If parts.Length = 2 Then Return If(CBool(value), parts(0), parts(1))
                Return value.ToString()
            End If
            If TypeOf value Is String Then
                Dim s As String = CStr(value)
                Dim num As Decimal, dt As DateTime
                Dim isNum As Boolean = Decimal.TryParse(s, NumberStyles.Number Or NumberStyles.AllowCurrencySymbol, culture, num) OrElse _
                    Decimal.TryParse(s, NumberStyles.Number Or NumberStyles.AllowExponent, CultureInfo.InvariantCulture, num)
                If isNum AndAlso IsNumericFormat(fmt) Then
                    value = num
                ElseIf DateTime.TryParse(s, culture, DateTimeStyles.None, dt) Then
                    value = dt
                ElseIf isNum Then
                    value = num
                Else
                    Return s
                End If
            End If
            ' "D" and "X" take integers only.
            If TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
                Dim d As Double = Convert.ToDouble(value)
                If Regex.IsMatch(fmt, "^[DdXx]\d*$") AndAlso d = Math.Floor(d) Then value = Convert.ToInt64(d)
            End If
            Dim f As IFormattable = TryCast(value, IFormattable)
            If f Is Nothing Then Return value.ToString()
            Try
                Return f.ToString(fmt, culture)
            Catch ex As FormatException
                Return value.ToString()
            End Try
        End Function

        ''' <summary>True for a standard numeric format ("C", "N2", "P0", "G" ...) or a custom one built of 0 and #.</summary>
        Public Shared Function IsNumericFormat(format As String) As Boolean
            If String.IsNullOrEmpty(format) Then Return False
            If Regex.IsMatch(format, "^[CcDdEeFfGgNnPpRrXx]\d{0,2}$") Then Return True
            Return Regex.IsMatch(format, "[0#]") AndAlso Not Regex.IsMatch(format, "[yMdhHmsft]")
        End Function

    End Class

    Public Class FormulaUtils
        Inherits BaseFormulaUtils
    End Class

End Namespace
