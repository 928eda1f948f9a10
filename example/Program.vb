''' <summary>
''' The main program's part: sets the connection from CASHBANK_DB and opens the report whose id
''' (A01 to A04) is the first argument.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Common.DataBase.ConnectionString = Environment.GetEnvironmentVariable("CASHBANK_DB")
        For Each id As CashBankReport.Forms In [Enum].GetValues(GetType(CashBankReport.Forms))
            If args.Length > 0 AndAlso id.ToString.StartsWith(args(0)) Then
                Application.Run(CashBankReport.Report.CreateForm(id))
                Exit Sub
            End If
        Next
        Console.Error.WriteLine("usage: Example.exe A01|A02|A03|A04")
    End Sub
End Module
