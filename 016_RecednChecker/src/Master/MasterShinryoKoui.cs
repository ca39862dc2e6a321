using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    /// <summary>
    /// 診療行為マスタ。Keyed by the integer code in column 3 of a Shift_JIS CSV in the layout of
    /// the fee master (診療行為マスター). A second file in the same layout, the workers'
    /// compensation procedures, can be merged in; its records are marked IsRousai.
    /// </summary>
    public class MasterShinryoKoui
    {
        Dictionary<int, RecordShinryouKoui> org = new Dictionary<int, RecordShinryouKoui>();

        /// <summary>
        /// start is the first month of the master set (5-digit form); the layout read here is the
        /// same for every month. A missing or null rousai file is skipped.
        /// </summary>
        public void Init(string smaster_path, string rmaster_path, int start)
        {
            using (StreamReader sr = new StreamReader(smaster_path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = Split(line);
                    org.Add(int.Parse(columns[2]), RecordShinryouKoui.Make(columns, false));
                }
            }

            if (rmaster_path != null && File.Exists(rmaster_path))
            {
                using (StreamReader sr = new StreamReader(rmaster_path, Encoding.GetEncoding("shift_jis")))
                {
                    string line;
                    while ((line = sr.ReadLine()) != null)
                    {
                        string[] columns = Split(line);
                        int key;
                        // A header line, or a code the main master already holds, is skipped.
                        if (int.TryParse(columns[2], out key) && !org.ContainsKey(key))
                            org.Add(key, RecordShinryouKoui.Make(columns, true));
                    }
                }
            }
        }

        /// <summary>
        /// CSVレコード（文字列）からデータを上書きする
        /// </summary>
        public void AddFromCsvString(string csvString)
        {
            string[] columns = Split(csvString);
            org[int.Parse(columns[2])] = RecordShinryouKoui.Make(columns, false);
        }

        static string[] Split(string line)
        {
            string[] columns = line.Split(',');
            for (int i = 0; i < columns.Length; i++)
                columns[i] = columns[i].Trim('"');
            return columns;
        }

        /// <summary>
        /// 診療行為レコードを返す。存在しない診療行為コードの場合はnullを返す。
        /// </summary>
        public RecordShinryouKoui this[int dencd]
        {
            get
            {
                RecordShinryouKoui r;
                return org.TryGetValue(dencd, out r) ? r : null;
            }
        }
    }

    /// <summary>
    /// One row of the fee master. The column of each member (0-based) is given beside it. Ten and
    /// KizamiTen stay writable: the total check sets fixed prices on some workers' compensation
    /// items.
    /// </summary>
    public class RecordShinryouKoui
    {
        public int HenkoKubun;                  // 0  変更区分
        public int Dencd;                       // 2  診療行為コード
        public string Name;                     // 4  省略漢字名称
        public int TensuuShikibetsu;            // 10 点数識別
        public double Ten;                      // 11 新又は現点数
        public int NyugaiTekiyoKubun;           // 12 入外適用区分
        public int KoukiTekiyoKubun;            // 13 後期高齢者医療適用区分
        public int TensuuranGairai;             // 14 点数欄集計先識別（入院外）
        public int HoukatsuTaishoKensa;         // 15 包括対象検査
        public int GazouShujutsuKasanKubun;     // 19 画像等手術支援加算
        public int MasuiShikibetsuKubun;        // 22 麻酔識別区分
        public int NyuinKihonryouKubun;         // 23 入院基本料等加算
        public int KizamiShikibetsu;            // 29 きざみ値計算識別
        public double KizamiKagen;              // 30 下限値
        public double KizamiJougen;             // 31 上限値
        public double Kizamichi;                // 32 きざみ値
        public double KizamiTen;                // 33 きざみ点数
        public int KizamiError;                 // 34 上下限エラー処理
        public int JougenKaisuu;                // 35 上限回数
        public int JougenError;                 // 36 上限回数エラー処理
        public string ChuukasanCode;            // 37 注加算コード
        public int ChuukasanTuuban;             // 38 注加算通番
        public string MinAge;                   // 40 下限年齢
        public string MaxAge;                   // 41 上限年齢
        public int JikanKasanKubun;             // 42 時間加算区分
        public int NyuinKihonGensanShikibetsu;  // 47 入院基本料等減算対象識別
        public int[] KasanKubun;                // 52, 53, 54, 63, 66 手術の加算区分
        public int TsuusokuTaishouKubun;        // 61 通則加算所定点数対象区分
        public int TensuuranNyuin;              // 65 点数欄集計先識別（入院）
        public int KokujitouShikibetsuKubun;    // 67 告示等識別区分（１）
        public int HaishiNengappi;              // 87 廃止年月日
        public bool IsRousai;                   // read from the workers' compensation file

        static readonly int[] KasanKubunColumns = { 52, 53, 54, 63, 66 };

        public static RecordShinryouKoui Make(string[] c, bool isRousai)
        {
            RecordShinryouKoui r = new RecordShinryouKoui();
            r.HenkoKubun = int.Parse(c[0]);
            r.Dencd = int.Parse(c[2]);
            r.Name = c[4];
            r.TensuuShikibetsu = int.Parse(c[10]);
            r.Ten = double.Parse(c[11]);
            r.NyugaiTekiyoKubun = int.Parse(c[12]);
            r.KoukiTekiyoKubun = int.Parse(c[13]);
            r.TensuuranGairai = int.Parse(c[14]);
            r.HoukatsuTaishoKensa = int.Parse(c[15]);
            r.GazouShujutsuKasanKubun = int.Parse(c[19]);
            r.MasuiShikibetsuKubun = int.Parse(c[22]);
            r.NyuinKihonryouKubun = int.Parse(c[23]);
            r.KizamiShikibetsu = int.Parse(c[29]);
            r.KizamiKagen = double.Parse(c[30]);
            r.KizamiJougen = double.Parse(c[31]);
            r.Kizamichi = double.Parse(c[32]);
            r.KizamiTen = double.Parse(c[33]);
            r.KizamiError = int.Parse(c[34]);
            r.JougenKaisuu = int.Parse(c[35]);
            r.JougenError = int.Parse(c[36]);
            r.ChuukasanCode = c[37];
            r.ChuukasanTuuban = int.Parse(c[38]);
            r.MinAge = c[40];
            r.MaxAge = c[41];
            r.JikanKasanKubun = int.Parse(c[42]);
            r.NyuinKihonGensanShikibetsu = int.Parse(c[47]);
            r.KasanKubun = new int[KasanKubunColumns.Length];
            for (int i = 0; i < KasanKubunColumns.Length; i++)
                r.KasanKubun[i] = int.Parse(c[KasanKubunColumns[i]]);
            r.TsuusokuTaishouKubun = int.Parse(c[61]);
            r.TensuuranNyuin = int.Parse(c[65]);
            r.KokujitouShikibetsuKubun = int.Parse(c[67]);
            r.HaishiNengappi = int.Parse(c[87]);
            r.IsRousai = isRousai;
            return r;
        }
    }
}
