// Makes the binary files of this sample CD through the DBF engine and shortcut stand-ins
// (stubs/Pantb, stubs/IWshRuntimeLibrary). From the root:
//   dotnet build stubs/M16UTI32/M16UTI32.csproj stubs/IWshRuntimeLibrary/Interop.IWshRuntimeLibrary.csproj
//   (cd stubs/installercd && csharp -r:../M16UTI32/bin/Debug/net48/Interop.PantbLib.dll -r:../IWshRuntimeLibrary/bin/Debug/net48/Interop.IWshRuntimeLibrary.dll make.csx)
using System.IO;
using PantbLib;

static class SampleCd
{
    static void Rows(string name, string fields, string[] rows)
    {
        File.Delete(name);
        DbfTable.Create(name, fields);
        var t = DbfTable.Open(Path.GetFullPath(name));
        foreach (string row in rows) { byte[] rec = t.Blank(); t.Apply(rec, row); t.Write(0, rec); }
        t.Release();
    }

    static void Link(string file, string target, string folder)
    {
        File.Delete(file);
        var s = (IWshRuntimeLibrary.IWshShortcut)new IWshRuntimeLibrary.WshShell().CreateShortcut(file);
        s.TargetPath = target;
        s.WorkingDirectory = folder;
        s.Save();
    }

    public static void Run()
    {
        // The forms of 2025 that the update adds to algopxy.dbf (PAPER+LABEL, four records).
        Rows("Files/dbf/$algopxy.dbf", "PAPER C 10,LABEL C 10,NAME C 40", new[] {
            "PAPER \"bg25\",LABEL \"01\",NAME \"算定データ\"", "PAPER \"bg25\",LABEL \"02\",NAME \"算定データ\"",
            "PAPER \"bn25\",LABEL \"01\",NAME \"算定データ\"", "PAPER \"bn25\",LABEL \"02\",NAME \"算定データ\"" });

        // The drug master with the prices of the update: the sample's kusuri.dbf, loxonin (150, 101) at 9.50.
        File.Copy("../drs/dbf/kusuri.dbf", "server/dbf/kusuri_ten.dbf", true);
        var k = DbfTable.Open(Path.GetFullPath("server/dbf/kusuri_ten.dbf"));
        for (int r = 1; r <= k.RecordCount; r++)
        {
            byte[] rec = k.Read(r);
            if (k.Number(k.Field("KU_NCODE"), rec) == 101) { k.Apply(rec, "KU_TEN 9.50"); k.Write(r, rec); }
        }
        k.Release();

        // The expiry seeds of the drug master (the names with _z: the master's last field is KU_ZORO): a
        // drug whose record the old generation and the current master get, with its KIGEN.
        foreach (string seed in new[] { "server/dbf/kusuri_kigen_z.dbf", "server/dbf/kusuri_kigen_new_z.dbf" })
        {
            var drugs = DbfTable.Open(Path.GetFullPath("../drs/dbf/kusuri.dbf"));
            string fields = drugs.FieldInfo();
            drugs.Release();
            Rows(seed, fields, new[] { "KU_ID 150,KU_NCODE 104,KU_SEQ 0,KU_YOMI \"ｾﾚｺｷｼﾌﾞ\",KU_NAME \"セレコックス錠１００ｍｇ\",KU_KCODE \"1149037F1020\",KU_TEN 28.90,KU_KIGEN 1703936" });
        }

        // The Start menu folder of the update and the downloader's shortcut, pointing at c:\drs.
        Link("Menu/BRAINS202504/BRAINS.lnk", @"c:\drs\win3\nb8sc.exe", @"c:\drs\win3");
        Directory.CreateDirectory("Menu/BRAINS202504/帳票");
        Link("Menu/BRAINS202504/帳票/月末計算.lnk", @"c:\drs\win3\getugamen.exe", @"c:\drs\win3");
        Link("Tool/BRAINSファイル更新ダウンローダ/BRAINSファイル更新ダウンローダ.lnk",
            @"c:\drs\BRAINSファイル更新\BRAINSファイル更新ダウンローダ\BRAINSファイル更新ダウンローダ.exe", @"c:\drs\BRAINSファイル更新\BRAINSファイル更新ダウンローダ");
    }
}
SampleCd.Run();
