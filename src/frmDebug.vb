' Raw rows of the query (F12).
Public Class frmDebug : Inherits Form
    ''' <summary>
    ''' Read-only grid filling the whole form for viewing rows.
    ''' </summary>
    Friend WithEvents DataGridView1 As DataGridView

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        DataGridView1 = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True}
        Controls.Add(DataGridView1)
        ClientSize = New Drawing.Size(1000, 600)
        StartPosition = FormStartPosition.CenterScreen
        Text = "デバッグ"
    End Sub
End Class
