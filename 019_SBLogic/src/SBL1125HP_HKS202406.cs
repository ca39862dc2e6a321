/*
 * Implements HP logic 1125 by overriding hooks of SBLBaseHP_HKS202406: it reports its logic
 * number, past-reference spec and phase from fields, and passes Init, ENDDATE and CalcHP on to the
 * base. CalcHP_Core first scores the current record, then searches the record for related rows. If
 * certain image-diagnosis rows are present while rows 4272 and 4274 are absent, it asks the user
 * and may add an addition. Its branches are written as HOKEN_IF/HOKEN_ELSE/HOKEN_END_IF calls,
 * which must stay balanced and in order.
 */
using System;
using System.Runtime.InteropServices;
using SBCommon;
using SBLBase;
using SBLCom;
using SBLogic;
using System.Windows.Forms;

namespace SBLogic
{
    /// <summary>
    /// HP作成
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class SBL1125HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        #region メンバフィールド定義
        /// <summary>
        /// GetLogicsHP converts this string list into the uint logic numbers through ParseMyLogic.
        /// </summary>
        string[] MyLogic = { "0-1125" };//自ロジック番号
        /// <summary>
        /// ReadPast returns this array itself, so a caller that edits the result changes what later
        /// calls return.
        /// </summary>
        string[] MyReadPast = { "1125,月,0,1,1125,0,0,0,1" };  //過去参考表番号(過去１分)

        short MySBPhase = HokenDefined.SBPHASE_DEFAULT;   //暫定：フェーズ分け対応
        #endregion

        #region コンストラクタ
        public SBL1125HP_HKS202406()
        {
        }
        #endregion

        #region ロジック番号の取得
        /// <summary>
        /// ロジック番号の取得
        /// </summary>
        ///<seealso cref="SBLBaseHP_HKS202406.GetLogicsHP()"/>
        public override uint[] GetLogicsHP()
        {
            return ParseMyLogic(MyLogic);
        }
        #endregion

        #region 参考表イメージ番号の取得

        /// <summary>
        /// 参考表イメージ番号の取得
        /// </summary>
        ///<seealso cref="SBLBaseHP_HKS202406.ReadPast"/>
        public override string[] ReadPast()
        {
            return MyReadPast;
        }

        #endregion

        # region Initメソッド
        /// <summary>
        /// Initメソッド
        /// </summary>
        ///<seealso cref="SBLBaseHP_HKS202406.Init(object[])"/>
        public override void Init(object[] oVT)
        {
            base.Init(oVT);
        }
        #endregion

        #region 終了日の取得
        /// <summary>
        /// 終了日の取得
        /// </summary>
        ///<seealso cref="SBLBaseHP_HKS202406.ENDDATE()"/>
        public override long ENDDATE()
        {
            return base.ENDDATE();
        }
        #endregion
        
        #region フェーズの取得
        /// <summary>
        /// フェーズの取得
        /// </summary>
        ///<seealso cref="SBLBaseHP_HKS202406.SBPhase()"/>
        public override short SBPhase()
        {
            return MySBPhase;
        }
        #endregion
        


        public override void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf)
        {
            base.CalcHP(AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf);
        }

        protected override void CalcHP_Core()
        {
            Int32 lRecNo2 = 0, lRecNo3 = 0;
            Int32 sr5 = 0;
            Int32 sr6 = 0;
            // sr7 and lRecNo1026 start at -1 but, like the other search results, are overwritten
            // before they are read.
            Int32 sr7 = -1;
            Int32 lRecNo1026 = -1;
            var mA = 0;
            Int32 Kou = 0;

            // When the flag is 1, the check ignores insurance differences. Otherwise SBL_SANTEI_CK
            // runs with the same 2/80/96 filter that the 4272 and 4274 searches use below.
            HOKEN_IF(HokenDefined.GS.SBL_CTSHINDAN_NO_HOKEN_CHECK == 1);

            SANTEI_CK_HOKEN_CHIGAI_MUSHI(
                HokenDefined.R_CAL_1M,
                1,
                new uint[] { logic, 0 },
                Convert.ToDouble(hoken[rec].MASTER_TEN())
                );

            HOKEN_ELSE();

            SBL_SANTEI_CK(rec,
                2, // 対象番号区分
                0, // 対象番号点数
                80, // 要素名１区分
                0, // 要素名１点数
                96, // 要素名２区分
                1, // 回数
                logic, // ロジック番号
                hoken[rec].MASTER_TEN()); // 得点

            HOKEN_END_IF();

            // Kou is this logic's own 1125 row. It is later passed by ref, so SBL_KASAN_AND_SETLOC
            // can move it.
            Kou = SBL_SEARCH_1_BY_LC(rec, 1125, 6);
            ////''対象番号を持つ行をとってきます
            lRecNo2 = SBL_SEARCH_1_BY_LC(rec, 4272, 2, 0, 80, 0, 96);
            lRecNo3 = SBL_SEARCH_1_BY_LC(rec, 4274, 2, 0, 80, 0, 96);
            // These four searches pass R_MUKOU_MUSHI_REC as the point minimum. If any of them is
            // found, the prompt below may be shown.
            sr5 = SBL_SEARCH_1_BY_LC(rec, 6126, 6, 点数MIN: HokenDefined.R_MUKOU_MUSHI_REC);
            sr6 = SBL_SEARCH_1_BY_LC(rec, 6082, 6, 点数MIN: HokenDefined.R_MUKOU_MUSHI_REC);
            lRecNo1026 = SBL_SEARCH_1_BY_LC(rec, 6444, 6, 点数MIN: HokenDefined.R_MUKOU_MUSHI_REC);
            sr7 = SBL_SEARCH_1_BY_LC(rec, 6543, 6, 点数MIN: HokenDefined.R_MUKOU_MUSHI_REC);

            HOKEN_IF(HokenDefined.Hoken7Mode && HokenDefined.GS.SBL_GAZOSHINDAN_KANRIKASAN_SHOW == 1);

            //''画像診断はあるが対象番号がない
            HOKEN_IF(
                HOKEN_NOT_EXIST(lRecNo2) &&
                HOKEN_NOT_EXIST(lRecNo3) &&
                HOKEN_EXIST(Kou) &&
                (HOKEN_EXIST(sr5) || HOKEN_EXIST(sr6) || HOKEN_EXIST(lRecNo1026) || HOKEN_EXIST(sr7))
                );

            var Busimon_Biki = 0;
            var MyMessage = "";

            // Priority is sr5, then lRecNo1026, then sr7. The outer condition ensures at least one
            // of the four exists, so the else branch covers sr6 alone. Example: if both sr5 and
            // sr7 exist, sr5 wins and gives 1049 and 87.
            HOKEN_IF(HOKEN_EXIST(sr5));
                SET_NUM(ref Busimon_Biki, 1049);
                SET_NUM(ref mA, 87);
            HOKEN_ELSE_IF(HOKEN_EXIST(lRecNo1026));
                SET_NUM(ref Busimon_Biki, 1058);
                SET_NUM(ref mA, 235);
            HOKEN_ELSE_IF(HOKEN_EXIST(sr7));
                SET_NUM(ref Busimon_Biki, 1060);
                SET_NUM(ref mA, 340);
            HOKEN_ELSE();
                SET_NUM(ref Busimon_Biki, 1048);
                SET_NUM(ref mA, 58);
            HOKEN_END_IF();

            // The numeric prefix is added only when SBL_NUM_MESSAGEBOX is set.
            MyMessage = (HokenDefined.GS.SBL_NUM_MESSAGEBOX ? "SBLogic:1125:01 " : "") + "画像診断管理加算を算定しますか";
            // Any non-zero reply from CHECK_USER2 counts as consent.
            HOKEN_IF(!(CHECK_USER2(MyMessage) == 0));
                // The point code comes from GETTEN_CODE using the category and mA pair chosen
                // above.
                SBL_KASAN_AND_SETLOC(87, Busimon_Biki, GETTEN_CODE(87, Busimon_Biki, 0, mA), ref Kou, ref rec);

            HOKEN_END_IF();

            // These two closes end the blocks opened for the missing-target test and for the
            // Hoken7Mode flag, in that order.
            HOKEN_END_IF();
            HOKEN_END_IF();
        }

    }
}
