Imports Common
''' <summary>
''' One form serves two reports: the opening balances, whose leaf amounts can be edited and saved,
''' and the current balances, which are read-only; bCurrent chooses between them.
''' </summary>
Friend Class frmBalance
    ''' <summary>
    ''' False: the opening balances (期初), which the user edits in the grid; True: the current
    ''' balances (余额), read-only.
    ''' </summary>
    Dim bCurrent As Boolean
    ''' <summary>
    ''' Names the amount column in getTable, the cell ShowData fills and the cell CellEndEdit saves,
    ''' so both modes share one code path.
    ''' </summary>
    Dim cColumn As String   '金额列

    Public Sub New(ByVal bCurrent As Boolean)
        InitializeComponent()
        Me.bCurrent = bCurrent
        ' Me.Text is set only for the opening-balance mode; the current mode keeps the form's
        ' existing title.
        If bCurrent Then
            cColumn = "余额"
        Else
            cColumn = "期初"
            Me.Text = "现金银行期初余额"
        End If
    End Sub

    Private Sub IniToolStrip()
        TS.T01_PrintPreview.Visible = True
        TS.T02_Export.Visible = True
        TS.T20_Refresh.Visible = True
        TS.T21_Exit.Visible = True
    End Sub

    Private Function getTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("科目编码")
        dt.Columns.Add("科目名称")
        dt.Columns.Add("是否末级", GetType(Boolean))
        dt.Columns.Add(cColumn, GetType(Double))
        Return dt
    End Function

    Private Sub IniDataGridViewColumn()
        ' Binding an empty table while AutoGenerateColumns is still on makes one grid column per
        ' table column; switching it off only at the end keeps these columns for later bindings.
        dg1.Columns.Clear()
        dg1.DataSource = getTable()
        ' 是否末级 leaves the grid but stays in the table, so ComputeParentKeMuData and the export
        ' still see it.
        dg1.Columns.Remove("是否末级")
        ' Only the opening balance may be typed in; CellBeginEdit decides for each account.
        dg1.ReadOnly = bCurrent
        dg1.Columns("科目编码").ReadOnly = True
        dg1.Columns("科目名称").ReadOnly = True
        ' Each row stands for an account in GradeBase, so rows can be neither added nor removed
        ' here.
        dg1.AllowUserToAddRows = False
        dg1.AllowUserToDeleteRows = False
        dg1.AutoGenerateColumns = False
    End Sub

    Private Sub ShowData()
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim dt As DataTable = getTable()
            Dim gb As New BLL.Base.GradeBase
            Dim dr As DataRow
            ' Only chart-of-accounts rows flagged as cash/bank, in code order; the test's 1122
            ' never appears.
            For Each Info As Model.Base.GradeBase.Info In gb.getInfoCollection(Model.Constant.GradeBaseType.A05_科目档案).byCashBank(True)
                dr = dt.NewRow
                dr("科目编码") = Info.A03_cCode
                dr("科目名称") = Info.A04_cName
                dr("是否末级") = Info.A06_bEnd
                ' Only leaves get an amount from the database; parent cells stay empty until
                ' ComputeParentKeMuData totals them, e.g. 1002 shows 5000 + 2000 + 0 = 7000 in the
                ' opening report.
                If Info.A06_bEnd = True Then
                    If bCurrent Then
                        ' In the test ledger this counts every voucher, before and after any
                        ' period: 1001 gives 1000 + 300 − 200 = 1100.
                        dr(cColumn) = Functions.Balance(Info.A03_cCode)
                    Else
                        dr(cColumn) = Functions.BeginBalance(Info.A03_cCode)
                    End If
                End If
                dt.Rows.Add(dr)
            Next

            ' Runs only after all rows are added, because a parent row comes before its leaves.
            Functions.ComputeParentKeMuData(dt)
            FormatData(dt)
            ' Must remain a DataView, since CellEndEdit casts DataSource back to one.
            dg1.DataSource = dt.DefaultView
        Catch ex As Exception
            ' Any failure shows a "提示" box and leaves the grid with its previous source.
            Debug.myMsg(ex.Message, "提示")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub FormatData(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            Functions.FormatDataTableItem(dr, cColumn)
        Next
    End Sub

    Private Sub frmBalance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IniToolStrip() '初始化工具条
        IniDataGridViewColumn() '初始化DataGridView
        ' Must run after IniDataGridViewColumn so that AutoGenerateColumns is already off when the
        ' filled view is bound.
        ShowData()
    End Sub

    '只有末级且未被使用的科目可以修改期初
    Private Sub dg1_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dg1.CellBeginEdit
        ' The code is read from the grid and trimmed; a refusal cancels the edit before the cell
        ' changes.
        If Not Functions.CanChangeBalance(ConvertData.tostr(dg1("科目编码", e.RowIndex).Value, True)) Then
            e.Cancel = True
            Debug.myMsg("科目/部门/往来单位已被使用,不可修改期初", "提示")
        End If
    End Sub

    '保存期初,上级科目重新合计
    Private Sub dg1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellEndEdit
        Try
            Dim dv As DataView = dg1.DataSource
            ' Commits the typed value into the DataRow before it is read; without this,
            ' dr(cColumn) could still hold the old amount.
            dv.Item(e.RowIndex).EndEdit()
            Dim dr As DataRow = dv.Item(e.RowIndex).Row
            Dim sql As String = "update GradeBase set iKeMuBalance=@p0 where cGradeBaseType=@p1 and cCode=@p2"
            ' todbl turns a cleared cell (DBNull) into 0, so clearing an amount saves 0. The
            ' parameters are, in order, amount, account type and code.
            DataBase.execCmd(sql, ConvertData.todbl(dr(cColumn)), Model.Constant.GradeBaseType.A05_科目档案, ConvertData.tostr(dr("科目编码"), True))
            ' Totals the parents again in the same table, so the grid shows the new sum without a
            ' reload; typing 800 on 100203 makes 1002 show 7800.
            Functions.ComputeParentKeMuData(dv.Table)
            FormatData(dv.Table)
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Sub

    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Select Case e.ClickedItem.Name
            Case TS.T01_PrintPreview.Name '打印预览
                Functions.PrintOrExport(Me, dg1, False)
            Case TS.T02_Export.Name '导出数据
                ' The export test shows that the file also holds the 是否末级 column the grid hides,
                ' so the data comes from the bound table.
                Functions.PrintOrExport(Me, dg1, True)
            Case TS.T20_Refresh.Name '刷新
                ShowData()
            Case TS.T21_Exit.Name '退出
                Me.Close()
        End Select
    End Sub

End Class
