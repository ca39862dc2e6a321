/*
 * Caches master collections in a static list. The list is filled from those <master> entries of
 * RecednChecker.xml, beside the assembly, whose sta..end range covers a requested month. Get
 * returns the first cached collection valid for a date and loads from the XML once on a miss.
 * GetFromDbf also looks up one code in the government master pool through late-bound COM objects.
 * It creates a collection spanning the pool's range when the XML has none, and appends that code's
 * record to the collection it returns.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Reflection;
using Microsoft.VisualBasic;
using OleMasVerGovernment = SBAddCmt;

namespace RecednChecker.Master
{
    /// <summary>
    /// マスタを管理するクラスです。
    /// </summary>
    public static class MasterManager
    {
        /// <summary>
        /// リストです。
        /// </summary>
        private static List<MasterCollection> list = new List<MasterCollection>();

        /// <summary>
        /// COM wrappers kept across calls. dbMain and masVer are built once, while pool is replaced
        /// on every GetGovMasterPool call and then read by GetFromDbf.
        /// </summary>
        private static OleMasVerGovernment.LateBindComObj dbMain;
        private static OleMasVerGovernment.LateBindComObj masVer;
        private static OleMasVerGovernment.LateBindComObj pool;

        /// <summary>
        /// 設定ファイルから、指定年月に有効なマスタを読み込みます。
        /// </summary>
        /// <param name="NYYYM"></param>
        public static void Init(int NYYYM)
        {
            // Throws if the XML file is missing or a sta or end value is not an integer.
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "RecednChecker.xml";
            XmlDocument doc = new XmlDocument();
            doc.Load(path);
            XmlNodeList nodelist = doc.SelectNodes("//master");
            foreach (XmlNode node in nodelist)
            {
                int sta = int.Parse(node.SelectSingleNode("./sta").InnerText);
                int end = int.Parse(node.SelectSingleNode("./end").InnerText);
                // The range is inclusive on both ends. Every matching node is appended, so calling
                // Init again for a covered month adds another collection for the same node.
                if (sta <= NYYYM && end >= NYYYM)
                {
                    MasterCollection mc = new MasterCollection();
                    mc.Init(node);
                    list.Add(mc);
                }
            }
        }

        /// <summary>
        /// チェック年月に対応するマスタを取得します。
        /// </summary>
        /// <param name="date">診療年月</param>
        /// <returns>マスタコレクション</returns>
        public static MasterCollection Get(int date)
        {
            // First match wins, in the order collections were added.
            for (int i = 0; i < list.Count; i++)
            {
                if (list[i].IsValid(date))
                {
                    return list[i];
                }
            }
            // なければ作る。
            Init(MasterCollection.ConvSeireki(date));
            // The retry sees the collections just loaded for ConvSeireki(date). Null means no
            // configured master covers the date.
            for (int i = 0; i < list.Count; i++)
            {
                if (list[i].IsValid(date))
                {
                    return list[i];
                }
            }

            return null;
        }

        /// <summary>
        /// 政府マスタ・プールのポインタを返す
        /// </summary>
        /// <returns></returns>
        public static int GetGovMasterPool(int cvisit)
        {
            int ret = 0;

            // The COM objects are created once. If the control cannot be created, masVer stays
            // null and the next call tries again.
            if (masVer == null)
            {
                String ctrlName = "DrsOleMasVerGovMaster";
                object obj = Interaction.CreateObject("OLEMAS32.DrsOleDbMain");
                dbMain = new OleMasVerGovernment.LateBindComObj(obj);
                object obj2 = dbMain.InvokeMethod("CreateObject", ctrlName);
                if (obj2 != null)
                    {
                     masVer = new OleMasVerGovernment.LateBindComObj(obj2);
                    }
                if (masVer == null)
                {
                    return ret;
                }
            }
            // Cleared first so a failed GetPool leaves pool null instead of the previous call's
            // pool.
            pool = null;
            {
                object obj2 = masVer.InvokeMethod("GetPool", cvisit);
                if (obj2 != null)
                {
                    pool = new OleMasVerGovernment.LateBindComObj(obj2);
                }
            }
            if (pool != null)
            {
                // Returns 1 when a pool is available for cvisit, 0 otherwise.
                ret = 1;
            }
            return ret;
        }

        /// <summary>
        /// ※政府マスタ対応版
        /// チェック年月に対応するマスタを取得します。
        /// </summary>
        /// <param name="date">診療年月</param>
        /// <returns>マスタコレクション</returns>
        public static MasterCollection GetFromDbf(int date, int dencd)
        {
            // date is YYYYMM, and appending "01" gives the first of the month; for example, 202005
            // becomes 2020-05-01. A value not in that form throws FormatException.
            DateTime fullDate = DateTime.ParseExact(date.ToString() + "01", "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture);
            int cvisit = RecDnInfo.make_cvisit(fullDate);

            //まずはもともとの処理。
            MasterCollection ret = Get(date);
            // The loop overwrites ret on each match, so the last valid collection in the list
            // wins. That can differ from Get's first match.
            for (int i = 0; i < list.Count; i++)
            {
                if (list[i].IsValid(date))
                {
                    ret = list[i];
                }
            }

            //政府マスタを連結する。
            int okflag = GetGovMasterPool(cvisit);
            // Without a pool, the XML result is returned as is, possibly null.
            if (okflag == 0)
            {
                return ret;
            }

            if (ret == null)
            {
                // With no XML collection, a new one covering the pool's StartDate..EndDate as
                // YYYYMM months is created and cached, so later Get calls in that range find it.
                int stDatePool = (int)pool.GetProperty("StartDate");
                int edDatePool = (int)pool.GetProperty("EndDate");
                DateTime stDate = RecDnInfo.ConvertVST_Date(stDatePool);
                DateTime edDate = RecDnInfo.ConvertVST_Date(edDatePool);
                ret = new MasterCollection();
                ret.InitDate(stDate.Year * 100 + stDate.Month, edDate.Year * 100 + edDate.Month);
                list.Add(ret);
            }

            {
                // SetCDencd filters the pool to the requested code, and Select returns the indices
                // that match. An empty result leaves ret without this code.
                short stat = (short)pool.InvokeMethod("SetCDencd", dencd.ToString());
                Array objArray = (Array)pool.InvokeMethod("Select", new object[] { });
                if (objArray.Length > 0)
                {
                    //1つ目だけにしている
                    ushort index = ((ushort[])objArray)[0];
                    OleMasVerGovernment.LateBindComObj poolmaster =new OleMasVerGovernment.LateBindComObj(pool.InvokeMethod("Get", index));
                    string records = (string)poolmaster.GetProperty("CombinedFields");
                    string type = ((string)poolmaster.GetProperty("MasterType"));
                    // The record text and master type are appended to the shared cached
                    // collection, so that collection grows with every code looked up.
                    ret.AddCollectionItem(type, records);
                }
            }

            return ret;
        }

    }
}
