Namespace Global.cntFkeyPanel

    ' The function keys F1-F12, a message line and a progress bar.
    Public Class cntFkeyPanel
        Inherits UserControl
        Public mcntFPstrMsg As String = ""
        Public mcntFPintPbar(1) As Integer
        ''' <summary>
        ''' Slots 1 to 12 hold the buttons; slot 0 is left empty so the index equals the key number.
        ''' </summary>
        Public ReadOnly mbtnF(12) As Button
        ''' <summary>
        ''' Fourteen flags, but only 1 to 12 have a button, so setting 13 just stores the flag.
        ''' </summary>
        Private ReadOnly mblnF_FUNC(13) As Boolean
        Private ReadOnly mlblMsg As New Label With {.Dock = DockStyle.Top, .Height = 22, .TextAlign = Drawing.ContentAlignment.MiddleLeft}
        Private ReadOnly mpbrBar As New ProgressBar With {.Dock = DockStyle.Top, .Height = 12}

        Public Sub New()
            Dim pnlKey As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
            For i As Integer = 1 To 12
                ' Every key starts disabled until mcntFPintF_FUNC enables it.
                mbtnF(i) = New Button With {.Width = 62, .Height = 40, .Enabled = False, .Margin = New Padding(1)}
                pnlKey.Controls.Add(mbtnF(i))
            Next
            Dock = DockStyle.Bottom
            Height = 80
            ' Docking runs from the last control added, so the message label takes the top, the
            ' bar goes under it and the key panel fills the rest.
            Controls.AddRange({pnlKey, mpbrBar, mlblMsg})
        End Sub

        ' Key intIndex (1-12 on the buttons) enabled or not.
        Public Property mcntFPintF_FUNC(ByVal intIndex As Integer) As Boolean
            Get
                Return mblnF_FUNC(intIndex)
            End Get
            Set(ByVal value As Boolean)
                mblnF_FUNC(intIndex) = value
                If intIndex <= 12 Then mbtnF(intIndex).Enabled = value
            End Set
        End Property

        ' 5: shows mcntFPstrMsg, 6: the progress bar (mcntFPintPbar(0) maximum, (1) value).
        Public Sub cntsubFP_Disp(ByVal intIndex As Integer)
            Select Case intIndex
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    mpbrBar.Maximum = mcntFPintPbar(0)
                    ' Clamping keeps Value within the range ProgressBar accepts: maximum 50 with
                    ' value 60 shows 50.
                    mpbrBar.Value = Math.Min(mcntFPintPbar(1), mpbrBar.Maximum)
            End Select
            ' Refresh repaints at once, so progress shows even during a loop that does not return
            ' to the message loop.
            mlblMsg.Refresh()
            mpbrBar.Refresh()
        End Sub
    End Class

End Namespace
