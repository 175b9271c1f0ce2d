Imports clsCommDB

' Globals shared by frmH0311MT and frmTemplate.
Module modH0311MT
    Public gstrVER As String
    Public gobjCommDB As mclsCommDB
    Public gstrPGMID As String = "H0311MT"
    Public gFrmプリント範囲 As frmTemplate

    ' Filled from the screen definition and the database by frmTemplate.
    Public gHeaderTitle As String = ""
    Public gintRptType As Integer
    ''' <summary>
    ''' rptSITZ reads this in its constructor, so set it before creating that report.
    ''' </summary>
    Public gbln上代印字しない As Boolean
    ''' <summary>
    ''' Only overwritten when TAXMF has a row for the company; otherwise they keep earlier values.
    ''' </summary>
    Public gintRound原価 As Integer
    Public gintRound売価 As Integer
    Public gint端数処理 As Integer

    ' Filled from mclsCommDB.Xml初期設定 in frmH0311MT_Load.
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    ''' <summary>
    ''' Boolean, unlike its neighbours, matching its source field Xml実行チェック.
    ''' </summary>
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gintIni週開始曜日 As Integer
    Public gstrIniプリンター As String
    Public gintIni合計検証 As Integer
    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer
    Public gintIni発仕分配 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer

    ' The printer's name when it is installed, else the default printer's.
    Public Function fncCheckPrinter(ByVal strName As String) As String
        ' Exact, case-sensitive match against installed printer names: PRN1 does not match prn1,
        ' which falls back to the default printer.
        For Each strPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If strPrinter = strName Then Return strName
        Next
        ' A new PrinterSettings starts on the system default printer.
        Return New System.Drawing.Printing.PrinterSettings().PrinterName
    End Function
End Module
