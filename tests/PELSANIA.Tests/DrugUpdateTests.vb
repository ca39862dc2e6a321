Imports System.Windows.Forms

''' <summary>
''' The drug/procedure tab's own buttons: the update run (実行) and the sheet contents list (ログ一覧表示).
''' </summary>
Public Class DrugUpdateTests
    Implements IDisposable
    Private ReadOnly root As String = MakeTree()
    ''' <summary>
    ''' PATH is process-wide and several tests change it, so it is saved here and restored in
    ''' Dispose.
    ''' </summary>
    Private ReadOnly keepPath As String = Environment.GetEnvironmentVariable("PATH")
    Private form As PELSANIA.Form1

    ''' <summary>
    ''' Finds a form button by name, public or not, through Member.
    ''' </summary>
    Private Function Button(ByVal name As String) As Button
        Return DirectCast(Member(form, name), Button)
    End Function

    <Fact>
    Public Sub Run_AppliesEachSheetLogsItInTheMastersAndStartsTheRepair()
        ' The tool is a shell script that appends its arguments to 017.log in Win3.
        PlaceRepairTool(root)
        ' ":" is the Unix PATH separator. Putting Win3 first lets the program find the repair tool
        ' there.
        Environment.SetEnvironmentVariable("PATH", Win3(root) & ":" & keepPath)
        form = StartForm(root)
        Dim worker As System.ComponentModel.BackgroundWorker = DirectCast(Member(form, "bgWorker"), System.ComponentModel.BackgroundWorker)
        Using d As New Dialogs()
            Button("Button1").PerformClick()
            Assert.True(Pump(Function() Not worker.IsBusy, 60000))
            ' Single with a predicate requires exactly one box that starts with the completion
            ' text.
            Dim result As String = d.Texts.Single(Function(t) t.StartsWith("薬処置マスターの更新は正しく完了しました。"))
            Assert.Contains("全件マスターに対し、1件の項目が追加され、1件が更新されました。", result)
            Assert.Contains("小マスターに対し、0件の項目が追加され、1件が更新されました。", result)
        End Using
        ' Record finds the row by KU_ID and KU_NCODE, scanning the table with no index.
        Assert.Equal("12.30", Record(root, "ku_maste.dbf", &H96, 9001)("KU_TEN"))
        Assert.Equal("8.50", Record(root, "ku_maste.dbf", &H96, 101)("KU_TEN"))
        ' The executed sheets, recorded in both masters under the log key 0x00/2.
        Assert.Equal("20240601\20240601-2\20240601-3", Record(root, "kusuri.dbf", 0, 2)("KU_NAME"))
        Assert.Equal("20240601\20240601-2\20240601-3", Record(root, "ku_maste.dbf", 0, 2)("KU_NAME"))
        ' The tool's log lines are joined by spaces before they are compared.
        Assert.Equal("/BATCH /REPAIR /REPAIR202304", File.ReadAllText(Path.Combine(Win3(root), "017.log")).Replace(vbLf, " ").Trim())
        ' The lock on ku_maste.dbf is given back.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.lck"))
        ' The run button is enabled again once the run is over.
        Assert.True(Button("Button1").Enabled)
    End Sub

    <Fact>
    Public Sub LogList_WritesEachSheetsDateAndContentsToACsvAndOpensIt()
        ' The xdg-open script writes the path it was asked to open into the file that XDG_OPEN_LOG
        ' names.
        Dim opened As String = Path.Combine(root, "opened.log")
        ' The excel and xdg-open scripts come before the real PATH, so the program starts them
        ' instead of any installed program.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot(), "stubs", "excel") & ":" & Path.Combine(RepoRoot(), "stubs", "xdg-open") & ":" & keepPath)
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", opened)
        form = StartForm(root)
        Button("KuPrintContentsLogList").PerformClick()
        ' The CSV is written in Win3, and its lines are read back in code page 932.
        Dim csv As String = Path.Combine(Win3(root), "KuContentsLogList.csv")
        Assert.Equal({"""シート名"",""作成日時"",""ログ""",
                      """20240601"",""2025/03/10"",""テスト錠を追加""",
                      """20240601-2"",""2025/03/20"",""ロキソニン錠の薬価を改定""",
                      """20240601-3"",""2025/03/25"",""一般名レコードを小マスタへ一括登録""",
                      """20240601-4"",""2025/03/28"",""束ね論理に個別論理を追加"""},
                     File.ReadAllLines(csv, Text.Encoding.GetEncoding(932)))
        ' The file is opened by another process, so the test polls for up to 10 seconds until the
        ' log file appears.
        Assert.True(Pump(Function() File.Exists(opened), 10000))
        Assert.Equal(csv, File.ReadAllText(opened).Trim())
    End Sub

    <Fact>
    Public Sub Update_WithAHighRiskColumn_KeepsTheStoredFlagsOtherBits()
        ' The form is started only so that Write_Record can be reached by reflection. StartForm
        ' also makes Win3 the current folder where the table is created.
        form = StartForm(root)
        ' A master whose KU_FLAG has its full two bytes (the sample masters keep one).
        Dim e As New PantbLib.PantbEngine()
        e.CreateTable2("kuflag.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1,KU_FLAG B 2")
        e.OpenDB("kuflag.dbf", "")
        e.Add()
        e.SetFields("KU_ID 0x96,KU_NCODE 101,KU_SEQ 0x00,KU_FLAG 0x1400")
        e.StoreToDB(0)
        e.CreateIndex("kuflag.ndx", "KU_ID KU_NCODE KU_SEQ")
        ' The index on KU_ID KU_NCODE KU_SEQ is attached so that Write_Record can find the record
        ' by its key.
        e.AttachIndex("kuflag.ndx")
        ' The sheet has a HIGHRISK column, no mark in it and no KU_FLAG column: only bit 0x0100 goes.
        Dim flags(60) As Boolean
        flags(34) = True
        ' Member picks the first method named Write_Record that takes ten parameters, which is the
        ' number of arguments given here.
        Member(form, "Write_Record", 2, e, "0x960065", "KU_FLAG 0x0000", 11, flags, "", 2, New String() {"", ""}, False)
        e.CloseDB()
        ' The stored value, 0x1400, comes back unchanged.
        Assert.Equal("0x1400", Record(root, "kuflag.dbf", &H96, 101)("KU_FLAG"))
    End Sub

    <Fact>
    Public Sub Run_WithTheWorkbookGone_LeavesTheFileChoiceAndOptionsUsable()
        form = StartForm(root)
        ' The workbook is deleted after StartForm has already set KuExcelName from the list.
        File.Delete(CStr(GetMain("KuExcelName")))
        Using d As New Dialogs()
            Button("Button1").PerformClick()
            Assert.Contains("が存在しません。", d.Texts.Single())
        End Using
        Assert.True(Button("Button1").Enabled)
        Assert.True(Button("btnFileSelect").Enabled)
        ' After the error, the file choice and the skip option stay usable.
        Assert.True(DirectCast(Member(form, "IsSkipSheetKu"), CheckBox).Enabled)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' PATH is restored first, so a failed test cannot leave its PATH for the next one.
        Environment.SetEnvironmentVariable("PATH", keepPath)
        If form IsNot Nothing Then form.Dispose()
        RemoveTree(root)
    End Sub

    <Fact>
    Public Sub AlignCcAndTanni_AnEarlierPeriodOfTheSameSeqPassesItsCcToTheNextOne()
        form = StartForm(root)
        ' The seq 0 base, then seq 150 with no end (CC as the base), seq 151, and seq 150 ending earlier.
        Dim e As New PantbLib.PantbEngine()
        e.CreateTable2("henmei.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1,KU_KIGEN I 4,KU_CC B 1,KU_TANNI B 1")
        e.OpenDB("henmei.dbf", "")
        ' Each string is appended after "KU_SEQ ". For example, the second one gives "KU_SEQ
        ' 0x96,KU_KIGEN 65536,KU_CC 0x01".
        For Each rec As String In {"0x00,KU_KIGEN 0,KU_CC 0x01", "0x96,KU_KIGEN 65536,KU_CC 0x01", "0x97,KU_KIGEN 20,KU_CC 0x05", "0x96,KU_KIGEN 10,KU_CC 0x02"}
            e.Add()
            e.SetFields("KU_ID 0x96,KU_NCODE 101,KU_TANNI 0x01,KU_SEQ " & rec)
            e.StoreToDB(0)
        Next
        e.CreateIndex("henmei.ndx", "KU_ID KU_NCODE KU_SEQ")
        e.AttachIndex("henmei.ndx")
        Dim flags(60) As Boolean
        ' With 6 as its first argument, Write_Record returns 4 for these four records.
        Assert.Equal(4, Member(form, "Write_Record", 6, e, "0x960065", "", 11, flags, "", 2, New String() {"", ""}, False))
        e.CloseDB()
        ' The open-ended seq 150 record starts with CC 0x01. Afterwards it holds 0x02, the CC of
        ' the seq 150 record whose KIGEN is 10.
        Assert.Contains("0x96 65536 0x02", Rows(root, "henmei.dbf", "henmei.ndx", "KU_SEQ", "KU_KIGEN", "KU_CC"))
    End Sub

    <Fact>
    Public Sub SetMasterTagData_ReplacesAQuotedValueThatHoldsADoubledQuoteWhole()
        form = StartForm(root)
        ' An array is passed because Invoke writes ByRef results back into it. The second element
        ' is KU_NAME "5""錠", a quoted value with a doubled quote inside.
        Dim args As Object() = {"setstr", "KU_NAME ""5""""錠"",KU_SEQ 0x00", "KU_NAME", "新名"}
        Member(form, "SetMasterTagData", args)
        ' The whole quoted value is replaced, not cut off at the doubled quote.
        Assert.Equal("KU_NAME ""新名"",KU_SEQ 0x00", args(1))
    End Sub

    <Fact>
    Public Sub Update_WithABlankForceFlagCell_AppliesTheRowAndGivesTheLockBack()
        Dim book As String = Path.Combine(root, "UPDAGENT_KUMAS_20240602.xlsx")
        ' AgentWorkbook writes no cell for an empty value, so the KU_FLAG_FORCE cell is missing
        ' from the sheet entirely.
        AgentWorkbook(book, "20240601-5", "UPDATE", "全件マスター,小マスター", {"KU_ID", "KU_NCODE", "KU_NAME", "KU_YOMI", "KU_KCODE", "KU_TANNI", "KU_TEN", "KU_VOL", "KU_FLAG_FORCE"},
                      {"150", "101", "ロキソニン錠６０ｍｇ", "ﾛｷｿﾆﾝ", "1149019F1560", "0x0500", "8.50", "0", ""})
        PlaceRepairTool(root)
        Environment.SetEnvironmentVariable("PATH", Win3(root) & ":" & keepPath)
        form = StartForm(root)
        ' This is set after StartForm, because StartForm resets KuExcelName from the list.
        SetMain("KuExcelName", book)
        Dim worker As System.ComponentModel.BackgroundWorker = DirectCast(Member(form, "bgWorker"), System.ComponentModel.BackgroundWorker)
        Using d As New Dialogs()
            Button("Button1").PerformClick()
            Assert.True(Pump(Function() Not worker.IsBusy, 60000))
        End Using
        Assert.Equal("8.50", Record(root, "kusuri.dbf", &H96, 101)("KU_TEN"))
        ' The lock is given back after a row with a blank force flag cell.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.lck"))
    End Sub

    <Fact>
    Public Sub Run_WhenTheFullMasterOfTheSheetsGenerationWontOpen_GivesTheLockBack()
        ' A sheet of the 15th generation, whose full master ku_mast15.dbf is gone.
        Dim book As String = Path.Combine(root, "UPDAGENT_KUMAS_20230602.xlsx")
        AgentWorkbook(book, "20230601", "UPDATE", "全件マスター,小マスター", {"KU_ID", "KU_NCODE", "KU_TEN"}, {"150", "101", "8.50"})
        ' Deleting ku_mast15.dbf makes opening this sheet's full master fail.
        File.Delete(Path.Combine(root, "drs", "dbf", "ku_mast15.dbf"))
        form = StartForm(root)
        SetMain("KuExcelName", book)
        Dim worker As System.ComponentModel.BackgroundWorker = DirectCast(Member(form, "bgWorker"), System.ComponentModel.BackgroundWorker)
        Using d As New Dialogs()
            Button("Button1").PerformClick()
            Assert.True(Pump(Function() Not worker.IsBusy, 60000))
            ' Contains on the list requires this exact message among the recorded texts.
            Assert.Contains("全件マスタへのアクセスが正しく行われませんでした。calbefenまでご連絡下さい。", d.Texts)
        End Using
        ' The lock is given back even when the full master of the sheet's generation cannot be
        ' opened.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "drs", "dbf"), "*.lck"))
    End Sub
End Class
