Imports Npgsql

Namespace Common
    ''' <summary>
    ''' The program's database, PostgreSQL through Npgsql. New SQL names its values @p0, @p1, ...
    ''' and hands them in as parameters.
    ''' </summary>
    Public Class DataBase
        ''' <summary>Set by the main program before a report opens.</summary>
        Public Shared ConnectionString As String

        Private Shared Function getCommand(ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, New NpgsqlConnection(ConnectionString))
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            cmd.Connection.Open()
            Return cmd
        End Function

        ''' <summary>Runs sql and returns the first value of its first row, Nothing where there is none.</summary>
        Public Shared Function execCmd(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using cmd As NpgsqlCommand = getCommand(sql, values), cn As NpgsqlConnection = cmd.Connection
                Return cmd.ExecuteScalar
            End Using
        End Function

        Public Shared Function getTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using cmd As NpgsqlCommand = getCommand(sql, values), cn As NpgsqlConnection = cmd.Connection
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader)
                Return dt
            End Using
        End Function

        ''' <summary>A date literal for SQL, e.g. '2026-01-31'.</summary>
        Public Shared Function getDate(ByVal d As DateTime) As String
            Return "'" + d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) + "'"
        End Function
    End Class

    Public Class ConvertData
        ''' <summary>The value as text; Nothing and DBNull give "".</summary>
        Public Shared Function tostr(ByVal value As Object, Optional ByVal bTrim As Boolean = False) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If bTrim Then Return value.ToString.Trim
            Return value.ToString
        End Function

        ''' <summary>The value as a number; what is not a number gives 0.</summary>
        Public Shared Function todbl(ByVal value As Object) As Double
            If IsNumeric(value) Then Return CDbl(value)
            Return 0
        End Function

        ''' <summary>The value rounded to iDigits decimals, as text in the given format.</summary>
        Public Shared Function FormatNumber(ByVal value As Double, ByVal iDigits As Integer, ByVal format As String) As String
            Return Math.Round(value, iDigits, MidpointRounding.AwayFromZero).ToString(format)
        End Function
    End Class

    Public Class Debug
        Public Shared Sub myMsg(ByVal msg As String, ByVal title As String)
            MessageBox.Show(msg, title)
        End Sub
    End Class
End Namespace

Namespace Common.Print
    ''' <summary>
    ''' Print preview of a table: its column headers at the top of every page, then its rows, over
    ''' as many pages as they need.
    ''' </summary>
    Public Class Preview
        Private dt As DataTable
        Private iRow As Integer

        ''' <summary>setting: the layout saved for formName; Nothing prints the table plainly.</summary>
        Public Shared Sub Begin(ByVal formName As String, ByVal setting As Object, ByVal dt As DataTable)
            Dim p As New Preview With {.dt = dt}
            Dim doc As New Printing.PrintDocument With {.DocumentName = formName}
            AddHandler doc.BeginPrint, Sub() p.iRow = 0
            AddHandler doc.PrintPage, AddressOf p.PrintPage
            Using dlg As New PrintPreviewDialog With {.Document = doc}
                dlg.ShowDialog()
            End Using
        End Sub

        Private Sub PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
            Dim r As Rectangle = e.MarginBounds
            Dim h As Single = SystemFonts.DefaultFont.GetHeight(e.Graphics) + 4
            Dim y As Single = r.Top
            DrawLine(e.Graphics, r, y, (From c As DataColumn In dt.Columns Select CObj(c.ColumnName)).ToArray)
            y += h
            e.Graphics.DrawLine(Pens.Black, r.Left, y - 2, r.Right, y - 2)
            Do While iRow < dt.Rows.Count AndAlso y + h <= r.Bottom
                DrawLine(e.Graphics, r, y, dt.Rows(iRow).ItemArray)
                y += h
                iRow += 1
            Loop
            e.HasMorePages = iRow < dt.Rows.Count
        End Sub

        Private Sub DrawLine(ByVal g As Graphics, ByVal r As Rectangle, ByVal y As Single, ByVal values() As Object)
            Dim w As Single = r.Width / values.Length
            For i As Integer = 0 To values.Length - 1
                g.DrawString(ConvertData.tostr(values(i)), SystemFonts.DefaultFont, Brushes.Black, New RectangleF(r.Left + i * w, y, w, SystemFonts.DefaultFont.GetHeight(g)))
            Next
        End Sub
    End Class
End Namespace

Namespace Common.ExportExcel
    ''' <summary>
    ''' Export of a table to a file that Excel opens: CSV in UTF-8 with a byte-order mark, so that
    ''' Chinese text survives.
    ''' </summary>
    Public Class DataToExcel
        Public Shared Sub toExcel(ByVal dt As DataTable)
            Using dlg As New SaveFileDialog With {.Filter = "CSV (*.csv)|*.csv", .DefaultExt = "csv"}
                If dlg.ShowDialog <> DialogResult.OK Then Exit Sub
                Dim lines As New List(Of String)
                lines.Add(CsvLine((From c As DataColumn In dt.Columns Select CObj(c.ColumnName)).ToArray))
                For Each dr As DataRow In dt.Rows
                    lines.Add(CsvLine(dr.ItemArray))
                Next
                IO.File.WriteAllLines(dlg.FileName, lines, Text.Encoding.UTF8)
            End Using
        End Sub

        Private Shared Function CsvLine(ByVal values() As Object) As String
            Return String.Join(",", From v In values Select """" + ConvertData.tostr(v).Replace("""", """""") + """")
        End Function
    End Class
End Namespace
