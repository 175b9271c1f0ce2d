Imports clsCommDB
Imports Oracle.DataAccess.Client

' The range dialog: the rows, check box and keys that the screen definition names. Each enabled
' key, pressed or clicked, raises Frmプリント範囲_Out.
Public Class frmTemplate
    Inherits Form

    ''' <summary>
    ''' Initial From and To of a range row, stored at the row's No; gudt項目Data has slots 0 to 20, so
    ''' a No outside that range throws.
    ''' </summary>
    Public Structure 項目Data
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
    End Structure

    Public Structure 画面定義
        Public Xmlプリンター As String
    End Structure

    ''' <summary>
    ''' Filled from the company's TAXMF row and left zero when there is none.
    ''' </summary>
    Public Structure TaxmfInfo
        Public mintZDATE As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal
    End Structure

    Public Event Frmプリント範囲_Out(ByVal KeyIndex As Integer)

    Public CntHP As New Global.cntHaedPanel.cntHaedPanel
    Public CntFP As New Global.cntFkeyPanel.cntFkeyPanel
    ''' <summary>
    ''' Indexed by key number; set it before the form loads, or call subFkey_Function after a
    ''' change, since only that copies it to the buttons.
    ''' </summary>
    Public Fkey(13) As Boolean
    Public gudt項目Data(20) As 項目Data
    Public mXml画面定義 As 画面定義
    Public gudtTaxmfInfo As TaxmfInfo
    Public gintSyohnTenpoLock As Integer

    ''' <summary>
    ''' With As New, VB gives each declared name its own TextBox.
    ''' </summary>
    Friend txt店舗From, txt店舗To, txt日付From, txt日付To, txt仕入先From, txt仕入先To, txt委託From, txt委託To As New TextBox
    Friend txt担当者From, txt担当者To, txtレポートFrom, txtレポートTo, txt年月日From, txt年月日To As New TextBox
    Friend chk2_1 As New CheckBox With {.Text = "上代印字しない", .AutoSize = True}

    Public Sub New(ByVal objCommDB As mclsCommDB, ByVal strIniName As String)
        ' Maps a 範囲 element's 名称 to its pair of boxes; any other 名称 raises KeyNotFoundException.
        Dim dicRow As New Dictionary(Of String, TextBox()) From {{"店舗", {txt店舗From, txt店舗To}}, {"日付", {txt日付From, txt日付To}},
            {"仕入先", {txt仕入先From, txt仕入先To}}, {"委託", {txt委託From, txt委託To}}, {"担当者", {txt担当者From, txt担当者To}},
            {"レポート", {txtレポートFrom, txtレポートTo}}, {"年月日", {txt年月日From, txt年月日To}}}
        Dim xdoc As XDocument = XDocument.Load(strIniName)
        Dim intTop As Integer = 56

        With xdoc.Root
            ' These are module globals, so building the dialog also sets them for the rest of the
            ' program.
            gHeaderTitle = .Element("タイトル").Value
            gintRptType = CInt(.Element("レイアウト").Value)
            gintSyohnTenpoLock = CInt(.Element("商品店舗固定").Value)
            mXml画面定義.Xmlプリンター = .Element("プリンター").Value
            ' キー needs at least twelve comma-separated names, one per key in order; fewer makes
            ' the loop below throw.
            Dim strKey() As String = .Element("キー").Value.Split(","c)
            For i As Integer = 1 To 12
                CntFP.mbtnF(i).Text = "F" & i & vbNewLine & strKey(i - 1)
                ' A fresh copy per pass: VB's For variable is shared by all passes, so capturing i
                ' would give every button the value left after the loop.
                Dim intKey As Integer = i
                AddHandler CntFP.mbtnF(i).Click, Sub() subFkey_Press(intKey)
            Next

            ' Date rows show yyyy/MM/dd; their defaults are "0" and "9999/99/99".
            For Each xRow As XElement In .Elements("範囲")
                Dim txtRow() As TextBox = dicRow(xRow.@名称)
                ' 表示 0 hides the row, 1 shows From only, 2 shows From and To.
                Dim intShow As Integer = CInt(xRow.@表示)
                Dim blnDate As Boolean = xRow.@日付 = "1"
                With gudt項目Data(CInt(xRow.@No))
                    .mlngInitFrom = CLng(xRow.@From)
                    .mlngInitTo = CLng(xRow.@To)
                    ' Date rows format the number as 0000/00/00, so 12345678 becomes 1234/56/78; a
                    ' From of 0 stays "0".
                    txtRow(0).Text = If(blnDate And .mlngInitFrom <> 0, Format(.mlngInitFrom, "0000/00/00"), .mlngInitFrom.ToString)
                    txtRow(1).Text = If(blnDate, Format(.mlngInitTo, "0000/00/00"), .mlngInitTo.ToString)
                End With
                txtRow(0).Visible = intShow >= 1
                txtRow(1).Visible = intShow = 2
                txtRow(0).SetBounds(130, intTop, 110, 20)
                txtRow(1).SetBounds(270, intTop, 110, 20)
                Controls.AddRange({New Label With {.Text = xRow.@名称, .Visible = intShow >= 1, .Left = 30, .Top = intTop + 3},
                                   New Label With {.Text = "～", .Visible = intShow = 2, .Left = 246, .Top = intTop + 3, .Width = 20}, txtRow(0), txtRow(1)})
                ' Rows are 28 pixels apart, starting just below the 40-pixel header.
                intTop += 28
            Next
        End With
        chk2_1.Location = New Drawing.Point(130, intTop + 4)
        Controls.AddRange({chk2_1, CntHP, CntFP})
        CntHP.mcntHP_NAME(0) = gHeaderTitle

        ' The company's tax master and rounding modes.
        Using cmd As New OracleCommand With {.Connection = objCommDB.mcnnMate, .CommandText = "SELECT ZDATE, RITU1, RITU2, TAXHASU, DKINHASU, UKINHASU FROM TAXMF WHERE KAISYA = :P1"}
            ' Uses the module's company code, so gintIni会社 must be set before this constructor
            ' runs; binding is by position.
            cmd.Parameters.Add(New OracleParameter("P1", gintIni会社))
            Dim rdr As OracleDataReader = cmd.ExecuteReader()
            ' Only the first row is read; without one the tax info stays zero and the three
            ' rounding globals keep their values. A NULL column makes the conversion throw.
            If rdr.Read() Then
                gudtTaxmfInfo.mintZDATE = CInt(rdr(0))
                gudtTaxmfInfo.mdecRITU1 = CDec(rdr(1))
                gudtTaxmfInfo.mdecRITU2 = CDec(rdr(2))
                gint端数処理 = CInt(rdr(3))
                gintRound原価 = CInt(rdr(4))
                gintRound売価 = CInt(rdr(5))
            End If
            rdr.Close()
        End Using

        ' Height follows the rows: three rows end at intTop 140, giving 290.
        ClientSize = New Drawing.Size(780, intTop + 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ' Lets the form see F1-F12 before a focused text box does.
        KeyPreview = True
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        subFkey_Function()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' Keys.F1 to F12 are consecutive, so F5 becomes 5.
            subFkey_Press(e.KeyCode - Keys.F1 + 1)
        End If
    End Sub

    ' The keys' buttons follow Fkey.
    Public Sub subFkey_Function()
        For i As Integer = 1 To 12
            CntFP.mcntFPintF_FUNC(i) = Fkey(i)
        Next
    End Sub

    Private Sub subFkey_Press(ByVal intKey As Integer)
        ' A key whose Fkey flag is off is ignored, whether it comes from the keyboard or a button
        ' click.
        If Fkey(intKey) Then RaiseEvent Frmプリント範囲_Out(intKey)
    End Sub
End Class
