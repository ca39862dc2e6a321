/*
 * Adds follow-on items under a parent record for code 18594 from April 2025, in four separate
 * blocks: up to three optional inserts, an insert gated on a 6508 item, a fever add-on insert, and
 * one DX insert whose item depends on which logic codes already exist. CalcHP_Core first exits on
 * the Hoken7Mode, hoken mode, id_hogai and invalid-status checks. It then maps id3 28 to 35 and
 * fetches that id3's row from id3NcodeTbl. Each insert reads one fixed index of that row. The
 * IsSanteiKanou helpers scan every row of the table, so an item already present under any listed
 * id3 blocks the insert at that index.
 */
using System;
using System.Collections.Generic;

using SailBoatLib;
using SBLBase;

namespace SBLogic
{
    /// <summary>
    /// [18594]ＣＯＶＩＤ－１９患者等入院医療管理料（月につき） -- 送信専用(2025年4月以降用)
    /// </summary>
    public class SBL18594HP_HKS202504 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region メンバ定義
        private string[] MyLogic = { "0-18594" };
        private string[] MyReadPast = { "18594,月,0,1,18594,0,0,0,1"
            };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// Maps id3 to a row of item codes read by fixed index: 0 to 2 by the first insert block, 3
        /// by the fever add-on, 4 by the 6508-gated insert, and 5 to 10 by the DX insert. A 0 entry
        /// means there is no item at that index, and the helpers and guarded blocks skip it.
        /// </summary>
        Dictionary<int, int[]> id3NcodeTbl = new Dictionary<int, int[]>();
        #endregion

        #region プロパティ実装
        public override Int16 SBPhase()
        {
            return MySBPhase;
        }

        public override UInt32[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        public override string[] ReadPast()
        {
            return MyReadPast;
        }
        #endregion

        #region コンストラクタ
        /// <summary>
        /// コンストラクタ
        /// </summary>
        public SBL18594HP_HKS202504()
        {
            id3NcodeTbl.Add(1,new int[]{2014, 2015, 2016, 2024, 2025, 2026, 2036, 2037, 2038, 2039, 2040});
            // This row has six entries and index 5 is 0, so the work[5] != 0 test keeps the DX
            // insert off for id3 2. The length checks in the helpers skip this row for index 6 and
            // up.
            id3NcodeTbl.Add(2,new int[] { 1049, 1045, 1046, 1074, 1075,0});
            id3NcodeTbl.Add(4,new int[]{20272, 20273, 20274, 20370, 20373, 20371, 20376, 20377, 20378, 20379, 20380});
            id3NcodeTbl.Add(35,new int[]{6012, 6013, 6014, 1387, 1388, 1369, 1359, 1368, 1369 , 1401, 1402 });
            id3NcodeTbl.Add(55,new int[]{ 1672, 1673, 1674, 1692, 1693, 1694, 1694, 1694, 1694, 1694, 1694 });
        }
        #endregion

        public override Int64 STARTDATE()
        {
            return STARTDATE_202504;
        }

        protected override void CalcHP_Core()
        {
            int rec = REC() ;
            uint childLogic = GetChildLogic();
            // Stays -1 until a block sets it to an insert position.
            int santeiRec = -1;
            if(!HokenDefined.Hoken7Mode)
                return;

            byte iMode = (byte)GET_NUM_hoken_mode(0);
            if(iMode == 0)
                return;

            if (hoken[rec].id_hogai != 0)
                return;

            int refpos = SBL_SEARCH_1_BY_LC(rec, 4112, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);   

            // Exits when the record has the HO_MUKOU status bit, or when a 4112 item exists and
            // id3 is 1 or 2. Other id3 values go on even when a 4112 item is present.
            if (((CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) != 0 ) ||
                (HOKEN_EXIST(refpos) &&
                 (SHOCHI_ID3(rec) == 1 || SHOCHI_ID3(rec) == 2))
               )
            {
                return;
            }

            int id3 = SHOCHI_ID3(rec);
            // iID3 keeps the original id3 so the DX block can still tell a 28 from a real 35 after
            // the remap. For example, 28 reads the row for 35 but adds 2 to the item index.
            int iID3 = id3;
            if (id3 == 28)
            {
                 id3 = 35;
            }
            // When id3 is not a key, work stays null and the later ContainsKey checks skip every
            // insert.
            int[] work;
            id3NcodeTbl.TryGetValue(id3, out work);

            bool bExistNinsin = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000,6,0,0,0,0,0,0,0,0,0));  //加算１
            bool bExistKansen = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 3025,6,0,0,0,0,0,0,0,0,0));  //加算３

            // When a 1000 item exists, the 3025 result is dropped, so the later !bExistKansen
            // guards pass whatever 3025 holds.
            if(bExistNinsin)
            {
                bExistKansen = false;
            }
            
            if (SBL_JIDOU_GAIRAIKANSEN == 1 && id3NcodeTbl.ContainsKey(id3) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
            {
                // Inserted items take positions after rec. Each later insert in this block moves
                // santeiRec one position further on.
                santeiRec = rec + 1;

                // If this index 0 insert is skipped, the index 1 and 2 inserts still run on their
                // own flags and checks.
                if (IsSanteiKanou(0))
                {
                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, work[0], 0);
                    // The index 1 and 2 inserts below are tagged 6496 and 6497 in the same way.
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6495);
                }

                if (SBL_JIDOU_RENKEIKYOUKA == 1 && id3NcodeTbl.ContainsKey(id3) && IsSanteiKanou(1))
                {
                    santeiRec++;
                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, work[1], 0);
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6496);
                    // A 5999 item found on the inserted record is priced with that record's
                    // MASTER_TEN.
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5999, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        SBL_SANTEI(santeiRec,santeiRec,5999,MASTER_TEN(santeiRec),1);
                    }
                }

                if (SBL_JIDOU_SURVEYRANCE == 1 && id3NcodeTbl.ContainsKey(id3) && IsSanteiKanou(2))
                {
                    santeiRec++;
                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, work[2], 0);
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6497);
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5999, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        SBL_SANTEI(santeiRec, santeiRec, 5999, MASTER_TEN(santeiRec), 1);
                    }
                }
            }

            if (GS202406.SBL_JIDOU_KOUKIN == 1 && id3NcodeTbl.ContainsKey(id3) &&
                !bExistKansen &&
                HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6508, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)) &&
                IsSanteiKanou(4) && work.GetLength(0) > 4 && work[4] != 0)
            {
                // The blocks below each set santeiRec back to rec + 1, so every one inserts
                // next to the parent record rather than after earlier inserts.
                santeiRec = rec + 1;
                // This runs only with an existing 6508 item, no 3025 item (or a 1000 item), and a
                // nonzero index 4 entry. The length test ahead of work[4] keeps shorter rows from
                // being indexed.
                HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, work[4], 0);
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5783, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                {
                    SBL_SANTEI(santeiRec, santeiRec, 5783, MASTER_TEN(santeiRec), 1);
                }
            }

            //発熱患者等対応加算
            if (GS202406.SBL_JIDOU_HATSUNETSU == 1 && id3NcodeTbl.ContainsKey(id3) &&
                !bExistKansen && HokenDefined.Hoken7Mode &&
                IsSanteiKanouHatsunetsu(3) && work.GetLength(0) > 3 && work[3] != 0 &&
                CHECK_USER("発熱患者等対応加算")!=0) 
            {
                // Reached only when no table row has an index 3 item under a parent without
                // HO_MUKOU, and CHECK_USER for the add-on name returns nonzero.
                santeiRec = rec + 1;
                HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, work[3], 0);
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5783, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                {
                    SBL_SANTEI(santeiRec, santeiRec, 5783, MASTER_TEN(santeiRec), 1);
                }
            }

            // refPosPK gates only the id3 35 and 55 DX cases. refPosDrug and refPosFee must both
            // be absent for any DX insert.
            int refPosPK = SBL_SEARCH_1_BY_LC(rec, LogicPair.GetLogic(2226, 14956), 2, 0, 80, 0, 96, R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            int refPosDrug = SBL_SEARCH_1_BY_LC(rec, 16794, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            int refPosFee = SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

            // Each of id3 1 or 4, id3 35 and id3 55 has its own enabling flag. The 1 and 4 case is
            // blocked by a 5924 item, and the 35 and 55 cases by refPosPK.
            if ((GS202406.SBL_JIDOU_IRYO_DX == 1 && (id3 == 1 || id3 == 4) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0))) ||
               (GS202406.SBL_JIDOU_IRYO_DX_ZAITAKU == 1 && id3 == 35 && HOKEN_NOT_EXIST(refPosPK)) ||
               (GS202406.SBL_JIDOU_IRYO_DX_SEISHIN == 1 && id3 == 55 && HOKEN_NOT_EXIST(refPosPK))
                )
            {
                // IsSanteiKanouDX needs at least one of the logics 6507 or 6555 to 6559 on rec.
                // The index choice below reads these same logics.
                if (id3NcodeTbl.ContainsKey(id3) && IsSanteiKanouDX(rec) && 
                    HOKEN_NOT_EXIST(refPosDrug) && HOKEN_NOT_EXIST(refPosFee))
                {
                    santeiRec = rec + 1;
                    // Indices 5 through 10 must all be absent across the whole table, because the
                    // chosen index can be any of them.
                    if (IsSanteiKanou(5) && IsSanteiKanou(6) && IsSanteiKanou(7) && IsSanteiKanou(8) && IsSanteiKanou(9) && IsSanteiKanou(10) &&
                        work.GetLength(0) > 5 && work[5] != 0)
                    {
                        int recWorkNcode;
                        if (id3 == 1 || id3 == 4)
                        {
                            // The first logic found, in the order 6555, 6556, 6507, 6557, 6558,
                            // 6559, sets the index. For example, with 6507 and 6558 both present
                            // the index is 5. If none is found the index stays 10.
                            int recIdHoken = 10;
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6555, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 6;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6556, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 7;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6507, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 5;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6557, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 8;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6558, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 9;
                            }
                            else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6559, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                recIdHoken = 10;
                            }
                            recWorkNcode = work[recIdHoken];
                        }
                        else
                        {
                            // For example, original id3 28 with a 6558 item and no 1877 item gives
                            // 5 + 3 + 2 = 10. The id3 55 case with a 1877 item and none of 6557 to
                            // 6559 gives 6. The largest result, 10, stays inside the 11-entry rows
                            // for 35 and 55.
                            int item = 5;
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[] { 6557, 6558, 6559, 0 }, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                item += 3;
                            }
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1877, 8, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                            {
                                item++;
                            }
                            else if (iID3 == 28)
                            {
                                item += 2;
                            }
                            recWorkNcode = work[item];
                        }

                        string name = GetKUName(id3, recWorkNcode);
                        // id3 1 always inserts. Other id3 values insert only when CHECK_USER on
                        // the name from GetKUName returns nonzero.
                        if (id3 == 1 || CHECK_USER(name) != 0) 
                        {
                            HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), id3, recWorkNcode, 0);
                            // The inserted record is tagged 6507. Any 5783 or 5999 item on it is
                            // then priced with its MASTER_TEN.
                            ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6507);
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5783, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                            {
                                SBL_SANTEI(santeiRec, santeiRec, 5783, MASTER_TEN(santeiRec), 1);
                            }
                            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5999, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                            {
                                SBL_SANTEI(santeiRec, santeiRec, 5999, MASTER_TEN(santeiRec), 1);
                            }
                        }
                    }
                }
            }

        }
        /// <summary>
        /// Returns false as soon as any row has a nonzero entry at subno whose code already exists
        /// for that row's id3, searched from the class-level rec rather than CalcHP_Core's local
        /// rec. Rows too short for subno, or holding 0 there, are skipped, so if every row is
        /// skipped the result is true.
        /// </summary>
        bool IsSanteiKanou(int subno)
        {
            foreach (int id3check in id3NcodeTbl.Keys)
            {
                int[] work = id3NcodeTbl[id3check];
                if (work.GetLength(0) > subno && work[subno] != 0)
                {
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, id3check, work[subno], 0, 2, 0, 80, 0, 96, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// The parameter rec shadows the class-level rec. The method returns true when any of the
        /// listed logics exists on it.
        /// </summary>
        bool IsSanteiKanouDX(int rec)
        {
            if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[] { 6507, 6555, 6556, 6557, 6558, 6559, 0 }, 6, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Unlike IsSanteiKanou, this collects hits per row into a five-slot buffer and ignores
        /// hits whose parent record (OYA_REC) has HO_MUKOU. Only a hit under a valid parent returns
        /// false.
        /// </summary>
        bool IsSanteiKanouHatsunetsu(int subno)
        {
            Array SBL_OBJ_ENT;

            foreach (int id3check in id3NcodeTbl.Keys)
            {
                int[] work = id3NcodeTbl[id3check];
                if (work.GetLength(0) > subno && work[subno] != 0)
                {
                    //複数ある可能性
                    SBL_OBJ_ENT = new int[5];
                    int cnt = SBL_SEARCH_BY_CODE(rec, id3check, work[subno], 0, 2, 0, 80, 0, 96, R_MUKOU_MUSHI_REC, 0, 0, 0, 0, ref SBL_OBJ_ENT);
                    for (int i = 0; i < cnt; ++i)
                    {
                        int refEnt = (int)SBL_OBJ_ENT.GetValue(i);
                        if (HOKEN_EXIST(refEnt))
                        {
                            int hokenrec = OYA_REC(refEnt);
                            if (((CK_HOKEN_REC_STATUS(hokenrec) & HokenDefined.HO_MUKOU) == 0))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            return true;
        }
    }
}
