' Preview: shows the report's pages.
Public Class frmView : Inherits Form
    ''' <summary>
    ''' Fills the form and paints whatever document is assigned to it.
    ''' </summary>
    Friend WithEvents Viewer1 As GrapeCity.ActiveReports.Viewer.Win.Viewer

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Viewer1 = New GrapeCity.ActiveReports.Viewer.Win.Viewer With {.Dock = DockStyle.Fill}
        Controls.Add(Viewer1)
        ClientSize = New Drawing.Size(840, 960)
        StartPosition = FormStartPosition.CenterScreen
        Text = "プレビュー"
    End Sub
End Class
