' Works on the control tree of a web DataGrid and builds columns for it. Lookups reach into the
' grid's first child control: its child at index 0 is used as the header row, its last child as
' the footer, and its child at index 1 when disabling header links. Finding a control inside such
' a row, or reading a control's value, is handed to ObjCtrlTool.FindCtrl and
' ObjCtrlTool.GetCtrlVal. These positional lookups rely on the grid having already built its child
' controls. The Create methods only build column objects, and adding them to a grid is left to the
' caller.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class DataGridTool

#Region "标头索引"

    ''' <summary>
    ''' 获取标头索引
    ''' </summary>
    ''' <param name="parDataGrid"></param>
    ''' <param name="parHeadTxt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetColHeadIndex(ByRef parDataGrid As DataGrid, ByVal parHeadTxt As String) As Integer
        ' Returns the first column whose HeaderText equals the given text, or -1. Columns
        ' generated automatically from the data are not in Columns, so they are never matched.
        For index As Integer = 0 To parDataGrid.Columns.Count - 1
            With parDataGrid
                If .Columns(index).HeaderText = parHeadTxt Then Return index
            End With
        Next
        Return -1
    End Function

#End Region

#Region "禁用网格标头"

    ''' <summary>
    ''' 禁用网方标头（不让往下排序）
    ''' </summary>
    ''' <param name="parGrid"></param>
    ''' <param name="parColIndex"></param>
    ''' <remarks></remarks>
    Public Shared Sub DisableGridHeader(ByRef parGrid As DataGrid, Optional ByVal parColIndex As Integer = -1)
        With parGrid
            ' The child at index 1 of the grid's table is taken as the header row, whose cells are
            ' expected to hold a LinkButton as their first control.
            Dim ctrlHeaderRow As Control = parGrid.Controls(0).Controls(1)
            For index As Integer = 0 To ctrlHeaderRow.Controls.Count - 1
                ' When a column index is given, the loop jumps to that cell, runs once, and exits
                ' at the end of that pass.
                If parColIndex > -1 Then index = parColIndex
                ' A cell whose first control is missing or is not a LinkButton raises an exception
                ' here. The exception is swallowed, so the remaining cells are still processed.
                Try
                    CType(ctrlHeaderRow.Controls(index).Controls(0), LinkButton).Enabled = False
                Catch ex As Exception
                End Try
                If parColIndex > -1 Then Exit For
            Next
            ctrlHeaderRow = Nothing
        End With

    End Sub

#End Region

#Region "禁用网方行上按钮"

    ''' <summary>
    ''' 禁用网方行上按钮
    ''' </summary>
    ''' <param name="parDataGrid">Grid</param>
    ''' <param name="parRowIndex">行号</param>
    ''' <param name="parEnableState">可用状态</param>
    ''' <remarks></remarks>
    Public Shared Sub DisableRowLinkBtn(ByVal parDataGrid As DataGrid, ByVal parRowIndex As Integer, ByVal parEnableState As Boolean)
        With parDataGrid
            ' Expects the row's first cell to hold a LinkButton as its first control. Passing True
            ' enables the button again. parRowIndex indexes Items, which holds only the data rows.
            CType(.Items(parRowIndex).Cells(0).Controls(0), LinkButton).Enabled = parEnableState
        End With
    End Sub

#End Region

#Region "获取新增列表头的控件值"

    ''' <summary>
    ''' 获取新增列表头的控件值
    ''' </summary>
    ''' <param name="parObj"></param>
    ''' <param name="parCtrlName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetHeaderCtrlValue(ByRef parObj As DataGrid, ByVal parCtrlName As String) As Object
        ' The header row is taken as the child at index 0 of the grid's table.
        Return ObjCtrlTool.GetCtrlVal(parObj.Controls(0).Controls(0), parCtrlName)
    End Function

    ''' <summary>
    ''' 获取新增列表头的控件
    ''' </summary>
    ''' <param name="parObj"></param>
    ''' <param name="parCtrlName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetHeaderCtrl(ByRef parObj As DataGrid, ByVal parCtrlName As String) As Control
        Return ObjCtrlTool.FindCtrl(parObj.Controls(0).Controls(0), parCtrlName)
    End Function

#End Region

#Region "获取鼎部控件值"

    ''' <summary>
    ''' 获取鼎部控件值
    ''' </summary>
    ''' <param name="parObj"></param>
    ''' <param name="parCtrlName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFooterValue(ByRef parObj As DataGrid, ByVal parCtrlName As String) As Object
        ' The footer is taken as the last child of the grid's table. For example, with 12 children
        ' it is the one at index 11.
        Return ObjCtrlTool.GetCtrlVal(parObj.Controls(0).Controls(parObj.Controls(0).Controls.Count - 1), parCtrlName)
    End Function

    ''' <summary>
    ''' 获取鼎部控件
    ''' </summary>
    ''' <param name="parObj"></param>
    ''' <param name="parCtrlName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFooterCtrl(ByRef parObj As DataGrid, ByVal parCtrlName As String) As Control
        ' Uses the same footer row as GetFooterValue but returns the control itself instead of its
        ' value.
        Return ObjCtrlTool.FindCtrl(parObj.Controls(0).Controls(parObj.Controls(0).Controls.Count - 1), parCtrlName)
    End Function

#End Region

#Region "新增BoundColumn"

    ''' <summary>
    ''' 新增BoundColumn
    ''' </summary>
    ''' <param name="DataFieldValue">列数据名</param>
    ''' <param name="HeaderTextValue">标头文字</param>
    ''' <returns>新的列控件</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function CreateBoundColumn(ByVal DataFieldValue As String, ByVal HeaderTextValue As String) As BoundColumn
        Dim TmpCol As New BoundColumn
        TmpCol.DataField = DataFieldValue
        TmpCol.HeaderText = HeaderTextValue
        Return TmpCol
    End Function

    ''' <summary>
    ''' 新增BoundColumn
    ''' </summary>
    ''' <param name="DataFieldValue">列数据名</param>
    ''' <param name="HeaderTextValue">标头文字</param>
    ''' <param name="FormatValue">数据显示格式</param>
    ''' <param name="AlignValue">对齐方式</param>
    ''' <returns>新的列控件</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function CreateBoundColumn(ByVal DataFieldValue As String, ByVal HeaderTextValue As String, ByVal FormatValue As String, ByVal AlignValue As HorizontalAlign) As BoundColumn
        ' Builds on the two-argument overload, then adds a format string such as "{0:N2}" that is
        ' applied to each cell value, along with the cell alignment.
        Dim TmpCol As BoundColumn = CreateBoundColumn(DataFieldValue, HeaderTextValue)
        TmpCol.DataFormatString = FormatValue
        TmpCol.ItemStyle.HorizontalAlign = AlignValue
        Return TmpCol
    End Function

#End Region

#Region "新增超链接Column"

    ''' <summary>
    ''' 新增超链接Column
    ''' </summary>
    ''' <param name="NavUrlValue">超链接的网址</param>
    ''' <param name="TargetValue">超链接的目的视窗</param>
    ''' <param name="TextValue">超链接的显示文字</param>
    ''' <param name="HeaderTextValue">标头文字</param>
    ''' <returns>新的列控件</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateLinkColumn(ByVal NavUrlValue As String, ByVal TargetValue As String, ByVal TextValue As String, ByVal HeaderTextValue As String) As HyperLinkColumn
        Dim TmpCol As New HyperLinkColumn
        ' The same URL and text are used for every row. Nothing here is bound from the data.
        TmpCol.NavigateUrl = NavUrlValue
        TmpCol.Target = TargetValue
        TmpCol.Text = TextValue
        TmpCol.HeaderText = HeaderTextValue
        Return TmpCol
    End Function

#End Region

End Class
