Imports System.Data.OracleClient
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Namespace clsCommDB
    ''' <summary>
    ''' Shared start and end of the program: the settings file under INI, the database connection,
    ''' the system date, the message master, the error log and the CSV/PDF save dialog and writer.
    ''' </summary>
    Public Class mclsCommDB
        Public Structure 初期設定Data
            Public Xml会社 As String
            Public Xml店舗 As String
            Public Xml名称 As String
            Public Xml端末 As String
            Public Xml端末名称 As String
            Public Xml担当者 As String
            Public Xml複数起動 As String
            Public Xmlオラクル As String
            Public XmlCSV_READ_PATH As String
            Public XmlCSV_READ_PATHLast As String
            Public XmlCSV_READ_Last As String
            Public XmlCSV_WRITE_PATH As String
            Public XmlCSV_WRITE_PATHLast As String
            Public XmlCSV_WRITE_Last As String
            Public XmlEXCEL_PATH As String
            Public XmlPDF_PATH As String
            Public XmlLOG_PATH As String
            Public XmlLOG As String
            Public Xml端末Level As String
            Public Xml担当Level As String
            Public XmlメンテMode As String
            Public Xml実行チェック As String
            Public XmlSuperPassWord As String
            Public XmlPrintNo As String
            Public Xml検索 As String
            Public Xml処理店舗 As String
            Public Xmlプリンター As String
            Public Xml週開始曜日 As String
        End Structure

        ''' <summary>
        ''' The path is joined to mstrPATH, so mstrPATH must be set before pfc共通開始 or psb共通終了 is
        ''' called.
        ''' </summary>
        Private Const C_設定_File As String = "\INI\NNS_MATE.xml"
        Private ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        Private ReadOnly serializer As New XmlSerializer(GetType(初期設定Data))

        Public mstrPATH As String
        Public Xml初期設定 As 初期設定Data
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public mintPrintSEQ_999 As Integer

        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer      '   PASS = 0 , RETRY = 1 , CANCEL = 2

        '   設定ファイルを読込む
        Public Function pfc共通開始() As Boolean
            Try
                ' Reading from a FileStream lets XmlSerializer take its encoding from the file
                ' itself, while writes always use Shift_JIS.
                Using stream As New FileStream(mstrPATH & C_設定_File, FileMode.Open, FileAccess.Read)
                    Xml初期設定 = CType(serializer.Deserialize(stream), 初期設定Data)
                End Using
                ' A non-numeric XmlPrintNo also makes this return False, even though Xml初期設定 has
                ' already been replaced.
                mintPrintSEQ_999 = CInt(Xml初期設定.XmlPrintNo)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '   設定ファイルへ書き戻す
        Public Sub psb共通終了()
            ' The whole file is rewritten from Xml初期設定, so any change made to the file while the
            ' program ran is lost.
            Using writer As New StreamWriter(mstrPATH & C_設定_File, False, Shift_JIS)
                serializer.Serialize(writer, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from the settings, so pfc共通開始 must succeed first.
                ' Any failure returns False.
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub pfcGetSysdate()
            ' This needs an open connection and has no Try, so errors reach the caller. A time of
            ' 09:05:00 becomes 90500, because the leading zero is lost in the Integer.
            Dim objRow() As Object = clsMasterBase.fncFirstRow(mcnnMate, "SELECT TO_CHAR(SYSDATE, 'YYYYMMDD'), TO_CHAR(SYSDATE, 'HH24MISS') FROM DUAL")
            mintSYSDATE = CInt(objRow(0))
            mintSYSDATE_Time = CInt(objRow(1))
        End Sub

        '   メッセージマスタから intFrom..intTo の最初の文言を mstrMsg_1 へ
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' Clearing the text first means that a missing message or an error leaves mstrMsg_1
            ' empty. Only the lowest MSGNO in the range is used.
            mstrMsg_1 = ""
            Try
                Dim objRow() As Object = clsMasterBase.fncFirstRow(mcnnMate, "SELECT MSG FROM MSGMF WHERE MSGNO BETWEEN :msg_from AND :msg_to ORDER BY MSGNO",
                                                                   "msg_from", intFrom, "msg_to", intTo)
                If objRow Is Nothing Then Return False
                mstrMsg_1 = CStr(objRow(0))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function fnc絶対パス(ByVal strPath As String) As String
            ' Path.Combine keeps an absolute strPath as it is and joins a relative one to
            ' mstrPATH; Nothing gives mstrPATH itself.
            Return Path.Combine(mstrPATH, If(strPath, ""))
        End Function

        '   エラーログ出力
        Public Sub psbログ出力ERR(ByVal strID As String, ByVal strSQL As String)
            Dim strFolder As String = fnc絶対パス(Xml初期設定.XmlLOG_PATH)
            Directory.CreateDirectory(strFolder)
            ' Each call appends one line: the time, then strID straight after it (callers pass a
            ' leading comma), a comma and the SQL or file name.
            File.AppendAllText(Path.Combine(strFolder, "ERR.log"),
                               Format(Now, "yyyy/MM/dd HH:mm:ss") & strID & "," & strSQL & vbCrLf, Shift_JIS)
        End Sub

        '   保存ダイアログ：mintCSV_Write_Status  PASS = 0 , RETRY = 1 , CANCEL = 2
        Public Sub pfcCSV_Write_Main()
            Dim strFolder As String = fnc絶対パス(mstrCSV_Write_Path)
            ' A remembered folder that no longer exists falls back to the program folder.
            If Not Directory.Exists(strFolder) Then strFolder = mstrPATH
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = strFolder
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 2
                    Return
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using
            ' The check ignores case, so "sales.CSV" is kept and "sales" becomes "sales" plus
            ' mstrCSV_Write_Filter_Chk.
            If Not mstrCSV_Write_File_Name.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                mstrCSV_Write_File_Name &= mstrCSV_Write_Filter_Chk
            End If
            ' The chosen folder is kept as the starting folder for the next dialog.
            mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            Try
                ' Opening in Append mode creates a missing file without truncating an existing
                ' one. A locked or read-only target gives status 1, so the caller can ask again.
                Using New FileStream(mstrCSV_Write_File_Name, FileMode.Append)
                End Using
                mintCSV_Write_Status = 0
            Catch ex As Exception
                mintCSV_Write_Status = 1
            End Try
        End Sub

        '   blnAppend False：ファイルを新しく作り strData をそのまま、True：strData と改行を追加
        Public Function pfcCSV_Write_Item(ByVal strID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' False truncates the file and writes strData with no line end; True appends
                ' strData followed by CRLF. On failure the file name is logged and False is
                ' returned.
                Using writer As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                    writer.Write(If(blnAppend, strData & vbCrLf, strData))
                End Using
                Return True
            Catch ex As Exception
                psbログ出力ERR("," & strID, mstrCSV_Write_File_Name)
                Return False
            End Try
        End Function
    End Class
End Namespace
