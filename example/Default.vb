''' <summary>
''' The example site's one page (Web.config maps Default.aspx to it): a drop-down of cities with an
''' empty item, the city read from the query, shops grouped by region with repeats merged, and a
''' message box.
''' </summary>
Public Class DefaultPage
    Inherits System.Web.UI.Page

    Private ReadOnly ddlCity As New DropDownList With {.ID = "ddlCity"}
    Private ReadOnly gvShops As New GridView With {.ID = "gvShops"}

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        Dim form As New System.Web.UI.HtmlControls.HtmlForm With {.ID = "form1"}
        form.Controls.Add(ddlCity)
        form.Controls.Add(gvShops)
        Controls.Add(form)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim cities As New DataTable
        cities.Columns.Add("Code") : cities.Columns.Add("Name")
        cities.Rows.Add("TPE", "Taipei") : cities.Rows.Add("KHH", "Kaohsiung")
        DDLTools.BindData(ddlCity, cities, "(all cities)")

        Dim city As String = New UrlTool.GetUrlParams().GetUrlParam("city")
        ddlCity.SelectedIndex = DDLTools.FindIndex(ddlCity.Items, city)

        Dim shops As New DataTable
        shops.Columns.Add("Region") : shops.Columns.Add("Shop")
        shops.Rows.Add("North", "Taipei Main") : shops.Rows.Add("North", "Keelung")
        shops.Rows.Add("South", "Kaohsiung Port") : shops.Rows.Add("South", "Tainan") : shops.Rows.Add("South", "Pingtung")
        gvShops.DataSource = shops
        gvShops.DataBind()
        GridViewTool.GridViewRowRepeatFilter(gvShops, True, False, 0)

        If city <> "" Then WebMsgBox.Show("City from the query: " & city)
    End Sub
End Class
