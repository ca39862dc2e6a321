// Makes the sample deal tables of the 7SB layout (three MDCONT fields) through the DBF engine
// stand-in (stubs/Pantb): MDEAL.DBF with its indexes MDEAL.NDX and MDEAL2.NDX here (a DRS server's
// table before the move to 8SC, named in capitals as 004 writes them), and the prepared table that
// 004 (Brains8sc移行ツール) puts in its place, with the list of its records as the M16 utility's
// sp_list writes it (004_Brains8sc/src/SchemaUpdate/7sb/mdeal: MDEAL.DBF, MDEAL.NDX, MDEAL2.NDX,
// mdeal.csv). From the root:
//   dotnet build stubs/Pantb/Interop.PantbLib.csproj
//   (cd stubs/drs/dbf && csharp -r:../../Pantb/bin/Debug/net48/Interop.PantbLib.dll mdeal.csx)
using System.IO;
using PantbLib;

static class Deals
{
    const string Fields = "MDCONT B 64,MDCONT1 B 64,MDCONT2 B 64,MDATE C 8,MTIME C 6,MUSER C 10,MIDNUM B 3,MVISIT B 3,MSEQ N 4,MDATAFMT B 1";

    static string Row(int pid, int visit, int seq, string date, string text)
    {
        string hex = string.Concat(System.Text.Encoding.ASCII.GetBytes(text).Select(b => b.ToString("x2")));
        return "MDCONT 0x" + hex + ",MDATE \"" + date + "\",MTIME \"093000\",MUSER \"drs\",MIDNUM " + pid + ",MVISIT " + visit + ",MSEQ " + seq + ",MDATAFMT 1";
    }

    public static void Make(string dir, string dbf, string ndx, string ndx2, string csv, string[] rows)
    {
        string path = Path.GetFullPath(Path.Combine(dir, dbf));
        File.Delete(path);
        DbfTable.Create(path, Fields);
        var t = DbfTable.Open(path);
        var lines = new System.Collections.Generic.List<string>();
        foreach (string row in rows)
        {
            byte[] rec = t.Blank();
            t.Apply(rec, row);
            t.Write(0, rec);
            lines.Add(string.Join(",", t.Fields.Select(f => f.Type == 'C' ? t.Value(f, rec).TrimEnd() : t.Value(f, rec))));
        }
        foreach (var x in new[] { new[] { ndx, "MIDNUM MVISIT MSEQ" }, new[] { ndx2, "MIDNUM MVISIT MDATAFMT MSEQ" } })
        {
            string p = Path.GetFullPath(Path.Combine(dir, x[0]));
            File.Delete(p);
            t.BuildIndex(p, x[1].Split(' '));
        }
        t.Release();
        if (csv != null) File.WriteAllLines(Path.Combine(dir, csv), lines.ToArray(), DbfTable.Text);
    }

    public static void Main()
    {
        Make(".", "MDEAL.DBF", "MDEAL.NDX", "MDEAL2.NDX", null, new[] {
            Row(1, 123768, 1, "20250415", "S: headache"),
            Row(1, 123768, 2, "20250415", "P: rest"),
            Row(2, 123776, 1, "20250416", "S: cough") });
        Make("../../../004_Brains8sc/src/SchemaUpdate/7sb/mdeal", "MDEAL.DBF", "MDEAL.NDX", "MDEAL2.NDX", "mdeal.csv", new[] {
            Row(1, 123768, 1, "20250415", "S: headache"),
            Row(1, 123768, 2, "20250415", "P: rest"),
            Row(2, 123776, 1, "20250416", "S: cough"),
            Row(2, 123776, 2, "20250416", "P: syrup") });
    }
}

Deals.Main();
