' Drives one master update run and the form state around it. bgWorker_DoWork disables buttons and
' calls goRunUPDAGENT with execmode, which runs the append/update routines for "KU", "BY" or "ALL"
' and then ExecuteRecednMasterInstall. Worker progress codes show, fill and hide UserForm1, and
' RunWorkerCompleted re-enables the controls. In auto-exec mode the run ends by closing the obj
' handles, clearing the shared pools and killing the process. Helpers probe an HTTP URL and read
' DBF field layouts through a COM control created with CreateObject.
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These hold the numeric values of the ADO cursor and lock constants, kept as strings rather
    ''' than integers.
    ''' </summary>
    Dim adOpenStatic As String = "3"
    Dim adLockPessimistic As String = "2"
    Dim adLockOptimistic As String = "3"
    Private _remoteExcelFileDetailsInitFlag As Boolean = False
    Private _localExcelFileDetailsInitFlag As Boolean = False

    ''' <summary>
    ''' The upper bound is 56, so each of these three parallel arrays holds 57 slots (0 to 56).
    ''' </summary>
    private fieldname(56) As String
    private FieldPlc(56) As Integer
    private FieldFlag(56) As Boolean

    Dim sh_hit_in_db_all As Hashtable = New Hashtable

    Dim IsLC4(5) As Boolean
    Public obj(6)

    Private Sub btnFileSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFileSelect.Click
        Dim newfl As New System.Windows.Forms.OpenFileDialog
        newfl.Filter = "xlsファイル(*.xls)|*.xls"
        newfl.FilterIndex = 2
        newfl.Title = "エージェントのファイルを選択してください"
        newfl.RestoreDirectory = True
        newfl.CheckFileExists = True
        newfl.CheckPathExists = True
        ' Only an OK result changes the state: whichES is set True and the chosen path goes to
        ' UpdateForm1; Cancel leaves KuExcelName unchanged.
        If newfl.ShowDialog() = Windows.Forms.DialogResult.OK Then
            KuExcelName = newfl.FileName
            whichES = True
            UpdateForm1(KuExcelName, whichES)
        End If
    End Sub

    ''' <summary>
    ''' PelsaNiaMainへ引き継がれている処理モードを判定させる
    ''' </summary>
    ''' <param name="mode"></param>
    ''' <remarks></remarks>
    Private Sub goRunUPDAGENT(ByVal mode As String)

        Dim bexecISM As Boolean = False

        ' "ALL" matches both blocks, so the KU routine runs before the BY routine; any other mode
        ' skips both and the install.
        If (mode = "KU") Or (mode = "ALL") Then
            'スキップ(NODRS)パターンコード処理の区別
            If CheckBoxNODRS.Checked = True Then
                ' The flag is the inverse of the checkbox: checked means NODRS pattern codes are
                ' processed.
                NotUseNODRSUPD = False
            Else
                NotUseNODRSUPD = True
            End If
            APPEND_AND_UPDATE_YAKUZAI()
            bexecISM = True
        End If
        If (mode = "BY") Or (mode = "ALL") Then
            ' When drstype is not 0, the BY routine is skipped but bexecISM is still set, so mode
            ' "BY" still runs ExecuteRecednMasterInstall.
            If drstype = 0 Then
                APPEND_AND_UPDATE_BYOUMEI()
            End If
            bexecISM = True
        End If

        If bexecISM Then
            ExecuteRecednMasterInstall()
        End If

        ' In auto mode the tables are released first, as TaskKill then ends this process at once,
        ' before the close step.
        If PelsaNiaMain.bAutoExec Then
            WriteLog("goRunUPDAGENT auto ended")
            WriteLog("PELSANIA.EXEを自動終了します。")
            ReleaseALL()
            Shell("TaskKill.exe /f /IM PELSANIA.exe", AppWinStyle.Hide, True)
            Close()
        Else
            WriteLog("goRunUPDAGENT ended")

        End If

    End Sub

    Private Sub ReleaseALL()
        ' Errors are ignored so one failing closeDB does not stop the remaining handles and pools
        ' from being released.
        On Error Resume Next

        ' Slots 1 to 5 are closed in order, each followed by a pause of KU_GTANNI_NUM
        ' milliseconds; slots 0 and 6 of obj are not touched.
        If obj(1) Is Nothing Then
        Else
            obj(1).closeDB()
            obj(1) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)

        If obj(2) Is Nothing Then
        Else
            obj(2).closeDB()
            obj(2) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)

        If obj(3) Is Nothing Then
        Else
            obj(3).closeDB()
            obj(3) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)

        If obj(4) Is Nothing Then
        Else
            obj(4).closeDB()
            obj(4) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)

        If obj(5) Is Nothing Then
        Else
            obj(5).closeDB()
            obj(5) = Nothing
        End If
        System.Threading.Thread.Sleep(KU_GTANNI_NUM)

        KumasPool = Nothing
        KusuriPool = Nothing
        MasVerKumas = Nothing
        masverkusuri = Nothing
        LogicPool = Nothing
        MasVerLogic = Nothing
        dbmain = Nothing
        du = Nothing

        If UPDAGENTKUMAS Is Nothing Then
        Else
            UPDAGENTKUMAS = Nothing
        End If
        ' Forces a collection after the references are dropped, so the released COM objects can be
        ' finalized before the process is killed.
        GC.Collect()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' フォームクローズ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub bgWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork

        ' Any exception while disabling the buttons is swallowed so that goRunUPDAGENT still runs.
        Try
            Button3.Enabled = False
            Button1.Enabled = False
            BybtnFileSelect.Enabled = False
        Catch ex As Exception

        End Try

        goRunUPDAGENT(execmode)

        Try
            Button3.Enabled = True
            Button1.Enabled = True
            BybtnFileSelect.Enabled = True
        Catch ex As Exception

        End Try

    End Sub

    Private Sub bgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        Try

            ' 0 shows the progress form, 1 and 2 write UserState into Label1 or Label2, and 4
            ' hides it; 3 and any other value only pump messages.
            If e.ProgressPercentage = 0 Then
                FormShow()
            ElseIf e.ProgressPercentage = 1 Then
                UserForm1.Label1.Text = e.UserState.ToString()
                UserForm1.Label1.Update()
            ElseIf e.ProgressPercentage = 2 Then
                UserForm1.Label2.Text = e.UserState.ToString()
                UserForm1.Label2.Update()
            ElseIf e.ProgressPercentage = 4 Then
                Form_Hide()
            End If
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted

        ' The order matters: every control is first enabled, then Button1 and Button3 are set back
        ' to the saved bButton1Org and bButton3Org states.
        ButtonsToEnable()
        Button1.Enabled = bButton1Org
        Button3.Enabled = bButton3Org

    End Sub

    Private Sub ButtonsToEnable()
        IsSkipSheetKu.Enabled = True
        IsSkipSheetBy.Enabled = True
        CheckBoxNODRS.Enabled = True

        Button1.Enabled = True
        Button3.Enabled = True
        btnFileSelect.Enabled = True
        BybtnFileSelect.Enabled = True
    End Sub

    ''' <summary>
    ''' URLアドレスの生死チェック（httpの場合のみ）
    ''' </summary>
    ''' <param name="urlstr">url文字列</param>
    ''' <returns>TRUE:URL有効</returns>
    ''' <remarks></remarks>
    Public Function checkURLStatus(ByVal urlstr As String) As Boolean
        Dim enbl As Boolean
        '要求を作成
        Dim req As System.Net.HttpWebRequest = _
            CType(System.Net.WebRequest.Create(urlstr), System.Net.HttpWebRequest)
        'サーバーからの応答を受信するためのWebResponseを取得
        Dim res As System.Net.HttpWebResponse = Nothing
        ' GetResponse throws a WebException for error status codes, so the status check below is
        ' reached here only for non-error replies; for example 200 gives True.
        Try
            res = CType(req.GetResponse(), System.Net.HttpWebResponse)
            Dim prpty As System.Net.HttpStatusCode = res.StatusCode
            If CType(prpty, Long) >= 400 Then
                enbl = False
            Else
                enbl = True
            End If
        Catch ex As System.Net.WebException
            ' A 404 arrives here with a response and gives False; a failure with no response, such
            ' as an unresolved host, also gives False.
            res = CType(ex.Response, System.Net.HttpWebResponse)
            If Not (res Is Nothing) Then
                Dim prpty As System.Net.HttpStatusCode = res.StatusCode
                '例外が発生したときもHttpWebResponseを取得できることがある
                If CType(prpty, Long) >= 400 Then
                    enbl = False
                Else
                    enbl = True
                End If
            Else
                enbl = False
            End If
        Finally
            ' The response is closed on every path, including the exception path where it came
            ' from ex.Response.
            If Not (res Is Nothing) Then res.Close()
        End Try
        Return enbl
    End Function

    Public Function chkNewExya() As Boolean
        Dim newexya As Boolean = False
        'DRSに接続して、テーブル構造を読み込む。
        Dim pantb
        pantb = CreateObject("pantb32.CPantbCtrl")
        Dim Fstru As String
        Dim res As Integer
        res = pantb.OpenDB("kum_exya.dbf", "")
        Fstru = pantb.getFieldInfo()
        ' InStr does a substring match on the field info text, so all three names must be present;
        ' if kum_exya.dbf lacks one, kus_exya.dbf is never opened and the result is False.
        If InStr(1, Fstru, "KU_KIGEN") > 0 And InStr(1, Fstru, "KU_NCODEP") > 0 And InStr(1, Fstru, "KU_NCODEN") > 0 Then
            'DBをクローズする
            res = pantb.CloseDB()
            ' The same three fields must also exist here for the result to be True.
            res = pantb.OpenDB("kus_exya.dbf", "")
            Fstru = pantb.getFieldInfo()
            If InStr(1, Fstru, "KU_KIGEN") > 0 And InStr(1, Fstru, "KU_NCODEP") > 0 And InStr(1, Fstru, "KU_NCODEN") > 0 Then
                newexya = True
            Else
                newexya = False
            End If

        Else
            newexya = False
        End If

        'DBをクローズする
        res = pantb.CloseDB()
        pantb = Nothing
        Return newexya
    End Function

    Private Sub chkInvalidKUVOL()
        'マスターに9999と0000番地で構成されるおまけレコードを複数書きこまれているケースがある。

        Dim invalid_recordcount As Long
        Dim recordcnt As Long
        Dim vol As Double
        ' recno starts at 0 and counts records visited, so the loop stops after recordcnt records
        ' or earlier.
        Dim recno As Long
        Dim key As String
        Dim ctrlpantb, res
        Dim ret As Integer
        Dim flist As String

        ctrlpantb = CreateObject("pantb32.CPantbCtrl")
        'インデックス利用する場合は、必要なインデックスを指定して、オープンする。

        res = ctrlpantb.OpenDB("ku_maste.dbf", "KUMIDCOD.NDX,KUMIDYOM.NDX,KUMYOMI.NDX,KUMKCODE.NDX,KUMMKUBU.NDX")
        '次に利用するインデックスをAttachIndex()にて指定する。
        res = ctrlpantb.AttachIndex("KUMIDCOD.NDX")
        '次に、SetKeyValueAndKeyLength()にて対象のキー長を設定する。KU_KORDERCODE,1
        key = "0x96000000-0x96FFFFFF"
        '次に、Select()或いはMoveKey()を呼び出し、ヒットレコード数と、対象データの先頭レコードが格納されているレコード番地をスタックに設定する。

        res = ctrlpantb.SetKeyValueAndKeyLength(key, 4)
        'ヒット件数を戻す
        recordcnt = ctrlpantb.Select(1)
        ret = ctrlpantb.MoveTop()

        Do While recordcnt > recno
            flist = ctrlpantb.getFields()
            ' Each record whose KU_VOL is above 0 is counted.
            vol = GetMasterTagData("getstr", flist, "KU_VOL", 0)
            If vol > 0 Then
                invalid_recordcount = invalid_recordcount + 1
            End If
            ' Once 101 such records are counted the global flag is set and the scan stops; if
            ' there are 100 or fewer, the flag is left as it was.
            If invalid_recordcount > 100 Then
                gInvalidKUVOL = True
                Exit Do
            End If
            res = ctrlpantb.movenext()
            recno = recno + 1
        Loop
        'DBをクローズする
        res = ctrlpantb.CloseDB()

        ctrlpantb = Nothing
    End Sub

    Private Sub TabPage2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage2.Click

    End Sub

    ''' <summary>
    ''' These stopwatches are for timing: one measures the whole run and one measures a single part.
    ''' </summary>
    Dim sw_ttl As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch
    Dim sw_part As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch
    Dim kusuriDbfList As List(Of String) = New List(Of String)
    Dim kumasDbfList As List(Of String) = New List(Of String)
    Dim kusuriDbfListInShLoop As List(Of String) = New List(Of String)
    Dim kumasDbfListInShLoop As List(Of String) = New List(Of String)
    Dim logicDbfListInShLoop As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Upper bound 41 gives 42 slots in each of these parallel arrays, the BY counterparts of the
    ''' 57-slot arrays above.
    ''' </summary>
    Private Bfieldname(41) As String
    Private BFieldPlc(41) As Integer
    Private BFieldFlag(41) As Boolean

End Class
