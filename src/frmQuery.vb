''' <summary>
''' The reports' query dialog. dDate1 and dDate2 keep the dates of the last OK, so a report that
''' reruns its query without the dialog uses them.
''' </summary>
Friend Class frmQuery
    Friend dDate1 As Date
    Friend dDate2 As Date

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        dDate1 = dtpDate1.Value.Date
        dDate2 = dtpDate2.Value.Date
    End Sub
End Class
