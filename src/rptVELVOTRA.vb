' Layout 4: returns slip with both addresses, tax by rate and the slip total; 15 lines a page.
Public Class rptVELVOTRA : Inherits rptQUARORIO
    Sub New()
        fTitle.Text = "仕入返品伝票"
        RowsPerPage = 15
        For Each p In {"TENPO_", "SIIRE_"}
            Dim x = If(p = "TENPO_", 0, 54)
            With PageHeader
                .Lbl(1, x, "〒") : .Add(1, x + 2, p & "ZIPCD") : .Add(2, x, p & "ADDR1", w:=50) : .Add(3, x, p & "ADDR2", w:=50)
                .Lbl(4, x, "TEL") : .Add(4, x + 4, p & "TEL") : .Lbl(4, x + 20, "FAX") : .Add(4, x + 24, p & "FAX")
            End With
        Next
        With GroupFooter
            .Lbl(2, 62, "消費税(") : .Add(2, 70, "ZEIRITU_NM", w:=22) : .Add(2, 94, "TAXKIN", "#,##0", 12)
            .Lbl(3, 62, "伝票合計") : .Add(3, 94, "TDKEIN", "#,##0", 12)
        End With
    End Sub
End Class
