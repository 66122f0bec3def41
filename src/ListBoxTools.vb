' Copies ListBox items into DataTables and rebinds ListBoxes while keeping their selection. Three
' wrappers build a two-column table named after the box's DataValueField and DataTextField, then
' pass it to ListBoxDataToDataTable with a selection filter. BindData rebinds from a table's first
' one or two columns and may insert a blank item through AddItem. It then restores the earlier
' selection, either re-adding it through SetCtrlVal or looking it up with FindIndexByValue.
' AddItem never adds a value the list already holds.
Imports System.Web.UI

Public Class ListBoxTools


    ''' <summary>
    ''' None makes ListBoxDataToDataTable copy every item; Selected and UnSelected filter on each
    ''' item's Selected flag.
    ''' </summary>
    Public Enum ListItemSelected
        None = 0
        Selected = 1
        UnSelected = 2
    End Enum

    ''' <summary>
    ''' Fills a new table with the selected items only. Both column names come from DataValueField
    ''' and DataTextField, so those must be set and must differ, since they serve as column names
    ''' and as lookup keys.
    ''' </summary>
    Public Shared Function SelectItemToDataTable(ByRef parListBox As Web.UI.WebControls.ListBox) As DataTable
        Dim dataT As New DataTable
        With parListBox
            Dim valMember As String = .DataValueField, textField As String = .DataTextField
            dataT.Columns.Add(valMember)
            dataT.Columns.Add(textField)
            Return ListBoxDataToDataTable(parListBox, dataT, valMember, textField, ListBoxTools.ListItemSelected.Selected)

        End With
    End Function

    ''' <summary>
    ''' Appends one row for each matching item to the caller's table, writing Value to
    ''' parValFieldName and Text to parTextFieldName. It returns that same table. Both columns must
    ''' already exist. Rows already in parDT are kept, and new rows follow list order.
    ''' </summary>
    Public Shared Function ListBoxDataToDataTable(ByRef parListBox As Web.UI.WebControls.ListBox, _
                                    ByRef parDT As DataTable, _
                                    ByVal parValFieldName As String, _
                                    ByVal parTextFieldName As String, _
                                    Optional ByVal parListItemSelected As ListItemSelected = ListItemSelected.Selected) As DataTable

        If parListItemSelected = ListBoxTools.ListItemSelected.Selected Then
            For Each item As WebControls.ListItem In parListBox.Items
                If item.Selected = True Then
                    Dim newitem As DataRow = parDT.NewRow
                    newitem.Item(parValFieldName) = item.Value
                    newitem.Item(parTextFieldName) = item.Text
                    parDT.Rows.Add(newitem)
                End If
            Next
        ElseIf parListItemSelected = ListBoxTools.ListItemSelected.UnSelected Then
            For Each item As WebControls.ListItem In parListBox.Items
                If item.Selected = False Then
                    Dim newitem As DataRow = parDT.NewRow
                    newitem.Item(parValFieldName) = item.Value
                    newitem.Item(parTextFieldName) = item.Text
                    parDT.Rows.Add(newitem)
                End If
            Next
        Else
            ' Any filter other than Selected or UnSelected, None included, copies all items.
            For Each item As WebControls.ListItem In parListBox.Items
                Dim newitem As DataRow = parDT.NewRow
                newitem.Item(parValFieldName) = item.Value
                newitem.Item(parTextFieldName) = item.Text
                parDT.Rows.Add(newitem)

            Next
        End If

        Return parDT
    End Function

    ''' <summary>
    ''' Same as SelectItemToDataTable, but every item is copied whatever its selection.
    ''' </summary>
    Public Shared Function AllDataToDataTable(ByRef parListBox As Web.UI.WebControls.ListBox) As DataTable
        Dim dataT As New DataTable
        With parListBox
            Dim valMember As String = .DataValueField, textField As String = .DataTextField
            dataT.Columns.Add(valMember)
            dataT.Columns.Add(textField)
            Return ListBoxDataToDataTable(parListBox, dataT, valMember, textField, ListBoxTools.ListItemSelected.None)

        End With
    End Function

    ''' <summary>
    ''' Same pattern, keeping only the items that are not selected.
    ''' </summary>
    Public Shared Function UnSelectedDataToDataTable(ByRef parListBox As Web.UI.WebControls.ListBox) As DataTable
        Dim dataT As New DataTable
        With parListBox
            Dim valMember As String = .DataValueField, textField As String = .DataTextField
            dataT.Columns.Add(valMember)
            dataT.Columns.Add(textField)
            Return ListBoxDataToDataTable(parListBox, dataT, valMember, textField, ListBoxTools.ListItemSelected.UnSelected)
        End With
    End Function

    ''' <param name="parCtrl"></param>
    ''' <param name="parDT"></param>
    ''' <param name="parEmptyText"></param>
    ''' <param name="parEmptyValue"></param>
    ''' <param name="AddOldFlag">當new資料沒有舊可選用項目,是否將舊資料加入listbox</param>
    ''' <param name="FindPrvFlag">未找到Value時，尋找前一個比對資料的index</param>
    ''' <remarks></remarks>
    Public Shared Function BindData( _
                                    ByRef parCtrl As System.Web.UI.WebControls.ListBox, _
                                    ByRef parDT As DataTable, _
                                    Optional ByVal parEmptyText As String = Nothing, _
                                    Optional ByVal parEmptyValue As String = Nothing, _
                                    Optional ByVal AddOldFlag As Boolean = False, _
                                    Optional ByVal FindPrvFlag As Boolean = False) As Integer

        ' The current selection is saved before DataBind replaces the items, so it can be restored
        ' afterwards by value.
        Dim oldItem As WebControls.ListItem = Nothing
        If parCtrl.SelectedIndex >= 0 Then
            oldItem = parCtrl.SelectedItem
        End If

        If parDT IsNot Nothing Then
            With parCtrl
                .SelectedIndex = -1
                ' Column 0 supplies the values. Column 1 supplies the text when it exists;
                ' otherwise column 0 serves as both.
                .DataValueField = parDT.Columns(0).ColumnName
                If parDT.Columns.Count > 1 Then
                    .DataTextField = parDT.Columns(1).ColumnName
                Else
                    .DataTextField = parDT.Columns(0).ColumnName
                End If

                .DataSource = parDT
                .DataBind()
                ' A VB string compared with Nothing is compared as an empty string, so an empty
                ' parEmptyText also skips the blank item. The blank item goes to index 0, and
                ' parEmptyValue & "" turns Nothing into an empty value. AddItem skips it if the
                ' data already has that value.
                If parEmptyText <> Nothing Then
                    AddItem(parCtrl.Items, parEmptyValue & "", parEmptyText, 0)
                End If
                ' This only runs if something was selected before binding. With AddOldFlag, the
                ' old value is appended when the new data lacks it and is then selected. Otherwise
                ' it is only looked up, optionally by prefix, and the selection becomes -1 when it
                ' is not found.
                If oldItem IsNot Nothing Then
                    parCtrl.SelectedIndex = -1
                    If AddOldFlag Then
                        .SelectedIndex = SetCtrlVal(parCtrl.Items, oldItem.Value, oldItem.Text, -1)
                    Else
                        .SelectedIndex = FindIndexByValue(parCtrl.Items, oldItem.Value, FindPrvFlag)
                    End If
                End If

            End With
        End If
        ' Returns the resulting selected index, or the unchanged index when parDT is Nothing.
        Return parCtrl.SelectedIndex
    End Function

    Public Shared Function FindIndexByValue( _
            ByRef Items As WebControls.ListItemCollection, _
                                        ByVal Value As String, _
            Optional ByVal FindPrvFlag As Boolean = False) As Integer
        Dim item As WebControls.ListItem = Items.FindByValue(Value)

        ' With FindPrvFlag, a missing value is retried with ever shorter prefixes down to one
        ' character, and the first hit is returned. For "A123" the tries are "A12", "A1" and "A".
        ' An empty or one-character value has no shorter prefix to try.
        If item Is Nothing AndAlso FindPrvFlag Then
            For idx As Integer = Value.Length - 1 To 1 Step -1
                item = Items.FindByValue(Left(Value, idx))
                If item IsNot Nothing Then
                    Exit For
                End If
            Next
        End If
        If item Is Nothing Then
            Return -1
        Else
            Return Items.IndexOf(item)
        End If
    End Function

    Public Shared Function FindIndexByText( _
                                            ByRef Items As WebControls.ListItemCollection, _
                                            ByVal Value As String, _
                                            Optional ByVal FindPrvFlag As Boolean = False _
                                            ) As Integer
        Dim item As WebControls.ListItem = Items.FindByText(Value)

        ' Same prefix fallback as FindIndexByValue, applied to the item text.
        If item Is Nothing AndAlso FindPrvFlag Then
            For idx As Integer = Value.Length - 1 To 1 Step -1
                item = Items.FindByText(Left(Value, idx))
                If item IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        If item Is Nothing Then
            Return -1
        Else
            Return Items.IndexOf(item)
        End If

    End Function

    ''' <summary>
    ''' The item with this value, added first if it is missing, is marked Selected and its index returned.
    ''' </summary>
    Public Shared Function SetCtrlVal(ByRef Items As WebControls.ListItemCollection, ByVal Value As String, Optional ByVal Text As String = Nothing, Optional ByVal AddIdx As Integer = -1) As Integer
        Dim tempIndex As Integer
        tempIndex = AddItem(Items, Value, Text, AddIdx)
        ' Only this item's Selected flag is set; other items keep theirs.
        If tempIndex >= 0 Then
            Items(tempIndex).Selected = True
        End If
        Return tempIndex
    End Function

    ''' <summary>
    ''' Returns the index of the item with this value, inserting it only if no item has that value
    ''' yet; a Nothing value is treated as empty. A negative AddIdx counts from the end: with 3
    ''' items, -1 becomes 3 (append) and -2 becomes 2 (before the last). An index above Count is
    ''' clamped to Count. If the count from the end is still negative, such as -5 with 3 items, the
    ''' item is appended.
    ''' </summary>
    Public Shared Function AddItem(ByRef Items As WebControls.ListItemCollection, ByVal Value As String, Optional ByVal Text As String = Nothing, Optional ByVal AddIdx As Integer = -1) As Integer
        Dim tmp As WebControls.ListItem
        If Value Is Nothing Then
            Value = ""
        End If
        tmp = Items.FindByValue(Value)
        If tmp Is Nothing Then
            If AddIdx < 0 Then
                AddIdx += Items.Count + 1
            End If

            If AddIdx > Items.Count Then
                AddIdx = Items.Count
            End If

            If AddIdx >= 0 Then
                ' An empty or Nothing Text builds the item from Value alone, so its text equals
                ' its value.
                If Text = Nothing Then
                    Items.Insert(AddIdx, Value)
                Else
                    tmp = New WebControls.ListItem(Text, Value)
                    Items.Insert(AddIdx, tmp)
                End If
                Return AddIdx
            Else
                If Text = Nothing Then
                    Items.Add(Value)
                Else
                    tmp = New WebControls.ListItem(Text, Value)
                    Items.Add(tmp)
                End If
                Return Items.Count - 1
            End If
        Else
            Return Items.IndexOf(tmp)
        End If
    End Function

End Class
