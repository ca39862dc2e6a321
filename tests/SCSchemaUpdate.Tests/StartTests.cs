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
                var before = Drs.Objects("mdeal.dbf", "mdeal.ndx", out _);
                drs.RunAuto();

                Assert.Equal("MDCONT B 255,MDCONT1 B 255,MIDNUM B 3,MVISIT B 3,MSEQ B 2,MDATAFMT B 1,CNTNTUPT B 5", Drs.FieldInfo("mdeal.dbf"));
                Assert.EndsWith(",CNTNTUPT B 5", Drs.FieldInfo("comeh.dbf"));
                Assert.EndsWith(",CNTNTUPT B 5", Drs.FieldInfo("person.dbf"));
                // The objects are the same, packed into the wider fields with OBJ_SEQ counted anew.
                var after = Drs.Objects("mdeal.dbf", "mdeal2.ndx", out var seqs);
                Assert.Equal(before, after);
                Assert.Equal(new[] { 0, 1, 0, 0 }, seqs);
                Assert.Equal(new[] { 0, 1, 0 }, Drs.Records("mdeal.dbf", "mdeal.ndx").Select(r => Drs.Number(r["MSEQ"])));
                Assert.Equal(new[] { 1001, 1002 }, Drs.Records("comeh.dbf", "cvisitp.ndx").Select(r => Drs.Number(r["CIDNUM"])));
                Assert.Equal(new[] { "ﾔﾏﾀﾞ ﾀﾛｳ", "ｽｽﾞｷ ﾊﾅｺ" }, Drs.Records("person.dbf", "pbirth.ndx").Select(r => r["PKANA"]));
                // The old tables and indexes stay under dated names.
                Assert.Equal("MDCONT B 128,MDCONT1 B 128,MIDNUM B 3,MVISIT B 3,MSEQ B 2", Drs.FieldInfo(drs.P("mdeal" + Drs.Today + ".dbf")));
                foreach (string n in new[] { "comeh", "person", "cnum", "cvisitp", "pidnum", "pini", "pbirth", "pkana", "ptoa" })
                    Assert.True(Directory.GetFiles(drs.Win3, n + Drs.Today + ".*").Length == 1, n);
                Assert.Empty(Directory.GetFiles(drs.Win3, "t_*"));
                Assert.Contains("処理終了", drs.Log);
            }
        }
    }
}
