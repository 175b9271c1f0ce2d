Imports GrapeCity.ActiveReports
' 仕入伝票 (layout 1, base of layouts 2-4): lines with maker and part number, cost prices.
Public Class rptQUARORIO : Inherits SectionReport
    ''' <summary>
    ''' Protected, so layouts 2-4 can change the title and the date column's label text.
    ''' </summary>
    Protected fTitle, fDate As Field
    Sub New()
        fTitle = PageHeader.Lbl(0, 46, "仕入伝票")
        With GroupHeader
            ' Rows must come sorted by these columns; a change in any of them starts a new slip.
            .DataField = "KUBN,TENPO,SIIRE,DDATE,DENP"
            .Lbl(0, 0, "店舗") : .Add(0, 6, "TENPO") : .Add(0, 12, "TENPO_NM", w:=36)
            .Lbl(0, 52, "仕入先") : .Add(0, 60, "SIIRE") : .Add(0, 68, "SIIRE_NM", w:=36)
            ' fDate keeps the label, not the DDATE value field.
            fDate = .Lbl(1, 0, "伝票日付") : .Add(1, 10, "DDATE", "0000/00/00") : .Lbl(1, 24, "伝票番号") : .Add(1, 34, "DENP")
            .Lbl(1, 52, "担当者") : .Add(1, 60, "TANTO_NM", w:=30) : .Lbl(2, 0, "備考") : .Add(2, 6, "MEMO", w:=90)
            .Lbl(3, 1, "行") : .Lbl(3, 4, "商品ｺｰﾄﾞ") : .Lbl(3, 18, "メーカー名") : .Lbl(3, 33, "商品名") : .Lbl(3, 62, "品番")
            .Lbl(3, 78, "数量") : .Lbl(3, 87, "原単価") : .Lbl(3, 98, "原価金額")
            ' 106 dashes reach the end of the widest column, DKEIN at 94 plus its width of 12.
            .Lbl(4, 0, New String("-"c, 106))
        End With
        Detail.Add(0, 0, "GYO", "0", 3) : Detail.Add(0, 4, "JAN", w:=13) : Detail.Add(0, 18, "MAKER_NM", w:=14)
        Detail.Add(0, 33, "JAN_NM", w:=28) : Detail.Add(0, 62, "HINBAN", w:=12) : Detail.Add(0, 75, "KOSU", "#,##0", 7)
        Detail.Add(0, 83, "DKINN", "#,##0.00", 10) : Detail.Add(0, 94, "DKEIN", "#,##0", 12)
        GroupFooter.Lbl(0, 0, New String("-"c, 106)) : GroupFooter.Lbl(1, 62, "合計")
        ' True sums the column over the slip's rows.
        GroupFooter.Add(1, 75, "KOSU", "#,##0", 7, True) : GroupFooter.Add(1, 94, "DKEIN", "#,##0", 12, True)
    End Sub
End Class
