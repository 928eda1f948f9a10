Namespace Control
    ''' <summary>
    ''' The reports' toolbar. Its buttons start hidden; a form shows those it handles and tells
    ''' them apart by name in ItemClicked.
    ''' </summary>
    Public Class MyToolStrip
        Inherits ToolStrip

        Public Enum ToolStripState
            Normal
        End Enum

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Checked As Boolean
        Public Property Closed As Boolean
        Public Property State As ToolStripState

        Public T01_PrintPreview As ToolStripButton = AddButton("T01_PrintPreview", "打印预览")
        Public T02_Export As ToolStripButton = AddButton("T02_Export", "导出")
        Public T13_Filter As ToolStripButton = AddButton("T13_Filter", "查询")
        Public T20_Refresh As ToolStripButton = AddButton("T20_Refresh", "刷新")
        Public T21_Exit As ToolStripButton = AddButton("T21_Exit", "退出")

        Private Function AddButton(ByVal name As String, ByVal text As String) As ToolStripButton
            Dim b As New ToolStripButton(text) With {.Name = name, .Visible = False}
            Items.Add(b)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' The reports' grid. With AutoGenerateColumns off, a new DataSource keeps the grid's columns
    ''' and binds them by name. Mono's DataGridView drops the columns that an earlier binding made,
    ''' so they are made anew as plain columns before the source changes.
    ''' </summary>
    Public Class MyDataGridView
        Inherits DataGridView

        Public Shadows Property DataSource As Object
            Get
                Return MyBase.DataSource
            End Get
            Set(ByVal value As Object)
                If Not AutoGenerateColumns Then
                    Dim kept() As DataGridViewColumn = (From c As DataGridViewColumn In Columns Select New DataGridViewTextBoxColumn With {.Name = c.Name, .DataPropertyName = c.DataPropertyName, .HeaderText = c.HeaderText, .ReadOnly = c.ReadOnly}).ToArray
                    MyBase.DataSource = Nothing
                    Columns.Clear()
                    Columns.AddRange(kept)
                End If
                MyBase.DataSource = value
            End Set
        End Property
    End Class
End Namespace
