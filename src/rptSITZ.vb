Imports GrapeCity.ActiveReports
' 仕入伝票 (layout 0): product or department lines with cost and, unless 上代印字しない, retail prices.
Public Class rptSITZ : Inherits SectionReport
    Sub New()
        ' Read once here, so gbln上代印字しない must be set before the report is created.
        Dim u = Not gbln上代印字しない
        PageHeader.Lbl(0, 46, "仕入伝票")
        With GroupHeader
            .DataField = "KUBN,TENPO,SIIRE,DDATE,DENP"
            .Lbl(0, 0, "店舗") : .Add(0, 6, "TENPO") : .Add(0, 12, "TENPO_NM", w:=36)
            .Lbl(0, 52, "仕入先") : .Add(0, 60, "SIIRE") : .Add(0, 68, "SIIRE_NM", w:=36)
            .Lbl(1, 0, "伝票日付") : .Add(1, 10, "DDATE", "0000/00/00") : .Lbl(1, 24, "伝票番号") : .Add(1, 34, "DENP")
            .Lbl(1, 52, "担当者") : .Add(1, 60, "TANTO_NM", w:=30) : .Lbl(2, 0, "備考") : .Add(2, 6, "MEMO", w:=90)
            .Lbl(3, 1, "行") : .Lbl(3, 4, "商品ｺｰﾄﾞ/部門ｺｰﾄﾞ") : .Lbl(3, 23, "商品名/部門名")
            .Lbl(3, 48, "数量") : .Lbl(3, 57, "原単価") : .Lbl(3, 68, "原価金額")
            ' Hiding covers these header labels and the matching detail fields; the footer has no
            ' retail totals.
            .Lbl(3, 81, "売単価").Visible = u : .Lbl(3, 92, "売価金額").Visible = u
            ' 100 dashes reach the end of the widest column, UKEIN at 88 plus 12.
            .Lbl(4, 0, New String("-"c, 100))
        End With
        Detail.Add(0, 0, "GYO", "0", 3)
        ' Kept so the Format handler can rebind these two columns for each row.
        Dim j = Detail.Add(0, 4, "JAN", w:=13), n = Detail.Add(0, 18, "JAN_NM", w:=26)
        Detail.Add(0, 45, "KOSU", "#,##0", 7) : Detail.Add(0, 53, "DKINN", "#,##0.00", 10) : Detail.Add(0, 64, "DKEIN", "#,##0", 12)
        Detail.Add(0, 77, "UKINN", "#,##0.00", 10).Visible = u : Detail.Add(0, 88, "UKEIN", "#,##0", 12).Visible = u
        ' FLG_NM 0 shows the department code and name, anything else the product's; both branches
        ' set the fields because the binding carries over to later rows.
        AddHandler Detail.Format, Sub(r) If r("FLG_NM") = 0 Then j.DataField = "BUMON" : n.DataField = "BUMON_NM" Else j.DataField = "JAN" : n.DataField = "JAN_NM"
        GroupFooter.Lbl(0, 0, New String("-"c, 100)) : GroupFooter.Lbl(1, 18, "合計")
        GroupFooter.Add(1, 45, "KOSU", "#,##0", 7, True) : GroupFooter.Add(1, 64, "DKEIN", "#,##0", 12, True)
    End Sub
End Class
