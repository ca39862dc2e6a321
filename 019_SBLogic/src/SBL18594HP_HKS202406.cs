/*
 * Adds automatic add-on lines after the current record for logic 18594. CalcHP_Core first leaves
 * on any of several gates, then maps the record's ID3 to a row of id3NcodeTbl. It runs four
 * independent blocks, each inserting the code from one slot of that row through
 * MI_SBL_INSERT_NOREDO; some blocks also tag the line with ADD_LOGIC_TO_HOKEN_STRUCT and score it
 * with SBL_SANTEI. The IsSanteiKanou helpers scan one slot across every row and block the insert
 * once any of those codes is already found. The constructor fills the table, and afterwards it is
 * only read.
 */
using System;
using System.Collections.Generic;

using SBLBase;
using SailBoatLib;

namespace SBLogic
{
    public class SBL18594HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        private string[] MyLogic = { "0-18594" }; 
        private string[] MyReadPast = { "18594,月,0,1,18594,0,0,0,1" };
        private short MySBPhase = HokenDefined.SBPHASE_DEFAULT;

        /// <summary>
        /// Slots by index: 0, 1 and 2 go with logics 6495, 6496 and 6497, slot 3 with the
        /// CHECK_USER-gated block, slot 4 with the 6508 block, and slots 5 to 7 with the 6507
        /// block. A 0 entry marks an empty slot. Rows 35 has all eight slots; the other rows have
        /// six.
        /// </summary>
        Dictionary<int, int[]> id3NcodeTbl = new Dictionary<int, int[]>();

        public SBL18594HP_HKS202406()
        {
            //初再診料
            id3NcodeTbl.Add(1, new int[] { 2014, 2015, 2016, 2024, 2025, 2026 });
            // Slot 5 is 0 in this row, and ID3 2 never passes the ID3 test of the 6507 block
            // anyway.
            id3NcodeTbl.Add(2, new int[] { 1049, 1045, 1046, 1074, 1075, 0 });

            //薬剤
            id3NcodeTbl.Add(4, new int[] { 20272, 20273, 20274, 20370, 20373, 20371 });

            //在宅
            id3NcodeTbl.Add(35, new int[] { 6012, 6013, 6014, 1387, 1388, 1369, 1359, 1368 });

            //精神科
            id3NcodeTbl.Add(55, new int[] { 1672, 1673, 1674, 1692, 1693, 1694 });
        }
        public override short SBPhase()
        {
            return MySBPhase;
        }
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }

        public override string[] ReadPast()
        {
            return MyReadPast;
        }





        protected override void CalcHP_Core()
        {
            int rec = REC();
            uint childLogic = GetChildLogic();

            int santeiRec = -1;

            //★自動算定サービスフィルター
            if (!HokenDefined.Hoken7Mode)
            {
                return;
            }
            if ((byte)GET_NUM_hoken_mode(0) == 0)
            {
                return;
            }


            //■公費が確定してたら終了
            if (hoken[rec].id_hogai != 0)
            {
                return;
            }

            //■入院基本料以外の入院料算定してたら処理終了
            int nyuCheckLogic;

            nyuCheckLogic = SBL_SEARCH_1_BY_LC(rec, 4112, 4, 0, 0, 0, 0, 0, 0, 0, 0, 0);

            // Since && binds tighter than ||, processing stops when the record carries HO_MUKOU,
            // or when the 4112 search hits while ID3 is 1 or 2. A 4112 hit with any other ID3 does
            // not stop it.
            if ((CK_HOKEN_REC_STATUS(rec) & HokenDefined.HO_MUKOU) != 0 ||
                HOKEN_EXIST(nyuCheckLogic) && (SHOCHI_ID3(rec) == 1 || SHOCHI_ID3(rec) == 2))
            {
                return;
            }


            int shochiId = SHOCHI_ID3(rec);
            int originalShochiId = shochiId;

            // ID3 28 uses row 35, but originalShochiId keeps 28 so the 6507 block can still choose
            // slot 7 for it.
            if (shochiId == 28)//往診
            {
                shochiId = 35; //在宅として処理する
            }

            int[] exCnodes = id3NcodeTbl.ContainsKey(shochiId) ? id3NcodeTbl[shochiId] : new int[0];



            //同建物の患者数
            bool mainNyuinExist = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0));
            bool subNyuinExist = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 3025, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0));

            // subNyuinExist ends true only when the 3025 search hits and the 1000 search does not.
            // When it is true, the 6508 block and the CHECK_USER-gated block insert nothing.
            if (mainNyuinExist) subNyuinExist = false;



            //ガイドライン対応診療外来感染対策向上加算があったら終了
            if (SBL_JIDOU_GAIRAIKANSEN == 1 && id3NcodeTbl.ContainsKey(shochiId) &&
                HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
            {
                // In this block the first insert goes at rec+1, and each later one goes one index
                // further on, counted before any change MI_SBL_INSERT_NOREDO makes through ref. If
                // the first insert is skipped, the second still lands at rec+2. The later blocks
                // restart at rec+1.
                santeiRec = rec + 1;

                //外来感染向上加算
                if (IsSanteiKanou(0))
                {
                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, exCnodes[0], 0);
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6495);
                }

                //連携強化加算
                if (SBL_JIDOU_RENKEIKYOUKA == 1 && id3NcodeTbl.ContainsKey(shochiId) && IsSanteiKanou(1))
                {
                    santeiRec++;

                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, exCnodes[1], 0);
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6496);

                    //７単位の端数になった場合
                    if(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec,5999,8,0,0,0,0,0,0,0,0,0)))
                    {
                        SBL_SANTEI(santeiRec, santeiRec, 5999, MASTER_TEN(santeiRec), 1);
                    }
                }

                //サーベイランス強化向上加算
                if (SBL_JIDOU_SURVEYRANCE == 1 && id3NcodeTbl.ContainsKey(shochiId) && IsSanteiKanou(2))
                {
                    santeiRec++;

                    HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, exCnodes[2],  0);
                    ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6497);

                    //７単位の端数になった場合
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5999, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        SBL_SANTEI(santeiRec, santeiRec, 5999, MASTER_TEN(santeiRec), 1);
                    }
                }
            }


            //訪問診療時の訪問看護指導体制充実加算
            if (GS202406.SBL_JIDOU_KOUKIN == 1 && id3NcodeTbl.ContainsKey(shochiId) && !subNyuinExist)
            {
                // Slot 4 is inserted only when a 6508 record is found and no row's slot-4 code
                // already is. Every row here has at least six entries, so the length test below
                // matters only for a shorter row.
                nyuCheckLogic = SBL_SEARCH_1_BY_LC(rec, 6508, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                if (HOKEN_EXIST(nyuCheckLogic) && IsSanteiKanou(4))
                {
                    if (exCnodes.GetLength(0) > 4 && exCnodes[4] != 0)
                    {
                        santeiRec = rec + 1;

                        HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, exCnodes[4], 0);

                        //7単位の端数になった場合
                        if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5783, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                        {
                            SBL_SANTEI(santeiRec, santeiRec, 5783, MASTER_TEN(santeiRec), 1);
                        }
                    }
                }
            }

            //発熱患者診療体制対応のほうを追加
            //HokenDefined.Hoken7Mode==trueに何かを算定している患者さんの場合に上記とは別途追加
            if (GS202406.SBL_JIDOU_HATSUNETSU == 1 && id3NcodeTbl.ContainsKey(shochiId) && !subNyuinExist)
            {
                if (HokenDefined.Hoken7Mode && IsSanteiKanouHatsunetsu(3))
                {
                    if (exCnodes.GetLength(0) > 3 && exCnodes[3] != 0 && CHECK_USER("発熱患者等対応加算") != 0)
                    {
                        santeiRec = rec + 1;

                        HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, exCnodes[3], 0);

                        //7単位の端数になった場合
                        if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(santeiRec, 5783, 8, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                        {
                            SBL_SANTEI(santeiRec, santeiRec, 5783, MASTER_TEN(santeiRec), 1);
                        }
                    }
                }
            }

            //オンライン診療料+外来オンライン診療料+遠隔連携診療料の場合の特別加算対応 20240624時点
            int onlineSantei = SBL_SEARCH_1_BY_LC(rec, LogicPair.GetLogic(2226, 14956), 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            int onlineKenkyoJizenMensetsu = SBL_SEARCH_1_BY_LC(rec, 16794, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            int kenkyo = SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);
            if ((GS202406.SBL_JIDOU_IRYO_DX == 1 && ((shochiId == 1 || shochiId == 4) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec, 5924, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))))
     || (GS202406.SBL_JIDOU_IRYO_DX_ZAITAKU == 1 && (shochiId == 35 && HOKEN_NOT_EXIST(onlineSantei)))
     || (GS202406.SBL_JIDOU_IRYO_DX_SEISHIN == 1 && (shochiId == 55 && HOKEN_NOT_EXIST(onlineSantei))))
            {
                if (id3NcodeTbl.ContainsKey(shochiId) && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6507, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0))
                    && HOKEN_NOT_EXIST(onlineKenkyoJizenMensetsu) && HOKEN_NOT_EXIST(kenkyo))
                {
                    santeiRec = rec + 1;

                    // Slots 5, 6 and 7 are tested across every row, so a code already found in any
                    // of them blocks the insert even when this ID3 would use another slot. Only
                    // row 35 has slots 6 and 7, so those two calls test 1359 and 1368 alone.
                    if ((IsSanteiKanou(5) && IsSanteiKanou(6) && IsSanteiKanou(7)) && exCnodes.GetLength(0) > 5 && exCnodes[5] != 0)
                    {
                        int nCode = exCnodes[5];

                        // Unlike the 202410 class, the 1877 check runs for all keys; rows
                        // without slot 6, such as keys 1 and 4, keep slot 5.
                        if (exCnodes.GetLength(0) > 6 && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1877, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                        {
                            nCode = exCnodes[6];
                        }
                        // This runs after the 1877 choice, so an ID3 28 record ends on slot 7
                        // (1368) whether or not 1877 was found.
                        if (originalShochiId == 28)
                        {
                            nCode = exCnodes[7];
                        }

                        string KUName = GetKUName(shochiId, nCode);

                        // ID3 1 inserts without the CHECK_USER test. Any other ID3 needs
                        // CHECK_USER on the name from GetKUName to return nonzero.
                        if (shochiId == 1 || CHECK_USER(KUName) != 0)
                        {
                            HokenDefined.SBLF.MI_SBL_INSERT_NOREDO(PHALGO_STRUCT(), ref rec, childLogic, ref santeiRec, OYA_ID3(rec), OYA_NCODE(rec), shochiId, nCode, 0);
                            ADD_LOGIC_TO_HOKEN_STRUCT(santeiRec, 6507);

                            //7単位の端数になった場合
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
        /// ガイドライン対応診療外来感染対策向上加算のチェック
        /// 全自動算定前提
        /// </summary>
        private bool IsSanteiKanou(int subno)
        {
            // Returns false as soon as the class-2 search finds any row's code at subno. Rows too
            // short for subno, or holding 0 there, are passed over. Example: subno 5 tests 2026,
            // 20371, 1369 and 1694, and skips row 2.
            foreach (int shochiId in id3NcodeTbl.Keys)
            {
                int[] exCnodes = id3NcodeTbl[shochiId];

                if (exCnodes.GetLength(0) <= subno || exCnodes[subno] == 0) continue;


                if (HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, shochiId, exCnodes[subno], 0, 2, 0, 80, 0, 96, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
                {
                    return false;
                }
            }

            return true;
        }

        private bool IsSanteiKanouHatsunetsu(int subno)
        {
            // A hit blocks only when HOKEN_EXIST holds for it and its OYA_REC parent lacks
            // HO_MUKOU, so hits under a parent marked HO_MUKOU are ignored.
            foreach (int shochiId in id3NcodeTbl.Keys)
            {
                int[] exCnodes = id3NcodeTbl[shochiId];

                if (exCnodes.GetLength(0) <= subno || exCnodes[subno] == 0) continue;

                // The array starts with five slots and is passed by ref. Only the first found1
                // entries are read.
                Array query = new int[5];

                int found1 = SBL_SEARCH_BY_CODE(
                    rec,
                    shochiId,
                    exCnodes[subno],
                    0,
                    2, //訪問・在宅もclassが２なので２で問題ない
                    0,
                    80,
                    0,
                    96,
                    HokenDefined.R_MUKOU_MUSHI_REC,
                    0, 0, 0, 0, ref query);

                //見つけた
                for (int j = 0; j < found1; j++)
                {
                    int t_recFound = (int)query.GetValue(j);

                    if (HOKEN_EXIST(t_recFound))
                    {
                        int oyaRec = OYA_REC(t_recFound);

                        if ((CK_HOKEN_REC_STATUS(oyaRec) & HokenDefined.HO_MUKOU) == 0)
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }
    }
}
