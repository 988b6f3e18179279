' Stand-in for the generated code's runtime library (BaseClasses): control lookup, list, alert and script helpers.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data

Namespace BaseClasses.Utils
    Public Module MiscUtils
        Private Function IsPlaceholder(v As String) As Boolean
            Return v = "--ANY--" OrElse v = "--PLEASE_SELECT--"
        End Function

        ' Depth-first search of root and everything below it for the control with this ID.
        Public Function FindControlRecursively(root As Control, id As String) As Control
            If root Is Nothing Then Return Nothing
            If String.Equals(root.ID, id, StringComparison.OrdinalIgnoreCase) Then Return root
            For Each child As Control In root.Controls
                Dim found As Control = FindControlRecursively(child, id)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ' The nearest ancestor whose class (or a base class, for page-compiled subclasses) has this name.
        Public Function GetParentControlObject(ctl As Control, className As String) As Control
            Dim p As Control = If(ctl Is Nothing, Nothing, ctl.Parent)
            Do While p IsNot Nothing
                Dim t As Type = p.GetType()
                Do While t IsNot Nothing
                    If String.Equals(t.Name, className, StringComparison.OrdinalIgnoreCase) Then Return p
                    t = t.BaseType
                Loop
                p = p.Parent
            Loop
            Return Nothing
        End Function

        ' One alert per key and request; goes through ScriptManager so it also reaches the browser after an UpdatePanel postback.
        Public Sub RegisterJScriptAlert(ctl As Control, key As String, message As String)
            Dim page As Page = If(ctl Is Nothing, Nothing, ctl.Page)
            If page Is Nothing Then page = TryCast(HttpContext.Current?.Handler, Page)
            If page Is Nothing Then Return
            ScriptManager.RegisterStartupScript(page, GetType(MiscUtils), key, "alert(""" & HttpUtility.JavaScriptStringEncode(message) & """);", True)
        End Sub

        ' In a window opened to add a record: adds the new item to the opener's drop-down (client ID target) and selects it.
        Public Sub RegisterAddButtonScript(ctl As Control, target As String, value As String, text As String)
            Dim js As String = "var w = window.opener; if (w && !w.closed) { var s = w.document.getElementById(""" & HttpUtility.JavaScriptStringEncode(target) & """); " &
                "if (s && s.options) { var o = w.document.createElement('option'); o.value = """ & HttpUtility.JavaScriptStringEncode(value) & """; " &
                "o.text = """ & HttpUtility.JavaScriptStringEncode(text) & """; s.options.add(o); s.value = o.value; } }"
            ScriptManager.RegisterStartupScript(ctl.Page, GetType(MiscUtils), "AddButtonScript", js, True)
        End Sub

        ' A text box with text, a list with a real (non-placeholder) item selected, or a non-empty string.
        Public Function IsValueSelected(o As Object) As Boolean
            Dim list As ListControl = TryCast(o, ListControl)
            If list IsNot Nothing Then
                For Each item As ListItem In list.Items
                    If item.Selected AndAlso item.Value <> "" AndAlso Not IsPlaceholder(item.Value) Then Return True
                Next
                Return False
            End If
            Dim s As String = If(TypeOf o Is ITextControl, CType(o, ITextControl).Text, TryCast(o, String))
            Return s IsNot Nothing AndAlso s.Trim() <> "" AndAlso Not IsPlaceholder(s)
        End Function

        ' The control's text or selected value; the fallback when it has none.
        Public Function GetSelectedValue(ctl As Control, fallback As String) As String
            Dim list As ListControl = TryCast(ctl, ListControl)
            If list IsNot Nothing Then Return If(list.SelectedItem IsNot Nothing, list.SelectedValue, fallback)
            Dim box As ITextControl = TryCast(ctl, ITextControl)
            If box IsNot Nothing AndAlso Not String.IsNullOrEmpty(box.Text) Then Return box.Text
            Return fallback
        End Function

        ' The chosen values, the "All" / "Please Select" item left out; the fallback when no item is selected.
        Public Function GetSelectedValueList(list As ListControl, fallback As ArrayList) As ArrayList
            Dim values As New ArrayList()
            Dim anySelected As Boolean = False
            For Each item As ListItem In list.Items
                If item.Selected Then anySelected = True : If Not IsPlaceholder(item.Value) Then values.Add(item.Value)
            Next
            Return If(anySelected, values, fallback)
        End Function

        Public Function SetSelectedValue(list As ListControl, value As String) As Boolean
            Dim item As ListItem = list.Items.FindByValue(value)
            If item Is Nothing Then Return False
            list.ClearSelection()
            item.Selected = True
            Return True
        End Function

        ' Selects every listed value that the list holds (multi-select lists); True if any was found.
        Public Function SetSelectedValue(list As ListControl, values As ArrayList) As Boolean
            If values Is Nothing Then Return False
            list.ClearSelection()
            Dim found As Boolean = False
            For Each v As Object In values
                Dim item As ListItem = list.Items.FindByValue(CStr(v))
                If item IsNot Nothing Then
                    item.Selected = True
                    found = True
                    If TypeOf list Is DropDownList Then Exit For
                End If
            Next
            Return found
        End Function

        Public Function SetSelectedDisplayText(list As ListControl, text As String) As Boolean
            Dim item As ListItem = list.Items.FindByText(text)
            If item Is Nothing Then Return False
            list.ClearSelection()
            item.Selected = True
            Return True
        End Function

        ' The value the browser posted for the control (lists may not hold it yet); "" for a placeholder.
        Public Function GetValueSelectedPageRequest(ctl As Control) As String
            Dim v As String = HttpContext.Current?.Request.Form(ctl.UniqueID)
            If v Is Nothing Then v = GetSelectedValue(ctl, Nothing)
            Return If(v Is Nothing OrElse IsPlaceholder(v), "", v)
        End Function

        ' Appends the quoted, comma-separated permitted values ("'Dr.','Mr.'") as list items.
        Public Sub PopulatePermittedValues(list As ListControl, permitted As String)
            For Each part As String In If(permitted, "").Split(","c)
                Dim v As String = part.Trim().Trim("'"c)
                If v <> "" Then list.Items.Add(New ListItem(v, v))
            Next
        End Sub

        Public Function GetFileContent(file As HttpPostedFile) As Byte()
            If file Is Nothing Then Return Nothing
            Using ms As New MemoryStream()
                file.InputStream.Position = 0
                file.InputStream.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Function

        ' Text of one field: table by assembly-qualified class name, record by its ID (KeyValue text or XML form), column by any name.
        ' The table and column names only as a page encrypted them (CryptoUtils), so that a caller reads no field that no page
        ' shows; the record ID plain or encrypted.
        Public Function GetFieldData(tableName As String, recordId As String, columnName As String) As String
            tableName = CryptoUtils.Decrypt(tableName)
            recordId = CryptoUtils.DecryptIfEncrypted(recordId)
            columnName = CryptoUtils.Decrypt(columnName)
            Dim table As PrimaryKeyTable = CType(BaseTable.CreateInstance(tableName), PrimaryKeyTable)
            Dim rec As PrimaryKeyRecord = CType(table.GetRecordData(recordId, False), PrimaryKeyRecord)
            Return rec.Format(table.TableDefinition.ColumnList.GetByAnyName(columnName))
        End Function
    End Module
End Namespace
