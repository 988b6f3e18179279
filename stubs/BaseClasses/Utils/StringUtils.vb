' Stand-in for the generated code's runtime library (BaseClasses): string helpers.
Imports System.Globalization

Namespace BaseClasses.Utils
    Public Class StringUtils
        Public Shared Function InvariantLCase(s As String) As String
            Return If(s, "").ToLowerInvariant()
        End Function

        ' Formats a value held as text with a .NET format string (as a number or a date when it reads as one).
        Public Shared Function DoFormat(value As String, format As String) As String
            If String.IsNullOrEmpty(value) OrElse String.IsNullOrEmpty(format) Then Return If(value, "")
            Dim d As Decimal, dt As DateTime
            If Decimal.TryParse(value, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d.ToString(format)
            If DateTime.TryParse(value, dt) Then Return dt.ToString(format)
            Return value
        End Function
    End Class
End Namespace
