// Sample databases for 008's comment tool, made in the current folder: the comment master
// (belsadex_pelsaliaComment.mdb), the used-comment history (dalvoVia.mdb) and the generator's
// history (belsadex_pelsaliaComment_Generator.mdb). They are SQLite files, which the OLE DB
// stand-in (stubs/DataAccess) opens for the Jet provider. Run: csharp -r:Mono.Data.Sqlite sample-mdb.csx
using Mono.Data.Sqlite;

System.Action<string, string[]> Sql = (db, statements) =>
{
    using (var c = new SqliteConnection("Data Source=" + db))
    {
        c.Open();
        foreach (var s in statements) using (var cmd = new SqliteCommand(s, c)) cmd.ExecuteNonQuery();
    }
};

Sql("belsadex_pelsaliaComment.mdb", new[] {
    "create table コメント (診療区分 text, 診療区分分類名 text, 診療行為 text, コメント text, 開始日 integer)",
    "insert into コメント values ('B001', '医学管理', '特定疾患療養管理料', '対象疾患：高血圧症', 20240401)",
    "insert into コメント values ('B001', '医学管理', '特定疾患療養管理料', '対象疾患：糖尿病', 20240401)",
    "insert into コメント values ('D007', '検査', '血液化学検査', '実施理由：経過観察', 20240401)" });
Sql("dalvoVia.mdb", new[] { "create table 使用したコメント (コメント text, 使用日 datetime, 開始日 integer, 終了日 integer)" });
Sql("belsadex_pelsaliaComment_Generator.mdb", new[] { "create table 使用したコメント (コメント text, 使用日 datetime)" });
