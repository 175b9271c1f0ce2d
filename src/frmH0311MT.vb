' Hosts a print-range dialog (frmTemplate) and turns its function-key requests into report output.
' Load sets up the shared database object, copies its XML settings into globals and creates the
' dialog. Shown opens the dialog modally and closes this form when the dialog returns. The dialog
' raises Frmプリント範囲_Out with a key index, and the handler routes it to preview, print, PDF, CSV or
' a debug grid. Each of these first calls GetPrintData, which builds parameterised Oracle SQL
' (MakeSQL and fncBind fill mlstParam, which GetToDataTable then consumes), runs it, and for
' report type 4 reshapes the rows per slip; gintRptType also picks the SQL columns, CSV columns
' and report class.
Option Explicit On

Imports System.Data.OleDb
Imports clsCommDB
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Viewer
Imports GrapeCity.ActiveReports.Export
Imports cntHaedPanel
Imports cntFkeyPanel
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

Public Class frmH0311MT

#Region "Default"
    ''' <summary>
    ''' Every other constructor chains here, so the designer components and the version string in
    ''' gstrVER are set up whichever overload is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        gstrVER = "Ver " & ProductVersion
    End Sub

    Public Sub New(ByVal strArg As String)
        Me.New()

    End Sub
    ''' <summary>
    ''' With a shared database object passed in, Load skips creating and starting its own and only
    ''' resets its path and program ID.
    ''' </summary>
    Public Sub New(ByVal objCommDB As mclsCommDB)
        Me.New()
        gobjCommDB = objCommDB
    End Sub
    Public Sub New(ByVal objCommDB As mclsCommDB, ByVal strArg As String)
        Me.New()
        gobjCommDB = objCommDB

    End Sub

#End Region

#Region "フォーム"
    ''' <summary>
    ''' Refers to the same dialog object as the global gFrmプリント範囲, so this form receives that
    ''' dialog's Load, Shown and Frmプリント範囲_Out events.
    ''' </summary>
    Private WithEvents mFrmプリント範囲 As frmTemplate

    ''' <summary>
    ''' Bind parameters collected by fncBind while MakeSQL builds the text. GetToDataTable moves
    ''' them into the command and empties the list, so SQL building and execution must happen in
    ''' that order, once per query.
    ''' </summary>
    Private mlstParam As New List(Of OracleParameter)

    'フォーム起動
    Private Sub frmH0311MT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strMsg As String = ""
        Dim strIniName As String

        ' Screen-definition file handed to the dialog's constructor below.
        strIniName = Application.StartupPath & "\INI\H0311MT_仕入印刷.xml"
        ' Without a shared object, a new one is created and its common start-up is run. If
        ' start-up fails, a message is shown and End stops the whole process, not just this form.
        If gobjCommDB Is Nothing Then
            gobjCommDB = New mclsCommDB
            gobjCommDB.mstrPATH = Application.StartupPath
            gobjCommDB.mstrPGMID = gstrPGMID

            If Not gobjCommDB.pfc共通開始(Nothing) Then
                strMsg = "プログラム開始できませんでした。強制終了いたします。"
                MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If

        Else
            gobjCommDB.mstrPATH = Application.StartupPath
            gobjCommDB.mstrPGMID = gstrPGMID
        End If

        ' All of these globals come from the XML settings, and later code reads several of them,
        ' e.g. the CSV write paths, gstrIniPDF_PATH and glngIni担当者 for the output log.
        With gobjCommDB
            gintIni会社 = .Xml初期設定.Xml会社
            gintIni店舗 = .Xml初期設定.Xml店舗
            gstrIni名称 = .Xml初期設定.Xml名称
            gintIni端末 = .Xml初期設定.Xml端末
            gstrIni端末名称 = .Xml初期設定.Xml端末名称
            glngIni担当者 = .Xml初期設定.Xml担当者
            gintInt複数起動 = .Xml初期設定.Xml複数起動
            gstrIniオラクル = .Xml初期設定.Xmlオラクル
            gstrIniCSV_READ_PATH = .Xml初期設定.XmlCSV_READ_PATH
            gstrIniCSV_READ_PATHLast = .Xml初期設定.XmlCSV_READ_PATHLast
            gintIniCSV_READ_Last = .Xml初期設定.XmlCSV_READ_Last
            gstrIniCSV_WRITE_PATH = .Xml初期設定.XmlCSV_WRITE_PATH
            gstrIniCSV_WRITE_PATHLast = .Xml初期設定.XmlCSV_WRITE_PATHLast
            gintIniCSV_WRITE_Last = .Xml初期設定.XmlCSV_WRITE_Last
            gstrIniEXCEL_PATH = .Xml初期設定.XmlEXCEL_PATH
            gstrIniPDF_PATH = .Xml初期設定.XmlPDF_PATH
            gstrIniLOG_PATH = .Xml初期設定.XmlLOG_PATH
            gstrIniLOG = .Xml初期設定.XmlLOG
            gintIni端末Level = .Xml初期設定.Xml端末Level
            gintIni担当Level = .Xml初期設定.Xml担当Level
            gintIniメンテMode = .Xml初期設定.XmlメンテMode
            gblnIni実行chk = .Xml初期設定.Xml実行チェック
            gintIniSuperPassWord = .Xml初期設定.XmlSuperPassWord
            gintIniPrintNo = .Xml初期設定.XmlPrintNo
            gintIni検索 = .Xml初期設定.Xml検索
            gintIni処理店舗 = .Xml初期設定.Xml処理店舗
            gintIni週開始曜日 = .Xml初期設定.Xml週開始曜日
            gstrIniプリンター = .Xml初期設定.Xmlプリンター
            gintIni合計検証 = .Xml初期設定.Xml合計検証
            gintIni複数実行 = .Xml初期設定.Xml複数実行
            gintIni履歴実行 = .Xml初期設定.Xml履歴実行
            gintIniMATE = .Xml初期設定.XmlMATE
            gintIni発仕分配 = .Xml初期設定.Xml発仕分配
            gintIni伝票変更Pass = .Xml初期設定.Xml伝票変更Pass
            gintIni伝票削除Pass = .Xml初期設定.Xml伝票削除Pass
            gintIni下代表示 = .Xml初期設定.Xml下代表示

        End With

        ' The dialog is stored both in the global and in the WithEvents field, so the handlers
        ' below are attached before it is shown.
        gFrmプリント範囲 = New frmTemplate(gobjCommDB, strIniName)
        mFrmプリント範囲 = gFrmプリント範囲
        With gFrmプリント範囲
            ' Header panel name slots 1 and 2 show the program ID and the version string set in
            ' the constructor.
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .Text = " "

        End With

    End Sub

    'フォーム表示
    Private Sub frmH0311MT_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' ShowDialog blocks until the dialog closes (key 1 in the Out handler); this form then
        ' closes, so it lives only as long as the dialog does.
        gFrmプリント範囲.ShowDialog()
        Me.Close()
    End Sub
#End Region


#Region "CSV処理"
#Region "CSV書出"
    ''' <summary>
    ''' Output step for key 8. A status message is shown, then the shared object's save-file step is
    ''' configured and run. On status 0 the file is written in three steps (first line, column
    ''' titles, data rows), and a failed step stops the later ones. Statuses 1 and 2 and any other
    ''' value each show a different message and write nothing.
    ''' </summary>
    Private Sub subＣＳＶ書出処理(ByRef dtbTable As DataTable)
        Dim intStatus As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' A setting of 1 opens the dialog at the folder used last; any other value uses the
        ' configured folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' Default name is the stripped title, an underscore, the program ID and ".csv", e.g.
        ' "ABC_" followed by the ID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0
                If fncCSV_Write_Head() Then
                    If fncCSV_Write_Item(dtbTable) Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' The chosen folder is remembered only after every row was written. The
                        ' global is only updated in memory here.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select


    End Sub
    ''' <summary>
    ''' Writes the stripped title with the program ID in parentheses, then the column titles. This
    ''' first call passes False to pfcCSV_Write_Item, and every later call passes True. Returns
    ''' False if either write fails; the generic error message is shown only for the first write,
    ''' since fncCSV_Write_Title shows its own.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strWork As String
        strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbNewLine
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If
    End Function

    ''' <summary>
    ''' Column titles must match the field order in fncCSV_Write_Item. Type 0 has code/name, cost
    ''' and selling prices and amounts. Every other type has maker name, product name and part
    ''' number instead, with no selling fields. Both lines end with a comma after 備考, as the data
    ''' lines do.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strWork As String
        strWork = ""
        strWork = strWork & "区分ｺｰﾄﾞ,店舗ｺｰﾄﾞ,店舗名称"
        strWork = strWork & ",仕入先ｺｰﾄﾞ,仕入先名称,伝票日付,伝票番号,伝票行番号"
        If gintRptType = 0 Then
            strWork = strWork & ",商品ｺｰﾄﾞ/部門ｺｰﾄﾞ,商品名/部門名,数量,原単価,原価金額,売単価,売価金額,備考,"
        Else
            strWork = strWork & ",商品ｺｰﾄﾞ,メーカー名,商品名,品番,数量,原単価,原価金額,備考,"
        End If
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If
    End Function

    ''' <summary>
    ''' Writes one comma-joined line per row, in table order, using ToString on each field. On the
    ''' first failed write it shows the message, returns False and stops, leaving the later rows
    ''' unwritten. An empty table writes no lines and returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item(ByRef dtbTable As DataTable) As Boolean
        Dim strWork As String

        fncCSV_Write_Item = True

        ' The progress bar maximum is the row count, and the current value counts up one per row,
        ' e.g. 3 of 40 after the third row.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = dtbTable.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        For Each dtbRow As DataRow In dtbTable.Rows
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) += 1


            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            strWork = ""
            strWork = strWork & dtbRow.Item("KUBN").ToString & ","
            strWork = strWork & dtbRow.Item("TENPO").ToString & ","
            strWork = strWork & dtbRow.Item("TENPO_NM").ToString & ","
            strWork = strWork & dtbRow.Item("SIIRE").ToString & ","
            strWork = strWork & dtbRow.Item("SIIRE_NM").ToString & ","
            strWork = strWork & dtbRow.Item("DDATE").ToString & ","
            strWork = strWork & dtbRow.Item("DENP").ToString & ","
            strWork = strWork & dtbRow.Item("GYO").ToString & ","
            strWork = strWork & dtbRow.Item("JAN").ToString & ","
            ' Type 0 writes only the name after the code. Other types write maker, name and part
            ' number, matching their title line.
            If gintRptType = 0 Then
                strWork = strWork & dtbRow.Item("JAN_NM").ToString & ","
            Else
                strWork = strWork & dtbRow.Item("MAKER_NM").ToString & ","
                strWork = strWork & dtbRow.Item("JAN_NM").ToString & ","
                strWork = strWork & dtbRow.Item("HINBAN").ToString & ","
            End If

            strWork = strWork & dtbRow.Item("KOSU").ToString & ","
            strWork = strWork & dtbRow.Item("DKINN").ToString & ","
            strWork = strWork & dtbRow.Item("DKEIN").ToString & ","
            ' Selling unit price and amount exist only in the type 0 layout.
            If gintRptType = 0 Then
                strWork = strWork & dtbRow.Item("UKINN").ToString & ","
                strWork = strWork & dtbRow.Item("UKEIN").ToString & ","
            End If

            strWork = strWork & dtbRow.Item("MEMO").ToString & ","
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) Then
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                fncCSV_Write_Item = False
                Exit For
            End If
        Next

    End Function

#End Region
#End Region

#Region "プリント範囲"
    ''' <summary>
    ''' The same key set is applied to the footer panel flags and the dialog's Fkey array: keys 1,
    ''' 3, 5, 6, 7, 8 and 13 on, key 12 off. The Out handler still has a branch for 12.
    ''' </summary>
    Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFrmプリント範囲.Load
        With mFrmプリント範囲.CntFP
            .mcntFPintF_FUNC(1) = True
            .mcntFPintF_FUNC(3) = True
            .mcntFPintF_FUNC(5) = True
            .mcntFPintF_FUNC(6) = True
            .mcntFPintF_FUNC(7) = True
            .mcntFPintF_FUNC(8) = True
            .mcntFPintF_FUNC(12) = False
            .mcntFPintF_FUNC(13) = True
        End With
        With mFrmプリント範囲
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = False
            .Fkey(13) = True
        End With
    End Sub
    Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFrmプリント範囲.Shown
    End Sub
    ''' <summary>
    ''' KeyIndex is the function key pressed in the dialog. 1 closes the dialog, which ends Shown
    ''' and this form. 3 does nothing here. 5 previews, 6 prints, 7 writes a PDF, 8 writes a CSV and
    ''' 12 shows the raw rows. Every data branch acts only when GetPrintData returns a positive
    ''' count. The block after the Select runs for every key and undoes the wait cursor and the
    ''' disabled key 3.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal KeyIndex As Integer) Handles mFrmプリント範囲.Frmプリント範囲_Out
        ' A new table per key press, so columns added for type 4 never carry over to the next
        ' request.
        Dim dtbTable As New DataTable
        Dim intStatus As Integer
        Dim rpt入庫 As SectionReport
        Dim rpt入庫伝票 As SectionReport
        Dim strPrinterName As String
        Dim rpt返品 As SectionReport
        Select Case KeyIndex
            Case 1
                gFrmプリント範囲.Close()
            Case 3
            Case 5
                ' Progress is fixed at 60 of 100 while the layout is built, and reset to 0 once
                ' the viewer closes.
                If 0 < GetPrintData(dtbTable) Then
                    With gFrmプリント範囲.CntFP
                        .mcntFPstrMsg = "印刷レイアウト作成中　・・・　"
                        .cntsubFP_Disp(5)
                        .mcntFPintPbar(0) = 100
                        .mcntFPintPbar(1) = 60
                        .cntsubFP_Disp(6)
                        .Refresh()
                    End With
                    ' gintRptType 1 to 4 each pick their own report class, and any other value, 0
                    ' included, falls back to rptSITZ. The same choice is repeated in the print
                    ' and PDF branches.
                    If gintRptType = 1 Then
                        rpt入庫 = New rptQUARORIO()
                    ElseIf gintRptType = 2 Then
                        rpt入庫 = New rptMELLEVEL()
                    ElseIf gintRptType = 3 Then
                        rpt入庫 = New rptSITZ_2()
                    ElseIf gintRptType = 4 Then
                        rpt入庫 = New rptVELVOTRA()
                    Else

                        rpt入庫 = New rptSITZ()
                    End If
                    rpt入庫.DataSource = dtbTable
                    ' The viewer on frmView is given the report's document, the report is run, and
                    ' the viewer is shown modally, so the status reset below waits for the viewer
                    ' to close.
                    frmView.Viewer1.Document = rpt入庫.Document
                    rpt入庫.Run()
                    frmView.ShowDialog()
                    With gFrmプリント範囲.CntFP
                        .mcntFPstrMsg = ""
                        .cntsubFP_Disp(5)
                        .mcntFPintPbar(1) = 0
                        .cntsubFP_Disp(6)
                        .Refresh()
                    End With
                End If

            Case 6

                If 0 < GetPrintData(dtbTable) Then
                    If gintRptType = 1 Then
                        rpt入庫伝票 = New rptQUARORIO()
                    ElseIf gintRptType = 2 Then
                        rpt入庫伝票 = New rptMELLEVEL()
                    ElseIf gintRptType = 3 Then
                        rpt入庫伝票 = New rptSITZ_2()
                    ElseIf gintRptType = 4 Then
                        rpt入庫伝票 = New rptVELVOTRA()
                    Else
                        rpt入庫伝票 = New rptSITZ()
                    End If

                    rpt入庫伝票.DataSource = dtbTable
                    ' The printer name comes from the dialog's screen definition, trimmed, and
                    ' passes through fncCheckPrinter before being assigned.
                    strPrinterName = Trim(gFrmプリント範囲.mXml画面定義.Xmlプリンター)
                    rpt入庫伝票.Document.Printer.PrinterName = fncCheckPrinter(strPrinterName)
                    rpt入庫伝票.Run(True)

                    ' Sends the generated document to the printer set above.
                    GrapeCity.ActiveReports.PrintExtension.Print(rpt入庫伝票.Document, False, False, True)
                    ' Log entry: program ID, stripped title, the label, the document serial padded
                    ' to eight digits (42 becomes "00000042") and the staff number with the
                    ' "####0" format (7 becomes "7").
                    gobjCommDB.psbログ出力(gstrPGMID & "," & Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ ,文書管理連番 :" & Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " & Format(glngIni担当者, "####0"))

                    With gFrmプリント範囲.CntFP
                        .mcntFPstrMsg = "印刷を実行しました。"
                        .cntsubFP_Disp(5)
                        .mcntFPintPbar(1) = 0
                        .cntsubFP_Disp(6)
                        .Refresh()
                    End With
                End If

            Case 7
                If 0 < GetPrintData(dtbTable) Then
                    ' subPDFFile_Out runs the save dialog and shows its status message. Only
                    ' status 0 builds and exports the report, to the file name the shared object
                    ' holds after that dialog.
                    intStatus = subPDFFile_Out()
                    If intStatus = 0 Then
                        If gintRptType = 1 Then
                            rpt返品 = New rptQUARORIO()
                        ElseIf gintRptType = 2 Then
                            rpt返品 = New rptMELLEVEL()
                        ElseIf gintRptType = 3 Then
                            rpt返品 = New rptSITZ_2()
                        ElseIf gintRptType = 4 Then
                            rpt返品 = New rptVELVOTRA()
                        Else
                            rpt返品 = New rptSITZ()
                        End If
                        rpt返品.DataSource = dtbTable
                        rpt返品.Run()
                        PdfExport1.Export(rpt返品.Document, gobjCommDB.mstrCSV_Write_File_Name)
                        gobjCommDB.psbログ出力(gstrPGMID & "," & Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ ,文書管理連番 :" & Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " & Format(glngIni担当者, "####0"))
                    End If
                End If
            Case 8
                If 0 < GetPrintData(dtbTable) Then
                    subＣＳＶ書出処理(dtbTable)
                End If

            Case 12
                If 0 < GetPrintData(dtbTable) Then
                    ' Binds the query result, including the type 4 padding rows, to the debug
                    ' grid.
                    frmDebug.DataGridView1.DataSource = dtbTable
                    frmDebug.ShowDialog()
                End If
        End Select


        With gFrmプリント範囲
            .Refresh()
            .Cursor = Cursors.Default

            ' GetPrintData disables key 3 while it works, so it is turned back on and the key
            ' state re-applied here, for every key.
            .Fkey(3) = True


            .subFkey_Function()
        End With

    End Sub
    ''' <summary>
    ''' Reads the checkbox into gbln上代印字しない, builds the SQL before touching the UI (which also fills
    ''' mlstParam), shows 30 of 100 progress, sets the wait cursor and disables key 3. The return
    ''' value is the raw query count; for type 4 it stays the count before padding, though the table
    ''' handed back may then have more rows.
    ''' </summary>
    Private Function GetPrintData(ByRef dtbTable As DataTable) As Integer
        gbln上代印字しない = gFrmプリント範囲.chk2_1.Checked
        Dim strSQL As String = MakeSQL()
        With gFrmプリント範囲.CntFP
            .mcntFPstrMsg = "データの抽出中です　・・・　"
            .cntsubFP_Disp(5)
            .mcntFPintPbar(0) = 100
            .mcntFPintPbar(1) = 30
            .cntsubFP_Disp(6)
            .Refresh()
        End With
        With gFrmプリント範囲
            .Cursor = Cursors.WaitCursor
            .Fkey(3) = False
            .subFkey_Function()
        End With

        ' GetToDataTable returns -1 on error and 0 when no rows match. Both take this branch, each
        ' with its own message, and callers act only on a positive count.
        GetPrintData = GetToDataTable(strSQL, dtbTable)
        If GetPrintData <= 0 Then
            With gobjCommDB
                If GetPrintData < 0 Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = "データの抽出に失敗しました。"
                ElseIf .FncGET_MSG(15, 15) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.Cursor = Cursors.Default
        ElseIf gintRptType = 4 Then


            dtbTable.Columns("DKINN").ReadOnly = False
            dtbTable.Columns("UKINN").ReadOnly = False
            dtbTable.Columns("DKEIN").ReadOnly = False
            dtbTable.Columns("UKEIN").ReadOnly = False
            dtbTable.Columns("TAXKIN").ReadOnly = False
            dtbTable.Columns.Add("ZEIRITU_NM", GetType(String))
            ' Clone copies only the schema. Rows are imported slip by slip, keeping the query's
            ' row order inside each slip, with padding rows after each slip.
            Dim temp As DataTable = dtbTable.Clone()
            ' 匿名型の射影
            Dim groupsBySlip = dtbTable.AsEnumerable().GroupBy(Function(r) New With {Key .KUBN = CInt(r("KUBN")), Key .TENPO = CInt(r("TENPO")), Key .SIIRE = CInt(r("SIIRE")), Key .DDATE = CInt(r("DDATE")), Key .DENP = CInt(r("DENP"))})
            ' Each group is one slip: rows with the same KUBN, TENPO, SIIRE, DDATE and DENP. Key
            ' fields make the anonymous type compare by value, so equal values fall into one
            ' group.
            For Each slip In groupsBySlip

                Dim Amount5 As Decimal = 0
                Dim Amount8 As Decimal = 0
                Dim Amount10 As Decimal = 0
                Dim Rate5 As Decimal = 0
                Dim Rate8 As Decimal = 0
                Dim Rate10 As Decimal = 0
                ' The NVL defaults in the SQL keep these conversions from meeting DBNull.
                For Each row In slip
                    Dim Sdate As Integer = CInt(row("SSDATE"))
                    Dim Zkubn As Integer = CInt(row("TAXKUBN"))
                    Dim Kosu As Decimal = CDec(row("KOSU"))
                    Dim Dkin As Decimal = CDec(row("DKIN"))
                    Dim Ukin As Decimal = CDec(row("UKIN"))
                    ' Unit prices are copied to the price columns, and line amounts are recomputed
                    ' as unit price times quantity, rounded to whole units with the cost and
                    ' selling rounding modes. E.g. DKIN 120.5 and KOSU -3 (already negated by the
                    ' SQL) give -361.5 before rounding.
                    row("DKINN") = Dkin
                    row("UKINN") = Ukin
                    Dim Dkein As Decimal = Round(Dkin * Kosu, 0, gintRound原価)
                    Dim Ukein As Decimal = Round(Ukin * Kosu, 0, gintRound売価)
                    row("DKEIN") = Dkein
                    row("UKEIN") = Ukein
                    With gFrmプリント範囲
                        ' Rows whose SSDATE is before 20140401 go into the Amount5/Rate5 bucket
                        ' at a fixed 5. Later rows go into the Rate8 or Rate10 bucket, depending on
                        ' the tax master switch date. Rows with TAXKUBN 2 add to no bucket but are
                        ' still printed.
                        If Sdate < 20140401 Then
                            If Zkubn <> 2 Then
                                Amount5 = Amount5 + Dkein
                                Rate5 = 5
                            End If
                        Else
                            ' A switch date of 0 means no switch, so every row on or after the
                            ' fixed date uses RITU1. With a switch date of e.g. 20200101, a row
                            ' dated 20191231 goes to the Rate8 bucket and one dated 20200101 to
                            ' the Rate10 bucket. The rates come from the tax master, whatever the
                            ' variable names say.
                            If (.gudtTaxmfInfo.mintZDATE = 0) OrElse (.gudtTaxmfInfo.mintZDATE > Sdate) Then
                                If Zkubn <> 2 Then
                                    Amount8 = Amount8 + Dkein
                                    Rate8 = .gudtTaxmfInfo.mdecRITU1
                                End If
                            Else
                                If Zkubn <> 2 Then
                                    Amount10 = Amount10 + Dkein
                                    Rate10 = .gudtTaxmfInfo.mdecRITU2
                                End If
                            End If
                        End If
                    End With
                Next

                ' Tax per slip is the sum over the buckets whose rate was set. A rate stays 0 when
                ' no row (or only TAXKUBN 2 rows) reached its bucket, so that bucket adds no tax
                ' and no label.
                Dim taxUkein As Decimal = 0
                Dim zeirituNm As String = String.Empty
                If (Rate5 > 0) Then
                    taxUkein = taxUkein + AmountToTax(Amount5, Rate5)
                    ' Each used rate adds one decimal place and "% ", e.g. rates 5 and 8 give
                    ' "5.0% 8.0% ".
                    zeirituNm += Rate5.ToString("0.0") + "% "
                End If

                If (Rate8 > 0) Then
                    taxUkein = taxUkein + AmountToTax(Amount8, Rate8)
                    zeirituNm += Rate8.ToString("0.0") + "% "
                End If

                If (Rate10 > 0) Then
                    taxUkein = taxUkein + AmountToTax(Amount10, Rate10)
                    zeirituNm += Rate10.ToString("0.0") + "% "
                End If
                ' Every row of the slip gets the same recomputed TAXKIN, replacing the value from
                ' the query, and the rate label with ")" appended, e.g. "5.0% 8.0% )", or just ")"
                ' when no bucket was used. lastRow is always set after this loop, because a group
                ' has at least one row.
                Dim lastRow As DataRow = Nothing
                For Each row In slip
                    row("TAXKIN") = taxUkein
                    row("ZEIRITU_NM") = zeirituNm + ")"
                    temp.ImportRow(row)
                    lastRow = row
                Next

                ' Pads each slip to a multiple of 15 lines: n = 15 - count Mod 15. A count of 17
                ' gives 2 Mod 15 = 2, so n = 13 and the slip fills 30 lines. A count of 15 gives n
                ' = 15, which fails the test, so no rows are added.
                Dim count As Integer = Enumerable.Count(slip)
                Const MAX_ROW_COUNT As Integer = 15

                Dim n As Integer = MAX_ROW_COUNT - (count Mod MAX_ROW_COUNT)

                If n < MAX_ROW_COUNT Then

                    For Each i As Integer In Enumerable.Range(0, n)
                        '空行の追加
                        Dim blankRow As DataRow = temp.NewRow()
                        blankRow("KUBN") = slip.Key.KUBN
                        blankRow("TENPO") = slip.Key.TENPO
                        blankRow("SIIRE") = slip.Key.SIIRE
                        blankRow("DDATE") = slip.Key.DDATE
                        blankRow("DENP") = slip.Key.DENP
                        blankRow("TENPO_NM") = lastRow("TENPO_NM")
                        blankRow("SIIRE_NM") = lastRow("SIIRE_NM")
                        blankRow("TANTO_NM") = lastRow("TANTO_NM")
                        blankRow("MEMO") = lastRow("MEMO")
                        blankRow("TDKEIN") = lastRow("TDKEIN")
                        blankRow("TAXKIN") = lastRow("TAXKIN")
                        blankRow("ZEIRITU_NM") = lastRow("ZEIRITU_NM")
                        blankRow("TENPO_ZIPCD") = lastRow("TENPO_ZIPCD")
                        blankRow("TENPO_ADDR1") = lastRow("TENPO_ADDR1")
                        blankRow("TENPO_ADDR2") = lastRow("TENPO_ADDR2")
                        blankRow("TENPO_TEL") = lastRow("TENPO_TEL")
                        blankRow("TENPO_FAX") = lastRow("TENPO_FAX")
                        blankRow("SIIRE_ZIPCD") = lastRow("SIIRE_ZIPCD")
                        blankRow("SIIRE_ADDR1") = lastRow("SIIRE_ADDR1")
                        blankRow("SIIRE_ADDR2") = lastRow("SIIRE_ADDR2")
                        blankRow("SIIRE_TEL") = lastRow("SIIRE_TEL")
                        blankRow("SIIRE_FAX") = lastRow("SIIRE_FAX")
                        temp.Rows.Add(blankRow)
                    Next

                End If
            Next
            ' Replaces the caller's table through ByRef; the count returned was taken before this
            ' reshaping.
            dtbTable = temp
        End If

    End Function

    ''' <summary>
    ''' The amount goes in as the tax-exclusive value, with the global rounding type, 0 digits and
    ''' the rate converted to a whole number. The return value is the class's inclusive result minus
    ''' the amount: if mdecTAXInData came back as 1080 for 1000, this returns 80.
    ''' </summary>
    Function AmountToTax(ByVal amount As Decimal, ByVal percent As Decimal) As Decimal
        Dim mTax As New cls共通.mclsTAX()
        mTax.mdecTAXOutData = amount
        mTax.mintInType = gint端数処理 '0:切り捨て 1:四捨五入 2:切り上げ
        mTax.mintInKeta = 0
        mTax.mintTAX = Convert.ToInt32(percent)
        mTax.subTAXIN()
        Return mTax.mdecTAXInData - amount
    End Function

    ''' <summary>
    ''' Local helper that passes value, digits and rounding type to mcls4Out5in and returns its
    ''' output. Unqualified Round calls in this class, such as the type 4 line amounts, resolve to
    ''' this method.
    ''' </summary>
    Function Round(ByVal decValue As Decimal, ByVal intDigit As Integer, ByVal int小数端数計算 As Integer) As Decimal

        Dim mcls4Out5In As New cls共通.mcls4Out5in()
        mcls4Out5In.mdecInData = decValue
        mcls4Out5In.mintInType = int小数端数計算
        mcls4Out5In.mintInKETA = intDigit
        mcls4Out5In.sub4Out5In()
        Round = mcls4Out5In.mdecOutData
    End Function

    ''' <summary>
    ''' Clears the table's rows, runs strSQL on the shared connection mcnnMate with the parameters
    ''' queued in mlstParam, and loads the reader into the table. Returns the row count, so 0 means
    ''' no rows match and -1 means an exception.
    ''' </summary>
    Function GetToDataTable(ByVal strSQL As String, ByRef dtbTable As DataTable) As Integer
        Dim cmmRec As OracleCommand
        Dim readerRec As OracleDataReader
        GetToDataTable = 0
        readerRec = Nothing
        cmmRec = New OracleCommand


        dtbTable.Clear()
        Try


            With cmmRec
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
                ' Parameters are added in the order fncBind queued them. The placeholders in the
                ' text appear in that same order, so each value lines up with its placeholder
                ' whether parameters are bound by name or by position.
                For Each prm As OracleParameter In mlstParam
                    .Parameters.Add(prm)
                Next
            End With
            ' The queue is emptied as soon as the command holds the parameters, so the next
            ' MakeSQL starts numbering again at P1.
            mlstParam.Clear()

            readerRec = cmmRec.ExecuteReader()
            dtbTable.Load(readerRec, LoadOption.OverwriteChanges)

            GetToDataTable = dtbTable.Rows.Count


        Catch ex As Exception
            ' On failure the SQL and the error are logged, and -1 signals the error to callers. The
            ' reader and command are still closed below.
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            GetToDataTable = -1
        End Try

        ' If ExecuteReader threw, readerRec is still Nothing, so only the command is disposed.
        If Not readerRec Is Nothing Then
            readerRec.Close()
        End If
        cmmRec.Dispose()

    End Function

    ''' <summary>
    ''' Names are numbered from the queue size, so the first call after a clear returns ":P1", the
    ''' next ":P2", and so on. The value is bound as a string rather than written into the SQL text.
    ''' </summary>
    Private Function fncBind(ByVal strValue As String) As String
        Dim strName As String = "P" & (mlstParam.Count + 1).ToString
        mlstParam.Add(New OracleParameter(strName, strValue))
        Return ":" & strName
    End Function

    ''' <summary>
    ''' Clears the parameter queue first, so each query starts with no leftover values. Selected
    ''' columns depend on gintRptType: type 2 reports S_DATE under the DDATE alias, types 3 and 4
    ''' negate quantity and amounts, and type 4 adds the total, tax, address, unit price, tax class
    ''' and date columns that GetPrintData needs.
    ''' </summary>
    Private Function MakeSQL() As String
        Dim strSQL As String = ""
        Dim strFROM As String
        Dim strTO As String
        mlstParam.Clear()
        With gFrmプリント範囲
            strSQL = strSQL & " SELECT "
            strSQL = strSQL & "   NVL(A.KUBN    ,0 ) AS KUBN    "
            strSQL = strSQL & "  ,NVL(A.TENPO   ,0 ) AS TENPO   "
            strSQL = strSQL & "  ,NVL(C.NM   ,' '  ) AS TENPO_NM "
            strSQL = strSQL & "  ,NVL(A.SIIRE   ,0 ) AS SIIRE   "
            strSQL = strSQL & "  ,NVL(D.NM   ,' '  ) AS SIIRE_NM "
            If gintRptType = 2 Then
                strSQL = strSQL & "  ,NVL(A.S_DATE  ,0 ) AS DDATE  "
            Else
                strSQL = strSQL & "  ,NVL(A.DDATE   ,0 ) AS DDATE  "
            End If
            strSQL = strSQL & "  ,NVL(A.DENP    ,0 ) AS DENP   "
            strSQL = strSQL & "  ,NVL(G.MEMO  ,' ' ) AS MEMO "
            strSQL = strSQL & "  ,NVL(A.GYO     ,0 ) AS GYO    "
            strSQL = strSQL & "  ,NVL(A.TANTO   ,0 ) AS TANTO  "
            strSQL = strSQL & "  ,NVL(E.NM   ,' '  ) AS TANTO_NM "
            strSQL = strSQL & "  ,NVL(A.JAN     ,0 ) AS JAN    "
            strSQL = strSQL & "  ,NVL(A.BUMON   ,0 ) AS BUMON  "
            strSQL = strSQL & "  ,NVL(B.NM     ,' ') AS JAN_NM "
            strSQL = strSQL & "  ,NVL(F.NM     ,' ') AS BUMON_NM "
            strSQL = strSQL & "  ,NVL(A.DKINN   ,0 ) AS DKINN  "
            strSQL = strSQL & "  ,NVL(A.UKINN   ,0 ) AS UKINN  "
            If gintRptType = 3 OrElse gintRptType = 4 Then
                strSQL = strSQL & "  ,NVL(-1 * A.KOSU ,0 ) AS KOSU   "
                strSQL = strSQL & "  ,NVL(-1 * A.DKEIN ,0 ) AS DKEIN  "
                strSQL = strSQL & "  ,NVL(-1 * A.UKEIN ,0 ) AS UKEIN  "
            Else
                strSQL = strSQL & "  ,NVL(A.KOSU    ,0 ) AS KOSU   "
                strSQL = strSQL & "  ,NVL(A.DKEIN   ,0 ) AS DKEIN  "
                strSQL = strSQL & "  ,NVL(A.UKEIN   ,0 ) AS UKEIN  "
            End If
            strSQL = strSQL & "  ,DECODE(A.JAN, 0, 0, 1) AS FLG_NM "
            strSQL = strSQL & "  ,NVL(A.HINBAN  ,' ') AS HINBAN   "
            strSQL = strSQL & "  ,NVL(H.NM      ,' ') AS MAKER_NM "
            strSQL = strSQL & "  ,NVL(A.COLOR  ,' ') AS COLOR_NM  "
            strSQL = strSQL & "  ,NVL(A.SSIZE  ,' ') AS SIZE_NM "
            If gintRptType = 4 Then
                strSQL = strSQL & "  , NVL(-1 * G.TDKEIN, 0) AS TDKEIN "
                strSQL = strSQL & "  , NVL(-1 * G.TAXKIN, 0) AS TAXKIN "
                strSQL = strSQL & "  , NVL(C.ZIPCD, ' ') AS TENPO_ZIPCD "
                strSQL = strSQL & "  , NVL(C.ADDR1, ' ') AS TENPO_ADDR1 "
                strSQL = strSQL & "  , NVL(C.ADDR2, ' ') AS TENPO_ADDR2 "
                strSQL = strSQL & "  , NVL(C.TEL, ' ') AS TENPO_TEL "
                strSQL = strSQL & "  , NVL(C.FAX, ' ') AS TENPO_FAX "
                strSQL = strSQL & "  , NVL(D.ZIPCD, ' ') AS SIIRE_ZIPCD "
                strSQL = strSQL & "  , NVL(D.ADDR1, ' ') AS SIIRE_ADDR1 "
                strSQL = strSQL & "  , NVL(D.ADDR2, ' ') AS SIIRE_ADDR2 "
                strSQL = strSQL & "  , NVL(D.TEL, ' ') AS SIIRE_TEL "
                strSQL = strSQL & "  , NVL(D.FAX, ' ') AS SIIRE_FAX "

                strSQL = strSQL & "  ,NVL(A.DKIN   ,0 ) AS DKIN  "
                strSQL = strSQL & "  ,NVL(A.UKIN   ,0 ) AS UKIN  "

                strSQL = strSQL & "  ,NVL(A.TAXKUBN,0 ) AS TAXKUBN  "
                strSQL = strSQL & "  ,NVL(F.TAXNO,0 ) AS TAXNO  "
                strSQL = strSQL & "  ,NVL(B.SSDATE,0 ) AS SSDATE  "
            End If

            ' Old-style join. A (detail) is matched to G (header) on the full slip key, and only
            ' line rows with BGYO 0 and no delete date are kept. The company number is written
            ' into the text as a literal, not bound.
            strSQL = strSQL & " FROM SITZM A, SYOHN B, TENPO C, SIIRE D, TANTO E, BUMON F, SITZT G, MAKER H"
            strSQL = strSQL & " WHERE "
            strSQL = strSQL & "      A.KAISYA  = G.KAISYA "
            strSQL = strSQL & "  AND A.S_DATE  = G.S_DATE "
            strSQL = strSQL & "  AND A.TENPO  = G.TENPO "
            strSQL = strSQL & "  AND A.KUBN  = G.KUBN "
            strSQL = strSQL & "  AND A.SIIRE  = G.SIIRE "
            strSQL = strSQL & "  AND A.SEQ  = G.SEQ "
            strSQL = strSQL & "  AND A.DDATE  = G.DDATE "
            strSQL = strSQL & "  AND A.DENP  = G.DENP "
            strSQL = strSQL & "  AND A.BGYO = 0 "
            strSQL = strSQL & "  AND A.DELDATE = 0"
            strSQL = strSQL & "  AND G.KAISYA = " & gintIni会社.ToString
            strSQL = strSQL & "  AND G.DELDATE = 0 "
            strSQL = strSQL & "  AND G.KUBN <> 3 "



            '"店舗コード"
            strFROM = .gudt項目Data(1).mlngInitFrom.ToString
            strTO = .gudt項目Data(1).mlngInitTo.ToString
            ' And binds tighter than Or. An equality filter is used when only From is shown, or
            ' when both are shown and the initial From and To defaults are equal. A BETWEEN is
            ' used when both are shown and either text differs from its default. Otherwise no
            ' filter is added. E.g. defaults 0 and 999 with texts 5 and 999 give "BETWEEN :P1 AND
            ' :P2".
            If .txt店舗From.Visible = True And .txt店舗To.Visible = False Or .txt店舗From.Visible = True And .txt店舗To.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.TENPO = " & fncBind(.txt店舗From.Text)
            ElseIf .txt店舗From.Visible = True And .txt店舗To.Visible = True And (.txt店舗From.Text <> strFROM Or .txt店舗To.Text <> strTO) Then
                strSQL = strSQL & " AND G.TENPO BETWEEN " & fncBind(.txt店舗From.Text) & " AND " & fncBind(.txt店舗To.Text)
            End If

            '"対象日付"
            strFROM = .gudt項目Data(3).mlngInitFrom.ToString
            strTO = .gudt項目Data(3).mlngInitTo.ToString
            ' Date texts lose their slashes to become eight-digit numbers. The untouched test
            ' compares against the literals "0" and "9999/99/99" instead of the stored defaults.
            If .txt日付From.Visible = True And .txt日付To.Visible = False Or .txt日付From.Visible = True And .txt日付To.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.S_DATE = " & fncBind(Replace(.txt日付From.Text, "/", ""))
            ElseIf .txt日付From.Visible = True And .txt日付To.Visible = True And (.txt日付From.Text <> "0" Or .txt日付To.Text <> "9999/99/99") Then
                strSQL = strSQL & " AND G.S_DATE BETWEEN " & fncBind(Replace(.txt日付From.Text, "/", "")) & " AND " & fncBind(Replace(.txt日付To.Text, "/", ""))
            End If

            '"仕入先"
            strFROM = .gudt項目Data(7).mlngInitFrom.ToString
            strTO = .gudt項目Data(7).mlngInitTo.ToString
            If .txt仕入先From.Visible = True And .txt仕入先To.Visible = False Or .txt仕入先From.Visible = True And .txt仕入先To.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.SIIRE = " & fncBind(.txt仕入先From.Text)
            ElseIf .txt仕入先From.Visible = True And .txt仕入先To.Visible = True And (.txt仕入先From.Text <> strFROM Or .txt仕入先To.Text <> strTO) Then
                strSQL = strSQL & " AND G.SIIRE BETWEEN " & fncBind(.txt仕入先From.Text) & " AND " & fncBind(.txt仕入先To.Text)
            End If

            '"委託区分"
            If .txt委託From.Visible = False And .txt委託To.Visible = False Or gintRptType > 0 Then

                strSQL = strSQL & "  AND G.KUBN = 2 "
            Else
                strFROM = "0"
                strTO = "99"

                If .txt委託From.Visible = True And .txt委託To.Visible = False Or .txt委託From.Visible = True And .txt委託To.Visible = True And strFROM = strTO Then

                    strSQL = strSQL & "  AND G.KUBN = " & fncBind(.txt委託From.Text)
                ElseIf .txt委託From.Visible = True And .txt委託To.Visible = True And (.txt委託From.Text <> strFROM Or .txt委託To.Text <> strTO) Then
                    strSQL = strSQL & " AND G.KUBN BETWEEN " & fncBind(.txt委託From.Text) & " AND " & fncBind(.txt委託To.Text)
                End If
            End If
            '"担当者コード"
            strFROM = gFrmプリント範囲.gudt項目Data(11).mlngInitFrom.ToString
            strTO = gFrmプリント範囲.gudt項目Data(11).mlngInitTo.ToString
            If .txt担当者From.Visible = True And .txt担当者To.Visible = False Or .txt担当者From.Visible = True And .txt担当者To.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.TANTO = " & fncBind(.txt担当者From.Text)
            ElseIf .txt担当者From.Visible = True And .txt担当者To.Visible = True And (.txt担当者From.Text <> strFROM Or .txt担当者To.Text <> strTO) Then
                strSQL = strSQL & " AND G.TANTO BETWEEN " & fncBind(.txt担当者From.Text) & " AND " & fncBind(.txt担当者To.Text)
            End If


            '"レポート番号"
            strFROM = gFrmプリント範囲.gudt項目Data(14).mlngInitFrom.ToString
            strTO = gFrmプリント範囲.gudt項目Data(14).mlngInitTo.ToString
            If .txtレポートFrom.Visible = True And .txtレポートTo.Visible = False Or .txtレポートFrom.Visible = True And .txtレポートTo.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.DENP = " & fncBind(.txtレポートFrom.Text)
            ElseIf .txtレポートFrom.Visible = True And .txtレポートTo.Visible = True And (.txtレポートFrom.Text <> strFROM Or .txtレポートTo.Text <> strTO) Then
                strSQL = strSQL & " AND G.DENP BETWEEN " & fncBind(.txtレポートFrom.Text) & " AND " & fncBind(.txtレポートTo.Text)
            End If


            '"年月日"
            strFROM = gFrmプリント範囲.gudt項目Data(20).mlngInitFrom.ToString
            strTO = gFrmプリント範囲.gudt項目Data(20).mlngInitTo.ToString
            If .txt年月日From.Visible = True And .txt年月日To.Visible = False Or .txt年月日From.Visible = True And .txt年月日To.Visible = True And strFROM = strTO Then
                strSQL = strSQL & "  AND G.DDATE = " & fncBind(Replace(.txt年月日From.Text, "/", ""))
            ElseIf .txt年月日From.Visible = True And .txt年月日To.Visible = True And (.txt年月日From.Text <> "0" Or .txt年月日To.Text <> "9999/99/99") Then
                strSQL = strSQL & " AND G.DDATE BETWEEN " & fncBind(Replace(.txt年月日From.Text, "/", "")) & " AND " & fncBind(Replace(.txt年月日To.Text, "/", ""))
            End If


            ' Lookup masters are outer-joined with (+), so a missing master row yields the NVL
            ' defaults instead of dropping the line. With gintSyohnTenpoLock = 1, product rows
            ' with store 0 are used instead of the line's own store.
            strSQL = strSQL & "  AND A.KAISYA = B.KAISYA(+)"
            If .gintSyohnTenpoLock = 1 Then
                strSQL = strSQL & "  AND 0 = B.TENPO(+)"
            Else
                strSQL = strSQL & "  AND A.TENPO  = B.TENPO(+)"
            End If
            strSQL = strSQL & "  AND A.JAN    = B.CD(+)"

            strSQL = strSQL & "  AND A.KAISYA = C.KAISYA(+)"
            strSQL = strSQL & "  AND A.TENPO = C.CD(+)"

            strSQL = strSQL & "  AND A.KAISYA = D.KAISYA(+)"
            strSQL = strSQL & "  AND A.SIIRE = D.CD(+)"

            strSQL = strSQL & "  AND A.KAISYA = E.KAISYA(+)"
            strSQL = strSQL & "  AND A.TANTO = E.CD(+)"

            strSQL = strSQL & "  AND A.KAISYA = F.KAISYA(+)"
            strSQL = strSQL & "  AND A.BUMON  = F.CD(+)"
            strSQL = strSQL & "  AND A.KAISYA = H.KAISYA(+)"
            strSQL = strSQL & "  AND A.MAKER  = H.CD(+)"

            ' This order keeps each slip's lines adjacent and in line-number order, and the type 4
            ' grouping keeps that order within each slip.
            strSQL = strSQL & " ORDER BY A.KUBN, A.SIIRE, A.SEQ, A.S_DATE, A.DDATE, A.DENP, A.GYO "

        End With
        Return strSQL
    End Function
#End Region

    ''' <summary>
    ''' Reuses the shared object's save-file step, including its CSV-named properties, to choose a
    ''' PDF file. It always starts in the configured PDF folder and shows the message for the
    ''' resulting status. The status is returned; the caller exports only when it is 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()

        Dim intStatus As Integer = gobjCommDB.mintCSV_Write_Status
        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

        End Select

        Return intStatus

    End Function


End Class
