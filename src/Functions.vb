' Computes cash and bank account figures from the account records in GradeBase and the vouchers in
' CaiWuOrder, and provides helpers for the report forms. Balance adds an account's stored opening
' balance to its debits (JF) and subtracts its credits (DF). The public JF and DF overloads turn
' an end date or a date range into a SQL date clause, then pass it to the string overload that
' runs the sums. The remaining helpers work on report tables: they roll leaf amounts up into
' parent rows, blank or format amounts, and send a grid's view to print preview or Excel. The
' numeric methods return 0 after an exception, once the message has been shown.
Imports Common
Friend Class Functions

    '可以修改科目期初么?
    Public Shared Function CanChangeBalance(ByVal cKeMuCode As String) As Boolean
        ' Starts as True; only leaf accounts that no voucher uses on either side may change their
        ' opening balance, and none where the lookup fails.
        CanChangeBalance = True
        Try
            Dim sql As String
            ' bEnd is compared as lowercased text with "true", so a missing account, a null flag
            ' and a non-leaf account all block the change; single quotes are doubled so codes
            ' containing them stay inside the literal.
            sql = "select bEnd from GradeBase where cGradeBaseType='" + Model.Constant.GradeBaseType.A05_科目档案 + "' and cCode='" + Replace(cKeMuCode, "'", "''") + "'"
            If ConvertData.tostr(DataBase.execCmd(sql), True).ToLower <> True.ToString.ToLower Then
                CanChangeBalance = False
                Exit Function
            End If

            ' A voucher blocks the change whether the account sits in its first or its second
            ' account column, so transfers into the account count as use too.
            sql = "select count(*) from CaiWuOrder where cKeMuCode='" + Replace(cKeMuCode, "'", "''") + "' or cKeMuCode2='" + Replace(cKeMuCode, "'", "''") + "'"
            If ConvertData.todbl(DataBase.execCmd(sql)) <> 0 Then
                '科目/部门/往来单位已被使用,不可修改期初
                CanChangeBalance = False
                Exit Function

            End If
        Catch ex As Exception
            CanChangeBalance = False
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Function

    '初始余额/期初余额
    Public Shared Function BeginBalance(ByVal cKeMuCode As String) As Double
        Try
            Dim sql As String
            sql = "select iKeMuBalance from GradeBase where cGradeBaseType='" + Model.Constant.GradeBaseType.A05_科目档案 + "' and cCode='" + Replace(cKeMuCode, "'", "''") + "'"
            ' When the query throws, the function value is never assigned and the Double default
            ' of 0 is returned.
            BeginBalance = ConvertData.todbl(DataBase.execCmd(sql))
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Function

    '余额
    Public Shared Function Balance(ByVal cKeMuCode As String) As Double
        ' Nothing becomes DateTime's default value here, which the overload below treats as "no
        ' end date", so every voucher is summed.
        Return Balance(cKeMuCode, Nothing)
    End Function
    Public Shared Function Balance(ByVal cKeMuCode As String, ByVal dEndDate As DateTime) As Double
        Dim eb As Double    '余额
        Dim wheredate As String
        Try
            '1.取初始余额
            eb = eb + BeginBalance(cKeMuCode)

            ' With no end date, wheredate stays Nothing; VB treats Nothing as equal to "", so JF
            ' and DF add no date filter. The end date is exclusive, so Balance(code, d1) is the
            ' balance at the start of d1: opening 1000, earlier debits 300 and credits 200 give
            ' 1100.
            If dEndDate <> Nothing Then
                wheredate = wheredate + "dDate<" + DataBase.getDate(dEndDate)
            End If

            '2.加上借方
            eb = eb + JF(cKeMuCode, wheredate)
            '3.减去贷方
            eb = eb - DF(cKeMuCode, wheredate)

            Balance = eb
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Function

    '借方合计
    Public Shared Function JF(ByVal cKeMuCode As String, ByVal dEndDate As DateTime) As Double
        ' This overload is exclusive (<) while the range overload below is inclusive at both ends.
        ' A balance up to d1 plus debits from d1 to d2 therefore covers each day once.
        Dim wheredate As String = "dDate<" + DataBase.getDate(dEndDate)
        Return JF(cKeMuCode, wheredate)
    End Function
    Public Shared Function JF(ByVal cKeMuCode As String, ByVal dDate1 As DateTime, ByVal dDate2 As DateTime) As Double
        Dim wheredate As String = "dDate>=" + DataBase.getDate(dDate1) + " and dDate<=" + DataBase.getDate(dDate2)
        Return JF(cKeMuCode, wheredate)
    End Function
    ''' <summary>
    ''' Debits are receipts and other receipts where the account is cKeMuCode, plus cash-bank
    ''' transfers where it is cKeMuCode2. A transfer of 500 with A in cKeMuCode and B in cKeMuCode2
    ''' debits B here and credits A in DF.
    ''' </summary>
    Private Shared Function JF(ByVal cKeMuCode As String, ByVal WhereDate As String) As Double
        Try
            Dim where1, where2 As String  '定义两个条件
            Dim sql As String   '定义SQL语句
            Dim dJF As Double    '定义借方

            where1 = "cKeMuCode='" + Replace(cKeMuCode, "'", "''") + "'"   '查询条件1 
            where2 = "cKeMuCode2='" + Replace(cKeMuCode, "'", "''") + "'"  '查询条件2
            If WhereDate <> "" Then
                where1 = where1 + " and " + WhereDate
                where2 = where2 + " and " + WhereDate
            End If

            '收款单/其它收款单
            sql = "select sum(iMoney) from CaiWuOrder where " + where1 + _
                  " and cVouchType in('" + Model.Constant.VouchType.A19_收款单 + "','" + Model.Constant.VouchType.A21_其它收款单 + "')"
            dJF = dJF + ConvertData.todbl(DataBase.execCmd(sql))

            '现金银行转帐单
            sql = "select sum(iMoney) from CaiWuOrder where " + where2 + _
                  " and cVouchType='" + Model.Constant.VouchType.A23_现金银行转帐单 + "'"
            dJF = dJF + ConvertData.todbl(DataBase.execCmd(sql))

            ' Assigned only after both sums succeed; an exception in either query leaves the
            ' result at 0.
            JF = dJF
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Function

    '贷方合计
    Public Shared Function DF(ByVal cKeMuCode As String, ByVal dEndDate As DateTime) As Double
        Dim wheredate As String = "dDate<" + DataBase.getDate(dEndDate)
        Return DF(cKeMuCode, wheredate)
    End Function
    Public Shared Function DF(ByVal cKeMuCode As String, ByVal dDate1 As DateTime, ByVal dDate2 As DateTime) As Double
        Dim wheredate As String = "dDate>=" + DataBase.getDate(dDate1) + " and dDate<=" + DataBase.getDate(dDate2)
        Return DF(cKeMuCode, wheredate)
    End Function
    ''' <summary>
    ''' Credits are payments, other payments and transfers, all matched on cKeMuCode only, which
    ''' mirrors the cKeMuCode2 side counted in JF.
    ''' </summary>
    Public Shared Function DF(ByVal cKeMuCode As String, ByVal WhereDate As String) As Double
        Try
            Dim where1 As String
            Dim sql As String   '定义SQL语句

            where1 = "cKeMuCode='" + Replace(cKeMuCode, "'", "''") + "'"
            If WhereDate <> "" Then
                where1 = where1 + " and " + WhereDate
            End If

            '付款单/其它付款单/现金银行转帐单
            sql = "select sum(iMoney) from CaiWuOrder where " + where1 + _
                  " and cVouchType in('" + Model.Constant.VouchType.A20_付款单 + "','" + Model.Constant.VouchType.A22_其它付款单 + "','" + Model.Constant.VouchType.A23_现金银行转帐单 + "')"
            DF = ConvertData.todbl(DataBase.execCmd(sql))

        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Function

    '格式化字段值
    Public Shared Sub FormatDataTableItem(ByVal dr As DataRow, ByVal ColumnName As String)
        Try
            ' Zero amounts become DBNull so the grid shows an empty cell; other values are rounded
            ' to two decimals.
            If ConvertData.todbl(dr(ColumnName)) = 0 Then
                dr(ColumnName) = DBNull.Value
            Else
                dr(ColumnName) = ConvertData.FormatNumber(ConvertData.todbl(dr(ColumnName)), 2, "0.00")
            End If
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Sub

    '计算上级科目的值
    Public Shared Sub ComputeParentKeMuData(ByVal dt As DataTable)
        Dim dr As DataRow
        For Each dr In dt.Rows
            ' Each non-leaf row gets, in each Double column, the sum over leaf rows whose code
            ' starts with its own code. Parent 1002 with leaves 100201 (期初 100) and 100202 (期初 50)
            ' gets 期初 150. Leaf rows must be filled first, and this must run before formatting
            ' turns zeros into DBNull.
            If ConvertData.tostr(dr("是否末级"), True).ToLower() = False.ToString().ToLower() Then
                Dim strKeMuCode As String = ConvertData.tostr(dr("科目编码"), True)
                Dim where As String = "科目编码 like '" + strKeMuCode + "%' and 是否末级=1"
                ' Every amount column (期初, 借方, 贷方, 余额, whichever the report has) is summed.
                For Each col As DataColumn In dt.Columns
                    ' The 是否末级 column is Boolean and the code columns are strings, so only amount
                    ' columns are overwritten.
                    If col.DataType Is GetType(Double) Then dr(col) = ConvertData.todbl(dt.Compute("sum(" + col.ColumnName + ")", where))
                Next
            End If
        Next
    End Sub

    '打印预览/导出数据
    Public Shared Sub PrintOrExport(ByVal frm As Form, ByVal dg1 As DataGridView, ByVal bExport As Boolean)
        ' An empty grid shows a message and does nothing else.
        If dg1.RowCount = 0 Then
            Debug.myMsg("没有数据", "提示")
            Exit Sub
        End If
        Try
            ' The grid must be bound to a DataView; ToTable copies the rows as the view currently
            ' sorts and filters them. The print layout is chosen by the form's type name.
            Dim dt As DataTable = CType(dg1.DataSource, DataView).ToTable
            If bExport Then
                ExportExcel.DataToExcel.toExcel(dt)
            Else
                Print.Preview.Begin(frm.GetType.ToString, Nothing, dt)
            End If
        Catch ex As Exception
            Debug.myMsg(ex.Message, "提示")
        End Try
    End Sub

End Class
