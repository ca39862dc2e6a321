Imports System.Windows.Forms
Imports Mono.Data.Sqlite

''' <summary>
''' The disease-name tab's update run (実行): the sheets go into by_maste.dbf and byoumei.dbf, the
''' migration sheets into TAIO.MDB (through ADODB, the OLD_NCODE index through DAO), which is
''' compacted after the run (JRO).
''' </summary>
Public Class DiseaseUpdateTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance copies its own sample tree, and Dispose deletes it, so no test sees
    ''' another test's changes.
    ''' </summary>
    Private ReadOnly root As String = MakeTree()
    ''' <summary>
    ''' This is set only by the tests that start the form, so Dispose closes it only when it is set.
    ''' </summary>
    Private form As PELSANIA.Form1

    ''' <summary>
    ''' Runs SQL against TAIO.MDB through the SQLite provider and returns each row as its column
    ''' values joined by "|". A NULL converts to an empty string, which is why the expected row
    ''' "51|101|" ends with a bar.
    ''' </summary>
    Private Function Query(ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(root, "drs", "dbf", "TAIO.MDB"))
            cn.Open()
            ' The reader is disposed before the connection that the enclosing Using closes.
            Using cmd As New SqliteCommand(sql, cn), r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    rows.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r.GetValue(i)))))
                End While
            End Using
        End Using
        Return rows
    End Function

    <Fact>
    Public Sub Run_AppliesTheSheetsToTheMastersAndMigratesTaioMdb()
        form = StartForm(root)
        ' The second tab is selected before Button3 is clicked, as a user would do it.
        DirectCast(Member(form, "TabControl1"), TabControl).SelectedTab = DirectCast(Member(form, "TabPage2"), TabPage)
        ' The worker is read by reflection because the click only starts the run, and the test
        ' must wait for the run to finish.
        Dim worker As System.ComponentModel.BackgroundWorker = DirectCast(Member(form, "bgWorker"), System.ComponentModel.BackgroundWorker)
        ' Dialogs must exist before the click so that each message box shown during the run is
        ' answered OK/Yes and its text is recorded.
        Using d As New Dialogs()
            DirectCast(Member(form, "Button3"), Button).PerformClick()
            ' Pump keeps the message loop turning so the worker's events, posted back to this
            ' thread through StartForm's synchronization context, are handled. It waits up to 60
            ' seconds.
            Assert.True(Pump(Function() Not worker.IsBusy, 60000))
            ' SingleOrDefault lets the next assert print every recorded text when no result box
            ' appeared. Two matching boxes would still throw.
            Dim result As String = d.Texts.SingleOrDefault(Function(t) t.StartsWith("病名マスターの更新は正しく完了しました。"))
            Assert.True(result IsNot Nothing, String.Join(" / ", d.Texts))
            Assert.Contains("全件マスターに対し、1件の項目が追加され、0件が更新されました。", result)
            Assert.Contains("小マスターに対し、1件の項目が追加され、0件が更新されました。", result)
        End Using
        Assert.Equal("テスト病", Record(root, "by_maste.dbf", 1, 9001, "BY")("BY_NAME"))
        Assert.Equal("テスト病", Record(root, "byoumei.dbf", 1, 9001, "BY")("BY_NAME"))
        ' The record with ID 0 and NCODE 2 holds the executed sheet names joined by backslashes.
        Assert.Equal("20240601\20240601-2\20240601-3", Record(root, "byoumei.dbf", 0, 2, "BY")("BY_NAME"))
        ' UPDATE_IKOU_ONLY adds the column and sets the date; APPEND adds the new migration.
        Assert.Equal({"50|100|2025-05-31", "51|101|"}, Query("SELECT OLD_NCODE, BY_NCODE, date(KAKIKAEMOTO_HAISHI_DATE) FROM Ikou ORDER BY OLD_NCODE").ToArray())
        ' After the run the file holds exactly one index, and it is named OLD_NCODE.
        Assert.Equal({"OLD_NCODE"}, Query("SELECT name FROM sqlite_master WHERE type = 'index'").ToArray())
        ' Compacted into a new file that took the old one's place.
        Assert.Equal({"TAIO.MDB"}, Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.MDB").Select(Function(f) Path.GetFileName(f)).ToArray())
        ' No lock file may remain once the run has ended.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.lck"))
    End Sub

    ''' <summary>
    ''' The form is disposed before RemoveTree, which moves the current folder out of the tree and
    ''' then deletes it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        RemoveTree(root)
    End Sub

    <Fact>
    Public Sub Run_WhenTheFullMasterWontOpen_GivesTheLockBack()
        ' by_maste.dbf is deleted before the form starts, so the run fails when it opens the full
        ' master.
        File.Delete(Path.Combine(root, "drs", "dbf", "by_maste.dbf"))
        form = StartForm(root)
        DirectCast(Member(form, "TabControl1"), TabControl).SelectedTab = DirectCast(Member(form, "TabPage2"), TabPage)
        Dim worker As System.ComponentModel.BackgroundWorker = DirectCast(Member(form, "bgWorker"), System.ComponentModel.BackgroundWorker)
        Using d As New Dialogs()
            DirectCast(Member(form, "Button3"), Button).PerformClick()
            Assert.True(Pump(Function() Not worker.IsBusy, 60000))
            ' Contains on the list needs one recorded text to equal this message exactly.
            Assert.Contains("全件マスタへのアクセスが正しく行われませんでした。サポート担当までご連絡下さい。", d.Texts)
        End Using
        ' The lock is given back even though the run failed.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.lck"))
    End Sub
End Class
