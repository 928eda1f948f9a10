''' <summary>
''' Creates the report form for a Forms value. One balance form serves both the opening-balance
''' report (False) and the balance report (True); values not listed return Nothing.
''' </summary>
Public Class Report
    Public Shared Function CreateForm(ByVal FormId As Forms) As Windows.Forms.Form
        Select Case FormId
            Case Forms.A01现金银行期初余额
                Return New frmBalance(False)
            Case Forms.A02现金银行总帐
                Return New frmSum
            Case Forms.A03现金银行明细帐
                Return New frmDetail
            Case Forms.A04现金银行余额
                Return New frmBalance(True)
        End Select
        Return Nothing
    End Function
End Class
''' <summary>
''' 现金银行报表
''' </summary>
Public Enum Forms
    A01现金银行期初余额
    A02现金银行总帐
    A03现金银行明细帐
    A04现金银行余额
End Enum
