Imports Common

Namespace BLL.Base
    ''' <summary>
    ''' Reads the chart of accounts from GradeBase and turns each row into a
    ''' Model.Base.GradeBase.Info.
    ''' </summary>
    Public Class GradeBase
        ''' <summary>The rows of GradeBase of that type, ordered by code.</summary>
        Public Function getInfoCollection(ByVal cGradeBaseType As String) As Model.Base.GradeBase.InfoCollection
            Dim ic As New Model.Base.GradeBase.InfoCollection
            ' The type goes in as parameter @p0. Sorting by cCode puts a parent before the codes
            ' that extend it, as 1002 comes before 100201 in the test ledger.
            Dim dt As DataTable = DataBase.getTable("select cCode, cName, bEnd, bCashBank from GradeBase where cGradeBaseType=@p0 order by cCode", cGradeBaseType)
            For Each dr As DataRow In dt.Rows
                ' Only cName passes through tostr, so a null name becomes ""; cCode, bEnd and
                ' bCashBank are assigned with no null handling.
                ic.Add(New Model.Base.GradeBase.Info With {.A03_cCode = dr("cCode"), .A04_cName = ConvertData.tostr(dr("cName")), .A06_bEnd = dr("bEnd"), .A07_bCashBank = dr("bCashBank")})
            Next
            Return ic
        End Function
    End Class
End Namespace
