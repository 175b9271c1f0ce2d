Namespace Global.cntHaedPanel

    ' The header: title (0), program id (1) and version (2).
    Public Class cntHaedPanel
        Inherits UserControl
        Private ReadOnly mstrName(2) As String
        ''' <summary>
        ''' Font.FontFamily is the control's own font at construction, enlarged to 14.
        ''' </summary>
        Private ReadOnly mlblTitle As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleLeft, .Font = New Drawing.Font(Font.FontFamily, 14)}
        Private ReadOnly mlblPGM As New Label With {.Dock = DockStyle.Right, .Width = 200, .TextAlign = Drawing.ContentAlignment.MiddleRight}

        Public Sub New()
            Dock = DockStyle.Top
            Height = 40
            BackColor = Drawing.Color.SteelBlue
            ForeColor = Drawing.Color.White
            ' The right-docked label is added last, so it docks first and the title fills what
            ' remains.
            Controls.AddRange({mlblTitle, mlblPGM})
        End Sub

        Public Property mcntHP_NAME(ByVal intIndex As Integer) As String
            Get
                Return mstrName(intIndex)
            End Get
            Set(ByVal value As String)
                ' Each set redraws both labels from all three slots, so the order of setting does
                ' not matter; an unset slot prints as empty, so setting only 1 = H0311MT gives
                ' "H0311MT  ".
                mstrName(intIndex) = value
                mlblTitle.Text = mstrName(0)
                mlblPGM.Text = mstrName(1) & "  " & mstrName(2)
            End Set
        End Property
    End Class

End Namespace
