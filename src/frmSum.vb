' Cash and bank general ledger form. On load it opens the query dialog with the account box
' hidden. If the user confirms, it lists every cash-bank account with its opening balance before
' the start date, its debits and credits within the range, and its closing balance. Parent
' accounts are then rolled up from their leaves and the amounts are formatted. The one frmQuery
' instance keeps its dates, which Refresh and the drill-down to the detail form for a leaf account
' reuse.
Imports Common
Friend Class frmSum
    ''' <summary>
    ''' Kept for the form's lifetime so later queries, Refresh and double-click use the last chosen
    ''' dates.
    ''' </summary>
    Dim frmQuery As New frmQuery  '定义查询窗体变量

    Private Sub IniToolStrip()
        TS.T01_PrintPreview.Visible = True
        TS.T02_Export.Visible = True
        TS.T13_Filter.Visible = True
        TS.T20_Refresh.Visible = True
        TS.T21_Exit.Visible = True
    End Sub

    Private Function getTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("科目编码")
        dt.Columns.Add("科目名称")
        dt.Columns.Add("是否末级", GetType(Boolean))
        dt.Columns.Add("期初", GetType(Double))
        dt.Columns.Add("借方", GetType(Double))
        dt.Columns.Add("贷方", GetType(Double))
        dt.Columns.Add("余额", GetType(Double))
        Return dt
    End Function

    Private Sub IniDataGridViewColumn()
        dg1.Columns.Clear()
        ' Binding an empty table creates the grid columns. 是否末级 is removed from the grid but stays
        ' in the table for the roll-up and the double-click check. Turning off AutoGenerateColumns
        ' stops later rebinding from bringing it back.
        dg1.DataSource = getTable()
        dg1.Columns.Remove("是否末级")
        dg1.ReadOnly = True
        dg1.AllowUserToAddRows = False
        dg1.AllowUserToDeleteRows = False
        dg1.AutoGenerateColumns = False
    End Sub


    Private Sub ShowData()
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim dt As DataTable = getTable()

            Dim gb As New BLL.Base.GradeBase
            Dim ic As Model.Base.GradeBase.InfoCollection
            ic = gb.getInfoCollection(Model.Constant.GradeBaseType.A05_科目档案).byCashBank(True)
            Dim dr As DataRow
            For Each Info As Model.Base.GradeBase.Info In ic
                dr = dt.NewRow
                dr("科目编码") = Info.A03_cCode
                dr("科目名称") = Info.A04_cName
                dr("是否末级") = Info.A06_bEnd
                If Info.A06_bEnd = True Then
                    ' 期初 uses the exclusive end at dDate1, while 借方 and 贷方 use the inclusive
                    ' range. Example: 期初 1100 + 借方 400 − 贷方 250 gives 余额 1250.
                    dr("期初") = Functions.Balance(Info.A03_cCode, frmQuery.dDate1)
                    dr("借方") = Functions.JF(Info.A03_cCode, frmQuery.dDate1, frmQuery.dDate2)
                    dr("贷方") = Functions.DF(Info.A03_cCode, frmQuery.dDate1, frmQuery.dDate2)
                    dr("余额") = ConvertData.todbl(dr("期初")) + ConvertData.todbl(dr("借方")) - ConvertData.todbl(dr("贷方"))
                End If
                ' Non-leaf rows are added with empty amounts; ComputeParentKeMuData fills them in.
                dt.Rows.Add(dr)
            Next

            ' Must run before FormatData, which replaces zero amounts with DBNull.
            Functions.ComputeParentKeMuData(dt)

            FormatData(dt)
            ' Bound as a DataView because PrintOrExport and the double-click handler cast
            ' DataSource to DataView.
            dg1.DataSource = dt.DefaultView
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '数据格式化
    Private Sub FormatData(ByVal dt As DataTable)
        Dim dr As DataRow
        For Each dr In dt.Rows
            Functions.FormatDataTableItem(dr, "期初")
            Functions.FormatDataTableItem(dr, "借方")
            Functions.FormatDataTableItem(dr, "贷方")
            Functions.FormatDataTableItem(dr, "余额")
        Next
    End Sub

    Private Sub frmSum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The summary covers all cash-bank accounts, so the single-account box is hidden.
        frmQuery.txtKeMuCode.Visible = False

        IniToolStrip() '初始化工具条 
        IniDataGridViewColumn() '初始化DataGridView
        '弹出查询窗体,如果点击了查询按钮,则显示结果
        If frmQuery.ShowDialog = Windows.Forms.DialogResult.OK Then
            ShowData()
        End If
    End Sub

    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Select Case e.ClickedItem.Name
            Case TS.T01_PrintPreview.Name '打印预览
                Functions.PrintOrExport(Me, dg1, False)

            Case TS.T02_Export.Name '导出数据
                Functions.PrintOrExport(Me, dg1, True)

            Case TS.T13_Filter.Name '查询
                If frmQuery.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ShowData()
                End If

            Case TS.T20_Refresh.Name '刷新
                ' Refresh reruns with the dates from the last dialog and does not open it again.
                ShowData()

            Case TS.T21_Exit.Name '退出
                Me.Close()
        End Select

    End Sub

    Private Sub dg1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellDoubleClick
        ' A click on the header row gives index -1 and is ignored.
        If e.RowIndex = -1 Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim dv As DataView = dg1.DataSource
            ' The row is taken through the DataView, so the index matches the grid's displayed
            ' order.
            Dim dr As DataRow = dv.Item(e.RowIndex).Row
            Dim strKeMuCode As String = ConvertData.tostr(dr("科目编码"), True)
            Dim bEnd As String = ConvertData.tostr(dr("是否末级"), True).ToLower
            ' Only leaf accounts open the detail view; double-clicking a parent row does nothing.
            If bEnd = True.ToString.ToLower Then
                Dim frm As New frmDetail(strKeMuCode, frmQuery.dDate1, frmQuery.dDate2)
                frm.ShowDialog()
            End If
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
