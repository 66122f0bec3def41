''' <summary>
''' Tests the DropDownList and ListBox helpers directly on controls and item collections, without
''' the hosted site. Table builds a Code/Name data source from alternating arguments. Values
''' flattens items into value=text pairs, so one string comparison checks order, values and texts
''' together. Read together, the assertions treat the BindData result as the index of the item left
''' selected.
''' </summary>
Public Class ListToolsTests
    Friend Shared Function Table(ByVal ParamArray codeNames As String()) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Code") : dt.Columns.Add("Name")
        ' Arguments are taken in code and name pairs, so four arguments make two rows. With none,
        ' the table keeps both columns and has no rows.
        For i As Integer = 0 To codeNames.Length - 1 Step 2
            dt.Rows.Add(codeNames(i), codeNames(i + 1))
        Next
        Return dt
    End Function

    Private Shared Function Values(ByVal items As ListItemCollection) As String
        Return String.Join(",", items.Cast(Of ListItem).Select(Function(i) i.Value & "=" & i.Text))
    End Function

    <Fact>
    Public Sub DropDownListIsBoundWithEmptyItemAndOldSelectionKept()
        Dim ddl As New DropDownList
        ddl.Items.Add(New ListItem("Old cherry", "C3")) : ddl.SelectedIndex = 0
        ' The expected 3 is the index of C3. The empty item takes index 0 and the rows take 1 and
        ' 2, and the old selection, absent from the data, is appended last because AddOldFlag is
        ' set.
        Assert.Equal(3, DDLTools.BindData(ddl, Table("A1", "Apple", "B2", "Banana"), "(none)", AddOldFlag:=True))
        Assert.Equal("=(none),A1=Apple,B2=Banana,C3=Old cherry", Values(ddl.Items))
        Assert.Equal("C3", ddl.SelectedValue)
    End Sub

    <Fact>
    Public Sub DropDownListOldSelectionIsFoundByPrefixOrDropped()
        Dim ddl As New DropDownList
        ddl.Items.Add("B27") : ddl.SelectedIndex = 0
        ' B27 matches no item exactly. With FindPrvFlag, the item whose value B2 is a prefix of it
        ' is selected, at index 1.
        Assert.Equal(1, DDLTools.BindData(ddl, Table("A1", "Apple", "B2", "Banana"), FindPrvFlag:=True))
        Assert.Equal("B2", ddl.SelectedValue)
        ddl.Items.Clear() : ddl.Items.Add("B27") : ddl.SelectedIndex = 0
        ' Without either flag, the old value is not kept in the list.
        DDLTools.BindData(ddl, Table("A1", "Apple", "B2", "Banana"))
        Assert.Equal("A1=Apple,B2=Banana", Values(ddl.Items))
        ' Nothing as data keeps the existing items and only puts the empty item, with value -, in
        ' front.
        Assert.Equal(1, DDLTools.BindData(ddl, Nothing, "(none)", "-"))
        Assert.Equal("-=(none),A1=Apple,B2=Banana", Values(ddl.Items))
    End Sub

    <Fact>
    Public Sub DropDownListItemsAreAddedSelectedAndFound()
        Dim ddl As New DropDownList
        ddl.Items.Add("A") : ddl.Items.Add("B")
        ' The new item's index comes back, here 2 after A and B.
        Assert.Equal(2, DDLTools.AddItem(ddl, "C", "Cherry"))
        Assert.Equal(1, DDLTools.SetDDLVal(ddl, "B"))
        Assert.Equal("B", ddl.SelectedValue)
        Assert.Equal(2, DDLTools.FindIndex(ddl.Items, "C"))
        ' The collection overload marks the item Selected directly, since there is no control to
        ' set.
        Assert.Equal(0, DDLTools.SetDDLVal(ddl.Items, "A"))
        Assert.True(ddl.Items(0).Selected)
        Assert.Equal("A=A,B=B,C=Cherry", Values(ddl.Items))
    End Sub

    <Fact>
    Public Sub AddItemCountsNegativePositionsFromTheEndClampsAndAddsNoDuplicate()
        For Each add As Func(Of ListItemCollection, String, Integer, Integer) In {
                Function(items, v, i) DDLTools.AddItem(items, v, Nothing, i),
                Function(items, v, i) ListBoxTools.AddItem(items, v, Nothing, i)}
            Dim items As New ListItemCollection
            items.Add("A") : items.Add("B") : items.Add("C")
            ' Starting from A,B,C, position -2 puts D at index 2, in front of the last item C.
            Assert.Equal(2, add(items, "D", -2))
            ' 99 is past the end, so E is appended at 4. In the next call, -9 also ends up
            ' appended, at 5.
            Assert.Equal(4, add(items, "E", 99))
            Assert.Equal(5, add(items, "F", -9))
            ' A already exists, so no second A is added and its index 0 comes back.
            Assert.Equal(0, add(items, "A", 3))
            ' These two calls both report 0, and the final list holds a single empty-valued item,
            ' at the front.
            Assert.Equal(0, add(items, Nothing, 0))
            Assert.Equal(0, add(items, "", 3))
            Assert.Equal(",A,B,D,C,E,F", String.Join(",", items.Cast(Of ListItem).Select(Function(i) i.Value)))
        Next
    End Sub

    <Fact>
    Public Sub FindIndexFallsBackToTheLongestPrefixOrMinusOne()
        Dim items As New ListItemCollection
        items.Add(New ListItem("North", "A")) : items.Add(New ListItem("North-East", "A1"))
        ' A123 has no exact match. With the prefix flag, the longest value that starts it, A1 at
        ' index 1, wins over A.
        Assert.Equal(1, DDLTools.FindIndex(items, "A123", True))
        Assert.Equal(-1, DDLTools.FindIndex(items, "A123"))
        Assert.Equal(-1, DDLTools.FindIndex(items, "B1", True))
        Assert.Equal(1, ListBoxTools.FindIndexByValue(items, "A19", True))
        Assert.Equal(-1, ListBoxTools.FindIndexByValue(items, "Z", True))
        ' Matching by text, North is a prefix of Northwest but North-East is not, so index 0 is
        ' found.
        Assert.Equal(0, ListBoxTools.FindIndexByText(items, "Northwest", True))
        Assert.Equal(-1, ListBoxTools.FindIndexByText(items, "Northwest"))
    End Sub

    <Fact>
    Public Sub ListBoxItemsAreCopiedToDataTables()
        Dim lb As New ListBox With {.DataValueField = "Code", .DataTextField = "Name", .SelectionMode = ListSelectionMode.Multiple}
        lb.Items.Add(New ListItem("Apple", "A1")) : lb.Items.Add(New ListItem("Banana", "B2")) : lb.Items.Add(New ListItem("Cherry", "C3"))
        lb.Items(1).Selected = True
        ' The copied tables are expected to name their columns after DataValueField and
        ' DataTextField, here Code and Name.
        Dim rows As Func(Of DataTable, String) = Function(t) String.Join(",", t.Rows.Cast(Of DataRow).Select(Function(r) r("Code") & "=" & r("Name")))
        Assert.Equal("B2=Banana", rows(ListBoxTools.SelectItemToDataTable(lb)))
        Assert.Equal("A1=Apple,C3=Cherry", rows(ListBoxTools.UnSelectedDataToDataTable(lb)))
        Assert.Equal("A1=Apple,B2=Banana,C3=Cherry", rows(ListBoxTools.AllDataToDataTable(lb)))
        Dim dt As DataTable = Table("Z9", "Zucchini")
        ' The selected item is appended after the table's existing row, and the same table object
        ' is returned.
        Assert.Same(dt, ListBoxTools.ListBoxDataToDataTable(lb, dt, "Code", "Name"))
        Assert.Equal("Z9=Zucchini,B2=Banana", rows(dt))
    End Sub

    <Fact>
    Public Sub ListBoxIsBoundWithEmptyItemAndReturnsTheSelection()
        Dim lb As New ListBox
        lb.Items.Add("B2") : lb.SelectedIndex = 0
        ' The old selection B2 is found among the new rows, at index 2 after the empty item.
        Assert.Equal(2, ListBoxTools.BindData(lb, Table("A1", "Apple", "B2", "Banana"), "(all)"))
        Assert.Equal("=(all),A1=Apple,B2=Banana", Values(lb.Items))
        ' Only A1 is bound. AddOldFlag appends the missing old selection B2, whose index is 1.
        Assert.Equal(1, ListBoxTools.BindData(lb, Table("A1", "Apple"), AddOldFlag:=True))
        Assert.Equal("A1=Apple,B2=Banana", Values(lb.Items))
    End Sub

    <Fact>
    Public Sub ListBoxItemsAreAddedSelectedAndFound()
        Dim lb As New ListBox
        lb.Items.Add(New ListItem("Apple", "A1"))
        ' The missing B2 is added with the text Banana, selected, and its index 1 returned.
        Assert.Equal(1, ListBoxTools.SetCtrlVal(lb.Items, "B2", "Banana"))
        Assert.True(lb.Items(1).Selected)
        Assert.Equal(0, ListBoxTools.SetCtrlVal(lb.Items, "A1"))
        Assert.True(lb.Items(0).Selected)
        Assert.Equal(1, ListBoxTools.FindIndexByValue(lb.Items, "B2"))
        Assert.Equal(0, ListBoxTools.FindIndexByText(lb.Items, "Apple"))
    End Sub
End Class
