''' <summary>
''' Downloads a fixed, ordered set of three files one after another, shows each file's progress, and
''' only puts the new files in place once every started download has succeeded. The nested
''' DownloadFileManager holds the list and a cursor, and the form's methods move that cursor forward
''' as each file is started or skipped. Each download goes to a ".tmp" file beside its target. When
''' the cursor runs past the end, CopyFiles copies every ".tmp" over its target and DeleteTempFiles
''' removes them. On cancel or error the ".tmp" files are deleted and no target is changed.
''' </summary>
Public Class DownloadProgressForm
    Dim manager As DownloadFileManager
    ''' <summary>
    ''' One client is reused for every file, so only one download runs at a time, and each new file
    ''' is started from the completed handler of the one before.
    ''' </summary>
    Dim downloadClient As New System.Net.WebClient
    ''' <summary>
    ''' Each started download adds its end message here. It is shown only when the whole set
    ''' finishes without cancel or error.
    ''' </summary>
    Dim finishMessage As String = ""
    ''' <summary>
    ''' An ordered list of download entries with a cursor. Each property returns a field of the
    ''' entry under the cursor, or Nothing once finish() is True.
    ''' </summary>
    Private Class DownloadFileManager
        Dim DLfileIndex As Long 'ダウンロードするファイルのインデックス
        Dim RunMaspatchListData As DLFileData
        Dim ByExcelFileData As DLFileData
        Dim KuExcelFileData As DLFileData
        Dim MainForm As Form1
        ''' <summary>
        ''' Holds the entries in a fixed order: Runmaspatch.xml first, then the Ku file, then the By
        ''' file. The entries are built once, from the owner form's controls as they stand when this
        ''' form loads.
        ''' </summary>
        Dim DLFiles As ArrayList
        Sub New(ByRef frm As Form1)
            DLFiles = New ArrayList
            MainForm = frm
            ' The XML list is saved straight to LocalXMLPath and has an empty detail text, so it
            ' never has anything to show in the overwrite prompt.
            RunMaspatchListData = New DLFileData("Runmaspatch.xml", _
                                                 frm.UpdateMasXMLFileDAComboBox.Text, _
                                                 PELSANIAMAIN.LocalXMLPath, _
                                                 "Runmaspatch.xmlファイルのダウンロードが終了しました。", _
                                                 "")
            DLFiles.Add(RunMaspatchListData)
            ' The target joins frm.GetFilePath(LocalXMLPath) with the file name taken from the
            ' source path in the combo box.
            KuExcelFileData = New DLFileData(frm.GetFileNameFromPath(frm.UpdateKuMasterDAComboBox.Text), _
                                                 frm.UpdateKuMasterDAComboBox.Text, _
                                                 frm.GetFilePath(PELSANIAMAIN.LocalXMLPath) & frm.GetFileNameFromPath(frm.UpdateKuMasterDAComboBox.Text), _
                                                 frm.GetFileNameFromPath(frm.UpdateKuMasterDAComboBox.Text) & "ファイルのダウンロードが終了しました。", _
                                                 frm.UpdateKuMasterDADetailTextBox.Text)
            DLFiles.Add(KuExcelFileData)
            ByExcelFileData = New DLFileData(frm.GetFileNameFromPath(frm.UpdateByMasterDAComboBox.Text), _
                                                 frm.UpdateByMasterDAComboBox.Text, _
                                                 frm.GetFilePath(PELSANIAMAIN.LocalXMLPath) & frm.GetFileNameFromPath(frm.UpdateByMasterDAComboBox.Text), _
                                                 frm.GetFileNameFromPath(frm.UpdateByMasterDAComboBox.Text) & "のダウンロードが終了しました。", _
                                                 frm.UpdateByMasterDADetailTextBox.Text)
            DLFiles.Add(ByExcelFileData)
        End Sub
        Public Structure DLFileData
            Dim DLfileName As String
            Dim DLpathFrom As String
            Dim DLpathTo As String
            Dim EndMessage As String
            Dim Detail As String
            Public Sub New(ByVal fname As String, ByVal pfrom As String, ByVal pto As String, ByVal em As String, ByVal d As String)
                Me.DLfileName = fname
                Me.DLpathFrom = pfrom
                Me.DLpathTo = pto
                Me.EndMessage = em
                Me.Detail = d
            End Sub
        End Structure
        ''' <summary>
        ''' Must be called after each file is completed or declined; otherwise the loops that test
        ''' finish() would never end.
        ''' </summary>
        Sub SetFileNext()
            DLfileIndex += 1
        End Sub
        Public ReadOnly Property DLfileName() As String
            Get
                If finish() = False Then
                    Return DLFiles.Item(DLfileIndex).DLfileName
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property DLpathFrom() As String
            Get
                If finish() = False Then
                    Return DLFiles.Item(DLfileIndex).DLpathFrom
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property DLpathTo() As String
            Get
                If finish() = False Then
                    Return DLFiles.Item(DLfileIndex).DLpathTo
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property FileDLEndMessage() As String
            Get
                If finish() = False Then
                    Return DLFiles.Item(DLfileIndex).EndMessage
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property Detail() As String
            Get
                If finish() = False Then
                    Return DLFiles.Item(DLfileIndex).Detail
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property index() As Long
            Get
                Return DLfileIndex
            End Get
        End Property
        ''' <summary>
        ''' CopyFiles and DeleteTempFiles call this so they can walk the whole list again. When they
        ''' return, the cursor is past the end.
        ''' </summary>
        Public Sub ResetIndex()
            DLfileIndex = 0
        End Sub
        ''' <summary>
        ''' With three entries, indexes 0 to 2 are still pending and index 3 or more counts as
        ''' finished.
        ''' </summary>
        Public Function finish() As Boolean
            If DLfileIndex >= DLFiles.Count Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
    Private Sub DownloadProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Hides the close box, so the window closes only through the completed handler or the
        ' all-declined path below.
        Me.ControlBox = False
        ' Owner must be the Form1 that opened this window, because the manager reads that form's
        ' combo boxes and text boxes.
        manager = New DownloadFileManager(Owner)
        WriteLog("マスタ更新エージェントのダウンロードを開始しました。")
        ' The handlers are attached before the first DownloadFileAsync call, so no event can be
        ' missed.
        AddHandler downloadClient.DownloadProgressChanged, AddressOf downloadClient_DownloadProgressChanged
        AddHandler downloadClient.DownloadFileCompleted, AddressOf downloadClient_DownloadFileCompleted
        Dim IsStarted As Boolean = False
        ' IsStarted is True once DLFile has started a download; the loop then stops and the
        ' completed handler carries on. False means the overwrite was declined and that file is
        ' skipped.
        While manager.finish = False
            IsStarted = DLFile(manager.DLpathFrom, manager.DLpathTo)
            If IsStarted = True Then
                Exit While
            Else
                manager.SetFileNext()
            End If
        End While
        ' Reached only when every entry was declined. Nothing was downloaded, so no copy or
        ' clean-up is needed.
        If manager.finish = True Then
            WriteLog("マスタ更新エージェントのダウンロードが正常に終了しました。")
            MessageBox.Show("ファイルはすべて最新です。ダウンロードの必要はありません。")
            Me.Close()
        End If

    End Sub

    Private Sub downloadClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        ' The cursor only moves on after a download completes, so the name shown always belongs to
        ' the file that is downloading.
        DownloadProgressLabel.Text = manager.DLfileName.ToString() & "のダウンロードが" & _
                                  e.ProgressPercentage.ToString() & "%終了しました。"
    End Sub

    Private Sub downloadClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' CancelButton_Click leads here. The ".tmp" files of files already finished are deleted
        ' too, so every target keeps its old content.
        If e.Cancelled = True Then
            DeleteTempFiles()
            WriteLog("マスタ更新エージェントのダウンロードがキャンセルされました。")
            MessageBox.Show("ダウンロードがキャンセルされました。")
            Me.Close()
        ElseIf Not (e.Error Is Nothing) Then
            DownloadProgressLabel.Text = "エラー:" & e.Error.Message & "が発生しました。"
            DeleteTempFiles()
            WriteLog(DownloadProgressLabel.Text)
            MessageBox.Show(DownloadProgressLabel.Text)
            Me.Close()
        Else
            ' This success branch logs the finished file, moves past it, and starts the next entry
            ' that is not declined, just as Load does.
            WriteLog(manager.FileDLEndMessage)
            manager.SetFileNext()
            Dim IsStarted As Boolean = False
            While manager.finish = False
                IsStarted = DLFile(manager.DLpathFrom, manager.DLpathTo)
                If IsStarted = True Then
                    Exit While
                Else
                    manager.SetFileNext()
                End If
            End While
            ' The cursor is past the end only when no more downloads were started, so every
            ' started file has now completed.
            If manager.finish = True Then
                CopyFiles()
                DeleteTempFiles()
                WriteLog("マスタ更新エージェントのダウンロードが正常に終了しました。")
                MessageBox.Show(finishMessage)
                Me.Close()
            End If
        End If
    End Sub

    Private Function DLFile(ByVal PathFrom As String, ByVal PathTo As String) As Boolean
        ' The question is asked only when the target already exists and the source path contains
        ' ".xls". For this reason Runmaspatch.xml is always downloaded without asking. The check
        ' reads the manager's current entry, which is the same entry the caller passes in.
        If System.IO.File.Exists(manager.DLpathTo) = True And System.Text.RegularExpressions.Regex.IsMatch(manager.DLpathFrom, ".*\.xls") Then 'すでにファイルが存在する場合
            DownloadProgressLabel.Text = manager.DLfileName.ToString() & "のダウンロードが0%終了しました。"
            Dim dRet As DialogResult
            dRet = MessageBox.Show(manager.DLfileName & "はすでに存在します。上書きしますか？" _
                                   & Environment.NewLine _
                                   & Environment.NewLine _
                                   & "----------詳細情報----------" _
                                   & Environment.NewLine _
                                   & Environment.NewLine _
                                   & "[ダウンロード予定のファイル]" _
                                   & Environment.NewLine _
                                   & manager.Detail _
                                   & Environment.NewLine _
                                   & "[すでに持っているファイル]" _
                                   & Environment.NewLine _
                                   & "ファイル名：" & manager.DLfileName & Environment.NewLine _
                                   & "更新日時：" & System.IO.File.GetLastWriteTime(manager.DLpathTo) _
                                    & Environment.NewLine _
                                   , "確認", _
                                    MessageBoxButtons.OKCancel, _
                                    MessageBoxIcon.None, _
                                    MessageBoxDefaultButton.Button2)
            ' Button2 (Cancel) is the default, so pressing Enter keeps the existing file and the
            ' caller moves on to the next entry.
            If dRet <> Windows.Forms.DialogResult.OK Then
                Return False
            End If
        End If
        ' The file is written to PathTo & ".tmp", so the file already in place is untouched until
        ' CopyFiles runs.
        downloadClient.DownloadFileAsync(New Uri(PathFrom), PathTo & ".tmp")
        ' The message is added when the download starts, not when it completes.
        finishMessage = finishMessage & manager.FileDLEndMessage & Environment.NewLine
        Return True
    End Function

    Private Sub CopyFiles()
        manager.ResetIndex()
        While manager.finish = False
            ' Entries that were declined have no ".tmp" file, so their existing targets are left
            ' as they are. The third argument, True, lets Copy overwrite the target.
            If System.IO.File.Exists(manager.DLpathTo & ".tmp") = True Then
                System.IO.File.Copy(manager.DLpathTo & ".tmp", manager.DLpathTo, True)
            End If
            manager.SetFileNext()
        End While
    End Sub

    Private Sub DeleteTempFiles()
        manager.ResetIndex()
        While manager.finish = False
            ' File.Delete does not throw when the file is missing, so entries that were declined
            ' or never started are harmless here.
            System.IO.File.Delete(manager.DLpathTo & ".tmp")
            manager.SetFileNext()
        End While
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' The download in progress then completes with Cancelled set, and the completed handler
        ' does the clean-up and closes the window.
        downloadClient.CancelAsync()
    End Sub
End Class
