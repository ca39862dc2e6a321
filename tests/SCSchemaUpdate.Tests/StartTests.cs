/*
 * Runs the program with /auto on the sample tables in a Drs folder and checks what it leaves:
 * field layouts, MDCONT objects, index orders and dated backups. The other tests change one input
 * first and check the outcome: an empty value in home.dat, ExecExmdcont=0, or a rename made to
 * fail.
 */
using System.IO;
using System.Linq;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    public class StartTests
    {
        [Fact]
        public void Auto_WidensMdcontAddsTheFieldsRebuildsTheIndexesAndKeepsDatedBackups()
        {
            using (var drs = new Drs())
            {
                // These are taken from the 128-byte table before the run, to compare with the
                // widened one.
                var before = Drs.Objects("mdeal.dbf", "mdeal.ndx", out _);
                drs.RunAuto();

                Assert.Equal("MDCONT B 255,MDCONT1 B 255,MIDNUM B 3,MVISIT B 3,MSEQ B 2,MDATAFMT B 1,CNTNTUPT B 5", Drs.FieldInfo("mdeal.dbf"));
                Assert.EndsWith(",CNTNTUPT B 5", Drs.FieldInfo("comeh.dbf"));
                Assert.EndsWith(",CNTNTUPT B 5", Drs.FieldInfo("person.dbf"));
                // The objects are the same, packed into the wider fields with OBJ_SEQ counted anew.
                var after = Drs.Objects("mdeal.dbf", "mdeal2.ndx", out var seqs);
                Assert.Equal(before, after);
                Assert.Equal(new[] { 0, 1, 0, 0 }, seqs);
                // Three records remain, with MSEQ 0, 1 and 0 in mdeal.ndx order.
                Assert.Equal(new[] { 0, 1, 0 }, Drs.Records("mdeal.dbf", "mdeal.ndx").Select(r => Drs.Number(r["MSEQ"])));
                Assert.Equal(new[] { 1001, 1002 }, Drs.Records("comeh.dbf", "cvisitp.ndx").Select(r => Drs.Number(r["CIDNUM"])));
                Assert.Equal(new[] { "ﾔﾏﾀﾞ ﾀﾛｳ", "ｽｽﾞｷ ﾊﾅｺ" }, Drs.Records("person.dbf", "pbirth.ndx").Select(r => r["PKANA"]));
                // The old tables and indexes stay under dated names.
                Assert.Equal("MDCONT B 128,MDCONT1 B 128,MIDNUM B 3,MVISIT B 3,MSEQ B 2", Drs.FieldInfo(drs.P("mdeal" + Drs.Today + ".dbf")));
                // Each old table and index has exactly one file under its dated name.
                foreach (string n in new[] { "comeh", "person", "cnum", "cvisitp", "pidnum", "pini", "pbirth", "pkana", "ptoa" })
                    Assert.True(Directory.GetFiles(drs.Win3, n + Drs.Today + ".*").Length == 1, n);
                // No t_ temporary file is left.
                Assert.Empty(Directory.GetFiles(drs.Win3, "t_*"));
                Assert.Contains("処理終了", drs.Log);
            }
        }

        [Fact]
        public void Auto_WithAnEmptyValueInHomeDat_StillUpdates()
        {
            using (var drs = new Drs())
            {
                // home_str9 has no value after '='.
                File.WriteAllText(drs.P("home.dat"), "home_str9=\r\nDRS_DBHNDL=1\r\n");
                drs.RunAuto();

                Assert.StartsWith("MDCONT B 255,", Drs.FieldInfo("mdeal.dbf"));
                Assert.Contains("処理終了", drs.Log);
            }
        }

        [Fact]
        public void WithExecExmdcontZero_OnlyAddsTheFieldsAndLeavesMdcontAsItIs()
        {
            using (var drs = new Drs("[dbman]\r\nUseODBC=0\r\n[scschemaupdate]\r\nExecExmdcont=0\r\n"))
            {
                var before = Drs.Records("mdeal.dbf", "mdeal.ndx");
                drs.RunAuto();

                Assert.Equal("MDCONT B 128,MDCONT1 B 128,MIDNUM B 3,MVISIT B 3,MSEQ B 2,MDATAFMT B 1,CNTNTUPT B 5", Drs.FieldInfo("mdeal.dbf"));
                var after = Drs.Records("mdeal.dbf", "mdeal.ndx");
                // The first five values of each record, which are the old fields, equal the record
                // from before the run, in the same order.
                Assert.Equal(before.Select(r => string.Join(",", r.Values)), after.Select(r => string.Join(",", r.Values.Take(5))));
                // The two new fields start as zeros.
                Assert.All(after, r => Assert.Equal("0x00,0x0000000000", r["MDATAFMT"] + "," + r["CNTNTUPT"]));
                Assert.Contains("MDCONTのサイズを変更しません。", drs.Log);
            }
        }

        [Fact]
        public void ARenameThatFails_PutsBackTheTablesAlreadyRenamed()
        {
            using (var drs = new Drs())
            {
                // A folder at person's dated backup name makes the rename of person.dbf fail.
                Directory.CreateDirectory(drs.P("person" + Drs.Today + ".dbf"));
                drs.RunAuto();

                Assert.Equal("MDCONT B 128,MDCONT1 B 128,MIDNUM B 3,MVISIT B 3,MSEQ B 2", Drs.FieldInfo("mdeal.dbf"));
                Assert.Equal("CIDNUM B 3,CVISIT B 3,CMEMO C 20", Drs.FieldInfo("comeh.dbf"));
                Assert.Equal(2, Drs.Records("comeh.dbf", "cnum.ndx").Count);
                // GetFiles lists files only, so the blocking folder is not counted, and no dated
                // file is left after the put-back.
                Assert.Empty(Directory.GetFiles(drs.Win3, "*" + Drs.Today + ".*"));
                Assert.Contains("リネームしたファイルを復元", drs.Log);
                Assert.Contains("リネーム中にエラーが発生しました。変換を中止します。", drs.Log);
            }
        }
    }
}
