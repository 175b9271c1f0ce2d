' Layout 3: as rptQUARORIO, for returns (quantities and amounts come negated).
Public Class rptSITZ_2 : Inherits rptQUARORIO
    Sub New()
        fTitle.Text = "仕入返品伝票"
    End Sub
End Class
