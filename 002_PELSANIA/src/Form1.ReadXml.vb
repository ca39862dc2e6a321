' Builds and caches two ExcelFileDetails records for the by and ku master workbooks. The remote
' record comes from a remote XML plus HTTP headers, and the local one from a local XML plus files
' on the current drive. It also starts the ku update on a background worker. Each cached property
' fills itself on first read through ReadRemoteXML or ReadLocalXML, which both load through
' ReadXML and pick FILE and CONTENTS nodes via GetMasPatch.
Imports System.IO
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public ReadOnly Property RemoteExcelFileDetails() As ExcelFileDetails
        Get
            ' A flag, not a null check, marks the cache; it is set only after the read returns, so
            ' a read that throws leaves it False and the next access retries.
            If _remoteExcelFileDetailsInitFlag = False Then
                _remoteExcelFileDetails = ReadRemoteXML()
                _remoteExcelFileDetailsInitFlag = True
            End If
            Return _remoteExcelFileDetails
        End Get
    End Property

    Public ReadOnly Property LocalExcelFileDetails() As ExcelFileDetails
        Get
            ' The local read happens once per form, so later changes to the local workbooks are
            ' not reflected here.
            If _localExcelFileDetailsInitFlag = False Then
                _localExcelFileDetails = ReadLocalXML()
                _localExcelFileDetailsInitFlag = True
            End If
            Return _localExcelFileDetails
        End Get
    End Property
    Private Function ReadXML(ByVal XMLPath As Object) As System.Xml.XmlDocument
        Dim xmlExcelUpdDoc As New System.Xml.XmlDocument

        Try
            xmlExcelUpdDoc.Load(XMLPath)
        Catch ex As Exception
            ' The user is told, then the same exception is rethrown so callers stop instead of
            ' working on an empty document.
            MessageBox.Show("XMLファイルが読み込めません。")
            Throw
        End Try

        Return xmlExcelUpdDoc
    End Function

    Public Function CanAccessRemoteXML() As Boolean
        Dim xmlExcelUpdDoc As New System.Xml.XmlDocument
        ' The function name doubles as the result; any load failure, network or parse, turns it
        ' False, and nothing from this probe is cached.
        CanAccessRemoteXML = True
        Try
            xmlExcelUpdDoc.Load(RemoteXMLPath)
        Catch ex As Exception
            CanAccessRemoteXML = False
        End Try
    End Function
    Private Function ReadRemoteXML() As ExcelFileDetails
        Dim ed As New ExcelFileDetails
        Dim doc As Xml.XmlDocument = ReadXML(RemoteXMLPath)

        ed.ByExcelFileName = GetMasPatch(doc, "BYMAS").Item("FILE").InnerText
        ed.KuExcelFileName = GetMasPatch(doc, "KUMAS").Item("FILE").InnerText

        ed.ByExcelFilePath = "http://updates.example/MasterUpdate/byoumei/" & ed.ByExcelFileName
        ed.KuExcelFilePath = "http://updates.example/MasterUpdate/kusurishochi/" & ed.KuExcelFileName

        ed.ByContents = GetMasPatch(doc, "BYMAS").Item("CONTENTS").InnerText
        ed.KuContents = GetMasPatch(doc, "KUMAS").Item("CONTENTS").InnerText

        Dim req As System.Net.HttpWebRequest
        Dim res As System.Net.HttpWebResponse

        ' A full GET is sent just to read LastModified; GetResponse raises a WebException on an
        ' error status, which escapes through the property getter.
        req = DirectCast(System.Net.WebRequest.Create(ed.ByExcelFilePath), Net.HttpWebRequest)
        res = DirectCast(req.GetResponse(), System.Net.HttpWebResponse)
        ed.ByExcelFileLastModified = res.LastModified
        res.Close()

        req = DirectCast(System.Net.WebRequest.Create(ed.KuExcelFilePath), Net.HttpWebRequest)
        res = DirectCast(req.GetResponse(), System.Net.HttpWebResponse)
        ed.KuExcelFileLastModified = res.LastModified
        res.Close()

        Return ed
    End Function

    Private Function ReadLocalXML() As ExcelFileDetails
        Dim ed As New ExcelFileDetails
        Dim doc As Xml.XmlDocument = ReadXML(LocalXMLPath)

        ed.ByExcelFileName = GetMasPatch(doc, "BYMAS").Item("FILE").InnerText
        ed.KuExcelFileName = GetMasPatch(doc, "KUMAS").Item("FILE").InnerText

        ed.ByExcelFilePath = CurrentDrive() & "\drs\WIN3\" & ed.ByExcelFileName
        ed.KuExcelFilePath = CurrentDrive() & "\drs\WIN3\" & ed.KuExcelFileName

        ed.ByContents = GetMasPatch(doc, "BYMAS").Item("CONTENTS").InnerText
        ed.KuContents = GetMasPatch(doc, "KUMAS").Item("CONTENTS").InnerText

        ' GetLastWriteTime does not throw for a missing file but returns a fixed earliest time, so
        ' a missing workbook reads as older than any real one.
        ed.ByExcelFileLastModified = System.IO.File.GetLastWriteTime(ed.ByExcelFilePath)
        ed.KuExcelFileLastModified = System.IO.File.GetLastWriteTime(ed.KuExcelFilePath)

        Return ed
    End Function

    '半角全角混在文字列補正用関数
    Function LenMbcs(ByVal str As String) As Long
        Return LenB(str)
    End Function

    ''' <summary>
    ''' Returns the tail of a string from a 1-based Shift_JIS byte position, where double-byte
    ''' characters count as two. For "aあ" (3 bytes), iStart 2 gives "あ", 1 gives the whole string,
    ''' and 4 gives an empty string.
    ''' </summary>
    Public Shared Function MidB(ByVal stTarget As String, ByVal iStart As Integer) As String

        '-----------------
        '内部変数の定義
        '-----------------
        'DBCS用のエンコーディングオブジェクト
        Dim cDbcs As Text.Encoding
        'DBCS用の配列
        Dim abDbcs() As Byte
        '-----------------
        'DBCS用のエンコーディングオブジェクトを生成
        '-----------------
        cDbcs = System.Text.Encoding.GetEncoding("Shift_JIS")
        '-----------------
        '文字列をバイト型配列に変換
        '-----------------
        abDbcs = cDbcs.GetBytes(stTarget)
        '-----------------
        'バイト型配列を文字列に変換して返す
        '-----------------
        MidB = cDbcs.GetString(abDbcs, iStart - 1, abDbcs.Length - iStart + 1)

    End Function


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'ノンDRSチェック部はDisenableに
        IsSkipSheetKu.Enabled = False
        CheckBoxNODRS.Enabled = False
        ' Button1 and Button3 keep their prior states in fields for restoring; the other controls
        ' are simply set back to True on failure.
        Me.bButton1Org = Button1.Enabled
        Me.bButton3Org = Button3.Enabled
        ' Disabling the start buttons keeps a second click from calling RunWorkerAsync while the
        ' worker is busy, which would throw.
        Button1.Enabled = False
        Button3.Enabled = False
        btnFileSelect.Enabled = False

        bgWorker.WorkerReportsProgress = True

        Me.execmode = "KU"
        If System.IO.File.Exists(KuExcelName) = True Then
            'BackgroundWorkerの処理を開始する
            bgWorker.RunWorkerAsync()
        Else
            MsgBox(KuExcelName & "が存在しません。最新版をダウンロードする」または「ファイル選択」ボタンから実行する薬処置マスタ更新エージェントを選択してください。")
            ' With no workbook nothing runs, so every disabled control is restored here.
            Button1.Enabled = Me.bButton1Org
            Button3.Enabled = Me.bButton3Org
            btnFileSelect.Enabled = True
            IsSkipSheetKu.Enabled = True
            CheckBoxNODRS.Enabled = True
        End If
    End Sub
    '名前付きタイマー
    Private Sub sw_reset_start(ByRef cur_sw As Stopwatch)
        ' ByRef lets this create the caller's Stopwatch on first use; Reset before Start makes
        ' each timing begin at zero.
        If cur_sw Is Nothing Then
            cur_sw = New Stopwatch
        End If
        cur_sw.Reset()
        cur_sw.Start()

    End Sub
    ''' <summary>
    ''' Expects a stopwatch started by sw_reset_start. For logstr "Load" and 250 ms elapsed,
    ''' "Load:250msec" goes to the named log file and the main log.
    ''' </summary>
    Private Sub sw_stop_log(ByVal logfilename As String, ByVal logstr As String, ByRef cur_sw As Stopwatch)
        Dim strlog As String
        cur_sw.Stop()
        strlog = logstr & ":" & cur_sw.ElapsedMilliseconds & "msec"
        Me.MakeLogFile(logfilename, strlog)
        PELSANIAMAIN.WriteLog(strlog)
    End Sub

End Class
