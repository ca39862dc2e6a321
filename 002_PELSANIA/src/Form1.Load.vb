' Prepares the main form of the master-update agent at load time, and holds the helpers that the
' form and its background work call. Form1_Load reads drs.ini settings first, then runs the
' licence check, then initialises the form. Command-line runs may start bgWorker at once, while
' interactive runs load the default Excel names from the local XML settings. UpdateForm1 opens
' each Excel workbook and fills the sheet lists, using the shared sh array that sort_sheets fills.
' The load ends by checking whether newer Excel files are listed remotely. The other helpers
' rewrite SET strings, validate expiry values, preview sheets through OLE DB and gather OS and CPU
' details through WMI.
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '//////////////////////////////////////////////////////////////////////////
    'SET文字列のうち、指定フィールドの値を論理フィールド付きの値に置き換える
    Public Function GetNewSetStr(ByVal fieldname As String, ByVal olddbfstr As String, ByVal set_str As String) As String
        ' Rewrites a field's value in set_str only when the old record's tag data for that field
        ' is numeric with a nonzero logic number, and the new value is at least 50000 and has no
        ' logic part of its own; in every other case set_str comes back unchanged.
        Dim logicVal As Long
        Dim new_set_str As String

        ' A quick substring test; any occurrence of the field name, even inside another name, lets
        ' the code go on to the precise "name followed by space" search below.
        If InStr(1, set_str, fieldname) = 0 Then
            new_set_str = set_str
        Else
            Dim fieldVal As Long
            Dim tagData As String = GetTagData(olddbfstr, fieldname, 0)
            new_set_str = set_str
            If IsNumeric(tagData) Then
                Dim logicNo As Integer = CInt(GetLogicStr(tagData, 0, 4))
                If logicNo <> 0 Then
                    ' The trailing space makes the later searches match "NAME value" pairs rather
                    ' than any text that merely contains the name.
                    fieldname = fieldname & " "
                    Dim pos As Integer = InStr(set_str, fieldname)
                    If pos <> 0 Then
                        ' pos moves to the first character after the space that follows the field
                        ' name, that is, the start of the value text.
                        pos = InStr(pos + 1, set_str, " ") + 1
                        Dim commaPos As Integer = InStr(pos + 1, set_str, ",")
                        ' With no comma after the value, the field is the last pair and the value
                        ' runs to the end of the string.
                        If commaPos <= 0 Then
                            commaPos = Len(set_str)
                        End If
                        Dim valStr As String = Mid(set_str, pos, commaPos - pos + 1)
                        fieldVal = CLng(valStr)
                        logicVal = CLng(GetLogicStr(CStr(fieldVal), 0, 4))
                        ' Only large values with no logic part are rewritten, so a value that
                        ' already carries logic digits is left as it is and the call can be
                        ' repeated safely.
                        If logicVal = 0 AndAlso fieldVal >= 50000 Then
                            fieldVal = CLng(GetLogicFieldStr(CStr(logicNo), CStr(fieldVal), 4))
                            ' The space position is found again because pos was moved past it
                            ' above; Mid(set_str, 1, pos) then keeps everything up to and
                            ' including that space.
                            pos = InStr(set_str, fieldname)
                            pos = InStr(pos + 1, set_str, " ")
                            commaPos = InStr(pos + 1, set_str, ",")
                            If commaPos <= 0 Then
                                commaPos = 0
                            End If
                            ' Example: for "A 60000,B 1" the prefix "A " is kept, the value from
                            ' GetLogicFieldStr is appended, and the rest from the comma, ",B 1",
                            ' is added back unchanged.
                            new_set_str = Mid(set_str, 1, pos)
                            new_set_str = new_set_str & CStr(fieldVal)
                            If commaPos <> 0 Then
                                new_set_str = new_set_str & Mid(set_str, commaPos)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return new_set_str
    End Function

    '//////////////////////////////////////////////////////////////////////////
    'ライセンスのチェック
    Private Function CheckLicence(ByVal ByoinID As String) As Boolean
        Dim data As Byte()
        Dim result As Boolean
        Dim sha As SHA256
        Dim sb As StringBuilder
        Dim hash As Byte()
        ' Block list of SHA-256 hex digests of hospital IDs. The licence is refused only when the
        ' computed digest equals one of these entries exactly.
        Dim ngList() As String = {""}
        Dim i As Integer
        Dim j As Integer

        ' The ID is hashed as UTF-8 bytes, and each byte is written as two uppercase hex digits,
        ' so the comparison is case-sensitive against the list.
        data = Encoding.UTF8.GetBytes(ByoinID)
        sha = New SHA256Managed()
        hash = sha.ComputeHash(data)

        sb = New StringBuilder()
        For i = 0 To hash.Length - 1
            sb.AppendFormat("{0:X2}", hash(i))
        Next

        result = True
        For j = 0 To ngList.Length - 1
            If sb.ToString() = ngList(j) Then
                result = False
            End If
        Next

        Return result
    End Function

    Public ReadOnly Property GetByoinID() As String
        Get
            ' The buffer is initialised on every read, and the value is taken from its DRS_DBHNDL
            ' entry.
            homedat_buf.init_hm_buf()
            Dim byoinId As String
            byoinId = homedat_buf.query_homedat_buf("DRS_DBHNDL")
            Return byoinId
        End Get
    End Property

    '//////////////////////////////////////////////////////////////////////////
    '指定されたタイプのMASPATCH要素を取得する
    Private Function GetMasPatch(ByVal xmlDocument As Xml.XmlDocument, ByVal [Type] As String) As Xml.XmlElement
        Dim masPatch As Xml.XmlElement = Nothing
        ' Searches MASPATCH elements anywhere in the document and returns the first one whose type
        ' attribute matches exactly.
        Dim nodes As Xml.XmlNodeList = xmlDocument.SelectNodes("//MASPATCH")

        For Each node As Xml.XmlNode In nodes
            Dim typeAttr As String = CType(node, Xml.XmlElement).GetAttribute("type")
            If typeAttr = [Type] Then
                ' Ensures the returned element always has a CONTENTS child, possibly empty, so
                ' callers can read or set it without a null check.
                If node("CONTENTS") Is Nothing Then
                    Dim contents As Xml.XmlElement = xmlDocument.CreateElement("CONTENTS")
                    contents.InnerText = ""
                    node.AppendChild(contents)
                End If
                masPatch = CType(node, Xml.XmlElement)
                Return masPatch
            End If
        Next

        ' If no element matches, the process ends here through End, so callers never receive
        ' Nothing; the Return below is never reached.
        MessageBox.Show("XMLファイルが壊れています。")
        End

        Return masPatch
    End Function

    '-------------------(初期化)

    '実行時の実行モードの状況を取得する

    '実行時のメイン画面（Form1)の状態を初期化
    Private Sub InitForm1WhenCmdExec()

        ' bExec gathers the requests from both branches so that bgWorker is started once at the
        ' end, even when both masters are to run.
        Dim bExec As Boolean = False

        Dim bBy As Boolean
        Dim bKu As Boolean = False
        bBy = False
        ' Saves the original enabled state of the run buttons before either branch disables them.
        bButton1Org = Button1.Enabled
        bButton3Org = Button3.Enabled

        '薬処置マスタ更新エージェント実行指定の場合
        If bCmdExecKu = True Then

            'タブを強制的に薬処置マスタ更新エージェントタブにする
            TabControl1.SelectedTab = TabPage1

            'シートの出自局は、コマンドライン引数があればそれに従う
            'そうでないならば、「出自局チェックなし」にする
            IsSkipSheetKu.Checked = bKuSkipSheet

            'TCP-IP接続の場合は、DRS体操を更新しないとあらかじめチェックを付ける
            If noDRSUPD Then
                ' CheckBoxNODRS is set to the opposite of noDRSUPD.
                CheckBoxNODRS.Checked = False
            Else
                CheckBoxNODRS.Checked = True
            End If
            'TabPage2単一列に特定の構造かどうかを調べる。
            whichES = True
            UpdateForm1(KuExcelName, whichES)

            If bAutoExec = True Then
                If bQuestionToExec = False Then
                    '自動実行モードでユーザーへの確認無しの場合は即実行
                    '画面最小化のしてから実行
                    Me.WindowState = FormWindowState.Minimized
                    ' bKu and bBy record which masters were actually approved to run, and they
                    ' decide execmode below.
                    bKu = True
                    IsSkipSheetKu.Enabled = False
                    CheckBoxNODRS.Enabled = False
                    Button1.Enabled = False
                    btnFileSelect.Enabled = False
                    bgWorker.WorkerReportsProgress = True
                    bExec = True
                Else
                    Dim dr As DialogResult
                    '自動実行モードでユーザーへの確認する場合、確認する
                    dr = MessageBox.Show("薬処置マスタ更新エージェントを実行しますか？" + vbCrLf + vbCrLf +
                                         "実行する場合は、他の端末でもDRSを使用していないことを確認してから" + vbCrLf +
                                         "「はい」を押してください。後ほど実行する場合は「いいえ」を押してください。",
                                         "DRSマスタ更新エージェント自動実行 実行確認",
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question,
                                         MessageBoxDefaultButton.Button2)

                    ' The dialog offers only Yes and No, so one of these two branches always runs.
                    If dr = Windows.Forms.DialogResult.Yes Then
                        Me.WindowState = FormWindowState.Minimized
                        bKu = True
                        IsSkipSheetKu.Enabled = False
                        CheckBoxNODRS.Enabled = False
                        Button1.Enabled = False
                        btnFileSelect.Enabled = False
                        bgWorker.WorkerReportsProgress = True
                        bExec = True
                    ElseIf dr = Windows.Forms.DialogResult.No Then
                        ' Application.Exit does not stop this method. The rest of it still runs,
                        ' but this branch leaves bExec unchanged.
                        dr = MessageBox.Show("薬処置マスタ更新エージェントを実行をキャンセルします。",
                                             "DRSマスタ更新エージェント自動実行 実行のキャンセル",
                                             MessageBoxButtons.OK,
                                             MessageBoxIcon.None,
                                             MessageBoxDefaultButton.Button2)
                        '実行キャンセルの時は終了
                        Application.Exit()

                    End If
                End If
            Else
                '自動実行モードでないときは、ExcelSheetタブと設定ファイル限定モードの場合は
                'Excelファイルをセットする。
                whichES = True
                UpdateForm1(KuExcelName, whichES)
            End If
        End If

        ' Checked independently of the KU branch, so a command line that requests both masters
        ' goes through both set-ups and both confirmations.
        If bCmdExecBy = True Then

            'タブを強制的に病名マスタ更新エージェントタブにする
            TabControl1.SelectedTab = TabPage2

            'シートの出自局は、コマンドライン引数があればそれに従う
            'そうでないならば、「出自局チェックなし」にする
            IsSkipSheetBy.Checked = bBySkipSheet

            'TabPage2単一列に特定の構造かどうかを調べる。
            whichES = False
            UpdateForm1(ByExcelName, whichES)

            If bAutoExec = True Then
                If bQuestionToExec = False Then
                    '自動実行モードでユーザーへの確認無しの場合は即実行
                    '画面最小化のしてから実行
                    Me.WindowState = FormWindowState.Minimized
                    bBy = True
                    IsSkipSheetBy.Enabled = False
                    Button3.Enabled = False
                    BybtnFileSelect.Enabled = False
                    bgWorker.WorkerReportsProgress = True
                    bExec = True
                Else
                    Dim dr As DialogResult
                    '自動実行モードでユーザーへの確認する場合、確認する
                    dr = MessageBox.Show("病名マスタ更新エージェントを実行しますか？" + vbCrLf + vbCrLf +
                                         "実行する場合は、他の端末でもDRSを使用していないことを確認してから" + vbCrLf +
                                         "「はい」を押してください。後ほど実行する場合は「いいえ」を押してください。",
                                         "DRSマスタ更新エージェント自動実行 実行確認",
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question,
                                         MessageBoxDefaultButton.Button2)

                    If dr = Windows.Forms.DialogResult.Yes Then
                        Me.WindowState = FormWindowState.Minimized
                        bBy = True
                        IsSkipSheetBy.Enabled = False
                        Button3.Enabled = False
                        BybtnFileSelect.Enabled = False
                        bgWorker.WorkerReportsProgress = True
                        bExec = True

                    ElseIf dr = Windows.Forms.DialogResult.No Then
                        dr = MessageBox.Show("マスタ更新エージェントを実行をキャンセルします。",
                                             "DRSマスタ更新エージェント自動実行 実行のキャンセル",
                                             MessageBoxButtons.OK,
                                             MessageBoxIcon.None,
                                             MessageBoxDefaultButton.Button2)
                        '実行キャンセルの時は終了
                        Application.Exit()
                    End If
                End If
            Else
                '自動実行モードでないときは、ExcelSheetタブと設定ファイル限定モードの場合は
                'Excelファイルをセットする。
                whichES = False
                UpdateForm1(ByExcelName, whichES)

            End If

        End If

        ' execmode is set before RunWorkerAsync, so the worker starts with the mode already set:
        ' ALL when both were approved, otherwise KU or BY. If neither was approved, the previous
        ' value is kept.
        If bKu And bBy Then
            Me.execmode = "ALL"
        ElseIf bKu Then
            Me.execmode = "KU"
        ElseIf bBy Then
            Me.execmode = "BY"
        End If

        '最後に、再実行指定があればそれにしたがって実行
        If bExec Then
            bgWorker.RunWorkerAsync()
        End If

    End Sub

    Private Sub InitForm1WhenNotCmdExec()
        Dim doc_xml As New Xml.XmlDocument

        Try
            ' The settings XML must be readable; if it is not, the process ends before any Excel
            ' names are set.
            doc_xml.Load(LocalXMLPath)
        Catch ex As Exception
            MessageBox.Show("XMLファイルが読み込めません。サンプル製品がインストールされているフォルダに置いて実行してください。")
            End
        End Try


        '実行設定タブの時の初期値設定
        setExcelNameFromRunmaspatchList("KUMAS")
        ' Both names must be set before UpdateForm1 below, which opens the files named by
        ' KuExcelName and ByExcelName.
        setExcelNameFromRunmaspatchList("BYMAS")

        '出自局は基本的に「出自局商品名があればあえて確認する」
        bKuSkipSheet = True
        ' Set before UpdateForm1 because UpdateForm1 copies these flags into the skip-sheet
        ' checkboxes.
        bBySkipSheet = True

        'TabPage2単一列に特定の構造かどうかを調べる。
        whichES = True
        UpdateForm1(KuExcelName, whichES)
        whichES = False
        ' whichES chooses the branch in UpdateForm1: True loads the KU tab and False loads the BY
        ' tab.
        UpdateForm1(ByExcelName, whichES)

    End Sub

    Private Sub ReadDrsini()
        'DRS.INIファイルから情報を得る
        Dim temp As Integer
        drstype = 0
        ' temp is still 0 here, so 0 is the default for a missing key. drstype later decides
        ' whether UpdateForm1 loads the BY tab (0) or removes it.
        drstype = DRSGetProfileInt("drs.ini", "madoguchi", "yakkyoku", temp)
        MakeLogFile(LOG_FILENAME, Now & " drs.ini [madoguchi] yakkyoku=" & drstype)

        ' 199911.09 Add, 介護保険対応
        usekaigo = DRSGetProfileInt("drs.ini", "NB1", "UseKaigo", 0)
        MakeLogFile(LOG_FILENAME, Now & " drs.ini [NB1] UseKaigo=" & usekaigo)

        temp = 0
        ' temp is set to 0 explicitly before it is used again as the default.
        DebugOut = DRSGetProfileInt("drs.ini", "pelsania", "DebugOut", temp)

        curODBC = DRSGetProfileInt("drs.ini", "dbman", "UseODBC", 0)

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '////////////////////////////////////////////////////////////////////////
        'drsini取得
        '////////////////////////////////////////////////////////////////////////
        ReadDrsini()


        '////////////////////////////////////////////////////////////////////////
        'ライセンスをチェックする
        '////////////////////////////////////////////////////////////////////////
        If CheckLicence(GetByoinID) = False Then
            ' End stops the process at once, so nothing after this line runs for a refused
            ' licence.
            MessageBox.Show("このライセンスではマスタ更新エージェントを実行できません", "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2)
            End
        End If

        '’//////////////////////////////////////////////////////////////////////////
        'StatusBarの初期化
        '’//////////////////////////////////////////////////////////////////////////
        ToolStripStatusLabel1.Text = ""

        'コマンドラインからの実行時の場合
        If bCmdExecKu Or bCmdExecBy Then
            'コマンドラインからの実行時の場合
            InitForm1WhenCmdExec()
        Else
            'コマンドラインからの実行ではない場合、とりあえず環境設定ファイルから
            'Excelのファイル名と異常シートのデフォルト設定を確認する
            InitForm1WhenNotCmdExec()
        End If

        'Excelファイルが無い時は「薬処置（病名）マスタ更新エージェント」のタブを消す
        If KuExcelName = "" Then
            ' Tabs are removed after initialisation because the command-line and interactive paths
            ' both set the Excel names.
            Me.TabControl1.TabPages.Remove(TabPage1)
        End If

        If ByExcelName = "" Then
            Me.TabControl1.TabPages.Remove(TabPage2)
        End If

        ' File.Exists returns False for an empty name as well, so a missing setting also shows the
        ' prompt text.
        If System.IO.File.Exists(KuExcelName) = False Then
            lblUPDAGENT_KUMAS_FILEPATH.Text = "実行する薬処置マスタ更新エージェントExcelファイル(UPDAGENT_KUMAS_～.xls)を選択してください"
        End If

        If System.IO.File.Exists(ByExcelName) = False Then
            lblUPDAGENT_BYMAS_FILEPATH.Text = "実行する病名マスタ更新エージェントExcelファイル(UPDAGENT_KUMAS_～.xls)を選択してください"
        End If

        'ダウンロード可能かどうかを見る
        If (Not CanAccessRemoteXML()) Then
            NotifyUpdateLabel.Text = "最新のファイルであるか確認したい場合は、インターネットへお繋ぎください。"
            UpdateExcelFileButton.Enabled = False
            PrintDownloadDetailButton.Enabled = False
        ElseIf (NeedUpdateExcelFile()) Then
            NotifyUpdateLabel.Text = "最新の薬処置（病名）マスタ更新エージェントが存在します。"
            UpdateExcelFileButton.Enabled = True
            PrintDownloadDetailButton.Enabled = True
        Else
            NotifyUpdateLabel.Text = "マスタ更新エージェントは最新です。"
            UpdateExcelFileButton.Enabled = False
            PrintDownloadDetailButton.Enabled = False
        End If

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '更新が必要かをチェックする

    Public Function NeedUpdateByExcelFile() As Boolean
        ' The text from the UPDAGENT_BYMAS_ marker to the end of the name, extension included, is
        ' compared with the remote name as plain text. A name without the marker never asks for
        ' an update. Example: ...\UPDAGENT_BYMAS_A.xls against
        ' UPDAGENT_BYMAS_B.xls gives -1, so an update is reported. Text order matches age only
        ' when both suffixes have the same length and format.
        Dim byDate As String
        If ByExcelName = "" OrElse InStr(ByExcelName, "UPDAGENT_BYMAS_") = 0 Then
            Return False
        End If
        byDate = Mid$(ByExcelName, InStr(ByExcelName, "UPDAGENT_BYMAS_"))
        '現在の実行ファイル名日付よりも、更新後のファイル名日付が大きい時に、更新が必要
        If StrComp(byDate, RemoteExcelFileDetails.ByExcelFileName) = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function NeedUpdateKuExcelFile() As Boolean
        ' Same rule as NeedUpdateByExcelFile, using the UPDAGENT_KUMAS_ marker. An empty name or
        ' one without the marker never asks for an update.
        Dim kuDate As String
        If KuExcelName = "" OrElse InStr(KuExcelName, "UPDAGENT_KUMAS_") = 0 Then
            Return False
        End If
        kuDate = Mid$(KuExcelName, InStr(KuExcelName, "UPDAGENT_KUMAS_"))
        '現在の実行ファイル名日付よりも、更新後のファイル名日付が大きい時に、更新が必要
        If StrComp(kuDate, RemoteExcelFileDetails.KuExcelFileName) = -1 Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function NeedUpdateExcelFile() As Boolean
        ' Or, not OrElse, so both file checks always run. Either one reporting a newer remote name
        ' enables the update buttons.
        Return (NeedUpdateByExcelFile() Or NeedUpdateKuExcelFile())
    End Function


    '------------(保存)
    '//////////////////////////////////////////////////////////////////////////
    '各Form1のうち、Excelファイルに依存する部分を更新する

    Private Sub UpdateForm1(ByVal excelname As String, ByVal which As Boolean)
        ' Resets the shared sh array to a single slot. Only names gathered by sort_sheets during
        ' this call are listed, starting at index 1; index 0 is skipped.
        ReDim sh(0)
        Dim a As Integer
        Dim flag As Integer
        '使える配列のカウント取得
        Dim sheetname() As String
        ' Replaced by the workbook's sheet-name array below; the initial size does not matter.
        ReDim Preserve sheetname(1)
        If which Then
            '薬処置マスタ更新エージェントの場合
            lblUPDAGENT_KUMAS_FILEPATH.Text = excelname
            'シートの出自局は、コマンドライン引数があればそれに従う
            'そうでないならば、「出自局チェックなし」にする
            IsSkipSheetKu.Checked = bKuSkipSheet

            Try
                ' Any failure to open the workbook shows the message and stack trace and then ends
                ' the process.
                UPDAGENTKUMAS = New ExcelData(excelname)
                sheetname = UPDAGENTKUMAS.SheetNames().ToArray()

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace.ToString)
                End
            End Try

            lbSheetName.Items.Clear()

            ' The return value of sort_sheets is not used here; the loops below read only what
            ' ends up in sh.
            For Each ssh As String In sheetname
                '有効なシート名のランク付を取る
                flag = sort_sheets(ssh)
            Next
            For a = 1 To UBound(sh)
                '有効なシート名があるだけ出力
                lbSheetName.Items.Add(sh(a))
            Next
        ElseIf drstype = 0 Then
            '病名マスタ更新エージェントの場合
            lblUPDAGENT_BYMAS_FILEPATH.Text = excelname
            'シートの出自局は、コマンドライン引数があればそれに従う
            'そうでないならば、「出自局チェックなし」にする
            IsSkipSheetBy.Checked = bBySkipSheet

            Try
                UPDAGENTBYMAS = New ExcelData(excelname)
                sheetname = UPDAGENTBYMAS.SheetNames().ToArray()

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace.ToString)
                End
            End Try


            BlbSheetName.Items.Clear()

            For Each ssh As String In sheetname
                '有効なシート名のランク付を取る
                flag = sort_sheets(ssh)
            Next

            For a = 1 To UBound(sh)
                '有効なシート名があるだけ出力
                BlbSheetName.Items.Add(sh(a))
            Next

        Else
            '病名マスタ更新エージェントを実行させない場合、
            '’-------------------
            Me.TabControl1.TabPages.Remove(TabPage2)
            '’-------------------
        End If


    End Sub


    Private Sub lbSheetName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSheetName.SelectedIndexChanged

        ' SelectedIndex is -1 after the list is cleared or nothing is selected, so no preview is
        ' attempted then.
        If lbSheetName.SelectedIndex <> -1 Then
            '’ DataPreview に Excelのシートデータを表示する
            Call OpenExcelSheet(DataGridViewExcel, KuExcelName, lbSheetName.SelectedItem.ToString)
        End If

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '指定されたシートを表示する
    Public Sub OpenExcelSheet(ByRef usingDataGrid As DataGridView, ByVal ExcelFilePath As String, ByVal SheetName As String)

        'OLE DB接続
        Using Cn As New System.Data.OleDb.OleDbConnection()
            Using cmd As New System.Data.OleDb.OleDbCommand()
                Using da As New System.Data.OleDb.OleDbDataAdapter()
                    Dim ds As New DataSet

                    'コマンドライン上で相対パス指定されている時にExcelのパスが正しくとれない時の対策

                    Dim strCurDir As String = System.Windows.Forms.Application.StartupPath
                    ' Path.Combine returns ExcelFilePath unchanged when it is absolute; a relative
                    ' path is resolved against the executable's folder rather than the current
                    ' directory.
                    Dim strFileExcel As String = System.IO.Path.Combine(strCurDir, ExcelFilePath)

                    Try

                        ' Tries the Jet provider first, for the .xls format. HDR=NO treats the
                        ' first row as data, and IMEX=1 reads mixed-type columns as text.
                        Cn.ConnectionString =
                        "provider=Microsoft.jet.OLEDB.4.0;Data source=" + strFileExcel + ";Extended properties=" _
                        & Chr(34) & "Excel 8.0;HDR=NO;IMEX=1" & Chr(34)
                        cmd.Connection = Cn
                        ' Any "]" is removed from the sheet name so that it cannot end the
                        ' bracketed table name early. The "$" suffix selects the worksheet itself.
                        cmd.CommandText = "select * from [" & Replace(SheetName, "]", "") & "$]"
                        da.SelectCommand = cmd
                        ' The table in the DataSet is named after the sheet, which is why
                        ' DataMember is set to SheetName for binding.
                        da.Fill(ds, SheetName)

                        usingDataGrid.DataSource = ds
                        usingDataGrid.DataMember = SheetName

                    Catch ex2 As Exception
                        Try
                            'Excel 2007を開く
                            Cn.ConnectionString =
                                "provider=Microsoft.ACE.OLEDB.12.0;Data source=" + strFileExcel + ";Extended Properties=""Excel 12.0;HDR=NO;IMEX=1;"""
                            cmd.Connection = Cn
                            cmd.CommandText = "select * from [" & Replace(SheetName, "]", "") & "$]"
                            da.SelectCommand = cmd
                            da.Fill(ds, SheetName)


                            usingDataGrid.DataSource = ds
                            usingDataGrid.DataMember = SheetName
                        Catch ex3 As Exception

                            ' When both providers fail, the grid keeps its previous binding and
                            ' only a log entry is written.
                            PELSANIAMAIN.WriteLog("シート[" + SheetName + "]の内容の読み込みに失敗しました:" + ex3.Message + vbCrLf + ex2.StackTrace)
                        End Try
                    End Try

                End Using
            End Using
        End Using

    End Sub

    Private Function exponential_to_val(ByVal ex_str As String) As String
        ' Only a lowercase "e" is detected. Val parses the exponent form and CInt rounds the
        ' result, so "1.5e3" becomes "1500"; a result outside Integer range raises an overflow.
        If ex_str.Contains("e") Then
            Dim ac_str As String = CInt(Val(ex_str)).ToString
            Return ac_str
        Else
            Return ex_str
        End If
    End Function

    Public Function isKukigenDateFmt(ByVal ku_kigen_val As String) As Boolean
        Dim dt As DateTime
        ' Any string that IsDate accepts under the current culture passes, before the eight-digit
        ' form is tried.
        If IsDate(ku_kigen_val) Then
            isKukigenDateFmt = True
            Exit Function
        ElseIf Len(ku_kigen_val) = 8 And IsNumeric(ku_kigen_val) Then
            'yyyymmdd形式の場合、頭4バイトを年に、続く2バイトを月に、続く2バイトを日とする日付が有効ならばTrue
            ku_kigen_val = ku_kigen_val.Substring(0, 4) & "/" & ku_kigen_val.Substring(4, 2) & "/" & ku_kigen_val.Substring(6, 2)
            If DateTime.TryParse(ku_kigen_val, dt) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    '------------(取得)
    '//////////////////////////////////////////////////////////////////////////
    '(未使用）OSでWMIに対応したバージョンのオペレーティングシステムバージョンを取得する
    Private Function GET_OSVERSION() As String
        On Error GoTo OSVERSIONERR
        Dim WMIObject As Object
        ' Late-bound WMI through the scripting locator; ConnectServer with no arguments connects
        ' to the local machine's default namespace.
        WMIObject = CreateObject("WbemScripting.SWbemLocator")

        Dim WMIResult As Object
        Dim WMIData As Object

        WMIResult = WMIObject.ConnectServer().ExecQuery("Select * From Win32_OperatingSystem")
        GET_OSVERSION = ""
        ' Appends caption and version for each operating-system instance returned, with a single
        ' space between the two.
        For Each WMIData In WMIResult
            GET_OSVERSION = GET_OSVERSION & WMIData.Caption & " "
            GET_OSVERSION = GET_OSVERSION & WMIData.Version

        Next
        WMIData = Nothing
        WMIResult = Nothing
        WMIObject = Nothing
        Exit Function
OSVERSIONERR:
        WMIData = Nothing
        WMIResult = Nothing
        WMIObject = Nothing
        ' On any error in the method, the COM references are released and the error description is
        ' returned in place of version text.
        GET_OSVERSION = Err.Description
    End Function
    Private Function GET_CPU() As String
        On Error GoTo CPUERR
        GET_CPU = ""
        Dim WMIObject As Object
        WMIObject = CreateObject("WbemScripting.SWbemLocator")

        Dim WMIResult As Object
        Dim WMIData As Object

        ' Each processor instance adds its own key=value text. Instances are appended one after
        ' another without a separator.
        WMIResult = WMIObject.ConnectServer().ExecQuery("Select * From CIM_Processor")
        For Each WMIData In WMIResult
            GET_CPU = GET_CPU & "Type=" & WMIData.Description & ",Name=" & WMIData.Name & _
            ",Manufacturer=" & WMIData.Manufacturer & _
            ",CurrentClockSpeed=" & CStr(WMIData.CurrentClockSpeed) & _
            ",MaxClockSpeed=" & CStr(WMIData.MaxClockSpeed) & _
            ",L2CasheSize=" & CStr(WMIData.L2CacheSize)
        Next
        WMIData = Nothing
        WMIResult = Nothing
        WMIObject = Nothing
        Exit Function
CPUERR:
        WMIData = Nothing
        WMIResult = Nothing
        WMIObject = Nothing
        ' As in GET_OSVERSION, any failure returns Err.Description instead of processor details.
        GET_CPU = Err.Description
    End Function


    '----------------【使用中止】-----------------------------
    Private Function GET_EXCELVERSION() As String
    End Function
    '----------------------------------------------------------
End Class
