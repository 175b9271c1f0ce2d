Imports System.IO
Imports Oracle.DataAccess.Client

Namespace Global.clsCommDB

    ' The settings of INI\初期設定.xml; each member reads the element named without "Xml".
    Public Class cls初期設定
        ''' <summary>
        ''' pfc共通開始 fills every public field of this class by reflection. It drops the first three
        ''' characters of the field name (Xml会社 becomes 会社), reads that child of the XML root and
        ''' converts its text to the field's type. A field added here therefore needs a matching
        ''' element. A missing element or text that cannot be converted makes pfc共通開始 return False.
        ''' Xml実行チェック is Boolean, so its element must read True or False.
        ''' </summary>
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml名称 As String
        Public Xml端末 As Integer
        Public Xml端末名称 As String
        Public Xml担当者 As Long
        Public Xml複数起動 As Integer
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As Integer
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As Integer
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As Integer
        Public Xml担当Level As Integer
        Public XmlメンテMode As Integer
        Public Xml実行チェック As Boolean
        Public XmlSuperPassWord As Integer
        Public XmlPrintNo As Integer
        Public Xml検索 As Integer
        Public Xml処理店舗 As Integer
        Public Xml週開始曜日 As Integer
        Public Xmlプリンター As String
        Public Xml合計検証 As Integer
        Public Xml複数実行 As Integer
        Public Xml履歴実行 As Integer
        Public XmlMATE As Integer
        Public Xml発仕分配 As Integer
        Public Xml伝票変更Pass As Integer
        Public Xml伝票削除Pass As Integer
        Public Xml下代表示 As Integer
    End Class

    ' The session shared by the programs: settings, database, messages, files and log.
    Public Class mclsCommDB
        ''' <summary>
        ''' Base folder for INI\初期設定.xml, the save dialog's start folder and the log folder; it has
        ''' to be set before pfc共通開始.
        ''' </summary>
        Public mstrPATH As String
        Public mstrPGMID As String
        Public Xml初期設定 As New cls初期設定
        ''' <summary>
        ''' Opened by pfc共通開始; FncGET_MSG and frmTemplate's tax query run on it.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mstrMsg_1 As String
        Public mintPrintSEQ_999 As Integer

        ''' <summary>
        ''' Set the first four and the filter check before pfcCSV_Write_Main; it fills File_Name and
        ''' Status and rewrites Path with the chosen folder.
        ''' </summary>
        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        ' Reads the settings and opens the database; False when either fails.
        Public Function pfc共通開始(ByVal objArg As Object) As Boolean
            Try
                Dim xdoc As XDocument = XDocument.Load(Path.Combine(mstrPATH, "INI", "初期設定.xml"))
                For Each fld As Reflection.FieldInfo In GetType(cls初期設定).GetFields()
                    fld.SetValue(Xml初期設定, Convert.ChangeType(xdoc.Root.Element(Mid(fld.Name, 4)).Value, fld.FieldType))
                Next
                ' The connection string is the オラクル element's text; if Open fails, the settings
                ' stay loaded but the function still returns False.
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' Messages intFrom..intTo into mstrMsg_1 ...; False when there is none.
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' ODP.NET binds by position unless BindByName is set, so P1 and P2 must be added in
            ' the order they appear in the SQL.
            Using cmd As New OracleCommand With {.Connection = mcnnMate, .CommandText = "SELECT MSG FROM MSGM WHERE CD BETWEEN :P1 AND :P2 ORDER BY CD"}
                cmd.Parameters.Add(New OracleParameter("P1", intFrom))
                cmd.Parameters.Add(New OracleParameter("P2", intTo))
                Dim rdr As OracleDataReader = cmd.ExecuteReader()
                ' Only the first row is read: for CD 100 to 105 with messages at 102 and 104,
                ' mstrMsg_1 gets 102's text. With no row it keeps its old value and the result is
                ' False. Query errors are not caught here.
                FncGET_MSG = rdr.Read()
                If FncGET_MSG Then mstrMsg_1 = rdr(0).ToString
                rdr.Close()
            End Using
        End Function

        ' Save dialog. Status 0: a file with the extension mstrCSV_Write_Filter_Chk, 1: cancelled,
        ' 2: another extension, 9: an error.
        Public Sub pfcCSV_Write_Main()
            Try
                ' Path.Combine returns mstrCSV_Write_Path alone when it is rooted, and after a
                ' save it holds the absolute folder chosen, so the next dialog opens there.
                Using dlg As New SaveFileDialog With {.Title = mstrCSV_Write_Title, .InitialDirectory = Path.Combine(mstrPATH, mstrCSV_Write_Path), .FileName = mstrCSV_Write_Name, .Filter = mstrCSV_Write_Filter}
                    Directory.CreateDirectory(dlg.InitialDirectory)
                    If fncShowDialog(dlg) <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                        Return
                    End If
                    mstrCSV_Write_File_Name = dlg.FileName
                    mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                    ' GetExtension includes the dot, so mstrCSV_Write_Filter_Chk must too: a.csv
                    ' against .CSV gives 0, a.txt gives 2.
                    mintCSV_Write_Status = If(UCase(Path.GetExtension(dlg.FileName)) = UCase(mstrCSV_Write_Filter_Chk), 0, 2)
                End Using
            Catch ex As Exception
                mintCSV_Write_Status = 9
            End Try
        End Sub

        ''' <summary>
        ''' Overridable, so a subclass can return a result without showing the modal dialog.
        ''' </summary>
        Protected Overridable Function fncShowDialog(ByVal dlg As SaveFileDialog) As DialogResult
            Return dlg.ShowDialog()
        End Function

        ' One line to mstrCSV_Write_File_Name; a new file when blnAppend is False.
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
            Try
                ' False replaces the file, True appends, and lines are written in Shift_JIS; only
                ' an IOException becomes False, other failures reach the caller.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Text.Encoding.GetEncoding("Shift_JIS"))
                    sw.WriteLine(strText)
                End Using
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        Public Sub psbログ出力(ByVal strText As String)
            Dim strDir As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
            Directory.CreateDirectory(strDir)
            ' Each line is the time as yyyy/MM/dd HH:mm:ss, a comma and the text; the folder is
            ' created on demand and write errors reach the caller.
            File.AppendAllText(Path.Combine(strDir, Xml初期設定.XmlLOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strText & vbNewLine)
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            ' Writes PGMID,ERR,SQL and, when ex is given, a comma and its message.
            psbログ出力(strPGMID & ",ERR," & strSQL & If(ex Is Nothing, "", "," & ex.Message))
        End Sub
    End Class

End Namespace
