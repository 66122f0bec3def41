Imports System.Drawing

Public Class GridToolsTests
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

    Private Shared Function Bind(Of T As WebControl)(ByVal p As TestPage, ByVal grid As T, ByVal ParamArray codeNames As String()) As T
        CObj(p.Add(grid)).DataSource = ListToolsTests.Table(codeNames)
        grid.DataBind()
        Return grid
    End Function

    Private Shared Function Sorted(ByVal field As String) As BoundColumn
        Dim col As BoundColumn = DataGridTool.CreateBoundColumn(field, field)
        col.SortExpression = field
        Return col
    End Function

    Public Shared Sub DataGridHeaderPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.AllowSorting = True, .AllowPaging = True, .AutoGenerateColumns = False}
        g.Columns.Add(New ButtonColumn With {.Text = "Pick", .HeaderText = "Act"})
        g.Columns.Add(Sorted("Code")) : g.Columns.Add(Sorted("Name"))
        Bind(p, g, "A1", "Apple", "B2", "Banana")
        DataGridTool.DisableGridHeader(g, 2)
        DataGridTool.DisableRowLinkBtn(g, 1, False)
        p.Out(DataGridTool.GetColHeadIndex(g, "Name"), DataGridTool.GetColHeadIndex(g, "Price"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderLinkAndRowButtonAreDisabled()
        Dim html As String = Host.Run("DataGridHeaderPage.aspx")
        Assert.Contains("[2|-1]", html)
        Assert.Contains("<a class=""aspNetDisabled"">Name</a>", html)
        Assert.Contains("ctl01$ctl00&#39;,&#39;&#39;)"">Code</a>", html)
        Assert.Contains("<a class=""aspNetDisabled"">Pick</a></td><td>B2", html)
        Assert.Contains(""">Pick</a></td><td>A1", html)
    End Sub

    Public Shared Sub DataGridAllHeadersPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.AllowSorting = True, .AllowPaging = True}
        DataGridTool.DisableGridHeader(Bind(p, g, "A1", "Apple"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderLinksAreAllDisabledByDefault()
        Dim html As String = Host.Run("DataGridAllHeadersPage.aspx")
        Assert.Contains("<a class=""aspNetDisabled"">Code</a></td><td><a class=""aspNetDisabled"">Name</a>", html)
    End Sub

    Public Shared Sub DataGridHeaderFooterPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.ShowFooter = True, .AutoGenerateColumns = False}
        g.Columns.Add(New TemplateColumn With {.HeaderTemplate = New BoxTemplate("txtFind", "app"), .FooterTemplate = New BoxTemplate("txtSum", "42")})
        Bind(p, g, "A1", "Apple")
        p.Out(DataGridTool.GetHeaderCtrl(g, "txtFind").ID, DataGridTool.GetHeaderCtrlValue(g, "txtFind"), DataGridTool.GetFooterCtrl(g, "txtSum").ID, DataGridTool.GetFooterValue(g, "txtSum"))
    End Sub

    <Fact>
    Public Sub DataGridHeaderAndFooterControlsAndValuesAreFound()
        Assert.Contains("[txtFind|app|txtSum|42]", Host.Run("DataGridHeaderFooterPage.aspx"))
    End Sub

    Public Shared Sub DataGridColumnsPage(ByVal p As TestPage)
        Dim g As New DataGrid With {.AutoGenerateColumns = False}
        g.Columns.Add(DataGridTool.CreateBoundColumn("Code", "Code"))
        g.Columns.Add(DataGridTool.CreateBoundColumn("Price", "Price", "{0:N2}", HorizontalAlign.Right))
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
        Assert.Matches("<td>A1</td><td (align=""right""|style=""text-align:right;"")>1,234.50</td><td><a href=""Detail.aspx"" target=""_blank"">View</a></td>", html)
    End Sub
End Class
