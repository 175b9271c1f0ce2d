Imports clsCommDB
Imports Mono.Data.Sqlite
Imports H0311MT

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The program run as a user runs it, on a database made from the shipped schema and the rows
' below: the range dialog's keys are clicked, and the save dialog is answered with a file name.
Public Class ProgramTests
    ''' <summary>
    ''' The database, the DB schema script, INI, LOG, spool and every answered save file are all
    ''' found under this one folder, so all tests share its files.
    ''' </summary>
    Private Shared ReadOnly mstrBase As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The CSV is read back as Shift_JIS, so the Japanese fields compare equal only if the program
    ''' writes that encoding.
    ''' </summary>
    Private Shared ReadOnly mencSJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    ' Slip 1001 (store 1, supplier 10): an 8 % and a 10 % product, a line whose product is missing
    ' (TAXKUBN 2) and a deleted line. 1002: store 2. 1003: 委託区分 1, a 部門 line.
    Private Const ROWS As String = "
INSERT INTO TENPO VALUES (1, 1, '本店', '100-0001', '東京都千代田区1', ' ', '03-1111', '03-1112');
INSERT INTO TENPO VALUES (1, 2, '駅前店', '100-0002', '東京都千代田区2', ' ', '03-2222', '03-2223');
INSERT INTO SIIRE VALUES (1, 10, '山田商事', '530-0001', '大阪市北区1', ' ', '06-1111', '06-1112');
INSERT INTO SIIRE VALUES (1, 20, '川村物産', '460-0001', '名古屋市中区1', ' ', '052-111', '052-112');
INSERT INTO TANTO VALUES (1, 5, '佐藤');
INSERT INTO BUMON VALUES (1, 3, '食品', 1);
INSERT INTO MAKER VALUES (1, 7, '東和');
INSERT INTO SYOHN VALUES (1, 1, 111, 'りんご', 20190101);
INSERT INTO SYOHN VALUES (1, 1, 112, 'ぶどう', 20200101);
INSERT INTO SYOHN VALUES (1, 2, 222, 'みかん', 20200101);
INSERT INTO SITZT VALUES (1, 20240105, 1, 2, 10, 1, 20240105, 1001, 5, '定期', 1125, 90, 0);
INSERT INTO SITZT VALUES (1, 20240106, 2, 2, 20, 2, 20240106, 1002, 5, ' ', 100, 10, 0);
INSERT INTO SITZT VALUES (1, 20240107, 1, 1, 20, 3, 20240107, 1003, 5, '委託', 300, 24, 0);
INSERT INTO SITZM VALUES (1, 20240105, 1, 2, 10, 1, 20240105, 1001, 1, 0, 5, 111, 3, 7, 'A-1', ' ', ' ', 3, 120, 200, 120, 200, 360, 600, 0, 0);
INSERT INTO SITZM VALUES (1, 20240105, 1, 2, 10, 1, 20240105, 1001, 2, 0, 5, 112, 3, 7, 'A-2', ' ', ' ', 7, 95, 150, 95, 150, 665, 1050, 0, 0);
INSERT INTO SITZM VALUES (1, 20240105, 1, 2, 10, 1, 20240105, 1001, 3, 0, 5, 999, 3, 7, 'X-9', ' ', ' ', 2, 50, 80, 50, 80, 100, 160, 2, 0);
INSERT INTO SITZM VALUES (1, 20240105, 1, 2, 10, 1, 20240105, 1001, 4, 0, 5, 111, 3, 7, 'A-1', ' ', ' ', 9, 120, 200, 120, 200, 1080, 1800, 0, 20240106);
INSERT INTO SITZM VALUES (1, 20240106, 2, 2, 20, 2, 20240106, 1002, 1, 0, 5, 222, 3, 7, 'B-1', ' ', ' ', 1, 100, 180, 100, 180, 100, 180, 0, 0);
INSERT INTO SITZM VALUES (1, 20240107, 1, 1, 20, 3, 20240107, 1003, 1, 0, 5, 0, 3, 7, ' ', ' ', ' ', 1, 300, 500, 300, 500, 300, 500, 0, 0);"

    ''' <summary>
    ''' The first field follows the slip header's fourth column, which is 1 for 1003 and 2 for the
    ''' others. The tests expect 1003 first, so rows come ordered by that field before store and
    ''' slip.
    ''' </summary>
    Private Const ROW1003 As String = "1,1,本店,20,川村物産,20240107,1003,1,0, ,1,300,300,500,500,委託,"
    ''' <summary>
    ''' The amounts are the stored ones from the SITZM row: 3 × 120 = 360 at cost and 3 × 200 = 600
    ''' at retail.
    ''' </summary>
    Private Const ROW1001_1 As String = "2,1,本店,10,山田商事,20240105,1001,1,111,りんご,3,120,360,200,600,定期,"
    Private Const ROW1001_2 As String = "2,1,本店,10,山田商事,20240105,1001,2,112,ぶどう,7,95,665,150,1050,定期,"
    ''' <summary>
    ''' Product 999 has no SYOHN row, so the outer join leaves its name as a single blank while the
    ''' amounts (2 × 50 = 100, 2 × 80 = 160) still print.
    ''' </summary>
    Private Const ROW1001_3 As String = "2,1,本店,10,山田商事,20240105,1001,3,999, ,2,50,100,80,160,定期,"
    Private Const ROW1002 As String = "2,2,駅前店,20,川村物産,20240106,1002,1,222,みかん,1,100,100,180,180, ,"

    ''' <summary>
    ''' Runs once, before the first test of the class. It rebuilds the file from the schema script
    ''' plus ROWS. The file is not rebuilt between tests, so a test that changes rows must put them
    ''' back, as Layout4TaxAndPadding does.
    ''' </summary>
    Shared Sub New()
        File.Delete(Path.Combine(mstrBase, "H0311MT.db"))
        Sql(File.ReadAllText(Path.Combine(mstrBase, "DB", "H0311MT.sql")) & ROWS)
    End Sub

    ''' <summary>
    ''' The whole script goes through one ExecuteNonQuery, which relies on the provider running each
    ''' statement of the text in turn.
    ''' </summary>
    Private Shared Sub Sql(ByVal strSQL As String)
        Using cnn As New SqliteConnection("Data Source=" & Path.Combine(mstrBase, "H0311MT.db"))
            cnn.Open()
            Using cmd As New SqliteCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' A caller's session whose save dialog is answered with mstrAnswer (Nothing: Cancel).
    Private Class Session
        Inherits mclsCommDB
        Public mstrAnswer As String

        ''' <summary>
        ''' Replaces the dialog so no window waits for a user. Any earlier file of that name is
        ''' deleted first, so a run that writes nothing leaves no stale file for Csv to find.
        ''' </summary>
        Protected Overrides Function fncShowDialog(ByVal dlg As SaveFileDialog) As DialogResult
            If mstrAnswer Is Nothing Then Return DialogResult.Cancel
            dlg.FileName = Path.Combine(mstrBase, mstrAnswer)
            File.Delete(dlg.FileName)
            Return DialogResult.OK
        End Function
    End Class

    ''' <summary>
    ''' The common start must succeed here, so a broken settings file or database fails the test
    ''' before the form is built. mstrPATH points the session at the base folder's INI.
    ''' </summary>
    Private Shared Function NewSession(Optional ByVal strAnswer As String = Nothing) As Session
        Dim objSession As New Session With {.mstrPATH = mstrBase, .mstrAnswer = strAnswer}
        Assert.True(objSession.pfc共通開始(Nothing))
        Return objSession
    End Function

    ' Starts the program (on its own session when objSession is Nothing), runs act in the range
    ' dialog, then closes it with F1.
    Private Shared Function RunProgram(ByVal objSession As mclsCommDB, ByVal act As Action) As frmH0311MT
        ' act runs inside a timer tick on the UI thread. A failed assertion there is caught and
        ' rethrown only after Application.Run returns, so it fails the test rather than leaving
        ' the message loop.
        Dim exErr As Exception = Nothing
        ' Cleared before each run so a value left by an earlier test doesn't carry into this one.
        gobjCommDB = Nothing
        Dim frm As frmH0311MT = If(objSession Is Nothing, New frmH0311MT(), New frmH0311MT(objSession))
        Later(Sub()
                  Try
                      act()
                  Catch ex As Exception
                      exErr = ex
                  End Try
                  ' F1 is pressed only while the range dialog is still shown, because act may
                  ' already have closed it, as F1ClosesTheDialogAndTheProgram does.
                  If gFrmプリント範囲.Visible Then Press(1)
              End Sub)
        ' Blocks until the form closes and pumps the messages the timers need. If nothing closes
        ' the program, the test never returns.
        Application.Run(frm)
        If exErr IsNot Nothing Then Throw New Exception(exErr.Message, exErr)
        Return frm
    End Function

    ''' <summary>
    ''' A one-shot 300 ms WinForms timer whose tick runs act on the UI thread once the loop is
    ''' running.
    ''' </summary>
    Private Shared Sub Later(ByVal act As Action)
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 ' Stopping before act means act runs once, even when it takes
                                 ' longer than the interval or pumps messages itself.
                                 tmr.Stop()
                                 act()
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' mbtnF is indexed by key number, so Press(12) clicks the F12 button.
    ''' </summary>
    Private Shared Sub Press(ByVal intKey As Integer)
        gFrmプリント範囲.CntFP.mbtnF(intKey).PerformClick()
    End Sub

    ' F8 into the answered file: its lines, or Nothing when none was written.
    Private Shared Function Csv(ByVal objSession As Session) As String()
        Press(8)
        ' Without an answer, "-" is a name the session never writes, so a cancelled dialog yields
        ' Nothing.
        Dim strFile As String = Path.Combine(mstrBase, If(objSession.mstrAnswer, "-"))
        ' Nothing separates "no file written" from a file with no lines.
        Return If(File.Exists(strFile), File.ReadAllLines(strFile, mencSJIS), Nothing)
    End Function

    Private Shared Function Msg() As String
        Return gFrmプリント範囲.CntFP.mcntFPstrMsg
    End Function

    ' Reads the shipped settings and definition: header, rows with their defaults, keys; F12 stays off.
    <Fact>
    Public Sub StartOpensTheRangeDialog()
        ' With no session passed, the form starts its own from the settings.
        RunProgram(Nothing, Sub()
                                Assert.True(gFrmプリント範囲.Visible)
                                Assert.Equal({"仕入伝票印刷", "H0311MT"}, {gFrmプリント範囲.CntHP.mcntHP_NAME(0), gFrmプリント範囲.CntHP.mcntHP_NAME(1)})
                                Assert.StartsWith("Ver ", gFrmプリント範囲.CntHP.mcntHP_NAME(2))
                                ' The shipped defaults leave the range open: date from 0 to
                                ' 9999/99/99, and store up to 9999.
                                Assert.Equal({"0", "9999/99/99", "9999"}, {gFrmプリント範囲.txt日付From.Text, gFrmプリント範囲.txt日付To.Text, gFrmプリント範囲.txt店舗To.Text})
                                Assert.True(gFrmプリント範囲.CntFP.mbtnF(8).Enabled)
                                ' F12 is disabled, and clicking it anyway must open no debug
                                ' window.
                                Assert.False(gFrmプリント範囲.CntFP.mbtnF(12).Enabled)
                                Press(12)
                                Assert.False(Application.OpenForms.OfType(Of frmDebug).Any())
                            End Sub)
        Assert.Equal(0, gintRptType)
    End Sub

    <Fact>
    Public Sub F1ClosesTheDialogAndTheProgram()
        ' F1 inside act closes everything, so RunProgram finds the dialog hidden and presses
        ' nothing more.
        Dim frm As frmH0311MT = RunProgram(NewSession(), Sub() Press(1))
        Assert.False(gFrmプリント範囲.Visible)
        Assert.False(frm.Visible)
    End Sub

    ' Header, blank line, titles, then the lines of the range; the deleted line is left out and a
    ' missing product's name falls back to a blank.
    <Fact>
    Public Sub F8WritesTheCsv()
        Dim objSession As Session = NewSession("slips.csv")
        RunProgram(objSession, Sub()
                                   ' The lines are a title with the program id, a blank line, then
                                   ' column titles. Every title and data line ends with a comma.
                                   Assert.Equal({"仕入伝票印刷(H0311MT)", "", "区分ｺｰﾄﾞ,店舗ｺｰﾄﾞ,店舗名称,仕入先ｺｰﾄﾞ,仕入先名称,伝票日付,伝票番号,伝票行番号,商品ｺｰﾄﾞ/部門ｺｰﾄﾞ,商品名/部門名,数量,原単価,原価金額,売単価,売価金額,備考,",
                                                 ROW1003, ROW1001_1, ROW1001_2, ROW1001_3, ROW1002}, Csv(objSession))
                                   Assert.Equal("CSVファイルを書出しました。", Msg())
                               End Sub)
    End Sub

    <Fact>
    Public Sub F5ShowsTheSlipsInTheViewer()
        ' Pages are gathered on the UI thread and checked only after RunProgram has returned.
        Dim lstPages As New List(Of String)
        RunProgram(NewSession(), Sub()
                                     ' Scheduled before F5 so it runs while the viewer is open,
                                     ' whether F5 returns at once or only when the viewer closes.
                                     Later(Sub()
                                               Dim frm As frmView = Application.OpenForms.OfType(Of frmView).First()
                                               For Each objPage In frm.Viewer1.Document.Pages
                                                   lstPages.Add(String.Join(vbLf, objPage.Lines()))
                                               Next
                                               frm.Close()
                                           End Sub)
                                     Press(5)
                                 End Sub)
        ' One page per slip, in the same order as the CSV: 1003, 1001, 1002.
        Assert.Equal(3, lstPages.Count)
        Assert.Contains("1003", lstPages(0))
        Assert.Contains("りんご", lstPages(1))
        Assert.Contains("駅前店", lstPages(2))
    End Sub

    ' F6 with the range set in act: the printed text, and the log grows by a line.
    Private Shared Function Print(ByVal act As Action) As String
        ' The spool folder is removed first so the joined text holds only this run's output. The
        ' log is counted before the run.
        Dim strSpool As String = Path.Combine(mstrBase, "spool")
        If Directory.Exists(strSpool) Then Directory.Delete(strSpool, True)
        Dim intLog As Integer = LogLines()
        RunProgram(NewSession(), Sub()
                                     act()
                                     Press(6)
                                 End Sub)
        ' Each print run is expected to add exactly one log line.
        Assert.Equal(intLog + 1, LogLines())
        Return String.Join(vbLf, Directory.GetFiles(strSpool).Select(Function(f) File.ReadAllText(f)))
    End Function

    Private Shared Function LogLines() As Integer
        Dim strLog As String = Path.Combine(mstrBase, "LOG", "H0311MT.log")
        Return If(File.Exists(strLog), File.ReadAllLines(strLog).Length, 0)
    End Function

    <Fact>
    Public Sub F6PrintsTheSlips()
        ' Store 2 alone leaves only slip 1002.
        Dim strText As String = Print(Sub() gFrmプリント範囲.txt店舗From.Text = "2")
        Assert.Contains("駅前店", strText)
        Assert.Contains("みかん", strText)
        Assert.DoesNotContain("山田商事", strText)
        Assert.Contains("売単価", strText)
        ' 上代印字しない hides the retail columns.
        strText = Print(Sub()
                            gFrmプリント範囲.txt店舗From.Text = "2"
                            gFrmプリント範囲.chk2_1.Checked = True
                        End Sub)
        Assert.Contains("みかん", strText)
        Assert.DoesNotContain("売単価", strText)
        ' For the 1002 line, 180 is both the retail unit and the retail amount, so its absence
        ' shows that both columns were dropped.
        Assert.DoesNotContain("180", strText)
    End Sub

    <Fact>
    Public Sub F7WritesThePdf()
        Dim intLog As Integer = LogLines()
        RunProgram(NewSession("slips.pdf"), Sub() Press(7))
        Assert.Equal(intLog + 1, LogLines())
        ' pdftotext must be on the PATH. Its "-" argument sends the text to standard output, which
        ' is read to the end.
        Dim prc As Process = Process.Start(New ProcessStartInfo("pdftotext", Path.Combine(mstrBase, "slips.pdf") & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strText As String = prc.StandardOutput.ReadToEnd()
        Assert.Contains("山田商事", strText)
        Assert.Contains("駅前店", strText)
    End Sub

    ' No matching rows: message 15 and no file.
    <Fact>
    Public Sub NoRowsShowsMessage15()
        Dim objSession As Session = NewSession("none.csv")
        RunProgram(objSession, Sub()
                                   ' No slip in ROWS has a store from 50 to 60.
                                   gFrmプリント範囲.txt店舗From.Text = "50"
                                   gFrmプリント範囲.txt店舗To.Text = "60"
                                   Assert.Null(Csv(objSession))
                                   Assert.Equal("該当するデータがありません。", Msg())
                               End Sub)
    End Sub

    ' MakeSQL: one value when To is hidden, a range, a date range typed with slashes, and 委託区分
    ' 2 alone on layouts above 0, whose CSV has the maker and part number but no retail columns.
    <Fact>
    Public Sub RangesPickTheRows()
        Dim objSession As Session = NewSession("range.csv")
        RunProgram(objSession, Sub()
                                   With gFrmプリント範囲
                                       ' With To hidden, From is taken as one value: store 1 alone
                                       ' gives 1003 and the three live lines of 1001.
                                       .txt店舗To.Visible = False
                                       .txt店舗From.Text = "1"
                                       Assert.Equal({ROW1003, ROW1001_1, ROW1001_2, ROW1001_3}, Csv(objSession).Skip(3))
                                       .txt店舗To.Visible = True
                                       .txt店舗From.Text = "2"
                                       .txt店舗To.Text = "2"
                                       Assert.Equal({ROW1002}, Csv(objSession).Skip(3))
                                       .txt店舗From.Text = "0"
                                       .txt店舗To.Text = "9999"
                                       ' A From date typed with slashes still compares as
                                       ' 20240106, which drops slip 1001 (20240105).
                                       .txt日付From.Text = "2024/01/06"
                                       Assert.Equal({ROW1003, ROW1002}, Csv(objSession).Skip(3))
                                       .txt日付From.Text = "0"
                                       ' Layout 1 changes the columns. Maker 7 prints as 東和 and
                                       ' the part number from SITZM is added. Slip 1003 (区分 1)
                                       ' drops out.
                                       gintRptType = 1
                                       Dim strLines() As String = Csv(objSession)
                                       Assert.Equal("区分ｺｰﾄﾞ,店舗ｺｰﾄﾞ,店舗名称,仕入先ｺｰﾄﾞ,仕入先名称,伝票日付,伝票番号,伝票行番号,商品ｺｰﾄﾞ,メーカー名,商品名,品番,数量,原単価,原価金額,備考,", strLines(2))
                                       Assert.Equal({"2,1,本店,10,山田商事,20240105,1001,1,111,東和,りんご,A-1,3,120,360,定期,", "2,1,本店,10,山田商事,20240105,1001,2,112,東和,ぶどう,A-2,7,95,665,定期,",
                                                     "2,1,本店,10,山田商事,20240105,1001,3,999,東和, ,X-9,2,50,100,定期,", "2,2,駅前店,20,川村物産,20240106,1002,1,222,東和,みかん,B-1,1,100,100, ,"}, strLines.Skip(3))
                                   End With
                               End Sub)
    End Sub

    ' The save dialog: Cancel shows 21, another extension 22 (CSV) or 23 (PDF); no file is written.
    <Fact>
    Public Sub SaveDialogOutcomes()
        Dim objSession As Session = NewSession()
        RunProgram(objSession, Sub()
                                   Assert.Null(Csv(objSession))
                                   Assert.Equal("書出しを取り消しました。", Msg())
                                   ' The answer changes in the middle of the run. A .txt name is
                                   ' refused by F8 and then by F7, and no file of that name
                                   ' appears.
                                   objSession.mstrAnswer = "slips.txt"
                                   Assert.Null(Csv(objSession))
                                   Assert.Equal("CSVファイルを指定してください。", Msg())
                                   Press(7)
                                   Assert.Equal("PDFファイルを指定してください。", Msg())
                               End Sub)
    End Sub

    ' Layout 4: the tax of each rate's sum (8 % before the switch date, 10 % from it; TAXKUBN 2 in
    ' none) cut in the database's mode, and the slip padded to 15 rows; without a switch date all is 8 %.
    <Fact>
    Public Sub Layout4TaxAndPadding()
        ' Limits the run to slip 1001, printed on layout 4.
        Dim act As Action = Sub()
                                gintRptType = 4
                                gFrmプリント範囲.txtレポートFrom.Text = "1001"
                                gFrmプリント範囲.txtレポートTo.Text = "1001"
                            End Sub
        ' Pages are split at form feeds.
        Dim strPages() As String = Print(act).Split(ChrW(12))
        ' Product 111 (dated 20190101) falls before the switch and 112 (20200101) after it. So 360
        ' × 8 % = 28.8 → 28 and 665 × 10 % = 66.5 → 66, which gives 94, printed as -94. The drops
        ' show the database's mode cuts down here. The TAXKUBN 2 line's 100 is left out.
        Assert.Matches("8\.0% 10\.0% \)\s+-94\n", strPages(0))
        ' Indexes of the rule lines. A gap of 16 between the first two means 15 body lines: 3 real
        ' rows and 12 blank ones.
        Dim lstRule As List(Of Integer) = strPages(0).Split(vbLf).Select(Function(l, i) If(l.StartsWith("-----"), i, -1)).Where(Function(i) i >= 0).ToList()
        Assert.Equal(16, lstRule(1) - lstRule(0))
        ' The text holds exactly one form feed.
        Assert.Equal(2, strPages.Length)
        ' A switch date of 0 puts every line at 8 %: (360 + 665) × 8 % = 82. The date is restored
        ' in Finally because later tests share the same file.
        Sql("UPDATE TAXMF SET ZDATE = 0")
        Try
            Assert.Matches("\( 8\.0% \)\s+-82\n", Print(act))
        Finally
            Sql("UPDATE TAXMF SET ZDATE = 20191001")
        End Try
    End Sub

    ' Round and AmountToTax: 切り捨て, 四捨五入 and 切り上げ act on the magnitude, so a return's
    ' negative amount rounds to the negative of the sale's.
    <Fact>
    Public Sub RoundingModes()
        Dim frm As New frmH0311MT()
        ' Round(value, digits, mode) with mode 0 cuts, 1 rounds half up and 2 rounds up, all on
        ' the magnitude. So 2.5 gives 2 and 3, 2.1 gives 3, negatives mirror these, and 2.34 to
        ' one digit gives 2.3.
        Assert.Equal({2D, 3D, 3D, -2D, -3D, -3D, 2.3D}, {frm.Round(2.5D, 0, 0), frm.Round(2.5D, 0, 1), frm.Round(2.1D, 0, 2),
                                                    frm.Round(-2.5D, 0, 0), frm.Round(-2.5D, 0, 1), frm.Round(-2.1D, 0, 2), frm.Round(2.34D, 1, 1)})
        ' With mode 2, 360 × 8 % = 28.8 rounds up to 29, and -360 gives -29.
        gint端数処理 = 2
        Assert.Equal({29D, -29D}, {frm.AmountToTax(360, 8), frm.AmountToTax(-360, 8)})
    End Sub

    ' The start fails when the settings file or the database is missing.
    <Fact>
    Public Sub StartFailsWithoutSettingsOrDatabase()
        ' A temporary folder whose settings are a copy of the shipped ones, but naming missing.db
        ' as the database.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "H0311MT_nodb")
        Directory.CreateDirectory(Path.Combine(strDir, "INI"))
        File.WriteAllText(Path.Combine(strDir, "INI", "初期設定.xml"), File.ReadAllText(Path.Combine(mstrBase, "INI", "初期設定.xml")).Replace("H0311MT.db", "missing.db"))
        ' The folder "none" doesn't exist, so there is no settings file to read and the start
        ' returns False.
        Assert.False(New mclsCommDB With {.mstrPATH = Path.Combine(strDir, "none")}.pfc共通開始(Nothing))
        ' The settings are read here but name a database file that is absent, and the start
        ' returns False rather than throwing.
        Assert.False(New mclsCommDB With {.mstrPATH = strDir}.pfc共通開始(Nothing))
    End Sub
End Class
