' The application's formula evaluator. The controls' formulas ("IF(Country = ""USA"", ""+1 "" + Phone, Phone)",
' "FORMAT(PARSEDECIMAL(Order_DetailsTableControlRow.Quantity.Text) * 2, ""c"")" ...) are compiled and run by Flee;
' names in them are fields of the data source record, else controls found from the calling control.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Flee.PublicTypes

Public Class FormulaEvaluator
    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Property DataSource As BaseClasses.Data.BaseRecord
    Public Property CallingControl As Control

    Public Function Evaluate(formula As String) As Object
        Dim context As New ExpressionContext()
        context.Options.RealLiteralDataType = RealLiteralDataType.Decimal
        context.Imports.AddType(GetType(FormulaFunctions))
        context.Imports.AddType(GetType(DateTime), "DateTime")
        AddHandler context.Variables.ResolveVariableType, AddressOf ResolveVariableType
        AddHandler context.Variables.ResolveVariableValue, Sub(s As Object, e As ResolveVariableValueEventArgs) e.VariableValue = _values(e.VariableName)
        ' A table's totals are written as its methods, Order_DetailsTableControl.SUM("Quantity"): here they are functions.
        formula = Regex.Replace(formula, "\b(\w+)\s*\.\s*(SUM|TOTAL)\s*\(", "$2($1, ", RegexOptions.IgnoreCase)
        Return context.CompileDynamic(formula).Evaluate()
    End Function

    Private Sub ResolveVariableType(sender As Object, e As ResolveVariableTypeEventArgs)
        Dim value As Object = Nothing
        If DataSource Is Nothing OrElse Not RecordValues.TryFieldValue(DataSource, e.VariableName, value) Then
            ' The nearest control of that ID: the calling control, its children, then its ancestors and theirs.
            Dim c As Control = CallingControl
            Do While c IsNot Nothing AndAlso value Is Nothing
                value = BaseClasses.Utils.MiscUtils.FindControlRecursively(c, e.VariableName)
                c = c.Parent
            Loop
            If value Is Nothing Then Return
        End If
        _values(e.VariableName) = value
        e.VariableType = value.GetType()
    End Sub
End Class

' The functions that formulas call (Flee matches their names without regard to case).
Public Class FormulaFunctions
    Public Shared Function FORMAT(value As Object, fmt As String) As String
        Return ValraNix.Data.BaseFormulaUtils.Format(value, fmt)
    End Function

    ' A number from text as the controls show it ("$1,234.50", "(12.00)", "10 %" is 0.1, "&nbsp;"); blank is 0.
    Public Shared Function PARSEDECIMAL(text As String) As Decimal
        If If(text, "").Contains("%") Then Return PARSEDECIMAL(text.Replace("%", "")) / 100D
        Dim d As Decimal
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, d) Then Return d
        Dim digits As String = Regex.Replace(If(text, "").Replace("&nbsp;", ""), "[^0-9.,()-]", "")
        If digits = "" Then Return 0D
        Return Decimal.Parse(digits, NumberStyles.Any, CultureInfo.CurrentCulture)
    End Function

    ' The value of the request's cookie of that name; "" when there is none.
    Public Shared Function COOKIE(name As String) As String
        Dim c As HttpCookie = HttpContext.Current.Request.Cookies(name)
        Return If(c Is Nothing, "", c.Value)
    End Function

    Public Shared Function TODAY() As DateTime
        Return DateTime.Today
    End Function

    Public Shared Function NOW() As DateTime
        Return DateTime.Now
    End Function

    Public Shared Function TRUNC(value As Double) As Double
        Return Math.Truncate(value)
    End Function

    Public Shared Function STARTOFQUARTER(dateText As String) As DateTime
        Dim d As DateTime = DateTime.Parse(dateText, CultureInfo.CurrentCulture)
        Return New DateTime(d.Year, (d.Month - 1) \ 3 * 3 + 1, 1)
    End Function

    Public Shared Function ENDOFQUARTER(dateText As String) As DateTime
        Return STARTOFQUARTER(dateText).AddMonths(3).AddDays(-1)
    End Function

    ' The value of column in the record of table whose primary key is key.
    Public Shared Function GETCOLUMNVALUE(table As String, key As Object, column As String) As Object
        Return RecordValues.ColumnValueByKey(table, Convert.ToString(key, CultureInfo.InvariantCulture), column)
    End Function

    ' The values of column in the records of table that meet condition, written "Column = 'value'".
    Public Shared Function GETCOLUMNVALUES(table As String, column As String, condition As String) As String()
        Dim m As Match = Regex.Match(condition, "^\s*\[?(\w+)\]?\s*=\s*(?:'((?:[^']|'')*)'|(-?[\d.]+))\s*$")
        If Not m.Success Then Throw New ArgumentException("Unsupported condition: " & condition)
        Return RecordValues.ColumnValuesWhere(table, column, m.Groups(1).Value, If(m.Groups(2).Success, m.Groups(2).Value.Replace("''", "'"), m.Groups(3).Value))
    End Function

    ' The sum over the visible rows of a table control of the number shown in each row's control named column.
    Public Shared Function SUM(table As Control, column As String) As Decimal
        Dim total As Decimal = 0D
        For Each row As BaseApplicationRecordControl In Rows(table)
            Dim box As ITextControl = TryCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(row, column), ITextControl)
            If box IsNot Nothing Then total += PARSEDECIMAL(box.Text)
        Next
        Return total
    End Function

    Public Shared Function TOTAL(table As Control, column As String) As Decimal
        Return SUM(table, column)
    End Function

    Private Shared Iterator Function Rows(parent As Control) As IEnumerable(Of BaseApplicationRecordControl)
        For Each c As Control In parent.Controls
            If TypeOf c Is BaseApplicationRecordControl Then
                If c.Visible Then Yield CType(c, BaseApplicationRecordControl)
            Else
                For Each r As BaseApplicationRecordControl In Rows(c)
                    Yield r
                Next
            End If
        Next
    End Function
End Class
