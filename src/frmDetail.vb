Imports Common
Friend Class frmDetail
    ''' <summary>
    ''' Created once with the form and reused, so each query dialog opens with the values entered
    ''' last.
    ''' </summary>
    Dim frmQuery As New frmQuery  '定义查询窗体变量
    Dim cKeMuCode As String
    ''' <summary>
    ''' The period includes both ends, through the &gt;= and &lt;= in ShowData's query.
    ''' </summary>
    Dim dDate1, dDate2 As Date

    '从报表菜单打开:加载时弹出查询窗体
    Public Sub New()
        InitializeComponent()
    End Sub

    '从总帐双击打开:直接显示该科目该期间
    Public Sub New(ByVal cKeMuCode As String, ByVal dDate1 As Date, ByVal dDate2 As Date)
        InitializeComponent()
        ' A non-empty cKeMuCode makes Load show the data directly instead of the dialog.
        Me.cKeMuCode = cKeMuCode
        Me.dDate1 = dDate1
        Me.dDate2 = dDate2
        ' Fills the dialog's controls so a later 查询 starts from this account and period;
        ' frmQuery's date fields are set only by its OK button.
        frmQuery.txtKeMuCode.Text = cKeMuCode
        frmQuery.dtpDate1.Value = dDate1
        frmQuery.dtpDate2.Value = dDate2
    End Sub

    Private Sub IniToolStrip()
        TS.T01_PrintPreview.Visible = True
        TS.T02_Export.Visible = True
        TS.T13_Filter.Visible = True
        TS.T20_Refresh.Visible = True
        TS.T21_Exit.Visible = True
    End Sub

    Private Function getTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("日期")
        dt.Columns.Add("凭证类型")
        dt.Columns.Add("借方", GetType(Double))
        dt.Columns.Add("贷方", GetType(Double))
        dt.Columns.Add("余额", GetType(Double))
        Return dt
    End Function

    ''' <summary>
    ''' An opening-balance row, then the account's vouchers from dDate1 to dDate2 in date order with
    ''' the running balance. Debit and credit follow Functions.JF and Functions.DF.
    ''' </summary>
    Private Sub ShowData()
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Text = "现金银行明细帐 " + cKeMuCode

            Dim dt As DataTable = getTable()
            ' Balance with a date leaves out vouchers on that date (the test gets 1300 for 1001 on
            ' 2/10, without that day's 200 payment), and the query below starts at dDate1, so no
            ' voucher is counted twice or missed.
            Dim eb As Double = Functions.Balance(cKeMuCode, dDate1)    '余额
            ' The opening row has only a label and a balance; date, debit and credit stay null.
            dt.Rows.Add(Nothing, "期初余额", Nothing, Nothing, eb)

            ' @p0 is used twice with one value, so vouchers naming the account on either side are
            ' found.
            Dim sql As String = "select dDate, cVouchType, cKeMuCode, cKeMuCode2, iMoney from CaiWuOrder where (cKeMuCode=@p0 or cKeMuCode2=@p0) and dDate>=@p1 and dDate<=@p2 order by dDate"
            For Each dr As DataRow In DataBase.getTable(sql, cKeMuCode, dDate1, dDate2).Rows
                Dim cVouchType As String = ConvertData.tostr(dr("cVouchType"), True)
                Dim dJF As Double = 0, dDF As Double = 0
                ' Receipts debit and payments credit only the voucher's first account; any other
                ' type leaves both amounts 0.
                Select Case cVouchType
                    Case Model.Constant.VouchType.A19_收款单, Model.Constant.VouchType.A21_其它收款单
                        If dr("cKeMuCode") = cKeMuCode Then dJF = dr("iMoney")
                    Case Model.Constant.VouchType.A20_付款单, Model.Constant.VouchType.A22_其它付款单
                        If dr("cKeMuCode") = cKeMuCode Then dDF = dr("iMoney")
                    Case Model.Constant.VouchType.A23_现金银行转帐单
                        ' From cKeMuCode to cKeMuCode2: a credit to the one, a debit to the other.
                        If dr("cKeMuCode") = cKeMuCode Then dDF = dr("iMoney")
                        ' cKeMuCode2 passes through tostr because it is null on non-transfer
                        ' vouchers.
                        If ConvertData.tostr(dr("cKeMuCode2")) = cKeMuCode Then dJF = dr("iMoney")
                End Select
                ' Vouchers that don't move this account, such as a receipt naming it only as
                ' cKeMuCode2, give no row.
                If dJF <> 0 Or dDF <> 0 Then
                    ' Debit adds and credit subtracts: for 100201, 5000 − 500 = 4500, then + 100 =
                    ' 4600.
                    eb = eb + dJF - dDF
                    ' 日期 is a text column, so the date is written as yyyy-MM-dd text.
                    dt.Rows.Add(CDate(dr("dDate")).ToString("yyyy-MM-dd"), cVouchType, dJF, dDF, eb)
                End If
            Next

            ' The opening row is formatted too, with its null amounts.
            For Each dr As DataRow In dt.Rows
                Functions.FormatDataTableItem(dr, "借方")
                Functions.FormatDataTableItem(dr, "贷方")
                Functions.FormatDataTableItem(dr, "余额")
            Next
            dg1.DataSource = dt.DefaultView
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Query()
        ' Cancel leaves the account, the period and the grid unchanged.
        If frmQuery.ShowDialog = Windows.Forms.DialogResult.OK Then
            cKeMuCode = frmQuery.txtKeMuCode.Text.Trim
            ' These dates come from frmQuery's fields, which btnOK_Click fills with the time of
            ' day removed.
            dDate1 = frmQuery.dDate1
            dDate2 = frmQuery.dDate2
            ShowData()
        End If
    End Sub

    Private Sub frmDetail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IniToolStrip() '初始化工具条
        dg1.ReadOnly = True
        dg1.AllowUserToAddRows = False
        dg1.AllowUserToDeleteRows = False
        ' Also true for the parameterless constructor, where cKeMuCode is Nothing, because VB
        ' compares Nothing as equal to "".
        If cKeMuCode = "" Then
            Query()
        Else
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
                Query()
            Case TS.T20_Refresh.Name '刷新
                ' Reruns with the current account and period and no dialog.
                ShowData()
            Case TS.T21_Exit.Name '退出
                Me.Close()
        End Select
    End Sub

End Class
