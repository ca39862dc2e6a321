/*
 * Looks up service codes in fixed tables indexed by a block number and a support level. Both
 * methods first reject any level other than YOUSHIEN_1 or YOUSHIEN_2, optionally emitting a
 * warning. They then shift the block number by a multiple of 20 according to boolean flags so it
 * lands in the right group of rows, and read row blockid - 1, column YouKaigoKubun - 11. One
 * method returns string codes from 60 rows in three groups; the other returns integer codes from
 * 40 rows in two groups. Any exception, such as an out-of-range index, is swallowed and the
 * default return value stands.
 */
using SBLBase;
using System;

namespace SBLogic
{
	/// <summary>
	/// <p>ロジック基本クラス継承形式　ロジック作成サンプル　　</p>
	/// </summary>
	public partial class SBL18250HP_HKS202404 : SBLBaseHP_HKS202404, ISBLogicHP
	{
        /// <summary>
        /// Returns a string code, or "" when the level is rejected or the lookup throws; blockid is
        /// expected in 1..20 before the flag offset is added.
        /// </summary>
        private string GetServiceCode_KA26_HA_GENSAN(Int32 blockid, Int32 YouKaigoKubun
            , bool f_sintai, bool f_kourei, bool f_gyoumu)
        {
            string ret = "";
            try
            {
                string strMsg = null;
                // On a rejected level, the warning is only built and output when Hoken7Mode is
                // set; either way the method returns "".
                if(YouKaigoKubun != HokenDefined.YOUSHIEN_1 && YouKaigoKubun != HokenDefined.YOUSHIEN_2)
                {
                    // 要支援1でも要支援2でもない
                    if (HokenDefined.Hoken7Mode)
                    {
                        SET_NUM(ref strMsg, HokenDefined.halgo20_tmpstr5b);
                        OUT_WARNINGMSG(strMsg);
                    }
                    return ret;
                }

                // Flags are checked in order, so f_kourei wins over f_gyoumu, which wins over
                // f_sintai; with f_kourei or no flag set, the block stays in the first group.
                if (f_kourei)
                {

                    blockid = blockid;
                }
                else if (f_gyoumu)
                {
                    
                    blockid = blockid + 20;
                }
                else if (f_sintai)
                {
                    blockid = blockid + 40;
                    }

                // Three groups of 20 rows (offsets 0, 20, 40), two columns each; in every group,
                // rows 15 to 20 repeat the codes of rows 9 to 14.
                string[,] method = new string[,]{
                    //[ブロック][要支援区分]
                    //1
                    {"C249","C250"}
                    ,{"C251","C252"}
                    ,{"C253","C254"}
                    ,{"C255","C256"}
                    ,{"C257","C258"}
                    ,{"C259","C260"}
                    ,{"C261","C262"}
                    ,{"C263","C264"}
                    ,{"C265","C266"}
                    ,{"C267","C268"}
                    ,{"C269","C270"}
                    ,{"C271","C272"}
                    ,{"C273","C274"}
                    ,{"C275","C276"}
                    ,{"C265","C266"}
                    ,{"C267","C268"}
                    ,{"C269","C270"}
                    ,{"C271","C272"}
                    ,{"C273","C274"}
                    ,{"C275","C276"}

                    //2
                    ,{"D249","D250"}
                    ,{"D251","D252"}
                    ,{"D253","D254"}
                    ,{"D255","D256"}
                    ,{"D257","D258"}
                    ,{"D259","D260"}
                    ,{"D261","D262"}
                    ,{"D263","D264"}
                    ,{"D265","D266"}
                    ,{"D267","D268"}
                    ,{"D269","D270"}
                    ,{"D271","D272"}
                    ,{"D273","D274"}
                    ,{"D275","D276"}
                    ,{"D265","D266"}
                    ,{"D267","D268"}
                    ,{"D269","D270"}
                    ,{"D271","D272"}
                    ,{"D273","D274"}
                    ,{"D275","D276"}

                    //3
                    ,{"E249","E250"}
                    ,{"E251","E252"}
                    ,{"E253","E254"}
                    ,{"E255","E256"}
                    ,{"E257","E258"}
                    ,{"E259","E260"}
                    ,{"E261","E262"}
                    ,{"E263","E264"}
                    ,{"E265","E266"}
                    ,{"E267","E268"}
                    ,{"E269","E270"}
                    ,{"E271","E272"}
                    ,{"E273","E274"}
                    ,{"E275","E276"}
                    ,{"E265","E266"}
                    ,{"E267","E268"}
                    ,{"E269","E270"}
                    ,{"E271","E272"}
                    ,{"E273","E274"}
                    ,{"E275","E276"}

                };


                int i = 0;
                // A level of 11 picks column 0 and 12 picks column 1; any other value indexes out
                // of range and ends in the catch.
                i = YouKaigoKubun - 11;

                // Example: blockid 3 with f_gyoumu gives 23, row index 22 {"D253","D254"}; level
                // 12 returns "D254".
                ret = method[blockid - 1, i];

            }
            catch (Exception ex)
            {

            }

            // ret is only assigned after a successful lookup, so a failure leaves "".
            return ret;
        }

        /// <summary>
        /// Integer counterpart of the lookup above, returning 0 when the level is rejected or the
        /// index is out of range.
        /// </summary>
        private Int32 GetServiceCode_KA26_HA(Int32 blockid, Int32 YouKaigoKubun
            , bool TeicyouFound)
		{
            Int32 ret = 0;
            try
            {
                string strMsg = null;
                if(YouKaigoKubun != HokenDefined.YOUSHIEN_1 && YouKaigoKubun != HokenDefined.YOUSHIEN_2)
                {
                    // 要支援1でも要支援2でもない
                    if (HokenDefined.Hoken7Mode)
                    {
                        SET_NUM(ref strMsg, HokenDefined.halgo20_tmpstr5b);
                        OUT_WARNINGMSG(strMsg);
                    }
                    return ret;
                }

                // TeicyouFound moves the block into the second group of 20 rows.
                if (TeicyouFound)
                {
                    //ブロック+定期コア
                    blockid = blockid + 20;
                }

                int[,] method = new int[,]{
                    //[ブロック][要支援区分]
                    {3111,3121} //1
                    ,{3113,3123} //2
                    ,{3114,3124} //3
                    ,{3112,3122} //4
                    ,{3115,3125} //5
                    ,{3116,3126} //6
                    ,{3211,3221} //7
                    ,{3212,3222} //8
                    ,{3213,3223} //9
                    ,{3315,3325} //10
                    ,{3316,3326} //11
                    ,{3214,3224} //12
                    ,{3317,3327} //13
                    ,{3318,3328} //14
                    ,{3313,3323} //15
                    ,{3319,3329} //16
                    ,{3415,3425} //17
                    ,{3314,3324} //18
                    ,{3416,3426} //19
                    ,{3417,3427} //20

                    ,{8311,8321} //21
                    ,{8313,8323} //22
                    ,{8314,8324} //23
                    ,{8312,8322} //24
                    ,{8315,8325} //25
                    ,{8316,8326} //26
                    ,{8411,8421} //27
                    ,{8412,8422} //28
                    ,{8413,8423} //29
                    ,{8431,8441} //30
                    ,{8432,8442} //31
                    ,{8414,8424} //32
                    ,{8433,8443} //33
                    ,{8434,8444} //34
                    ,{8415,8425} //35
                    ,{8435,8445} //36
                    ,{8436,8446} //37
                    ,{8416,8426} //38
                    ,{8437,8447} //39
                    ,{8438,8448} //40
                };

                int i = 0;
                i = YouKaigoKubun - 11;

                // Example: blockid 10 and level 12 give 3325; with TeicyouFound, row 30
                // {8431,8441} gives 8441.
                ret = method[blockid - 1,i];

            }
            catch (Exception ex)
            {
            }

            // Callers receive 0 for both a rejected level and a failed lookup, with no way to tell
            // them apart.
            return ret;
        }

    }
}
