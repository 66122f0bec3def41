Imports System.Drawing

Public Class GridToolsTests
    ''' <summary>
    ''' Puts one TextBox with a fixed ID and text into whatever container the grid instantiates it
    ''' in, so header and footer cells hold a control that can be looked up by ID.
    ''' </summary>
    Private Class BoxTemplate
        Implements ITemplate
        Private ReadOnly _id As String, _text As String
        Public Sub New(ByVal id As String, ByVal text As String)
            _id = id : _text = text
        End Sub
        Public Sub InstantiateIn(ByVal container As Control) Implements ITemplate.InstantiateIn
            container.Controls.Add(New TextBox With {.ID = _id, .Text = _text})
        End Sub
    End Class

    ''' <summary>
    ''' Shared by both grid test classes. It adds the grid to the form before binding a Code/Name
    ''' table built from alternating arguments. CObj sets DataSource late-bound because WebControl
    ''' itself has no DataSource, while both DataGrid and GridView do.
    ''' </summary>
    Friend Shared Function Bind(Of T As WebControl)(ByVal p As TestPage, ByVal grid As T, ByVal ParamArray codeNames As String()) As T
        CObj(p.Add(grid)).DataSource = ListToolsTests.Table(codeNames)
        grid.DataBind()
        Return grid
    End Function

    ''' <summary>
    ''' Both the header and the data field are the field name. The sort expression makes the header
    ''' render as a sort link once AllowSorting is on.
    ''' </summary>
    Private Shared Function Sorted(ByVal field As String) As BoundColumn
        Dim col As BoundColumn = DataGridTool.CreateBoundColumn(field, field)
        col.SortExpression = field
        Return col
    End Function

    Public Shared Sub DataGridHeaderPage(ByVal p As TestPage)
        ' The columns are Act (a button), then Code, then Name, so header index 2 is Name and row
        ' index 1 is the B2 row.
        Dim g As New DataGrid With {.AllowSorting = True, .AllowPaging = True, .AutoGenerateColumns = False}
        g.Columns.Add(New ButtonColumn With {.Text = "Pick", .HeaderText = "Act"})
        g.Columns.Add(Sorted("Code")) : g.Columns.Add(Sorted("Name"))
        Bind(p, g, "A1", "Apple", "B2", "Banana")
        ' Only the Name header link is expected to render disabled, while Code keeps its postback.
        DataGridTool.DisableGridHeader(g, 2)
        ' Row 1 (B2) is expected to show its Pick button disabled, while row 0 (A1) keeps a live
        ' button.
        DataGridTool.DisableRowLinkBtn(g, 1, False)
        ' Prints the index of the Name header and of a header text no column has, expected as 2
        ' and -1.
        p.Out(DataGridTool.GetColHeadIndex(g, "Name"), DataGridTool.GetColHeadIndex(g, "Price"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderLinkAndRowButtonAreDisabled()
        Dim html As String = Host.Run("DataGridHeaderPage.aspx")
        Assert.Contains("[2|-1]", html)
        ' aspNetDisabled on an anchor without href is how ASP.NET renders a disabled link. The
        ' Code header and the A1 Pick button must still carry their postback scripts.
        Assert.Contains("<a class=""aspNetDisabled"">Name</a>", html)
        Assert.Contains("ctl01$ctl00&#39;,&#39;&#39;)"">Code</a>", html)
        Assert.Contains("<a class=""aspNetDisabled"">Pick</a></td><td>B2", html)
        Assert.Contains(""">Pick</a></td><td>A1", html)
    End Sub

    Public Shared Sub DataGridAllHeadersPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.AllowSorting = True, .AllowPaging = True}
        ' Called with the grid only, DisableGridHeader is expected to disable every sort link. The
        ' Code and Name columns are generated from the table here.
        DataGridTool.DisableGridHeader(Bind(p, g, "A1", "Apple"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderLinksAreAllDisabledByDefault()
        Dim html As String = Host.Run("DataGridAllHeadersPage.aspx")
        Assert.Contains("<a class=""aspNetDisabled"">Code</a></td><td><a class=""aspNetDisabled"">Name</a>", html)
    End Sub

    Public Shared Sub DataGridHeaderFooterPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.ShowFooter = True, .AutoGenerateColumns = False}
        ' A single template column whose header and footer each hold a TextBox, so the helpers
        ' must search the header and footer rows rather than the data rows.
        g.Columns.Add(New TemplateColumn With {.HeaderTemplate = New BoxTemplate("txtFind", "app"), .FooterTemplate = New BoxTemplate("txtSum", "42")})
        Bind(p, g, "A1", "Apple")
        ' Prints the IDs of the controls found and their Text values, expected as app and 42.
        p.Out(DataGridTool.GetHeaderCtrl(g, "txtFind").ID, DataGridTool.GetHeaderCtrlValue(g, "txtFind"), DataGridTool.GetFooterCtrl(g, "txtSum").ID, DataGridTool.GetFooterValue(g, "txtSum"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderAndFooterControlsAndValuesAreFound()
        Assert.Contains("[txtFind|app|txtSum|42]", Host.Run("DataGridHeaderFooterPage.aspx"))
    End Sub

    Public Shared Sub DataGridColumnsPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.AutoGenerateColumns = False}
        g.Columns.Add(DataGridTool.CreateBoundColumn("Code", "Code"))
        ' Format {0:N2} with right alignment is expected to render 1234.5 as 1,234.50 in a
        ' right-aligned cell.
        g.Columns.Add(DataGridTool.CreateBoundColumn("Price", "Price", "{0:N2}", HorizontalAlign.Right))
        ' Judging by the rendered markup, the arguments give the link URL, its target, the link
        ' text and the header text.
        g.Columns.Add(DataGridTool.CreateLinkColumn("Detail.aspx", "_blank", "View", "More"))
        Dim dt As New DataTable
        dt.Columns.Add("Code") : dt.Columns.Add("Price", GetType(Decimal))
        dt.Rows.Add("A1", 1234.5D)
        CObj(p.Add(g)).DataSource = dt
        g.DataBind()
    End Sub

    <Fact>
    Public Sub DataGridColumnsRenderFormattedAlignedDataAndLinks()
        Dim html As String = Host.Run("DataGridColumnsPage.aspx")
        Assert.Contains("<td>Code</td><td>Price</td><td>More</td>", html)
        ' Both the align attribute and a text-align style are accepted, because ASP.NET renders
        ' cell alignment either way depending on its rendering compatibility setting.
        Assert.Matches("<td>A1</td><td (align=""right""|style=""text-align:right;"")>1,234.50</td><td><a href=""Detail.aspx"" target=""_blank"">View</a></td>", html)
    End Sub
End Class

Public Class GridViewToolTests
    Public Shared Sub GridViewHeaderPage(ByVal p As TestPage)
        ' Paging is on unless the query carries plain. With the pager placed on top, an extra row
        ' comes before the header, so the header helpers are checked both with and without that
        ' row.
        Dim gv As New GridView With {.AllowSorting = True, .AllowPaging = p.Request("plain") Is Nothing, .AutoGenerateColumns = False}
        gv.PagerSettings.Position = PagerPosition.Top
        gv.Columns.Add(New ButtonField With {.Text = "Pick", .HeaderText = "Act"})
        gv.Columns.Add(New BoundField With {.DataField = "Code", .HeaderText = "Code", .SortExpression = "Code"})
        gv.Columns.Add(New BoundField With {.DataField = "Name", .HeaderText = "Name", .SortExpression = "Name"})
        GridToolsTests.Bind(p, gv, "A1", "Apple", "B2", "Banana")
        ' Header index 2 is Name, after the Act button field and Code.
        GridViewTool.DisableGridHeader(gv, 2)
        GridViewTool.DisableRowLinkBtn(gv, 1, False)
        p.Out(GridViewTool.GetColHeadIndex(gv, "Name"), GridViewTool.GetColHeadIndex(gv, "Price"))
    End Sub

    <Fact>
    Public Sub GridViewHeaderLinkAndRowButtonAreDisabled()
        Dim html As String = Host.Run("GridViewHeaderPage.aspx")
        Assert.Contains("[2|-1]", html)
        Assert.Contains("<a class=""aspNetDisabled"">Name</a>", html)
        Assert.Contains("&#39;Sort$Code&#39;)"">Code</a>", html)
        Assert.Contains("<a class=""aspNetDisabled"">Pick</a></td><td>B2", html)
        ' $0 is the first row's index in its Pick postback, so row 0 stays enabled while row 1
        ' does not.
        Assert.Contains("&#39;$0&#39;)"">Pick</a></td><td>A1", html)
        ' Without the pager row, disabling the Name header must still work.
        Assert.Contains("<a class=""aspNetDisabled"">Name</a>", Host.Run("GridViewHeaderPage.aspx", "plain=1"))
    End Sub

    Public Shared Sub GridViewRowSpanPage(ByVal p As TestPage)
        Dim gv As GridView = GridToolsTests.Bind(p, New GridView, "A1", "Apple", "A1", "Apricot", "B2", "Banana", "C3", "Cherry")
        ' GVRowSpan is called on an instance. It merges equal neighbouring values in column 0 and
        ' colours each group from the two-colour list.
        Call New GridViewTool().GVRowSpan(gv, {0}, True, {Color.Red, Color.Blue})
    End Sub

    <Fact>
    Public Sub GridViewEqualCellsAreMergedAndGroupsColoured()
        Dim html As String = Host.Run("GridViewRowSpanPage.aspx")
        ' A1 appears twice, so the first A1 row gets rowspan 2 and the second loses that cell.
        ' Groups A1, B2 and C3 take Red, Blue and Red as the colours alternate, and single rows
        ' still get rowspan 1.
        Assert.Contains("<tr style=""background-color:Red;""><td rowspan=""2"">A1</td><td>Apple</td>", html)
        Assert.Contains("<tr style=""background-color:Red;""><td>Apricot</td>", html)
        Assert.Contains("<tr style=""background-color:Blue;""><td rowspan=""1"">B2</td>", html)
        Assert.Contains("<tr style=""background-color:Red;""><td rowspan=""1"">C3</td>", html)
    End Sub

    Public Shared Sub RepeatFilterPage(ByVal p As TestPage)
        ' Nine rows. Column 0 has runs A,A and B,B followed by single values C to G, so it holds
        ' seven groups.
        Dim gv As GridView = GridToolsTests.Bind(p, New GridView, "A", "x", "A", "x", "B", "x", "B", "y", "C", "y", "D", "y", "E", "y", "F", "y", "G", "y")
        ' With both flags True, repeats in column 0 are expected to be merged by rowspan and
        ' coloured. With both False, as on the page below, repeats are only blanked.
        GridViewTool.GridViewRowRepeatFilter(gv, True, True, 0)
    End Sub

    <Fact>
    Public Sub RepeatedValuesAreMergedAndGroupsGetCyclingLightColours()
        Dim html As String = Host.Run("RepeatFilterPage.aspx")
        Dim colours As String() = GridViewTool.GetLoopLightColor()
        ' The nth group carries rspannum n and the colour at n modulo the list length. So A (group
        ' 1) gets colours(1), B gets colours(2), and G (group 7) wraps if the list has fewer than
        ' eight colours.
        Assert.Contains("<td rspannum=""1"" rowspan=""2"" style=""background-color: " & colours(1) & ";"">A</td><td>x</td></tr><tr><td>x</td>", html)
        Assert.Contains("<td rspannum=""2"" rowspan=""2"" style=""background-color: " & colours(2) & ";"">B</td>", html)
        Assert.Contains("<td rspannum=""7"" style=""background-color: " & colours(7 Mod colours.Length) & ";"">G</td>", html)
        Assert.DoesNotContain("<font color=red>", html)
    End Sub

    Public Shared Sub RepeatFilterColumnsPage(ByVal p As TestPage)
        Dim gv As GridView = GridToolsTests.Bind(p, New GridView, "A", "x", "A", "x", "B", "x", "B", "y")
        ' Columns 0 and 1 are both filtered, and a repeat in column 1 counts only while column 0
        ' is also repeating.
        GridViewTool.GridViewRowRepeatFilter(gv, False, False, 0, 1)
        p.Out(String.Join(",", gv.Rows.Cast(Of GridViewRow).Select(Function(r) r.Cells(0).Text & "/" & r.Cells(1).Text)))
    End Sub

    <Fact>
    Public Sub SecondColumnRunRestartsWhenTheFirstChanges()
        ' For rows A/x, A/x, B/x, B/y: row 2 blanks both cells. Row 3 keeps x because column 0
        ' changed to B. Row 4 blanks B but keeps y, since y differs from x.
        Assert.Contains("[A/x,/,B/x,/y]", Host.Run("RepeatFilterColumnsPage.aspx"))
    End Sub

    Public Shared Sub EmptyGridPage(ByVal p As TestPage)
        ' With no arguments the table has the Code and Name columns but no rows, and a GridView
        ' without rows would normally render no header.
        Dim gv As GridView = GridToolsTests.Bind(p, New GridView)
        GridViewTool.EmptyGridShowHeader(gv)
    End Sub

    <Fact>
    Public Sub EmptyGridStillShowsItsHeader()
        Dim html As String = Host.Run("EmptyGridPage.aspx")
        Assert.Contains("<th scope=""col"">Code</th><th scope=""col"">Name</th>", html)
        ' No data cells may appear, only the header row.
        Assert.DoesNotContain("<td", html)
    End Sub
End Class
