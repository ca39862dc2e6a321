/*
 * Child logic 18595 inserts at most one add-on record after the current record, with three
 * past-read descriptors, and STARTDATE returns STARTDATE_202412. CalcHP_Core collects flags, then
 * stops unless Hoken7Mode is on, GET_NUM_hoken_mode(0) is nonzero, id_hogai is zero and 6500 is
 * found. It needs a positive SBL_JIDOU_IRYOJYOHO, no 5924 hit, IsSanteiKanou true and no 1024 hit.
 * A setting of 2 inserts one code per SHOCHI_ID3 branch directly; any other positive setting asks
 * CHECK_USER with the HC07.GetKUName name and either inserts or adds a marker to the current
 * record. Each insert is tagged with logic 6498.
 */
using System.Collections.Generic;
using SBLBase;
using SailBoatLib;
namespace SBLogic
{
    /// <summary>
    /// 子ロジック
    /// </summary>
    public class SBL18595HP_HKS202412 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18595" };
        /// <summary>
        /// Returned unchanged by ReadPast; the three comma-separated descriptors differ only in the
        /// fifth field (18595, 1024, 18549).
        /// </summary>
        private string[] MyReadPast = { "18595,月,3,1,18595,0,0,0,1", "18595,月,3,1,1024,0,0,0,1", "18595,月,3,1,18549,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// Key is the ID3 passed to SBL_SEARCH_1_BY_CODE, and the array holds the item codes
        /// searched under it. Both tables are filled once in the constructor and read only by
        /// IsSanteiKanou.
        /// </summary>
        private Dictionary<int, int[]> id3NcodeTbl_1_2 = new Dictionary<int, int[]>();
        private Dictionary<int, int[]> id3NcodeTbl_3_4 = new Dictionary<int, int[]>();

        /// <summary>
        /// コンストラクタ（実行順を明示したい場合）
        /// </summary>
        public SBL18595HP_HKS202412()
        {
            id3NcodeTbl_1_2.Add(1, new int[] { 2021, 2022 });
            id3NcodeTbl_1_2.Add(4, new int[] { 20367, 20368 });
            // id3NcodeTbl_3_4 holds both codes the ID2 branch can insert (1078, 1079) and the
            // non-mushifuka ID4 code 20374.
            id3NcodeTbl_3_4.Add(2, new int[] { 1054, 1055, 1078, 1079 });
            id3NcodeTbl_3_4.Add(4, new int[] { 20369, 20374 });
        }

        /// <summary>
        /// SBPhase値便宜
        /// </summary>
        /// <returns>SBPhase値</returns>
        public override short SBPhase()
        {
            return MySBPhase;
        }

        /// <summary>
        /// logic一覧
        /// </summary>
        /// <returns>logic一覧</returns>
        public override uint[] GetLogicsHP()
        {
            return base.ParseMyLogic(MyLogic);
        }

        /// <summary>
        /// 読み込むLog一覧
        /// </summary>
        /// <returns>LogCode変換可能な文字列配列</returns>
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        /// <summary>
        /// 計算開始日付
        /// 【本変数のエントリが必要】
        /// </summary>
        /// <returns></returns>
        public override long STARTDATE()
        {
            return STARTDATE_202412;
        }

        /// <summary>
        /// 計算処理
        /// </summary>
        /// <returns>なし</returns>
        protected override void CalcHP_Core()
        {
            int rec = REC();
            uint childLogic = GetChildLogic();
            // Stays -1 until eligibility passes, then starts at rec + 1 and is passed by ref to
            // the insert; its value after the call is what gets the 6498 tag.
            int newrec = -1;

            int sen = SBL_SEARCH_1_BY_LC(rec, 16369, 6);
            bool HOKEN_EXIST_sen = HOKEN_EXIST(sen);

            // SBL202404で追加した負担割合変契発見の発見値
            int ninwari_hensoku = SBL_SEARCH_1_BY_LC(rec, 1024, 5);
            bool HOKEN_EXIST_ninwari = HOKEN_EXIST(ninwari_hensoku);

            // HOKEN_EXIST_mushi_3025 ends up true only when 3025 is found and the 1000 search,
            // which skips R_MUKOU_MUSHI_REC records, is not. It chooses between 1079 and 1078 in
            // the ID2 branch.
            bool HOKEN_EXIST_mushi = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC));
            bool HOKEN_EXIST_mushi_3025 = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 3025, 6));
            if (HOKEN_EXIST_mushi)
            {
                HOKEN_EXIST_mushi_3025 = false;
            }

            // The searches above run before these guards, so they are done even on an early
            // return.
            if (HokenDefined.Hoken7Mode == false) return;    // 同時請求がちゃんと働いているときのみのロジックであればOK
            byte mit_jyouhou = (byte)GET_NUM_hoken_mode(0);    // 同時請求駆動モード
            if (mit_jyouhou == 0)
            {
                return;     // モード＝０： 単独実行
            }

            // A nonzero id_hogai stops the record before the 6500 check.
            if (hoken[rec].id_hogai != 0)
            {
                return;
            }

            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6500, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
            {
                // A setting of 0 or below turns the add-on off here. A value of 2 inserts without
                // asking, and other positive values go through CHECK_USER; a 5924 hit blocks both.
                if (GS202204.SBL_JIDOU_IRYOJYOHO > 0 && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 6)))
                {
                    // 2024/2月改修から修正
                    if (IsSanteiKanou(rec) && HOKEN_EXIST_ninwari == false)
                    {
                        newrec = rec + 1;
                        // ID:1
                        if (SHOCHI_ID3(rec) == 1)
                        {
                            // Setting 2 inserts 2022 directly, and this path makes no 16463 check.
                            if (GS202204.SBL_JIDOU_IRYOJYOHO == 2)
                            {
                                SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 1, 2022, 0);
                                ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                return;
                            }
                            else
                            {
                                // Asked only when no 16463 marker is present. A positive
                                // CHECK_USER result inserts 2022; 0 or a negative result adds
                                // 16463 to rec, the code this test looks for.
                                if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16463, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                {
                                    // 交換のみで判定する場合は出力判定から必ず出力する
                                    if (CHECK_USER(HC07.GetKUName(1, 2022)) > 0)
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 1, 2022, 0);
                                        ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                        return;
                                    }
                                    else
                                    {
                                        ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16463);
                                        return;
                                    }
                                }
                            }
                        }
                        // ID:2
                        else if (SHOCHI_ID3(rec) == 2)
                        {
                            // Setting 2 inserts 1079 when the 3025 flag is set and 1078 otherwise,
                            // then adds the 6498 tag.
                            if (GS202204.SBL_JIDOU_IRYOJYOHO == 2)
                            {
                                if (HOKEN_EXIST_mushi_3025)
                                {
                                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1079, 0);
                                    ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                }
                                else
                                {
                                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1078, 0);
                                    ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                }
                                return;
                            }
                            else
                            {
                                // Marker 16470 guards this path. The 3025 flag chooses the single
                                // code offered: a clear flag asks about 1078, and declining adds
                                // 16470 to rec.
                                if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16470, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                {
                                    // 交換のみで判定する場合は出力判定から必ず出力する
                                    if (HOKEN_EXIST_mushi_3025)
                                    {
                                        if (CHECK_USER(HC07.GetKUName(2, 1079)) > 0)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1079, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                            return;
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16470);
                                            return;
                                        }
                                    }
                                    else
                                    {
                                        if (CHECK_USER(HC07.GetKUName(2, 1078)) > 0)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1078, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                            return;
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16470);
                                            return;
                                        }
                                    }
                                }
                            }
                        }
                        // ID:4
                        else if (SHOCHI_ID3(rec) == 4)
                        {
                            // mushifuka starts from the 1000 flag and becomes true on a 16732 hit
                            // or when the record's own NCODE is 1057 or 1068. It picks 20368 over
                            // 20374 in both the direct path and the prompt path.
                            bool mushifuka = HOKEN_EXIST_mushi;
                            int newmushi = SBL_SEARCH_1_BY_LC(rec, 16732, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC);
                            if (HOKEN_EXIST(newmushi)) mushifuka = true;

                            if (SHOCHI_ID3(rec) == 4)
                            {
                                if (SHOCHI_NCODE(rec) == 1057 || SHOCHI_NCODE(rec) == 1068)
                                {
                                    mushifuka = true;
                                }
                            }
                            // Setting 2 inserts without asking, and both codes share the 6498 tag
                            // that follows.
                            if (GS202204.SBL_JIDOU_IRYOJYOHO == 2)
                            {
                                if (mushifuka)
                                {
                                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20368, 0);
                                }
                                else
                                {
                                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20374, 0);
                                }
                                ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                return;
                            }
                            else
                            {
                                // Marker 16471 guards the prompt; declining adds it to rec and
                                // returns without inserting.
                                if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16471, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                {
                                    // 交換のみで判定する場合は出力判定から必ず出力する
                                    if (mushifuka)
                                    {
                                        if (CHECK_USER(HC07.GetKUName(4, 20368)) > 0)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20368, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                            return;
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16471);
                                            return;
                                        }
                                    }
                                    else
                                    {
                                        if (CHECK_USER(HC07.GetKUName(4, 20374)) > 0)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20374, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);
                                            return;
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16471);
                                            return;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 算定判定
        /// </summary>
        /// <param name="rec">レセプトレコード</param>
        /// <returns>結果</returns>
        private bool IsSanteiKanou(int rec)
        {
            // ID3 1, or ID3 4 with NCODE 1057, 1068, 20367 or 20368, uses id3NcodeTbl_1_2 and sets
            // isIchitaiCode. All other records use id3NcodeTbl_3_4 and get a second pass over
            // id3NcodeTbl_1_2.
            Dictionary<int, int[]> wkDic;
            bool isIchitaiCode = false;

            if (SHOCHI_ID3(rec) == 1 ||
                (SHOCHI_ID3(rec) == 4 && (
                                    SHOCHI_NCODE(rec) == 1057 ||
                                    SHOCHI_NCODE(rec) == 1068 ||
                                    SHOCHI_NCODE(rec) == 20367 ||
                                    SHOCHI_NCODE(rec) == 20368)
                                    ))
            {
                wkDic = id3NcodeTbl_1_2;
                isIchitaiCode = true;
            }
            else
            {
                wkDic = id3NcodeTbl_3_4;
            }

            foreach (int idStr in wkDic.Keys)
            {
                int hokenRec = -1;
                int[] wkArray = wkDic[idStr];
                foreach (int ncode in wkArray)
                {
                    // 実日数で判定を行わないパターンも存在するため実日数の条件を除外する
                    if (SHOCHI_ID3(rec) == 2 || (SHOCHI_ID3(rec) == 4 && wkDic == id3NcodeTbl_3_4))
                    {
                        hokenRec = SBL_SEARCH_1_BY_CODE(rec, idStr, ncode, 0, 2, -2, 80, 0, 96, 0, 0, 0, 0, 0);
                        if (HOKEN_EXIST(hokenRec))
                        {
                            long workdate = HC01.MI_GET_KEISAN_DATE(PHALGO_STRUCT(), hokenRec);
                            // A hit below the cutoff moves on to the next code; the first hit at
                            // or after it rejects the record.
                            if (workdate < 20240601) continue;
                            return false;
                        }
                        continue;
                    }
                    // All other combinations use 0 as the sixth argument, and only a hit at or
                    // after the cutoff returns false.
                    hokenRec = SBL_SEARCH_1_BY_CODE(rec, idStr, ncode, 0, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
                    if (HOKEN_EXIST(hokenRec))
                    {
                        long workdate = HC01.MI_GET_KEISAN_DATE(PHALGO_STRUCT(), hokenRec);
                        if (workdate >= 20240601) return false;
                    }
                }
            }

            // This second pass is reached only by id3NcodeTbl_3_4 records and always uses the 0
            // variant. Any id3NcodeTbl_1_2 code found at or after the cutoff also rejects them.
            if (isIchitaiCode == false)
            {
                foreach (int idStr in id3NcodeTbl_1_2.Keys)
                {
                    int hokenRec = -1;
                    int[] wkArray = id3NcodeTbl_1_2[idStr];
                    foreach (int ncode in wkArray)
                    {
                        hokenRec = SBL_SEARCH_1_BY_CODE(rec, idStr, ncode, 0, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
                        if (HOKEN_EXIST(hokenRec))
                        {
                            long workdate = HC01.MI_GET_KEISAN_DATE(PHALGO_STRUCT(), hokenRec);
                            if (workdate >= 20240601) return false;
                        }
                    }
                }
            }

            // True when no hit in either pass reaches the cutoff, including when no record is
            // found.
            return true;

        }
    }
}
