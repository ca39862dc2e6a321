using System.IO;
using Xunit;

namespace SCSchemaUpdate.Tests
{
    // The checks before anything is changed: a server's tables, a table still to update, room on the disk.
    public class ChecksTests
    {
        [Fact]
        public void OnAClient_Refuses()
        {
            using (var drs = new Drs(tables: @"\\\srv\drs\"))
            {
                drs.RunAuto();
                Assert.Contains("クライアント環境ではフィールド追加処理しません。サーバー環境で実行してください。", drs.Log);
                Assert.DoesNotContain("処理開始", drs.Log);
            }
        }

        [Fact]
        public void WhenEveryTableIsUpdated_DoesNothingMore()
        {
            using (var drs = new Drs())
            {
                drs.RunAuto();
                drs.RunAuto();
                Assert.Contains("すでにフィールドが追加されています。フィールド追加処理しません。", drs.Log);
                // The backup of the first run was not replaced by the updated table.
                Assert.Contains("MDCONT B 128", Drs.FieldInfo(drs.P("mdeal" + Drs.Today + ".dbf")));
            }
        }

        [Fact]
        public void WithoutTwiceTheTablesSizeFree_Refuses()
        {
            using (var drs = new Drs())
            {
                using (var f = new FileStream(drs.P("pkana.ndx"), FileMode.Open)) f.SetLength(8L << 40);   // sparse
                drs.RunAuto();
                Assert.Contains("ハードディスクの空き容量が足りません。", drs.Log);
                Assert.Contains("MDCONT B 128", Drs.FieldInfo("mdeal.dbf"));
                Assert.False(File.Exists(drs.P("t_mdeal.dbf")));
            }
        }
    }
}
