Imports System.Web.UI.HtmlControls

Public Class ObjCtrlToolTests
    Public Shared Sub FindControlsPage(ByVal p As TestPage)
        Dim uc As UserControl = p.Add(New UserControl With {.ID = "uc"})
        uc.Controls.Add(New TextBox With {.ID = "txtA", .Text = "a"})
        uc.Controls.Add(New TextBox With {.ID = "txtB", .Text = "b"})
        ' FindControl with no container still reaches txtB inside uc and reports the client ID
        ' uc_txtB, while FindCtrl with no container returns Nothing. The type-and-property
        ' overload finds the TextBox whose Text is b.
        p.Out(ObjCtrlTool.FindControl("txtB").ClientID, ObjCtrlTool.FindControl(uc, "txtA").ClientID, ObjCtrlTool.FindCtrl("txtB") Is Nothing,
              ObjCtrlTool.FindCtrl(uc, "txtB").ID, ObjCtrlTool.FindControl(p, GetType(TextBox), "Text", "b").ID, ObjCtrlTool.GetPropertyValue(uc, "ID"))
    End Sub

    <Fact>
    Public Sub ControlsAreFoundInNestedNamingContainers()
        Assert.Contains("[uc_txtB|uc_txtA|True|txtB|txtB|uc]", Host.Run("FindControlsPage.aspx"))
    End Sub

    Public Shared Sub ControlValuesPage(ByVal p As TestPage)
        p.Add(New TextBox With {.ID = "txtName"})
        p.Add(New CheckBox With {.ID = "chkOk"})
        Dim ddl As DropDownList = p.Add(New DropDownList With {.ID = "ddlCity"})
        ddl.Items.Add("TP") : ddl.Items.Add("KH")
        ObjCtrlTool.SetControlVal("txtName", "Amy")
        ObjCtrlTool.SetCtrlVal("chkOk", "true")
        ' A DataColumn works as the key, its column name naming the control to set.
        ObjCtrlTool.SetCtrlVal(New DataColumn("ddlCity"), "KH")
        ' Expected values: Amy, True for the check box, and KH for the list both by name and
        ' through the form.
        p.Out(ObjCtrlTool.GetControlVal("txtName"), ObjCtrlTool.GetCtrlVal("chkOk"), ObjCtrlTool.GetCtrlVal(New DataColumn("ddlCity")), ObjCtrlTool.GetControlVal(p.Form1, "ddlCity"))
        ObjCtrlTool.SetCtrlVal(p, "txtName", "Bob")
        ' TN is not in the list, so it is added and selected, as the rendered option shows.
        ObjCtrlTool.SetCtrlValByAddItem(ddl, "TN", True)
        p.Out(ObjCtrlTool.GetCtrlVal(p, "txtName"), ObjCtrlTool.GetCtrlVal(ddl))
    End Sub

    <Fact>
    Public Sub ControlValuesAreWrittenAndRead()
        Dim html As String = Host.Run("ControlValuesPage.aspx")
        Assert.Contains("[Amy|True|KH|KH][Bob|TN]", html)
        Assert.Contains("value=""Bob""", html)
        Assert.Contains("checked=""checked""", html)
        Assert.Contains("<option selected=""selected"" value=""TN"">TN</option>", html)
    End Sub

    <Fact>
    Public Sub CheckBoxAndDropDownListValueRules()
        Dim chk As Object = New CheckBox
        ' Each pair is an input and the expected Checked value. TRUE, 7 and 1 check the box, while
        ' yes, 0 and false clear it.
        For Each pair As String() In {({"TRUE", "True"}), ({"yes", "False"}), ({"7", "True"}), ({"0", "False"}), ({"1", "True"}), ({"false", "False"})}
            ObjCtrlTool.SetCtrlVal(chk, pair(0))
            Assert.Equal(pair(1), CStr(chk.Checked))
        Next
        ObjCtrlTool.SetCtrlValByAddItem(chk, True, False)
        Assert.True(chk.Checked)
        Dim ddl As Object = New DropDownList
        ddl.Items.Add("A") : ddl.Items.Add("B")
        ' C is not in the list, yet it becomes the selected value, so the list grows to A, B, C.
        ObjCtrlTool.SetCtrlVal(ddl, "C")
        Assert.Equal("C", ddl.SelectedValue)
        ObjCtrlTool.SetCtrlValByAddItem(ddl, "B", False)
        Assert.Equal("B", ddl.SelectedValue)
        ' With the flag False, the missing D is not added, so the count stays at three.
        ObjCtrlTool.SetCtrlValByAddItem(ddl, "D", False)
        Assert.Equal(3, ddl.Items.Count)
    End Sub

    Public Shared Sub ControlStatePage(ByVal p As TestPage)
        p.Add(New TextBox With {.ID = "txtA"})
        p.Add(New HtmlAnchor With {.ID = "lnk", .InnerText = "go"})
        p.Add(New Label With {.ID = "lbl", .Text = "hidden"})
        ' Both the Control and Ctrl forms are used, on a server TextBox, an HtmlAnchor and a
        ' Label, so each is exercised against web and HTML controls.
        ObjCtrlTool.SetControlToolTip("txtA", "tip A")
        ObjCtrlTool.SetCtrlToolTip("lnk", "tip L")
        ObjCtrlTool.SetControlEnabled("lnk", False)
        ObjCtrlTool.SetCtrlEnabled("txtA", False)
        ObjCtrlTool.SetCtrlVisible("lbl", False)
        ObjCtrlTool.SetControlAttributesVal("txtA", "data-x", "1")
        ObjCtrlTool.SetCtrlAttributesVal("lnk", "data-y", "2")
        p.Out(ObjCtrlTool.GetControlToolTip("lnk"), ObjCtrlTool.GetCtrlToolTip("txtA"), ObjCtrlTool.GetControlEnabled("lnk"), ObjCtrlTool.GetCtrlEnabled("txtA"),
              ObjCtrlTool.GetControlVisible("lbl"), ObjCtrlTool.GetCtrlVisible("txtA"), ObjCtrlTool.GetControlAttributesVal("txtA", "data-x"), ObjCtrlTool.GetCtrlAttributesVal("lnk", "data-y"))
    End Sub

    <Fact>
    Public Sub ToolTipEnabledVisibleAndAttributesAreSetAndRead()
        Dim html As String = Host.Run("ControlStatePage.aspx")
        ' Expected reads: both tool tips; False for the disabled link, the disabled box and the
        ' hidden label; True for txtA's visibility; then both attribute values.
        Assert.Contains("[tip L|tip A|False|False|False|True|1|2]", html)
        Assert.Matches("<a [^>]*title=""tip L""", html)
        Assert.Matches("<a [^>]*disabled=""disabled""", html)
        Assert.Matches("<input [^>]*title=""tip A""", html)
        Assert.Matches("<input [^>]*data-x=""1""", html)
        ' ASP.NET's own hidden inputs and aspNetHidden div are stripped first, so any remaining
        ' "hidden" could only come from the label rendering.
        Assert.DoesNotContain("hidden", html.Replace("type=""hidden""", "").Replace("aspNetHidden", ""))
    End Sub
End Class
