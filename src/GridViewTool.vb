' Helpers that work on an ASP.NET GridView after it has been bound. They find a column by its
' header text, turn off header sort links or a row's first link button, and merge repeated
' adjacent cell values into row spans with optional cycling colours. They also keep the header
' visible when the data source has no rows. Each method reads and changes the grid's Rows,
' HeaderRow and cells directly, so it only has an effect once DataBind has filled them. The
' methods keep no state between calls, and GridViewRowRepeatFilter takes its colours from
' GetLoopLightColor.
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class GridViewTool

    ''' <summary>
    ''' 用標題文字抓欄位索引
    ''' </summary>
    ''' <param name="parDataGrid"></param>
    ''' <param name="parHeadTxt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetColHeadIndex(ByRef parDataGrid As System.Web.UI.WebControls.GridView, ByVal parHeadTxt As String) As Integer
        ' Each column's HeaderText is compared with exact, case-sensitive string equality, and the
        ' first match wins. With headers "Name", "Qty", "Name", a search for "Name" returns 0.
        For intCnt As Integer = 0 To parDataGrid.Columns.Count - 1
            With parDataGrid
                If .Columns(intCnt).HeaderText = parHeadTxt Then
                    Return intCnt
                End If
            End With
        Next
        ' -1 means no column has that header, which includes a grid with no columns. Callers must
        ' check for it before using the result as an index.
        Return -1
    End Function


    ''' <summary>
    ''' Collects one row's values into a single ordered dictionary keyed by field. Only visible
    ''' fields are read, and each field's cell is taken at the field's own position, so this assumes
    ''' one cell per column. A scratch dictionary is cleared and refilled for each field and then
    ''' copied across, so a key produced by a later field overwrites the same key from an earlier
    ''' one.
    ''' </summary>
    Private Shared Function ExtractRowValues(Columns As DataControlFieldCollection, Row As GridViewRow) As OrderedDictionary
        Dim values As New OrderedDictionary(Columns.Count)
        Dim tempDictionary As New OrderedDictionary()
        For i As Integer = 0 To Columns.Count - 1
            Dim field As DataControlField = Columns(i)
            If field.Visible Then
                tempDictionary.Clear()
                ' The True argument asks the field to include read-only values. TryCast gives
                ' Nothing instead of throwing when the cell is not a DataControlFieldCell.
                field.ExtractValuesFromCell(tempDictionary, TryCast(Row.Cells(i), DataControlFieldCell), _
                    Row.RowState, True)
                For Each entry As DictionaryEntry In tempDictionary
                    values(entry.Key) = entry.Value
                Next
            End If
        Next
        Return values
    End Function


    ''' <summary>
    ''' with parColIndex > -1, disable the only one header
    ''' </summary>
    ''' <param name="parGrid"></param>
    ''' <param name="parColIndex"></param>
    ''' <remarks></remarks>
    Public Shared Sub DisableGridHeader(ByRef parGrid As System.Web.UI.WebControls.GridView, _
                    Optional ByVal parColIndex As Integer = -1)
        ' The grid's header row, wherever its pager rows put it.
        Dim ctrlHeaderRow As Control = parGrid.HeaderRow
        ' Each header cell is expected to hold a LinkButton as its first child. When parColIndex
        ' is given, the loop counter is replaced by it on the first pass and the loop exits after
        ' that pass, so only that one cell is touched.
        For i = 0 To ctrlHeaderRow.Controls.Count - 1
            If parColIndex > -1 Then
                i = parColIndex
            End If
            ' A cell whose first child is not a LinkButton, or an index past the last cell, raises
            ' an exception that is swallowed here, so such cells are simply left as they are.
            Try
                CType(ctrlHeaderRow.Controls(i).Controls(0), System.Web.UI.WebControls.LinkButton).Enabled = False
            Catch ex As Exception
            End Try
            If parColIndex > -1 Then
                Exit For
            End If
        Next
        ctrlHeaderRow = Nothing
    End Sub

    ''' <summary>
    ''' 有在欄位內置放LINkButton時才會正常執行
    ''' </summary>
    ''' <param name="parGrid"></param>
    ''' <param name="parRowIndex"></param>
    ''' <param name="parEnableState"></param>
    ''' <remarks></remarks>
    Public Shared Sub DisableRowLinkBtn(ByVal parGrid As System.Web.UI.WebControls.GridView, _
                    ByVal parRowIndex As Integer, ByVal parEnableState As Boolean)
        With parGrid
            ' Only the first child of the row's first cell is changed. CType throws
            ' InvalidCastException when that child is not a LinkButton, and an out-of-range
            ' parRowIndex also throws. Passing True re-enables the button.
            CType(.Rows(parRowIndex).Cells(0).Controls(0), System.Web.UI.WebControls.LinkButton).Enabled = parEnableState
        End With
    End Sub

    ''' <summary>
    ''' 合併相同內容的Cell
    ''' </summary>
    ''' <param name="parGV"></param>
    ''' <param name="RowIndex">要合併的欄位索引</param>
    ''' <param name="SelfColor">是否改變顏色: 同一組同一顏色</param>
    ''' <param name="myColors">指定顏色</param>
    ''' <remarks></remarks>
    Public Sub GVRowSpan(ByRef parGV As System.Web.UI.WebControls.GridView, _
                ByVal RowIndex As Integer(), _
                ByVal SelfColor As Boolean, _
                ByVal myColors As System.Drawing.Color())
        ' Rows are grouped while the trimmed text of cell RowIndex(0) stays the same, and every
        ' listed cell index is merged on that one key. A group's first row keeps its cells and
        ' their RowSpan grows, while later rows hide theirs. For keys A, A, B, the row 0 cells get
        ' RowSpan 2, the row 1 cells are hidden, and row 2 starts a new group. colorNum reads
        ' myColors.Length, so myColors must not be Nothing even when SelfColor is False.
        Dim groupText As String = "", groupRowIdx As Integer = 0, _
            colorNum As Integer = myColors.Length, colorIndex As Integer = 0
        If parGV Is Nothing = False Then
            Dim icount As Integer
            ' Rows are visited in order, so only adjacent rows join a group. Equal keys separated
            ' by a different value form separate groups.
            For Each mDrv As WebControls.GridViewRow In parGV.Rows
                If mDrv.RowIndex = 0 Then
                    groupText = mDrv.Cells(RowIndex(0)).Text.Trim

                    For icount = 0 To RowIndex.Length - 1
                        mDrv.Cells(RowIndex(icount)).RowSpan = 1
                    Next
                    ' groupRowIdx is the row index of the current group's first row, whose cells
                    ' carry the growing RowSpan.
                    groupRowIdx = 0

                    If SelfColor = True Then
                        ' colorIndex only advances when a new group starts, so every row of a
                        ' group shares one colour. Mod wraps the index, so with three colours the
                        ' fourth group reuses the first.
                        mDrv.BackColor = myColors(colorIndex Mod colorNum)
                    End If

                End If
                If mDrv.RowIndex > 0 Then
                    If mDrv.Cells(RowIndex(0)).Text.Trim = groupText Then
                        For icount = 0 To RowIndex.Length - 1
                            ' The span grows on the group's first row, looked up by its RowIndex
                            ' in parGV.Rows. The current row's matching cell is hidden so the tall
                            ' cell fills its place.
                            With parGV.Rows(groupRowIdx).Cells(RowIndex(icount))
                                .RowSpan = .RowSpan + 1
                            End With
                            mDrv.Cells(RowIndex(icount)).Visible = False
                        Next

                        If SelfColor = True Then
                            mDrv.BackColor = myColors(colorIndex Mod colorNum)
                        End If

                    Else
                        ' A different key starts a new group at this row with spans reset to 1.
                        groupText = mDrv.Cells(RowIndex(0)).Text.Trim
                        For icount = 0 To RowIndex.Length - 1
                            mDrv.Cells(RowIndex(icount)).RowSpan = 1
                        Next
                        groupRowIdx = mDrv.RowIndex
                        If SelfColor = True Then
                            colorIndex += 1
                            mDrv.BackColor = myColors(colorIndex Mod colorNum)
                        End If
                    End If
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' 對Grid Data 1.合併同欄位同值的相臨行 2.同一群組行給更換顏色
    ''' </summary>
    ''' <param name="gv">GridView物件</param>
    ''' <param name="isRowSpan">是否對相同資料行合併群組</param>
    ''' <param name="isLoopColor">是否循環變換顏色(false:單一欄位換色)</param>
    ''' <param name="columnidx">欄位索引</param>
    ''' <remarks></remarks>
    Public Shared Sub GridViewRowRepeatFilter(ByRef gv As WebControls.GridView, _
                                 ByVal isRowSpan As Boolean, _
                                 ByVal isLoopColor As Boolean, _
                                 ByVal ParamArray columnidx As Integer())

        ' Walks the rows once and, for each listed cell index, tracks runs of equal text on
        ' adjacent rows. Repeated values are blanked. With isRowSpan, each finished run gets a
        ' RowSpan on its first cell and the run's other cells are removed from their rows.
        ' valsinit holds each column's last value, vals_oidx the first row of its run, and
        ' vals_rcnt the run's length. meIdx(row)(col) is the column's current cell position in
        ' that row, which moves as cells are removed. Each array has one slot more than columnidx.
        Dim ridx As Integer = 0, IsShowTxt As Boolean = False, _
            vals As String(), valtype As Integer, valsinit As String(), _
            vals_oidx As Integer(), vals_rcnt As Integer(), _
            meIdx As Integer()(), _
            dr As GridViewRow
        Try
            If gv.Rows Is Nothing = False Then
                Dim LoopLightColorIdx As Integer = 0, _
                    ctrlType As String

                valsinit = New String(columnidx.Length) {}
                vals = New String(columnidx.Length) {}
                vals_oidx = New Integer(columnidx.Length) {}
                vals_rcnt = New Integer(columnidx.Length) {}
                meIdx = New Integer(gv.Rows.Count)() {}

                ' "Init..." marks each column as having no previous value, so the first row opens
                ' a new run unless a cell really contains that text.
                For i = 0 To columnidx.Length
                    valsinit(i) = "Init..."
                    vals_oidx(i) = 0
                    vals_rcnt(i) = 1
                Next
                ' Every row starts with each column at its declared cell index; the extra slot in
                ' each row stays 0.
                For i As Integer = 0 To meIdx.Length - 1
                    meIdx(i) = New Integer(columnidx.Length) {}
                    For j As Integer = 0 To columnidx.Length - 1
                        meIdx(i)(j) = columnidx(j)
                    Next
                Next

                For Each dr In gv.Rows
                    ridx = dr.RowIndex

                    For cidx = 0 To columnidx.Length - 1

                        valtype = 0
                        vals(cidx) = dr.Cells(columnidx(cidx)).Text
                        ' In merge mode without colour cycling, the cell keeps its own background;
                        ' otherwise it is reset to the grid's RowStyle colour.
                        If isRowSpan = False OrElse isLoopColor = True Then
                            dr.Cells(columnidx(cidx)).BackColor = gv.RowStyle.BackColor
                        End If

                        ' Template cells have empty Text, so the value is read from a child
                        ' control instead. valtype records where the value came from, so the same
                        ' place is blanked later: 0 is the cell text, 1 a Label as first child, 2
                        ' a Label as second child after a LiteralControl. Any other control type
                        ' is reported in the response, and its value stays as read.
                        If String.IsNullOrEmpty(vals(cidx)) Then
                            ' 如果直接寫在欄位內，會形成label
                            ctrlType = dr.Cells(columnidx(cidx)).Controls(0).GetType.ToString
                            If ctrlType = "Label" OrElse ctrlType = "System.Web.UI.WebControls.Label" Then
                                valtype = 1
                                vals(cidx) = CType(dr.Cells(columnidx(cidx)).Controls(0), System.Web.UI.WebControls.Label).Text
                            ElseIf ctrlType = "LiteralControl" OrElse ctrlType = "System.Web.UI.LiteralControl" Then
                                valtype = 2
                                vals(cidx) = CType(dr.Cells(columnidx(cidx)).Controls(1), System.Web.UI.WebControls.Label).Text
                            Else
                                HttpContext.Current.Response.Write(dr.Cells(columnidx(cidx)).Controls(0).GetType.ToString & " not support." & "<br>" & vbCrLf)
                            End If
                        End If

                        ' A value equal to the previous row's continues the run: the count grows
                        ' and this row's text is cleared, so only the run's first row shows it.
                        If valsinit(cidx).Equals(vals(cidx)) Then
                            vals_rcnt(cidx) += 1
                            Select Case valtype
                                Case 0
                                    dr.Cells(columnidx(cidx)).Text = ""
                                Case 1
                                    CType(dr.Cells(columnidx(cidx)).Controls(0), System.Web.UI.WebControls.Label).Text = ""
                                Case 2
                                    CType(dr.Cells(columnidx(cidx)).Controls(1), System.Web.UI.WebControls.Label).Text = ""
                            End Select
                        Else
                            ' A new value closes the previous run of this column and opens a new
                            ' one at this row.
                            valsinit(cidx) = vals(cidx)
                            ' When the first listed column changes, only the second column's
                            ' previous value is reset, so its run breaks even if its text repeats.
                            ' With rows (A,x) then (B,x), the second x is not merged.
                            If cidx = 0 AndAlso columnidx.Length > 1 Then
                                valsinit(1) = "Init..."
                            End If
                            If isRowSpan Then

                                ' Runs are only closed once ridx is above 1. A change at row 1
                                ' ends a run that holds row 0 alone, which needs no span.
                                If ridx > 1 Then
                                    If IsShowTxt Then
                                        HttpContext.Current.Response.Write("合併: 第" & vals_oidx(cidx) & "列/第" & meIdx(vals_oidx(cidx))(cidx) & "欄為 " & vals_rcnt(cidx) & " ridx: " & ridx & " cidx: " & cidx & " 新: s" & valsinit(cidx) & "<br>")
                                    End If
                                    ' The run's first cell is found through meIdx for that row,
                                    ' because earlier removals in the same row may have shifted it
                                    ' left.
                                    gv.Rows(vals_oidx(cidx)).Cells(meIdx(vals_oidx(cidx))(cidx)).RowSpan = vals_rcnt(cidx)
                                    ' Every row of the run after its first, up to the previous
                                    ' row, loses this column's cell, so the spanned cell above
                                    ' fills the gap.
                                    For s = vals_oidx(cidx) + 1 To ridx - 1
                                        If IsShowTxt Then
                                            HttpContext.Current.Response.Write("移除: 第" & s & " 列/第" & meIdx(s)(cidx) & "欄<br>")
                                        End If
                                        gv.Rows(s).Cells.RemoveAt(meIdx(s)(cidx))
                                        ' RemoveAt shifts the row's later cells left by one. The
                                        ' stored positions of the columns listed after cidx
                                        ' therefore drop by one, which keeps them correct when
                                        ' those columns lie to the right of the removed cell.
                                        For tidx = cidx + 1 To UBound(columnidx)
                                            meIdx(s)(tidx) -= 1
                                        Next
                                    Next
                                    ' An index error while colouring is written to the response in
                                    ' red instead of ending the whole pass.
                                    Try
                                        ' Only the first listed column's runs are coloured. Its
                                        ' first cell gets the run number as an rspannum attribute
                                        ' and a background colour picked from GetLoopLightColor by
                                        ' that number modulo its length. For example, run number 7
                                        ' gets the second colour.
                                        If isLoopColor = True And cidx = 0 Then
                                            gv.Rows(vals_oidx(cidx)).Cells(columnidx(cidx)).Attributes.Add("rspannum", LoopLightColorIdx)
                                            Call ObjCtrlTool.SetCtrlAttributesVal(gv.Rows(vals_oidx(cidx)).Cells(columnidx(cidx)), "style", "background-color: " & GetLoopLightColor()(LoopLightColorIdx Mod GetLoopLightColor().Length) & ";")
                                        End If
                                    Catch ex As Exception
                                        HttpContext.Current.Response.Write("<font color=red>超出索引範圍: cidx: " & cidx & " columnidx(cidx): " & columnidx(cidx) & "</font><br/>")
                                    End Try

                                End If
                                ' LoopLightColorIdx counts the runs of the first column and picks
                                ' the colour for each.
                                If cidx = 0 Then
                                    LoopLightColorIdx += 1
                                End If

                                ' The new run starts at this row with a count of one.
                                vals_rcnt(cidx) = 1
                                vals_oidx(cidx) = ridx
                            End If
                        End If

                    Next
                Next
                ' Runs still open after the last row are closed here; ridx > 0 means at least two
                ' rows were seen. For first-column values A, A, A, B on rows 0 to 3, the close at
                ' row 3 gives row 0 RowSpan 3 and colour index 1, and removes the cell from rows 1
                ' and 2. Here the B run has count 1, so it is only coloured, with index 2.
                If isRowSpan AndAlso ridx > 0 Then
                    For cidx = 0 To UBound(columnidx)
                        If vals_rcnt(cidx) > 1 Then
                            If IsShowTxt Then
                                HttpContext.Current.Response.Write("合併: 第" & vals_oidx(cidx) & "列/第" & meIdx(vals_oidx(cidx))(cidx) & "欄為 " & vals_rcnt(cidx) & " ridx: " & ridx & " cidx: " & cidx & " 新: s" & valsinit(cidx) & "<br>")
                            End If
                            gv.Rows(vals_oidx(cidx)).Cells(meIdx(vals_oidx(cidx))(cidx)).RowSpan = vals_rcnt(cidx)
                            ' Unlike the close inside the loop, this range runs through ridx
                            ' itself, because the last row belongs to the open run.
                            For s = vals_oidx(cidx) + 1 To ridx
                                If IsShowTxt Then
                                    HttpContext.Current.Response.Write("移除: 第" & s & " 列/第" & meIdx(s)(cidx) & "欄<br>")
                                End If
                                gv.Rows(s).Cells.RemoveAt(meIdx(s)(cidx))
                                For tidx = cidx + 1 To UBound(columnidx)
                                    meIdx(s)(tidx) -= 1
                                Next
                            Next
                        End If

                        ' The first column's final run is coloured even when it holds a single
                        ' row.
                        If isLoopColor = True And cidx = 0 Then
                            gv.Rows(vals_oidx(cidx)).Cells(columnidx(cidx)).Attributes.Add("rspannum", LoopLightColorIdx)

                            Call ObjCtrlTool.SetCtrlAttributesVal(gv.Rows(vals_oidx(cidx)).Cells(columnidx(cidx)), "style", "background-color: " & GetLoopLightColor()(LoopLightColorIdx Mod GetLoopLightColor().Length) & ";")
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure is shown in a message box with the row index reached, and is not
            ' rethrown.
            WebMsgBox.Show("GridViewColumnRepeatFilter(" & ridx & "):" & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Returns a new array of six CSS colour strings on each call; callers cycle through it with
    ''' Mod on its Length.
    ''' </summary>
    Public Shared Function GetLoopLightColor() As String()
        Return New String() {"#FFFFE0", "#E0FFFF", "#F0FFF0", "#FFF0F5", "#F0F8FF", "#FAFAD2"}
    End Function


    ''' <summary>
    ''' 空資料顯示標題
    ''' </summary>
    ''' <param name="parGV"></param>
    ''' <remarks></remarks>
    Public Shared Sub EmptyGridShowHeader(ByRef parGV As WebControls.GridView)
        ' A GridView with no rows renders no header. So when the source is a DataSet or DataTable,
        ' an empty copy of its schema gets one blank row and the grid is rebound, then that data
        ' row is hidden and emptied, leaving the header. A DataSet uses only its first table, and
        ' other source types leave the grid unchanged.
        If parGV.Rows.Count = 0 AndAlso parGV.DataSource IsNot Nothing Then
            Dim dt As DataTable = Nothing
            If TypeOf parGV.DataSource Is DataSet Then
                ' Clone copies the table's columns and constraints but none of its rows.
                dt = CType(parGV.DataSource, DataSet).Tables(0).Clone
            ElseIf TypeOf parGV.DataSource Is DataTable Then
                dt = CType(parGV.DataSource, DataTable).Clone
            End If
            If dt Is Nothing Then
                Exit Sub
            End If
            Dim dRow As DataRow = dt.NewRow
            dt.Rows.Add(dRow)
            With parGV
                .DataSource = dt
                .DataBind()
                .Rows(0).Visible = False
                .Rows(0).Controls.Clear()
            End With
        End If
        ' Covers a grid that has one row but no DataSource, as when rows are rebuilt from view
        ' state on postback; the row is hidden when every cell's Text is empty. Right after the
        ' first branch, DataSource is the clone, so this check does not run in the same call.
        If parGV.Rows.Count = 1 AndAlso parGV.DataSource Is Nothing Then
            Dim isEmptyData As Boolean = True
            For i = 0 To parGV.Rows(0).Cells.Count - 1
                If String.IsNullOrEmpty(parGV.Rows(0).Cells(i).Text) = False Then
                    isEmptyData = False
                End If
            Next
            If isEmptyData Then
                With parGV
                    .Rows(0).Visible = False
                    .Rows(0).Controls.Clear()
                End With
            End If
        End If
    End Sub


End Class
