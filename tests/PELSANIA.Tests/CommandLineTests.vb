''' <summary>
''' The program started with switches, as the installer starts it: the agent workbook is taken
''' from the list XML when none is given, the update runs unattended and the program ends itself.
''' </summary>
Public Class CommandLineTests
    Implements IDisposable
    Private ReadOnly root As String = MakeTree()

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveTree(root)
    End Sub

    Private ReadOnly Property RepairLog As String
        Get
            Dim f As String = Path.Combine(Win3(root), "017.log")
            Return If(File.Exists(f), File.ReadAllText(f).Replace(vbLf, " ").Trim(), "")
        End Get
    End Property

    <Fact>
    Public Sub K_A_H_RunsTheDrugAgentOfTheListUnattendedAndEnds()
        PlaceRepairTool(root)
        ' TaskKill /f ends the program once it is done (SIGKILL).
        Assert.Equal(137, RunProgram(root, "/K /A /H"))
        Assert.Equal("テスト錠１０ｍｇ", Record(root, "ku_maste.dbf", &H96, 9001)("KU_NAME"))
        Assert.Equal("8.50", Record(root, "kusuri.dbf", &H96, 101)("KU_TEN"))
        Assert.Equal("/BATCH /REPAIR /REPAIR202304", RepairLog)
        ' The logic sheet's rows are stored with their bundle keys, and TABANE.NDX is built on them.
        Assert.Equal({"65537 997", "65537 984", "65538 990", "65539 991"}, Rows(root, "logic.dbf", "tabane.ndx", "TABANELC", "LOGIC"))
        Assert.DoesNotContain("TABANE.NDXの作成に失敗しました", File.ReadAllText(Path.Combine(Win3(root), "YAKUZAI_APPEND_AND_UPDATE.LOG")))
        ' Run again, the sheet finds its rows on TABANE.NDX and adds none; a DELETE sheet removes one.
        Assert.Equal(137, RunProgram(root, "/K /A /H"))
        Assert.Equal({"65537 997", "65537 984", "65538 990", "65539 991"}, Rows(root, "logic.dbf", "tabane.ndx", "TABANELC", "LOGIC"))
        Dim delete As String = Path.Combine(root, "UPDAGENT_KUMAS_20240602.xlsx")
        LogicWorkbook(delete, "20240601-5", "DELETE", {"65538", "990"})
        Assert.Equal(137, RunProgram(root, "/K """ & delete & """ /A /H"))
        Assert.Equal({"65537 997", "65537 984", "65539 991"}, Rows(root, "logic.dbf", "tabane.ndx", "TABANELC", "LOGIC"))
        Dim log As String = File.ReadAllText(Path.Combine(Win3(root), "PELSANIA.log"), Text.Encoding.GetEncoding(932))
        Assert.Contains("PELSANIA.EXEを自動終了します。", log)
    End Sub

    <Fact>
    Public Sub KN_AppliesOnlyTheSheetsMarkedNoDrsUpd()
        PlaceRepairTool(root)
        Assert.Equal(137, RunProgram(root, "/KN /A /H"))
        Assert.Equal("テスト錠１０ｍｇ", Record(root, "ku_maste.dbf", &H96, 9001)("KU_NAME"))
        Assert.Equal("9.8", Record(root, "kusuri.dbf", &H96, 101)("KU_TEN"))
        Assert.Equal("/REPAIR /REPAIR202304", RepairLog)
    End Sub

    <Fact>
    Public Sub K_WithAWorkbook_B_FromTheList_RunsBothAgents()
        PlaceRepairTool(root)
        Dim given As String = Path.Combine(root, "UPDAGENT_KUMAS_20240601.xls")
        File.Move(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250401.xls"), given)
        Assert.Equal(137, RunProgram(root, "/K """ & given & """ /B /A /H"))
        Assert.Equal("テスト錠１０ｍｇ", Record(root, "ku_maste.dbf", &H96, 9001)("KU_NAME"))
        Assert.Equal("テスト病", Record(root, "by_maste.dbf", 1, 9001, "BY")("BY_NAME"))
    End Sub

    <Fact>
    Public Sub KS_SkipsTheSheetsTheMastersLogAsExecuted()
        PlaceRepairTool(root)
        Assert.Equal(137, RunProgram(root, "/K /A /H"))
        ' The user changes the price back; the agent run again with /KS leaves the logged sheets alone.
        Dim keep As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(Win3(root))
        Dim e As New PantbLib.PantbEngine()
        e.OpenDB("kusuri.dbf", "ku_idcod.ndx")
        e.SetKeyValueAndKeyLength("0x960065", 3)
        e.Select(1)
        e.MoveTop()
        e.SetFields("KU_TEN 9.80")
        e.StoreToDB(1)
        e.CloseDB()
        Directory.SetCurrentDirectory(keep)
        File.Delete(Path.Combine(Win3(root), "017.log"))

        Assert.Equal(137, RunProgram(root, "/KS /A /H"))
        Assert.Equal("9.80", Record(root, "kusuri.dbf", &H96, 101)("KU_TEN"))
        Assert.Equal("", RepairLog)
        Assert.Contains("全件マスターに対し、0件の項目が追加され、0件が更新されました。", File.ReadAllText(Path.Combine(Win3(root), "YAKUZAI_APPEND_AND_UPDATE.LOG")))
    End Sub
End Class
