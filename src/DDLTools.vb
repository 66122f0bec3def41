' Helps fill drop-down lists and select their items by value. AddItem is the core: it finds an
' item by value or inserts a new one at a given position, and SetDDLVal builds on it to also
' select that item. FindIndex looks a value up and can fall back to ever shorter prefixes.
' BindData binds a DataTable, can insert a leading empty item, and then tries to restore the
' selection made before binding, using SetDDLVal or FindIndex.
Imports System.Web.UI.WebControls

Public Class DDLTools
    ''' <summary>
    ''' 获取值的索引
    ''' </summary>
    ''' <param name="Items">列表项集合</param>
    ''' <param name="Value">要查找的值</param>
    ''' <param name="FindPrvFlag">未找到时是否要向前查找</param>
    ''' <returns>索引，未找到则返回-1</returns>
    ''' <remarks></remarks>
    Public Shared Function FindIndex(ByRef Items As ListItemCollection, ByVal Value As String,
            Optional ByVal FindPrvFlag As Boolean = False) As Integer
        Dim TmpItem = Items.FindByValue(Value)
        ' With no direct match and FindPrvFlag set, trailing characters are dropped one at a time.
        ' For example, "1234" tries "123", then "12", then "1", and the first prefix found wins. A
        ' one-character value gets no fallback.
        If TmpItem Is Nothing AndAlso FindPrvFlag Then
            For index As Integer = Value.Length - 1 To 1 Step -1
                TmpItem = Items.FindByValue(Microsoft.VisualBasic.Left(Value, index))
                If Not TmpItem Is Nothing Then Exit For
            Next
        End If
        If TmpItem Is Nothing Then
            Return -1
        Else
            Return Items.IndexOf(TmpItem)
        End If
    End Function

    ''' <summary>
    ''' 新增/选取列表项
    ''' </summary>
    ''' <param name="Items">列表项集合</param>
    ''' <param name="Value">要选取的值</param>
    ''' <param name="Text">要新增的文字</param>
    ''' <param name="AddIdx">新增时加入的索引</param>
    ''' <returns>新增的值用AddItem，选取时返回-1</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SetDDLVal(ByRef Items As ListItemCollection, ByVal Value As String,
            Optional ByVal Text As String = Nothing, Optional AddIdx As Integer = -1) As Integer
        Dim TmpIdx As Integer = AddItem(Items, Value, Text, AddIdx)
        ' In this overload, other items keep their Selected flags, so the caller must clear them
        ' when only one item should be selected.
        If TmpIdx >= 0 Then Items(TmpIdx).Selected = True
        Return TmpIdx
    End Function

    ''' <summary>
    ''' 新增/选取列表项
    ''' </summary>
    ''' <param name="parDDL">下拉列表控件</param>
    ''' <param name="Value">要选取的值</param>
    ''' <param name="Text">要新增的文字</param>
    ''' <param name="AddIdx">新增时加入的索引</param>
    ''' <returns>新增的值用AddItem，选取时返回-1</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SetDDLVal(ByRef parDDL As DropDownList, ByVal Value As String,
            Optional ByVal Text As String = Nothing, Optional AddIdx As Integer = -1) As Integer
        ' Clearing the current selection first leaves the chosen item as the only selected one.
        parDDL.SelectedIndex = -1
        Return SetDDLVal(parDDL.Items, Value, Text, AddIdx)
    End Function

    ''' <summary>
    ''' 新增列表项
    ''' </summary>
    ''' <param name="Items">列表项集合</param>
    ''' <param name="Value">要新增的值</param>
    ''' <param name="Text">要新增的文字</param>
    ''' <param name="AddIdx">新增时加入的索引</param>
    ''' <returns>新增的值用AddItem，选取时返回-1</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function AddItem(ByRef Items As ListItemCollection, ByVal Value As String,
            Optional ByVal Text As String = Nothing, Optional AddIdx As Integer = -1) As Integer
        ' A missing value is stored as an empty string, so lookup and insertion use the same
        ' value.
        If Value Is Nothing Then Value = ""
        Dim TmpItem As ListItem = Items.FindByValue(Value)
        If TmpItem Is Nothing Then
            ' A negative AddIdx counts from the end. With 5 items, -1 becomes 5 (append) and -2
            ' becomes 4 (before the last item). A value below -(Count+1) stays negative and falls
            ' through to the Add branch below.
            If AddIdx < 0 Then AddIdx += Items.Count + 1
            ' Positions past the end are clamped, so with 5 items an AddIdx of 9 inserts at 5.
            If AddIdx > Items.Count Then AddIdx = Items.Count
            If AddIdx >= 0 Then
                ' In VB, comparing with Nothing is also true for an empty string, so an empty Text
                ' makes the value double as the displayed text.
                If Text = Nothing Then
                    Items.Insert(AddIdx, Value)
                Else
                    TmpItem = New ListItem(Text, Value)
                    Items.Insert(AddIdx, TmpItem)
                End If
                Return AddIdx
            Else
                If Text = Nothing Then
                    Items.Add(Value)
                Else
                    TmpItem = New ListItem(Text, Value)
                    Items.Add(TmpItem)
                End If
                Return Items.Count - 1
            End If
        Else
            ' An existing value is not added again. Its index is returned and its text is left
            ' unchanged, so every path returns a valid index.
            Return Items.IndexOf(TmpItem)
        End If
    End Function

    ''' <summary>
    ''' 新增列表项
    ''' </summary>
    ''' <param name="parDDL">下拉列表控件</param>
    ''' <param name="Value">要新增的值</param>
    ''' <param name="Text">要新增的文字</param>
    ''' <param name="AddIdx">新增时加入的索引</param>
    ''' <returns>新增的值用AddItem，选取时返回-1</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function AddItem(ByRef parDDL As DropDownList, ByVal Value As String,
            Optional ByVal Text As String = Nothing, Optional AddIdx As Integer = -1) As Integer
        Return AddItem(parDDL.Items, Value, Text, AddIdx)
    End Function

    ''' <summary>
    ''' 数据表绑定下拉列表
    ''' </summary>
    ''' <param name="Ctrl">要绑定的下拉列表</param>
    ''' <param name="DT">数据表</param>
    ''' <param name="EmpText">新增的空文字，没有则不新增空项</param>
    ''' <param name="EmpValue">空项的值，默认为""</param>
    ''' <param name="AddOldFlag">新增绑定前选取的项目文字到列表</param>
    ''' <param name="FindPrvFlag">未找到时是否要向前查找</param>
    ''' <returns>成功绑定后，返回SelectedIndex，否则返回-1</returns>
    ''' <remarks></remarks>
    Public Shared Function BindData(ByRef Ctrl As DropDownList, ByRef DT As DataTable,
            Optional ByVal EmpText As String = Nothing, Optional ByVal EmpValue As String = Nothing,
            Optional ByVal AddOldFlag As Boolean = False, Optional ByVal FindPrvFlag As Boolean = False) As Integer
        Dim OldItem As ListItem = Nothing
        ' The selected item is captured before binding because DataBind replaces the list's items.
        If Ctrl.SelectedIndex >= 0 Then OldItem = Ctrl.SelectedItem
        If Not DT Is Nothing Then
            Ctrl.SelectedIndex = -1
            Ctrl.DataSource = DT
            ' The first column supplies the values and the second the display text. A
            ' single-column table uses its first column for both.
            Ctrl.DataValueField = DT.Columns(0).ColumnName
            If DT.Columns.Count > 1 Then
                Ctrl.DataTextField = DT.Columns(1).ColumnName
            Else
                Ctrl.DataTextField = DT.Columns(0).ColumnName
            End If
            Ctrl.DataBind()
        End If

        ' EmpValue & "" turns a missing value into an empty string. The empty item goes to the
        ' top, and it is skipped if its value already exists in the bound data.
        If Not EmpText Is Nothing Then AddItem(Ctrl.Items, EmpValue & "", EmpText, 0)

        ' When neither AddOldFlag nor FindPrvFlag is set, the old selection is not restored.
        If Not OldItem Is Nothing Then
            If AddOldFlag Then
                ' The old item is appended at the end when its value is gone from the new data, so
                ' the previous choice stays selectable.
                Ctrl.SelectedIndex = SetDDLVal(Ctrl.Items, OldItem.Value, OldItem.Text)
            Else
                ' A failed search returns -1, which leaves nothing selected.
                If FindPrvFlag Then Ctrl.SelectedIndex = FindIndex(Ctrl.Items, OldItem.Value, FindPrvFlag)
            End If
        End If
        Return Ctrl.SelectedIndex
    End Function
End Class
