Imports CashBankReport
Imports Common

''' <summary>
''' The reports on a small ledger: cash 1001, bank 1002 with leaves 100201, 100202 and the unused
''' 100203, and 1122, which is no cash/bank account. The period is February 2026.
''' </summary>
Public Class ReportTests
    Implements IDisposable
    ''' <summary>
    ''' The February period, both ends included.
    ''' </summary>
    Shared ReadOnly dDate1 As Date = #2/1/2026#, dDate2 As Date = #2/28/2026#
    ''' <summary>
    ''' Shared by all tests, so Dispose can stop a timer whose dialog never appeared.
    ''' </summary>
    Shared ReadOnly timers As New List(Of Timer)

    Public Sub New()
        DataBase.ConnectionString = Environment.GetEnvironmentVariable("CASHBANK_DB")
        ' Clears both tables so every test starts from the same ledger.
        DataBase.execCmd("delete from GradeBase; delete from CaiWuOrder")
        ' Each entry is code, name, leaf flag and opening balance; 1002 is the only parent, with 0
        ' of its own.
        For Each a In {"1001,库存现金,True,1000", "1002,银行存款,False,0", "100201,工商银行,True,5000", "100202,建设银行,True,2000", "100203,农业银行,True,0"}
            Dim v() As String = a.Split(","c)
            ' Values follow the table's column order: type, code, name, leaf, cash/bank true,
            ' opening balance.
            DataBase.execCmd("insert into GradeBase values (@p0, @p1, @p2, @p3, true, @p4)", Model.Constant.GradeBaseType.A05_科目档案, v(0), v(1), CBool(v(2)), CDec(v(3)))
        Next
        ' A leaf whose cash/bank flag is false, so byCashBank(True) keeps it out of every report.
        DataBase.execCmd("insert into GradeBase values (@p0, '1122', '应收账款', true, false, 0)", Model.Constant.GradeBaseType.A05_科目档案)
        ' Dated before the period, so it counts in 1001's February opening: 1000 + 300 = 1300.
        AddVouch(Model.Constant.VouchType.A19_收款单, #1/5/2026#, "1001", Nothing, 300)
        AddVouch(Model.Constant.VouchType.A20_付款单, #2/10/2026#, "1001", Nothing, 200)
        AddVouch(Model.Constant.VouchType.A23_现金银行转帐单, #2/15/2026#, "100201", "100202", 500)
        AddVouch(Model.Constant.VouchType.A21_其它收款单, #2/20/2026#, "100201", Nothing, 100)
        ' Dated after the period; only the March query and the current balances include it.
        AddVouch(Model.Constant.VouchType.A22_其它付款单, #3/1/2026#, "100202", Nothing, 50)
    End Sub

    ''' <summary>A dialog that never came must not be answered in the next test.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        timers.ForEach(Sub(t) t.Stop())
        timers.Clear()
    End Sub

    Private Shared Sub AddVouch(ByVal cVouchType As String, ByVal d As Date, ByVal cCode As String, ByVal cCode2 As String, ByVal iMoney As Decimal)
        ' When no second account is given, If picks DBNull.Value so the column is stored as SQL
        ' null.
        DataBase.execCmd("insert into CaiWuOrder values (@p0, @p1, @p2, @p3, @p4)", cVouchType, d, cCode, If(cCode2, CObj(DBNull.Value)), iMoney)
    End Sub

    ''' <summary>Acts on the first open form for which act returns True, from inside a modal loop.</summary>
    Private Shared Sub Answer(ByVal act As Func(Of Form, Boolean))
        ' Tick runs on the UI thread every 50 ms, and the message loop of ShowDialog keeps it
        ' firing while a modal dialog blocks the test.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   ' Stops after the first form act accepts; otherwise it keeps
                                   ' polling until Dispose.
                                   If act(f) Then t.Stop() : Exit For
                               Next
                           End Sub
        t.Start()
        timers.Add(t)
    End Sub

    ''' <summary>Raises a control's event as a user's action does, through its protected On... method.</summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        ' Finds the non-public instance method by name and calls it with e as its only argument.
        target.GetType.GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Sub Click(ByVal item As ToolStripItem)
        ' Raising ItemClicked on the owner toolbar reaches the form's TS_ItemClicked, as a real
        ' click does.
        Raise(item.Owner, "OnItemClicked", New ToolStripItemClickedEventArgs(item))
    End Sub

    Private Shared Function Query(ByVal d1 As Date, ByVal d2 As Date, Optional ByVal cCode As String = "") As Func(Of Form, Boolean)
        Return Function(f)
                   Dim q As frmQuery = TryCast(f, frmQuery)
                   ' Only a frmQuery that is shown is answered.
                   If q Is Nothing OrElse Not q.Visible Then Return False
                   q.dtpDate1.Value = d1
                   q.dtpDate2.Value = d2
                   q.txtKeMuCode.Text = cCode
                   ' Runs btnOK_Click, so frmQuery's date fields are set as after a real click.
                   q.btnOK.PerformClick()
                   Return True
               End Function
    End Function

    Private Shared Function Rows(ByVal dg As DataGridView) As String()
        ' Joins each grid row's cells with "|", with "" for null; "100203|农业银行||||" means every
        ' amount is empty.
        Return (From r As DataGridViewRow In dg.Rows Select String.Join("|", From c As DataGridViewCell In r.Cells Select ConvertData.tostr(c.Value))).ToArray
    End Function

    Private Shared Function Open(ByVal id As Forms) As Form
        Dim frm As Form = Report.CreateForm(id)
        ' Show runs Load, so a Load that opens the query dialog blocks here until an Answer timer
        ' handles it.
        frm.Show()
        Return frm
    End Function

    <Fact>
    Public Sub GeneralLedgerSumsThePeriodAndOpensTheDetail()
        ' Must be set up before Open, because the dialog opens inside Load.
        Answer(Query(dDate1, dDate2))
        Dim frm As frmSum = Open(Forms.A02现金银行总帐)
        ' 1001: opening 1300, credit 200, closing 1100. 1002 sums its leaves: debit 100 + 500 =
        ' 600, credit 500, closing 7000 + 600 − 500 = 7100.
        Assert.Equal({"1001|库存现金|1300||200|1100", "1002|银行存款|7000|600|500|7100", "100201|工商银行|5000|100|500|4600",
                      "100202|建设银行|2000|500||2500", "100203|农业银行||||"}, Rows(frm.dg1))

        Dim detail() As String = Nothing
        Answer(Function(f)
                   If Not TypeOf f Is frmDetail Then Return False
                   detail = Rows(CType(f, frmDetail).dg1)
                   f.Close()
                   Return True
               End Function)
        ' Double-clicks row 3, the 100202 line; the test expects a frmDetail for that account and
        ' period.
        Raise(frm.dg1, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 3))
        ' 100202 opens at 2000, and the transfer brings it to 2500.
        Assert.Equal({"|期初余额|||2000", "2026-02-15|现金银行转帐单|500||2500"}, detail)

        ' Widening the period to March 31 takes in the 50 payment of 1 March: 2000 + 500 − 50 =
        ' 2450.
        Answer(Query(dDate1, #3/31/2026#))
        Click(frm.TS.T13_Filter)
        Assert.Equal("100202|建设银行|2000|500|50|2450", Rows(frm.dg1)(3))
        Click(frm.TS.T21_Exit)
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub DetailLedgerRunsTheBalanceFromTheOpening()
        Answer(Query(dDate1, dDate2, "100201"))
        Dim frm As frmDetail = Open(Forms.A03现金银行明细帐)
        ' 100201: 5000, then − 500 for the transfer and + 100 for the receipt.
        Assert.Equal({"|期初余额|||5000", "2026-02-15|现金银行转帐单||500|4500", "2026-02-20|其它收款单|100||4600"}, Rows(frm.dg1))
        frm.Close()
    End Sub

    <Fact>
    Public Sub CurrentBalancesCountEveryVoucher()
        Dim frm As frmBalance = Open(Forms.A04现金银行余额)
        ' Includes the January and March vouchers; 1002 = 4600 + 2450 + 0 = 7050.
        Assert.Equal({"1001|库存现金|1100", "1002|银行存款|7050", "100201|工商银行|4600", "100202|建设银行|2450", "100203|农业银行|"}, Rows(frm.dg1))
        frm.Close()
    End Sub

    <Fact>
    Public Sub OpeningBalanceIsSavedForAnUnusedLeaf()
        Dim frm As frmBalance = Open(Forms.A01现金银行期初余额)
        Assert.Equal({"1001|库存现金|1000", "1002|银行存款|7000", "100201|工商银行|5000", "100202|建设银行|2000", "100203|农业银行|"}, Rows(frm.dg1))
        ' Column 2, row 4 is the amount of 100203, the unused leaf; EndEdit fires CellEndEdit,
        ' which saves it.
        frm.dg1.CurrentCell = frm.dg1(2, 4)
        frm.dg1.BeginEdit(True)
        frm.dg1.EditingControl.Text = "800"
        frm.dg1.EndEdit()
        Assert.Equal(800.0, Functions.BeginBalance("100203"))
        ' The parent is totaled again in place: 5000 + 2000 + 800 = 7800.
        Assert.Equal("1002|银行存款|7800", Rows(frm.dg1)(1))
        ' Reloading from the database shows that the value was stored.
        Click(frm.TS.T20_Refresh)
        Assert.Equal("100203|农业银行|800", Rows(frm.dg1)(4))
        frm.Close()
    End Sub

    <Fact>
    Public Sub OpeningBalanceOfAParentOrAUsedAccountIsRefused()
        Dim frm As frmBalance = Open(Forms.A01现金银行期初余额)
        ' Row 1 is the parent 1002, and row 2 is 100201, which vouchers use.
        For Each iRow As Integer In {1, 2}
            Dim told As Boolean = False
            Answer(Function(f)
                       If f.Text <> "提示" Then Return False
                       told = True
                       f.Close()
                       Return True
                   End Function)
            frm.dg1.CurrentCell = frm.dg1(2, iRow)
            ' BeginEdit returns False because CellBeginEdit cancels the edit.
            Assert.False(frm.dg1.BeginEdit(True))
            Assert.True(told)
        Next
        Assert.Equal(5000.0, Functions.BeginBalance("100201"))
        frm.Close()
        ' A lookup that fails refuses too.
        DataBase.ConnectionString = "Host=localhost;Port=1"
        Answer(Function(f)
                   If f.Text <> "提示" Then Return False
                   f.Close()
                   Return True
               End Function)
        Assert.False(Functions.CanChangeBalance("100203"))
    End Sub

    <Fact>
    Public Sub BalanceLeavesOutTheEndDateAndATransferMovesMoney()
        ' The date itself is left out: 2/10 does not include that day's 200 payment, and 2/11
        ' does.
        Assert.Equal(1300.0, Functions.Balance("1001", #2/10/2026#))
        Assert.Equal(1100.0, Functions.Balance("1001", #2/11/2026#))
        ' The transfer credits 100201 and debits 100202, 500 each; 100202's 1 March payment falls
        ' outside February.
        Assert.Equal(500.0, Functions.DF("100201", dDate1, dDate2))
        Assert.Equal(100.0, Functions.JF("100201", dDate1, dDate2))
        Assert.Equal(500.0, Functions.JF("100202", dDate1, dDate2))
        Assert.Equal(0.0, Functions.DF("100202", dDate1, dDate2))
    End Sub

    <Fact>
    Public Sub ExportWritesEveryRowAsUtf8Csv()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cashbank-export.csv")
        IO.File.Delete(file)
        Dim frm As frmBalance = Open(Forms.A04现金银行余额)
        Answer(Function(f)
                   ' Takes the first editable combo box in the save dialog as its file name field.
                   Dim box As ComboBox = AllControls(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   If box Is Nothing Then Return False
                   box.Text = file
                   f.AcceptButton.PerformClick()
                   Return True
               End Function)
        Click(frm.TS.T02_Export)
        frm.Close()
        ' WriteAllLines with Encoding.UTF8 starts the file with the UTF-8 byte-order mark.
        Assert.Equal(Text.Encoding.UTF8.GetPreamble, IO.File.ReadAllBytes(file).Take(3).ToArray)
        ' Every value is quoted, the hidden 是否末级 column is included, and an empty amount gives "".
        Assert.Equal({"""科目编码"",""科目名称"",""是否末级"",""余额""", """1001"",""库存现金"",""True"",""1100""", """1002"",""银行存款"",""False"",""7050""",
                      """100201"",""工商银行"",""True"",""4600""", """100202"",""建设银行"",""True"",""2450""", """100203"",""农业银行"",""True"","""""}, IO.File.ReadAllLines(file))
    End Sub

    ''' <summary>
    ''' Depth-first: each child comes before its own descendants.
    ''' </summary>
    Private Shared Iterator Function AllControls(ByVal c As Windows.Forms.Control) As IEnumerable(Of Windows.Forms.Control)
        For Each child As Windows.Forms.Control In c.Controls
            Yield child
            For Each grandChild As Windows.Forms.Control In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    <Fact>
    Public Sub PrintPreviewRunsOverAsManyPagesAsTheRowsNeed()
        ' Adds 120 more cash/bank leaves, 91 to 9120, enough that the rows can't fit on one page.
        DataBase.execCmd("insert into GradeBase select @p0, '9' || n, '其他', true, true, n from generate_series(1, 120) n", Model.Constant.GradeBaseType.A05_科目档案)
        Dim pages As Integer
        Answer(Function(f)
                   Dim dlg As PrintPreviewDialog = TryCast(f, PrintPreviewDialog)
                   If dlg Is Nothing Then Return False
                   ' The preview controller records pages instead of printing. Print raises
                   ' BeginPrint, which resets iRow, and then PrintPage until HasMorePages is
                   ' False.
                   Dim pc As New Drawing.Printing.PreviewPrintController
                   dlg.Document.PrintController = pc
                   dlg.Document.Print()
                   pages = pc.GetPreviewPageInfo.Length
                   dlg.Close()
                   Return True
               End Function)
        Dim frm As frmBalance = Open(Forms.A01现金银行期初余额)
        Click(frm.TS.T01_PrintPreview)
        frm.Close()
        ' A range, since the rows per page depend on font height and margins.
        Assert.InRange(pages, 2, 10)
    End Sub
End Class
