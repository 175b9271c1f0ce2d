' Layout 2: as rptQUARORIO, its DDATE column holds the posting date (S_DATE).
Public Class rptMELLEVEL : Inherits rptQUARORIO
    Sub New()
        fDate.Text = "計上日"
    End Sub
End Class
