/*
 * Child logic 18595 decides whether to insert one add-on record after the current record, and
 * which item code that record gets. CalcHP_Core first collects flags from logic-code searches. It
 * stops unless Hoken7Mode is on, GET_NUM_hoken_mode(0) is nonzero and id_hogai is zero. It then
 * needs code 6500, either the SBL_JIDOU_IRYOJYOHO setting or a 19165/19166 hit, and no 5924 hit,
 * after which IsSanteiKanou checks the two code tables the constructor fills. The branch on
 * SHOCHI_ID3 (1, 2 or 4) then inserts directly or offers two codes through CheckUserListBox, and
 * each inserted record is tagged with logic 6498.
 */
using System.Collections.Generic;
using SBLBase;
using SailBoatLib;
namespace SBLogic
{
    /// <summary>
    /// 子ロジック
    /// </summary>
    public class SBL18595HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// Parsed by the base ParseMyLogic in GetLogicsHP.
        /// </summary>
        private string[] MyLogic = { "0-18595" };
        /// <summary>
        /// Returned as is by ReadPast; the two comma-separated descriptors differ only in the fifth
        /// field (18595 and 1024).
        /// </summary>
        private string[] MyReadPast = { "18595,月,3,1,18595,0,0,0,1", "18595,月,3,1,1024,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// Key is the ID3 passed to SBL_SEARCH_1_BY_CODE, and the value holds the item codes
        /// searched under it; filled only in the constructor and read only by IsSanteiKanou.
        /// </summary>
        Dictionary<int, int[]> id3NcodeTbl_1_2 = new Dictionary<int, int[]>();
        /// <summary>
        /// Used by IsSanteiKanou for records outside the ID3 1 / listed ID3 4 set; its codes are
        /// the ones the ID2 branch and the non-mushifuka ID4 branch of CalcHP_Core insert.
        /// </summary>
        Dictionary<int, int[]> id3NcodeTbl_3_4 = new Dictionary<int, int[]>();

        /// <summary>
        /// コンストラクタ（実行順を明示したい場合）
        /// </summary>
        public SBL18595HP_HKS202406()
        {
            // Dictionary.Add throws on a repeated key, so each key appears once per table; the ID3
            // 1 codes are the same two choices the ID1 branch offers.
            id3NcodeTbl_1_2.Add(1, new int[] { 2021, 2022 });
            id3NcodeTbl_1_2.Add(4, new int[] { 20367, 20368 });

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
        /// 計算処理
        /// </summary>
        /// <returns>なし</returns>
        protected override void CalcHP_Core()
        {
            // childLogic is passed unchanged to every MI_SBL_INSERT_NOREDO call below.
            int rec = REC();
            uint childLogic = GetChildLogic();

            // Stays -1 unless every eligibility check passes. It is then set to rec + 1 and passed
            // by ref to the insert, and its value after that call is the record tagged with 6498.
            int newrec = -1;


            int sen = SBL_SEARCH_1_BY_LC(rec, 16369, 6);
            bool HOKEN_EXIST_sen = HOKEN_EXIST(sen);


            // SBL202404で追加した負担割合変契発見の発見値
            int ninwari_hensoku = SBL_SEARCH_1_BY_LC(rec, 1024, 5);
            // A 1024 hit skips the whole insert block, whatever IsSanteiKanou returns.
            bool HOKEN_EXIST_ninwari = HOKEN_EXIST(ninwari_hensoku);


            // The 1000 and 3025 searches run independently; the override below lets a 1000 hit
            // win, so HOKEN_EXIST_mushi_3025 is true only when 3025 is found and 1000 is not.
            bool HOKEN_EXIST_mushi = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC));
            bool HOKEN_EXIST_mushi_3025 = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 3025, 6));
            if (HOKEN_EXIST_mushi)
            {
                HOKEN_EXIST_mushi_3025 = false;
            }

            // The searches above run before these guards, so they are done even when the method
            // returns here.
            if (HokenDefined.Hoken7Mode == false) return;    // 同時請求がちゃんと働いているときのみのロジックであればOK
            byte mit_jyouhou = (byte)GET_NUM_hoken_mode(0);    // 同時請求駆動モード
            if (mit_jyouhou == 0)
            {
                return;     // モード＝０： 単独実行
            }


            // A nonzero id_hogai on the current record ends processing before the 6500 check and
            // before any prompt.
            if (hoken[rec].id_hogai != 0)
            {
                return;
            }


            // Both searches skip R_MUKOU_MUSHI_REC records. When both codes are found, the
            // override keeps only 19166, so at most one of the two flags is true.
            bool HOKEN_EXIST_19165 = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 19165, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC));
            bool HOKEN_EXIST_19166 = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 19166, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC));
            if (HOKEN_EXIST_19166)
            {
                HOKEN_EXIST_19165 = false;
            }


            //対象かどうか判定
            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6500, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
            {
                if (GS202204.SBL_JIDOU_IRYOJYOHO > 0 || HOKEN_EXIST_19165 || HOKEN_EXIST_19166)
                {
                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 6)))
                    {
                        // 2024/2月改修から修正
                        if (IsSanteiKanou(rec) && HOKEN_EXIST_ninwari == false)
                        {

                            // rec and newrec both go by ref, so the values after each insert are
                            // the ones later used for tagging.
                            newrec = rec + 1;
                            //請求保険の対象レコード
                            // ID:1
                            if (SHOCHI_ID3(rec) == 1)
                            {
                                // With 19165 the insert uses 2022; with only 19166 it uses 2021.
                                // Both paths tag the new record with 6498 and return.
                                if (HOKEN_EXIST_19165 || HOKEN_EXIST_19166)
                                {
                                    if (HOKEN_EXIST_19165)
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 1, 2022, 0);
                                        ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        return;
                                    }
                                    SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 1, 2021, 0);
                                    ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                    return;
                                }
                                else
                                {
                                    // The user is asked only when no 16463 marker is on the
                                    // record. Either answer in this block adds 16463 to rec, which
                                    // is the code this test looks for.
                                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16463, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                    {

                                        // TUKI3 holds the codes offered and Title the ID3 for each
                                        // entry. CheckUserListBox returns the chosen index, or -1
                                        // on cancel, so picking the second entry gives 1 and
                                        // inserts 2022.
                                        int[] TUKI3 = new int[] { 2021, 2022 };
                                        int[] Title = new int[] { 1, 1 };
                                        int usrSelectIdx = CheckUserListBox(Title, TUKI3, new int[2], "医療情報取得加算",
                                            "医療情報取得加算を算定しますか？算定する場合は下記の中から選んで「OK」を押してください。いずれも算定しない場合は「キャンセル」を押してください。");

                                        if (usrSelectIdx != -1)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 1, TUKI3[usrSelectIdx], 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16463);      //「医療情報取得加算」不要
                                            return;
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16463);      //「医療情報取得加算」不要
                                        }
                                        return;
                                    }
                                }
                            }
                            // ID:2
                            else if (SHOCHI_ID3(rec) == 2)
                            {
                                // With 19165 this inserts 1079 or 1078; with only 19166 it inserts
                                // 1055 or 1054. The first code of each pair is used when the 3025
                                // flag is set.
                                if (HOKEN_EXIST_19165 || HOKEN_EXIST_19166)
                                {
                                    if (HOKEN_EXIST_19165)
                                    {
                                        if (HOKEN_EXIST_mushi_3025)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1079, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        }
                                        else
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1078, 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        }
                                        return;
                                    }
                                    if (HOKEN_EXIST_mushi_3025)
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1055, 0);
                                        ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                    }
                                    else
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, 1054, 0);
                                        ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                    }
                                    return;
                                }
                                else
                                {
                                    // In the prompt path for ID2, the offered pair follows the
                                    // 3025 flag: flag set offers 1055 and 1079. Cancel adds 16470
                                    // to rec and returns, while a choice inserts that code and
                                    // tags the new record with 6498.
                                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16470, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                    {
                                        int[] TUKI3, Title;
                                        if (HOKEN_EXIST_mushi_3025)
                                        {
                                            TUKI3 = new int[] { 1055, 1079 };
                                            Title = new int[] { 2, 2 };
                                        }
                                        else
                                        {
                                            TUKI3 = new int[] { 1054, 1078 };
                                            Title = new int[] { 2, 2 };
                                        }

                                        int usrSelectIdx = CheckUserListBox(Title, TUKI3, new int[2], "医療情報取得加算",
                                            "医療情報取得加算を算定しますか？算定する場合は下記の中から選んで「OK」を押してください。いずれも算定しない場合は「キャンセル」を押してください。");

                                        if (usrSelectIdx != -1)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 2, TUKI3[usrSelectIdx], 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16470);      //「医療情報取得加算」不要
                                            return;
                                        }
                                    }
                                }
                            }
                            // ID:4
                            else if (SHOCHI_ID3(rec) == 4)
                            {
                                // mushifuka starts from the 1000 flag. A 16732 hit or the record's
                                // own NCODE of 1057 or 1068 forces it true, and it selects between
                                // the code pairs below.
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

                                // With 19165, mushifuka gives 20368 and otherwise 20374; with only
                                // 19166 it gives 20367, otherwise 20369. One 6498 tag follows each
                                // pair.
                                if (HOKEN_EXIST_19165 || HOKEN_EXIST_19166)
                                {
                                    if (HOKEN_EXIST_19165)
                                    {
                                        if (mushifuka)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20368, 0);
                                        }
                                        else
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20374, 0);
                                        }
                                        ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        return;
                                    }
                                    if (mushifuka)
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20367, 0);
                                    }
                                    else
                                    {
                                        SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, 20369, 0);
                                    }
                                    ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                    return;
                                }
                                else
                                {
                                    // This follows the same prompt pattern with marker 16471:
                                    // mushifuka offers 20367/20368, otherwise 20369/20374, and
                                    // cancel adds 16471 to rec.
                                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 16471, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
                                    {
                                        int[] TUKI3, Title;
                                        if (mushifuka)
                                        {
                                            TUKI3 = new int[] { 20367, 20368 };
                                            Title = new int[] { 4, 4 };
                                        }
                                        else
                                        {
                                            TUKI3 = new int[] { 20369, 20374 };
                                            Title = new int[] { 4, 4 };
                                        }

                                        int usrSelectIdx = CheckUserListBox(Title, TUKI3, new int[2], "医療情報取得加算",
                                            "医療情報取得加算を算定しますか？算定する場合は下記の中から選んで「OK」を押してください。いずれも算定しない場合は「キャンセル」を押してください。");

                                        if (usrSelectIdx != -1)
                                        {
                                            SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref newrec, OYA_ID3(rec), OYA_NCODE(rec), 4, TUKI3[usrSelectIdx], 0);
                                            ADD_LOGIC_TO_HOKEN_STRUCT(newrec, 6498);    // 補助保険を返す（メモリ構造体にて）『自己負担額』
                                        }
                                        else
                                        {
                                            ADD_LOGIC_TO_HOKEN_STRUCT(rec, 16471);      //「医療情報取得加算」不要
                                        }
                                        return;
                                    }
                                }
                            }
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Returns false when SBL_SEARCH_1_BY_CODE finds a table code whose MI_GET_KEISAN_DATE
        /// value is at or after the fixed cutoff, and true otherwise. ID3 1, and ID3 4 with NCODE
        /// 1057, 1068, 20367 or 20368, check only id3NcodeTbl_1_2. Every other record checks
        /// id3NcodeTbl_3_4 and then id3NcodeTbl_1_2.
        /// </summary>
        private bool IsSanteiKanou(int rec)
        {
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
                    // For ID3 2 the sixth search argument is -2, where the others use 0. A hit
                    // below the cutoff is skipped, and the first hit at or after it makes the
                    // method return false.
                    if (SHOCHI_ID3(rec) == 2)
                    {
                        hokenRec = SBL_SEARCH_1_BY_CODE(rec, idStr, ncode, 0, 2, -2, 80, 0, 96, 0, 0, 0, 0, 0);
                        if (HOKEN_EXIST(hokenRec))
                        {
                            long workdate = HC01.MI_GET_KEISAN_DATE(PHALGO_STRUCT(), hokenRec);
                            if (workdate < 20240601) continue;
                            return false;
                        }
                        continue;
                    }
                    // For other records, a hit below the cutoff falls through to the next code.
                    // For example, an ID3 1 record whose 2022 hit reaches the cutoff returns false
                    // at once.
                    hokenRec = SBL_SEARCH_1_BY_CODE(rec, idStr, ncode, 0, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
                    if (HOKEN_EXIST(hokenRec))
                    {
                        long workdate = HC01.MI_GET_KEISAN_DATE(PHALGO_STRUCT(), hokenRec);
                        if (workdate >= 20240601) return false;
                    }
                }
            }

            // Only records that used id3NcodeTbl_3_4 reach this second pass, which always uses the
            // 0 variant. For example, an ID3 2 record is also rejected by a 2021 hit at or after
            // the cutoff.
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

            // Reached when no hit lies at or after the cutoff, including when nothing is found at
            // all.
            return true;

        }


    }
}
