// Makes the sample master tables of this folder through the DBF engine stand-in (stubs/Pantb), for the OLEMAS32
// stand-in (stubs/Olemas): masver.dbf (the generations) and the tables and indexes it names; also the test results
// ../win3/mkensa.dbf that 018 reads. From the root:
//   dotnet build stubs/Olemas/OLEMAS32.csproj
//   (cd stubs/drs/dbf && csharp -r:../../Olemas/bin/Debug/net48/Interop.PantbLib.dll masters.csx)
using PantbLib;

static class Masters
{
    static int Cvisit(int y, int m, int d) { return ((y - 1985) * 12 + m - 1) * 256 + d * 8; }
    static int Kigen(int y, int m, int d) { int c = (y - 1995) * 12 + m - 1; return (c & 255) * 256 + d * 8 + (c & 65280) / 256; }
    static uint Both(int first, int last) { return ((uint)first << 16) | (uint)last; }

    static void Make(string name, string fields, string[] rows, params string[] indexes)
    {
        System.IO.File.Delete(name);
        DbfTable.Create(name, fields);
        var t = DbfTable.Open(System.IO.Path.GetFullPath(name));
        foreach (string row in rows) { byte[] rec = t.Blank(); t.Apply(rec, row); t.Write(0, rec); }
        foreach (string x in indexes)   // "file.ndx=FIELD FIELD"
        {
            string[] p = x.Split('=');
            System.IO.File.Delete(p[0]);
            t.BuildIndex(System.IO.Path.GetFullPath(p[0]), p[1].Split(' '));
        }
        t.Release();
    }

    static string Drug(int id3, int ncode, int seq, string yomi, string name, string kcode, string dencd, double ten, int maker, uint kigen, int logic2)
    {
        return string.Format(System.Globalization.CultureInfo.InvariantCulture,
            "KU_ID {0},KU_NCODE {1},KU_SEQ {2},KU_YOMI \"{3}\",KU_NAME \"{4}\",KU_KCODE \"{5}\",KU_DENCD \"{6}\",KU_TANNI 1,KU_TEN {7},KU_MAKER {8},KU_KIGEN {9},KU_LOGIC2 {10},UPDTIME \"20240401000000\""
            + ",KU_DAYS 0,KU_VOL 0,KU_TIMES 0,KU_GENKA 0,KU_CDAYS 0,KU_JNVOL 0,KU_JTVOL 0",
            id3, ncode, seq, yomi, name, kcode, dencd, ten, maker, kigen, logic2);
    }

    // The seven indexes of a drug table, in the order GetNdxName gives them, each with its key fields.
    static string[] KuIndexes(string idcod, string idyom, string yomi, string taba, string kcode, string dcode, string mkubu)
    {
        return new[] { idcod + ".ndx=KU_ID KU_NCODE KU_SEQ", idyom + ".ndx=KU_ID KU_YOMI KU_NCODE", yomi + ".ndx=KU_YOMI KU_NCODE",
            taba + ".ndx=KU_LOGIC2", kcode + ".ndx=KU_KCODE KU_NCODE", dcode + ".ndx=KU_DCODE KU_NCODE", mkubu + ".ndx=KU_MKUBUN KU_NCODE" };
    }
    static string Names(string[] indexes) { return string.Join(",", System.Array.ConvertAll(indexes, x => x.Split('=')[0])); }
    static string Gov(string dencd, string type, uint kigen, string line) { return "GM_DENCD \"" + dencd + "\",GM_TYPE \"" + type + "\",GM_KIGEN " + kigen + ",GM_FIELDS \"" + line.Replace("\"", "\"\"") + "\""; }
    static string Ver(string kind, string table, string ver, int start, int last, string[] idx) { return "KIND \"" + kind + "\",TBLNAME \"" + table + "\",VERCHAR \"" + ver + "\",STARTDATE " + start + ",ENDDATE " + last + ",NDXNAMES \"" + Names(idx) + "\""; }

    public static void Run()
    {
        int gen15 = Cvisit(2023, 4, 1), end15 = Cvisit(2024, 3, 31), gen = Cvisit(2024, 4, 1), end = Cvisit(2099, 12, 31);
        // The drug master of April 2024 (kusuri16.dbf) until the June 2024 revision (kusuri.dbf); the full master of
        // March 2024 holds the prices on both sides of the April revision.
        int gen16 = gen, end16 = Cvisit(2024, 5, 31), gen06 = Cvisit(2024, 6, 1), genKumas = Cvisit(2024, 3, 1);
        string ku = "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1,KU_YOMI C 20,KU_NAME C 40,KU_FULLNA2 C 80,KU_KCODE C 12,KU_DCODE C 9,KU_DENCD C 9,"
            + "KU_MKUBUN C 2,KU_TANNI B 1,KU_TEN N 11.2,KU_MAKER N 3,KU_KIGEN I 4,KU_LOGIC I 4,KU_LOGIC2 I 4,KU_GCODE C 40,UPDTIME C 14"
            // the rest of a drug record, which 002's updates read and write
            + ",KU_DAYS N 9.2,KU_VOL N 12.3,KU_CC B 1,KU_TIMES N 5,KU_GENKA N 12.3,KU_FLAG B 1,KU_FLAG2 B 1,KU_CDAYS N 4,KU_JNVOL N 12.3,KU_JTVOL N 5,KU_KMAS B 1,KU_ZORO B 1";
        string[] kusuriIdx = KuIndexes("ku_idcod", "ku_idyom", "ku_yomi", "kutaba", "ku_kcode", "ku_dcode", "ku_mkubu");
        string[] kusuri15Idx = KuIndexes("ku15idcod", "ku15idyom", "ku15yomi", "ku15taba", "ku15kcode", "ku15dcode", "ku15mkubu");
        string[] kusuri16Idx = KuIndexes("ku16idcod", "ku16idyom", "ku16yomi", "ku16taba", "ku16kcode", "ku16dcode", "ku16mkubu");
        string[] kumasIdx = KuIndexes("kumidcod", "kumidyom", "kumyomi", "kumtaba", "kumkcode", "kumdcode", "kummkubu");
        string[] kumas15Idx = KuIndexes("ku15midcod", "ku15midyom", "ku15myomi", "ku15mtaba", "ku15mkcod", "ku15mdcode", "ku15mmkubu");

        // The drugs: two brands of the kind 0x96 (150, internal use), a second maker's loxoprofen, the generic-name
        // entries (KU_MAKER 30) of the full master, and in kusuri the registered generic name of loxoprofen (KU_SEQ 0x33).
        // Loxonin's price went from 10.10 to 9.80 on 2024/04/01: the full master holds both records, kusuri16 (made
        // before the April prices were brought in) the old one, twice; kusuri keeps a deleted generic name that
        // expired on 2024/03/31.
        string[] kumas15 = {
            Drug(150, 101, 0, "ﾛｷｿﾆﾝ", "ロキソニン錠６０ｍｇ", "1149019F1560", "620098801", 10.10, 1, 0, 65537),
            Drug(150, 102, 0, "ﾑｺｽﾀ", "ムコスタ錠１００ｍｇ", "2329021F1021", "620098901", 10.10, 1, 0, 0),
            Drug(150, 901, 0, "ﾛｷｿﾌﾟﾛﾌｪﾝ", "【般】ロキソプロフェンＮａ錠６０ｍｇ", "1149019F1ZZZ", "620099001", 9.80, 30, 0, 0),
            Drug(150, 902, 0, "ﾚﾊﾞﾐﾋﾟﾄﾞ", "【般】レバミピド錠１００ｍｇ", "2329021F1ZZZ", "620099101", 10.10, 30, 0, 0) };
        uint before = Both(Kigen(2023, 4, 1), Kigen(2024, 3, 31)), after = Both(Kigen(2024, 4, 1), 0);
        string[] kumas = {
            Drug(150, 101, 0, "ﾛｷｿﾆﾝ", "ロキソニン錠６０ｍｇ", "1149019F1560", "620098801", 10.10, 1, before, 65537),
            Drug(150, 101, 0, "ﾛｷｿﾆﾝ", "ロキソニン錠６０ｍｇ", "1149019F1560", "620098801", 9.80, 1, after, 65537),
            Drug(150, 102, 0, "ﾑｺｽﾀ", "ムコスタ錠１００ｍｇ", "2329021F1021", "620098901", 10.10, 1, 0, 0),
            Drug(150, 103, 0, "ﾛｷｿﾌﾟﾛﾌｪﾝ", "ロキソプロフェンＮａ錠６０ｍｇ「サワイ」", "1149019F1609", "620099201", 5.70, 2, 0, 0),
            Drug(150, 901, 0, "ﾛｷｿﾌﾟﾛﾌｪﾝ", "【般】ロキソプロフェンＮａ錠６０ｍｇ", "1149019F1ZZZ", "620099001", 5.70, 30, 0, 0),
            Drug(150, 902, 0, "ﾚﾊﾞﾐﾋﾟﾄﾞ", "【般】レバミピド錠１００ｍｇ", "2329021F1ZZZ", "620099101", 10.10, 30, 0, 0),
            // For 018's selectable comments: the comment codes (group 194; a tag <> takes a value, the fields
            // after the first comma name the tags' kinds) and a test (group 96) whose results they quote.
            Drug(194, 1, 0, "ｲﾘｮｳｼﾞｮｳﾉﾋﾂﾖｳｾｲ", "医療上の必要性があるため", "", "820100001", 0, 0, 0, 0),
            Drug(194, 2, 0, "ｺｳﾊﾂｻﾞｲｺﾅｼ", "後発医薬品の在庫がないため", "", "820100002", 0, 0, 0, 0),
            Drug(194, 3, 0, "ｹﾝｻｼﾞｯｼﾋﾞ", "検査実施日", "", "850100003", 0, 0, 0, 0) + ",KU_FULLNA2 \"検査実施日（<>年<>月<>日）,gy,m,d\"",
            Drug(96, 1, 0, "HBA1C", "ＨｂＡ１ｃ", "", "160010010", 49, 0, 0, 0),
            // A drug of a kind other than 0x96, 0x98 (152), for 008's drug lookup; 017 keeps no generic names of that kind.
            Drug(152, 201, 0, "ﾋﾙﾄﾞｲﾄﾞ", "ヒルドイドソフト軟膏０．３％", "3339950M1027", "620099401", 18.50, 1, 0, 0) };
        string[] kusuri15 = { kumas15[0], kumas15[1], Drug(150, 901, 0x33, "ﾛｷｿﾌﾟﾛﾌｪﾝ", "【般】ロキソプロフェンＮａ錠６０ｍｇ", "1149019F1ZZZ", "620099001", 9.80, 30, 0, 0) };
        string[] kusuri16 = { kumas15[0], kumas15[1], kumas15[1], kusuri15[2] };
        string[] kusuri = { Drug(150, 101, 0, "ﾛｷｿﾆﾝ", "ロキソニン錠６０ｍｇ", "1149019F1560", "620098801", 9.80, 1, 0, 65537), kumas[2],
            Drug(150, 901, 0x33, "ﾛｷｿﾌﾟﾛﾌｪﾝ", "【般】ロキソプロフェンＮａ錠６０ｍｇ", "1149019F1ZZZ", "620099001", 9.80, 30, 0, 0),
            "*" + Drug(150, 903, 0x33, "ｱﾑﾛｼﾞﾋﾟﾝ", "【般】アムロジピン錠５ｍｇ", "2171022F1ZZZ", "620099301", 10.10, 30, before, 0), kumas[10] };
        Make("ku_mast15.dbf", ku, kumas15, kumas15Idx);
        Make("ku_maste.dbf", ku, kumas, kumasIdx);
        Make("kusuri15.dbf", ku, kusuri15, kusuri15Idx);
        Make("kusuri16.dbf", ku, kusuri16, kusuri16Idx);
        Make("kusuri.dbf", ku, kusuri, kusuriIdx);

        // logic.dbf: the individual logics of each bundle (a bundle of group 1 is 0x10000 + n).
        string lg = "TABANELC I 4,LOGIC I 4";
        string[] logics = { "TABANELC 65537,LOGIC 997", "TABANELC 65537,LOGIC 984" };
        Make("logic15.dbf", lg, logics, "tabane15.ndx=TABANELC", "logic15.ndx=LOGIC");
        Make("logic.dbf", lg, logics, "tabane.ndx=TABANELC", "logic.ndx=LOGIC");

        // kum_ex.dbf, kus_ex.dbf: the extension tables of the full and the site's drug master, here without records.
        Make("kum_ex.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1", new string[0], "kum_ex.ndx=KU_ID KU_NCODE KU_SEQ");
        Make("kus_ex.dbf", "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1", new string[0], "kus_ex.ndx=KU_ID KU_NCODE KU_SEQ");

        // algopxy.dbf: the forms (PAPER) and their labels by year, here 2024's (003's update CD adds 2025's).
        string ap = "PAPER C 10,LABEL C 10,NAME C 40";
        Make("algopxy.dbf", ap, new[] { "PAPER \"bg24\",LABEL \"01\",NAME \"算定データ\"", "PAPER \"bg24\",LABEL \"02\",NAME \"算定データ\"",
            "PAPER \"bn24\",LABEL \"01\",NAME \"算定データ\"", "PAPER \"bn24\",LABEL \"02\",NAME \"算定データ\"" }, "algopxy.ndx=PAPER LABEL");

        // govmas.dbf: the government masters, one whole line of the master file a code (the kind in column 2, the code in
        // 3), as 016 reads it: 初診料 as in the sample ../win3/recdnchk_s.csv, a drug in the layout of recdnchk_y.csv.
        string gm = "GM_DENCD C 9,GM_TYPE C 1,GM_KIGEN I 4,GM_FIELDS C 2000";
        Make("govmas.dbf", gm, new[] {
            Gov("111000110", "S", 0, System.IO.File.ReadAllLines("../win3/recdnchk_s.csv", System.Text.Encoding.GetEncoding(932))[0]),
            Gov("620098801", "Y", Both(Kigen(2024, 4, 1), 0), "\"0\",\"Y\",\"620098801\",\"10\",\"ロキソニン錠６０ｍｇ\",\"5\",\"ﾛｷｿﾆﾝ\",\"053\",\"1\",\"錠\",\"1\",\"9.80\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"20240401\",\"99999999\",\"0\""),
            Gov("620098801", "Y", Both(Kigen(2023, 4, 1), Kigen(2024, 3, 31)), "\"0\",\"Y\",\"620098801\",\"10\",\"ロキソニン錠６０ｍｇ\",\"5\",\"ﾛｷｿﾆﾝ\",\"053\",\"1\",\"錠\",\"1\",\"10.10\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"0\",\"20230401\",\"20240331\",\"0\""),
            Gov("8842116", "B", 0, "0,\"B\",\"8842116\",\"\",4,\"高血圧症\",4,\"ｺｳｹﾂｱﾂｼｮｳ\"") }, "govdencd.ndx=GM_DENCD");

        // sbcmt.dbf: the selectable-comment rules, for an item (SB_ID3, SB_NCODE) and, when SB_LOGIC is not 0, a logic,
        // each row offering one comment (SB_SID3, SB_SNCODE) of the rule (SB_KID): its text (SB_EXP) and its
        // conditions and values (SB_LGC), XML as 018 reads them. SB_BP 2: the window shows by default.
        string sb = "SB_KID N 8,SB_ID3 N 4,SB_NCODE N 8,SB_LOGIC N 8,SB_SID3 N 4,SB_SNCODE N 8,SB_LID N 8,SB_BP N 2,SB_BECL N 2,SB_KIGEN I 4,SB_EXP C 1000,SB_LGC C 1000";
        string why = "SB_EXP \"<sbc><exp>長期収載品を処方した理由を選択すること。</exp></sbc>\",SB_LGC \"<sbc/>\"";
        // Rule 2 holds when the patient had the test 96-1 (hex 60 0001) in the three months up to the visit, and
        // offers its dates and results.
        string test = "<ky d='m'>600001</ky><rg u='m' v1='3' v2='0'/>";
        Make("sbcmt.dbf", sb, new[] {
            "SB_KID 1,SB_ID3 150,SB_NCODE 101,SB_LOGIC 0,SB_SID3 194,SB_SNCODE 1,SB_LID 0,SB_BP 2,SB_BECL 0,SB_KIGEN 0," + why,
            "SB_KID 1,SB_ID3 150,SB_NCODE 101,SB_LOGIC 0,SB_SID3 194,SB_SNCODE 2,SB_LID 0,SB_BP 2,SB_BECL 0,SB_KIGEN 0," + why,
            "SB_KID 2,SB_ID3 150,SB_NCODE 101,SB_LOGIC 0,SB_SID3 194,SB_SNCODE 3,SB_LID 0,SB_BP 2,SB_BECL 0,SB_KIGEN 0,SB_EXP \"<sbc><exp>直近の検査の実施日を記載すること。</exp></sbc>\","
                + "SB_LGC \"<sbc><cd><cl>" + test + "<r/></cl></cd><rt t='u'>" + test + "<rv t='d'/><rv t='v'/></rt></sbc>\"" }, "sbcmt.ndx=SB_ID3 SB_NCODE");

        // ../win3/mkensa.dbf: the patients' test results (018's deal document, dbfName 5): patient 1 had the test 96-1 on 2025-03-03.
        Make("../win3/mkensa.dbf", "DIDNUM B 4,DVISIT B 3,DID3 B 1,DNCODE I 2,DCHANGE B 1,DKDATA C 40", new[] {
            "DIDNUM 1,DVISIT " + Cvisit(2025, 3, 3) + ",DID3 96,DNCODE 1,DCHANGE 0,DKDATA \"6.8\"" }, "../win3/mkensa.ndx=DIDNUM DVISIT");

        // kum_exya.dbf, kus_exya.dbf: the extension records of the full and the small drug master (002), empty.
        string exya = "KU_ID B 1,KU_NCODE I 2,KU_SEQ B 1,KU_KIGEN I 4,KU_NCODEP C 40,KU_NCODEN C 80,KU_SEIBUN C 12,KU_STANNI C 20,KU_GROSS N 5,KU_GTANNI N 12.3,KU_KIKAKUS C 40,KU_KIKAKUC C 40,KU_FULLNAM C 80,KU_FULLNA2 C 80";
        Make("kum_exya.dbf", exya, new string[0], "kum_exya.ndx=KU_ID KU_NCODE KU_SEQ", "kumex_ncp.ndx=KU_NCODEP", "kumex_ncn.ndx=KU_NCODEN");
        Make("kus_exya.dbf", exya, new string[0], "kus_exya.ndx=KU_ID KU_NCODE KU_SEQ", "kusex_ncp.ndx=KU_NCODEP", "kusex_ncn.ndx=KU_NCODEN");

        // by_maste.dbf, byoumei.dbf: the full and the small disease-name master (002); Taio.mdb beside them holds
        // the migrations of old names (made apart, a SQLite file as the DataAccess stand-in reads .mdb files).
        string by = "BY_ID B 1,BY_NCODE I 2,BY_NAME C 40,BY_YOMI C 40,BY_SHU C 2,BY_CODE B 7,BY_LOGIC I 4,BY_ICD C 5,BY_DENCD C 7,"
            + "BY_KANRINO C 8,BY_GROUP C 4,BY_FLAG B 3,BY_KUBUN C 1,BY_EDIT B 4,BY_LEVEL N 2,BY_ZTYPE C 1,BY_KIGEN I 4";
        string[] diseases = {
            "BY_ID 0x01,BY_NCODE 100,BY_NAME \"高血圧症\",BY_YOMI \"ｺｳｹﾂｱﾂｼｮｳ\",BY_CODE 0x01006400000000,BY_LOGIC 0,BY_ICD \"I10\",BY_DENCD \"8842116\",BY_FLAG 0x000001,BY_KIGEN 0",
            "BY_ID 0x01,BY_NCODE 101,BY_NAME \"本態性高血圧症\",BY_YOMI \"ﾎﾝﾀｲｾｲｺｳｹﾂｱﾂｼｮｳ\",BY_CODE 0x01006500000000,BY_LOGIC 0,BY_ICD \"I10\",BY_DENCD \"8833421\",BY_FLAG 0x000001,BY_KIGEN 0" };
        Make("by_maste.dbf", by, diseases, "bymidcod.ndx=BY_ID BY_NCODE", "bymcode.ndx=BY_CODE", "bymyomi.ndx=BY_YOMI", "bymdencd.ndx=BY_DENCD", "bymyomi2.ndx=BY_ID BY_YOMI");
        Make("byoumei.dbf", by, diseases, "by_idcod.ndx=BY_ID BY_NCODE", "by_yomi.ndx=BY_YOMI", "by_code.ndx=BY_CODE");

        // masver.dbf: the generations, by master.
        Make("masver.dbf", "KIND C 10,TBLNAME C 16,VERCHAR C 4,STARTDATE N 8,ENDDATE N 8,NDXNAMES C 160", new[] {
            Ver("KUSURI", "kusuri15.dbf", "15", gen15, end15, kusuri15Idx),
            Ver("KUSURI", "kusuri16.dbf", "16", gen16, end16, kusuri16Idx),
            Ver("KUSURI", "kusuri.dbf", "", gen06, end, kusuriIdx),
            Ver("KUMAS", "ku_mast15.dbf", "15", gen15, end15, kumas15Idx),
            Ver("KUMAS", "ku_maste.dbf", "", genKumas, end, kumasIdx),
            // the bundle index (TABANELC) second: 002 looks a bundle's logics up on the second one
            Ver("LOGIC", "logic15.dbf", "15", gen15, end15, new[] { "logic15.ndx", "tabane15.ndx" }),
            Ver("LOGIC", "logic.dbf", "", gen, end, new[] { "logic.ndx", "tabane.ndx" }),
            Ver("GOVMASTER", "govmas.dbf", "", gen15, end, new[] { "govdencd.ndx" }),
            Ver("SBCOMMENT", "sbcmt.dbf", "", gen15, end, new[] { "sbcmt.ndx" }) });
    }
}
Masters.Run();
