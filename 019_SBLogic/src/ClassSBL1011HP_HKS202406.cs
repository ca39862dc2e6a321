/*
 * Decides whether logic 1011 is charged for the current record and at which tier. It reads a first
 * date from the selection comment with code 1594, adding that comment in Hoken7Mode when none
 * exists. It counts the related records from an LC search and keeps only those whose presence of
 * logic 16749 matches the current record's. A nested HOKEN_IF chain then picks a charge tier from
 * how long ago the first date was, or marks the logic invalid.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Windows.Forms;
using SBLBase;

namespace SBLogic
{
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL1011HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region SB_Lのロジック番号配列MyLogic
        String[] MyLogic = new string[] { "0-1011" };
        #endregion
        #region 解析過去レコード
        String[] MyReadPast = new string[] { "1011,月,0,1,1011,0,0,0,1" };
        #endregion

        #region SBフェーズ
        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;
        #endregion
        public override uint[] GetLogicsHP() { return ParseMyLogic(MyLogic); }

        public override string[] ReadPast() { return MyReadPast; }

        public override void Init(object[] oVT) { base.Init(oVT); }

        public override long ENDDATE() { return base.ENDDATE(); }

        public override short SBPhase() { return MySBPhase; }

        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf) { base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf); }

        protected override void CalcHP_Core()
        {
            int _SRECCMT = 0;
            int RecCount = 0;
            int _SRECNYUI = 0;
            // Receives record indexes from SBL_SEARCH_BY_LC; the returned RecCount bounds the loop
            // that reads them.
            Array TmpRecs = new int[5];
            RecCount = SBL_SEARCH_BY_LC(rec, logic, 2, 0, 80, 0, 208, 0, 0, 0, 0, 0, ref TmpRecs);

            _SRECNYUI = SearchSentakuCommentInShohou(rec, HokenDefined.ID_SUUJI_SHUSHOKU, 1594);
            // Stays at DateTime's default of 1 January of year 1 when no 1594 comment exists. It
            // also stays there in Hoken7Mode, where the comment is only being added here. Every
            // AddYears comparison below is then false, so the first-time branch ends as invalid
            // unless logic 16749 is present.
            DateTime sentakuDate = new DateTime();
            if (HOKEN_EXIST(_SRECNYUI))
            {
                if (!GetDateTimeFromSentakuComment(_SRECNYUI, ref sentakuDate))
                {
                    if (HokenDefined.Hoken7Mode)
                    {
                        OUT_WARNINGMSG("小児特定疾患カウンセリング料の初回日付が正しく入力されていません。選択式コメントの日付を確認してください。");
                    }
                }
            } else {
                // 7モデル対応を行う場合は、記載の自動追加を行う様にする
                if (HokenDefined.Hoken7Mode)
                {
                    // Looks for an earlier 1594 comment with R_MUKOU_MUSHI_REC, so the comment is
                    // added only when none is found.
                    _SRECCMT = this.SBL_SEARCH_1_BY_CODE(rec, HokenDefined.ID_SUUJI_SHUSHOKU, 1594, -1, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC, 0, 0, 0, 0);

                    HOKEN_IF(HOKEN_NOT_EXIST(_SRECCMT));
                    // コメント存在していなかったら追加する
                    KASAN_AND_SETLOC2(HokenDefined.ID_SUUJI_SHUSHOKU, 1594, 0, ref _SRECNYUI);
                    // When HO_FLAG() reports true, rec is re-read from REC() so the code below
                    // uses the record current after the addition.
                    if (HO_FLAG())
                    {
                        rec = REC();
                    }

                    HOKEN_IF(HOKEN_EXIST(_SRECNYUI));
                    SET_NUM_HOKEN(_SRECNYUI, 26, 0); // カウンセリング料初回
                    HOKEN_END_IF();

                    HOKEN_END_IF();
                }
            }

            // The year is stored as an offset from 1900: a stored 124 gives 2024.
            DateTime _DATE = new DateTime(hoken[rec].year + 1900, (int)hoken[rec].month, (int)hoken[rec].day);

            // i captures the starting count, so the decrements of RecCount inside the loop do not
            // shorten the walk over TmpRecs. Each hit whose 16749 status differs from the current
            // record's is subtracted.
            for (int i = RecCount, j = 0; j < i; j++)
            {
                _SRECNYUI = (int)TmpRecs.GetValue(j);
                if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16749, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                {
                    if (HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(_SRECNYUI, 16749, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        RecCount -= 1;
                    }
                }
                else
                {
                    if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(_SRECNYUI, 16749, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)))
                    {
                        RecCount -= 1;
                    }
                }
            }
            // After filtering, zero hits is the first-time case, and so is one hit when the
            // current record itself has 16749. Any other single hit goes to the re-designation
            // branch, and more hits end as invalid.
            HOKEN_IF(RecCount == 0 || (RecCount == 1 && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16749, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0))));

            // With 16749 present, the master points are charged whatever the date.
            HOKEN_IF(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16749, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0)));
            //初回用
            SBL_SANTEI(rec, rec, logic, MASTER_TEN(rec), 1);
            HOKEN_ELSE_IF(sentakuDate == _DATE);
            //初回日当日
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 2, 800), 1);
            SETDENCD_LOC(rec, 2);
            // The comparisons are strict, so exactly one year after the first date moves to the
            // next tier. Example: first date 2023-05-10 and visit 2024-06-01 give AddYears(1) =
            // 2024-05-10, which is not after the visit, so the next test applies and the (5, 500)
            // code with location 5 is used.
            HOKEN_ELSE_IF(sentakuDate.AddYears(1) > _DATE);
            //初回日から1年未満
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 3, 600), 1);
            SETDENCD_LOC(rec, 3);
            HOKEN_ELSE_IF(sentakuDate.AddYears(2) > _DATE);
            //初回日から2年未満
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 5, 500), 1);
            SETDENCD_LOC(rec, 5);
            HOKEN_ELSE_IF(sentakuDate.AddYears(4) > _DATE);
            //初回日から4年未満
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 7, 400), 1);
            SETDENCD_LOC(rec, 7);
            HOKEN_ELSE();
            //初回日から4年以上
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();

            // Re-designation has its own two tiers, (4, 500) and (6, 400), and becomes invalid
            // from two years on.
            HOKEN_ELSE_IF(RecCount == 1);
            //再指定の場合
            HOKEN_IF(sentakuDate.AddYears(1) > _DATE);
            //初回日から1年未満
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 4, 500), 1);
            SETDENCD_LOC(rec, 4);
            HOKEN_ELSE_IF(sentakuDate.AddYears(2) > _DATE);
            //初回日から2年未満
            SBL_SANTEI(rec, rec, logic, (int)GETTEN_CODE(hoken[rec].SHOCHI_ID3(), hoken[rec].SHOCHI_NCODE(), 6, 400), 1);
            SETDENCD_LOC(rec, 6);
            HOKEN_ELSE();
            //初回日から2年以上
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();

            HOKEN_ELSE();
            //無効
            SBL_JYOUTAI_KETUSTEI(rec, logic, HokenDefined.HO_MUKOU);
            HOKEN_END_IF();
        }
    }
}
