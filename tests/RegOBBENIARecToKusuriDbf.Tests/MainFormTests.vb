Imports System.Text
Imports PantbLib
Imports RegOBBENIARecToKusuriDbf

' Each button's job on a copy of the sample tree, the form shown in its win3 folder as the program runs there;
' every question is answered OK. The sample masters (stubs/drs/dbf, made by masters.csx): kusuri.dbf, the master
' from 2024/06/01, holds the brands 101 (loxonin) and 102 (mucosta), the generic name 901/0x33 and the deleted
' generic name 903 that expired on 2024/03/31; kusuri16.dbf (April 2024) holds 101 at the old price and 102
' twice; kusuri15.dbf (April 2023) 101, 102 and 901/0x33; the full masters ku_maste.dbf and ku_mast15.dbf the
' generic names 901, 902.
' KIGEN: the first day in the high 16 bits, the last in the low 16 (stubs/native/drsutil.c's packing).
Public Class MainFormTests
    Implements IClassFixture(Of SampleDrs), IDisposable

    Private ReadOnly win3 As String
    Private ReadOnly cwd As String = Environment.CurrentDirectory
    Private ReadOnly form As MainForm
    Private ReadOnly answer As New Timer With {.Interval = 50}

    Public Sub New(ByVal drs As SampleDrs)
        win3 = drs.NewCopy()
        Environment.CurrentDirectory = win3
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = DialogResult.OK
                                    Next
                                End Sub
        answer.Start()
        form = New MainForm()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Stop()
        form.Close()
        form.Dispose()
        Environment.CurrentDirectory = cwd
        SampleDrs.Remove(win3)
    End Sub

    Private Sub Click(ByVal button As String)
        CType(form.Controls.Find(button, True).Single(), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Drug(ByVal table As String, ByVal ncode As Integer, ByVal seq As String) As List(Of String)
        Return SampleDrs.Drug(win3, table, ncode, seq)
    End Function

    Private Function Log() As String
        Return File.ReadAllText(Path.Combine(win3, "RegOBBENIARecToKusuriDbf.log"))
    End Function

    Private Function Kigen(ByVal record As String) As String
        Return SampleDrs.Field(record, "KU_KIGEN")
    End Function

    <Fact>
    Public Sub Button2_ExpiresEveryLiveGenericNameRecord()
        Click("Button2")

        ' KU_KIGEN becomes the master's StartDate (2024/06/01: 121096) - 30720 - 1; brands and deleted records stay.
        Assert.Equal("90375", Kigen(Drug("kusuri.dbf", 901, "0x33").Single()))
        Assert.Equal("0", Kigen(Drug("kusuri.dbf", 101, "0x00").Single()))
        Assert.Equal("1393123065", Kigen(Drug("kusuri.dbf", 903, "0x33").Single()))
    End Sub

    <Fact>
    Public Sub Button3_RegistersEachBrandsGenericName_AndListsThemWhenAsked()
        CType(form.Controls.Find("cbOutCsv", True).Single(), CheckBox).Checked = True
        Click("Button3")

        Assert.Equal("5.7", SampleDrs.Field(Drug("kusuri.dbf", 901, "0x33").Single(), "KU_TEN"))
        Assert.Equal("【般】レバミピド錠１００ｍｇ", SampleDrs.Field(Drug("kusuri.dbf", 902, "0x33").Single(), "KU_NAME"))
        Assert.Equal({"商品名id3,商品名ncode,商品名seq,商品名YJコード,商品名電算化コード,一般名id3,一般名ncode,一般名seq,一般名YJコード",
                      "0x96,101,0x00,1149019F1560,620098801,0x96,901,0x33,1149019F1ZZZ",
                      "0x96,102,0x00,2329021F1021,620098901,0x96,902,0x33,2329021F1ZZZ"},
                     File.ReadAllLines(Path.Combine(win3, "ippanmeilist.csv"), Encoding.GetEncoding(932)))
    End Sub

    <Fact>
    Public Sub Button7_RegistersTheGenericNamesOfTheApril2023Master()
        Click("Button7")

        Assert.Equal("【般】レバミピド錠１００ｍｇ", SampleDrs.Field(Drug("kusuri15.dbf", 902, "0x33").Single(), "KU_NAME"))
        Assert.Empty(Drug("kusuri.dbf", 902, "0x33"))
        Assert.Contains("2023年4月マスタ 終了", Log())
    End Sub

    <Fact>
    Public Sub Button4_RebuildsTheGenericNames_AndKeepsThePreviousGenerationsOnesAsExpired()
        Click("Button4")

        ' The generic name of kusuri16.dbf comes back expired on the day before the master (KIGEN of 2024/06/00),
        ' at the full master's price; the brands' generic names are registered anew.
        Dim lox As List(Of String) = Drug("kusuri.dbf", 901, "0x33")
        Assert.Equal({"0", "24833"}, lox.Select(Function(r) Kigen(r)).OrderBy(Function(k) k.Length).ToArray())
        Assert.All(lox, Sub(r) Assert.Equal("5.7", SampleDrs.Field(r, "KU_TEN")))
        Assert.Single(Drug("kusuri.dbf", 902, "0x33"))
        Assert.Contains("Add to kusuri.dbf ID3=0x96 NCODE=901 SEQ=0x33 KU_KIGEN=24833 KU_TEN=9.8->5.7", Log())
    End Sub

    <Fact>
    Public Sub Button5_ExpiresTheChangedGenericNames_RegistersThemAgain_AndListsTheChanges()
        Click("Button5")

        Dim lox As List(Of String) = Drug("kusuri.dbf", 901, "0x33")
        Assert.Equal("24833", Kigen(lox(0)))
        Assert.Equal("0", Kigen(lox(1)))
        Assert.Equal("5.7", SampleDrs.Field(lox(1), "KU_TEN"))
        Dim changes As String() = File.ReadAllLines(Path.Combine(win3, "RegOBBENIARecToKusuri_ChangeList.csv"), Encoding.GetEncoding(932))
        Assert.Equal(2, changes.Length)
        Assert.StartsWith("150,901,【般】ロキソプロフェンＮａ錠６０ｍｇ,1149019F1,,9.8,150,901,【般】ロキソプロフェンＮａ錠６０ｍｇ,1149019F1,", changes(0))
        Assert.Contains("2024/06/00,9.8,", changes(0))
        Assert.StartsWith("0,0,,,,0,150,901,【般】ロキソプロフェンＮａ錠６０ｍｇ,1149019F1,,5.7,", changes(1))
    End Sub

    <Fact>
    Public Sub TheRepairsRestoreADeletedExpiredGenericName_ButNotOneThatIsAliveInAnotherRecord()
        ' A deleted, expired copy of the live generic name 901.
        Dim t As DbfTable = DbfTable.Open(SampleDrs.Master(win3, "kusuri.dbf"))
        t.Index(SampleDrs.Master(win3, "ku_idcod.ndx"))
        Dim rec As Byte() = t.Blank()
        t.Apply(rec, "*KU_ID 0x96,KU_NCODE 901,KU_SEQ 0x33,KU_MAKER 30,KU_KIGEN 1393123065,UPDTIME ""20240401000000""")
        t.Write(0, rec)
        t.Release()

        Click("Button5")

        Dim records As List(Of String) = SampleDrs.Records(SampleDrs.Master(win3, "kusuri.dbf"))
        Assert.False(records(3).StartsWith("*"), records(3))
        ' Record 5 is the copy added above (4 is the sample's drug 201 of the kind 0x98).
        Assert.True(records(5).StartsWith("*"), records(5))
        Assert.Contains("Add Deleted Ippanmei ID3=0x96 NCODE=903 KU_KIGEN=1393123065 total=1", Log())
    End Sub

    <Fact>
    Public Sub TheRepairsLeaveDeletedAGenericNameThatHasNoLastDay()
        ' A deleted generic name of 905 in force from 2024/04/01 (24329 << 16) on, with no last day: not expired.
        Dim t As DbfTable = DbfTable.Open(SampleDrs.Master(win3, "kusuri.dbf"))
        t.Index(SampleDrs.Master(win3, "ku_idcod.ndx"))
        Dim rec As Byte() = t.Blank()
        t.Apply(rec, "*KU_ID 0x96,KU_NCODE 905,KU_SEQ 0x33,KU_MAKER 30,KU_KIGEN 1594425344,UPDTIME ""20240401000000""")
        t.Write(0, rec)
        t.Release()

        Click("Button5")

        Assert.StartsWith("*", Drug("kusuri.dbf", 905, "0x33").Single())
    End Sub

    <Fact>
    Public Sub Button6_ListsEachBrandWithItsGenericName()
        Click("Button6")

        Assert.Equal({"商品名id3,商品名ncode,商品名seq,商品名YJコード,商品名電算化コード,一般名id3,一般名ncode,一般名seq,一般名YJコード",
                      "150,101,0,1149019F1560,620098801,150,901,51,1149019F1ZZZ",
                      "150,102,0,2329021F1021,620098901,150,902,51,2329021F1ZZZ"},
                     File.ReadAllLines(Path.Combine(win3, "ippanmeilist.csv"), Encoding.GetEncoding(932)))
        Assert.Empty(Drug("kusuri.dbf", 902, "0x33"))
    End Sub

    <Fact>
    Public Sub Button6AndButton3_ListEachBrandOnce_WhenABrandIsTheLastRecordBehindADeletedOne()
        ' A second loxoprofen brand after the deleted generic name 903 in the order of ku_idcod.
        Dim t As DbfTable = DbfTable.Open(SampleDrs.Master(win3, "kusuri.dbf"))
        t.Index(SampleDrs.Master(win3, "ku_idcod.ndx"))
        Dim rec As Byte() = t.Blank()
        t.Apply(rec, "KU_ID 0x96,KU_NCODE 904,KU_SEQ 0x00,KU_YOMI ""ﾛｷｿﾌﾟﾛﾌｪﾝ"",KU_NAME ""ロキソプロフェンＮａ錠６０ｍｇ「サワイ」"",KU_KCODE ""1149019F1609"",KU_DENCD ""620099201"",KU_TEN 5.7,KU_MAKER 2,KU_KIGEN 0")
        t.Write(0, rec)
        t.Release()

        Click("Button6")
        Assert.Equal({"150,101,0", "150,102,0", "150,904,0"},
                     File.ReadAllLines(Path.Combine(win3, "ippanmeilist.csv"), Encoding.GetEncoding(932)).Skip(1).Select(Function(l) l.Substring(0, 9)).ToArray())

        CType(form.Controls.Find("cbOutCsv", True).Single(), CheckBox).Checked = True
        Click("Button3")
        Assert.Equal({"0x96,101,", "0x96,102,", "0x96,904,"},
                     File.ReadAllLines(Path.Combine(win3, "ippanmeilist.csv"), Encoding.GetEncoding(932)).Skip(1).Select(Function(l) l.Substring(0, 9)).ToArray())
        Assert.Contains("3件の一般名レコードを処理しました。", Log())
    End Sub

    <Fact>
    Public Sub Button3_ListsEveryBrand_WhenTheTableHoldsMoreThanOneBufferOfRecords()
        ' 1023 drugs of the kind 0x98 (no generic name is looked for) after the sample's; a brand of the kind 0x99 comes
        ' last in the order of ku_idcod, in the engine's second buffer of 1023 records.
        Dim t As DbfTable = DbfTable.Open(SampleDrs.Master(win3, "kusuri.dbf"))
        t.Index(SampleDrs.Master(win3, "ku_idcod.ndx"))
        Dim rec As Byte()
        For ncode As Integer = 1000 To 2022
            rec = t.Blank()
            t.Apply(rec, "KU_ID 0x98,KU_NCODE " & ncode & ",KU_SEQ 0x00,KU_MAKER 2,KU_KIGEN 0")
            t.Write(0, rec)
        Next
        rec = t.Blank()
        t.Apply(rec, "KU_ID 0x99,KU_NCODE 905,KU_SEQ 0x00,KU_NAME ""ムコスタ錠１００ｍｇ"",KU_KCODE ""2329021F1021"",KU_DENCD ""620098901"",KU_TEN 10.1,KU_MAKER 2,KU_KIGEN 0")
        t.Write(0, rec)
        t.Release()

        CType(form.Controls.Find("cbOutCsv", True).Single(), CheckBox).Checked = True
        Click("Button3")
        Assert.Equal({"0x96,101,", "0x96,102,", "0x99,905,"},
                     File.ReadAllLines(Path.Combine(win3, "ippanmeilist.csv"), Encoding.GetEncoding(932)).Skip(1).Select(Function(l) l.Substring(0, 9)).ToArray())
    End Sub

    <Fact>
    Public Sub Button8_SplitsTheApril2024MastersRecordAtThePriceRevision_WithBackupsBeforeAndAfter()
        Click("Button8")

        ' Loxonin 101 ends on 2024/03/31 (KIGEN 24313) at the old price; a record from 2024/04/01 (24329 << 16)
        ' takes the new one.
        Dim lox As List(Of String) = Drug("kusuri16.dbf", 101, "0x00")
        Assert.Equal({"24313", "10.1"}, {Kigen(lox(0)), SampleDrs.Field(lox(0), "KU_TEN")})
        Assert.Equal({"1594425344", "9.8"}, {Kigen(lox(1)), SampleDrs.Field(lox(1), "KU_TEN")})
        Assert.All(Drug("kusuri16.dbf", 102, "0x00"), Sub(r) Assert.Equal("0", Kigen(r)))
        For Each folder As String In {"before_UpdateCurrentKusuri", "after_UpdateCurrentKusuri"}
            Dim saved As String() = Directory.GetFiles(Path.Combine(win3, folder)).Select(Function(f) Path.GetFileName(f)).ToArray()
            Assert.Equal(21, saved.Length)
            Assert.Contains("kusuri16.dbf", saved)
            Assert.Contains("ku16idcod.ndx", saved)
            Assert.Contains("ku_maste.dbf", saved)
            Assert.Contains("tabane.ndx", saved)
        Next
        Assert.Equal(4, SampleDrs.Records(Path.Combine(win3, "before_UpdateCurrentKusuri", "kusuri16.dbf")).Count)
        Assert.Equal(5, SampleDrs.Records(Path.Combine(win3, "after_UpdateCurrentKusuri", "kusuri16.dbf")).Count)
    End Sub

    <Fact>
    Public Sub Button9_DeletesTheRepeatedRecordsOfKusuri16()
        Click("Button9")

        Dim muco As List(Of String) = Drug("kusuri16.dbf", 102, "0x00")
        Assert.Equal(1, muco.Where(Function(r) Not r.StartsWith("*")).Count())
        Assert.Contains("重複レコードを削除しました KU_ID,KU_NCODE,KU_SEQ,KU_KIGEN=0x96,102,0x00,0", File.ReadAllText(Path.Combine(win3, "RepairKusuriDbfLog.txt")))
        Assert.Contains("kusuri16.dbfの修復終了", Log())
    End Sub
End Class
