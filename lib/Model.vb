Namespace Model.Constant
    ''' <summary>Values of GradeBase.cGradeBaseType.</summary>
    Public Class GradeBaseType
        Public Const A05_科目档案 As String = "科目档案"
    End Class

    ''' <summary>Values of CaiWuOrder.cVouchType.</summary>
    Public Class VouchType
        Public Const A19_收款单 As String = "收款单"
        Public Const A20_付款单 As String = "付款单"
        Public Const A21_其它收款单 As String = "其它收款单"
        Public Const A22_其它付款单 As String = "其它付款单"
        Public Const A23_现金银行转帐单 As String = "现金银行转帐单"
    End Class
End Namespace

Namespace Model.Base.GradeBase
    ''' <summary>One row of GradeBase.</summary>
    Public Class Info
        Public Property A03_cCode As String
        Public Property A04_cName As String
        ''' <summary>True for a leaf, an item with no children.</summary>
        Public Property A06_bEnd As Boolean
        ''' <summary>True for a cash or bank account.</summary>
        Public Property A07_bCashBank As Boolean
    End Class

    Public Class InfoCollection
        Inherits List(Of Info)

        ''' <summary>The items whose cash/bank flag equals bCashBank, in the same order.</summary>
        Public Function byCashBank(ByVal bCashBank As Boolean) As InfoCollection
            Dim ic As New InfoCollection
            ic.AddRange(FindAll(Function(i) i.A07_bCashBank = bCashBank))
            Return ic
        End Function
    End Class
End Namespace
