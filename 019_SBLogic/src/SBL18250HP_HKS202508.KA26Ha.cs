/*
 * Maps a block number and a care level to a service code by looking them up in fixed tables built
 * inside each method. Both private methods first accept only the YOUSHIEN_1 and YOUSHIEN_2 levels.
 * For any other level they return an empty string or zero, and they also emit a warning when
 * Hoken7Mode is set. Caller flags then shift the block number into a 20-row section of the table,
 * and the level picks the column. Any exception, such as an out-of-range index, is caught, so the
 * caller gets the default value.
 */
using System;


using System.Windows.Forms;


using SBLBase;

using SBLData;

using SBLMessage;



namespace SBLogic

{
  public partial class SBL18250HP_HKS202508 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP



  {

    /// <summary>
    /// Returns a string code from a 60-row table whose three 20-row sections are chosen by
    /// f_kourei, f_gyoumu or f_sintai. It returns "" when the level is not allowed or the lookup
    /// throws.
    /// </summary>
    private string GetServiceCode_KA26_HA_GENSAN(int blockid, int YouKaigoKubun,
          bool f_sintai, bool f_kourei, bool f_gyoumu)
    {
      string rc = "";

      string strOut;
      int Mode;


      try {

        // strOut must be definitely assigned before it can be passed by ref to SET_NUM.
        strOut = null;

        //二号要支援の場合に限る

        if (YouKaigoKubun != SBLBase.HokenDefined.YOUSHIEN_1 &&

              YouKaigoKubun != SBLBase.HokenDefined.YOUSHIEN_2) {

          // The warning is only emitted in Hoken7Mode, but the early return happens either way.
          if (SBLBase.HokenDefined.Hoken7Mode) {

            SET_NUM(ref strOut, SBLBase.HokenDefined.halgo20_tmpstr5b);

            OUT_WARNINGMSG(strOut);

          }

          return rc;

        }



        // The flags are checked in order, so f_kourei wins. With f_kourei and f_sintai both true,
        // blockid 1 stays 1. With f_sintai alone it becomes 41, which is row 40, "E249" or "E250".
        // With no flag set, blockid is also left unshifted.
        if (f_kourei) {

          blockid = blockid;

        } else if (f_gyoumu) {

          blockid = blockid + 20;

        } else if (f_sintai) {

          blockid = blockid + 40;

        }



        // Rows 0 to 19 hold C codes, 20 to 39 hold D codes and 40 to 59 hold E codes. Column 0 or
        // 1 is chosen by Mode below.
        string[,] kannsan_tbl = new string[60, 2];

        kannsan_tbl[0, 0] = "C249";

        kannsan_tbl[0, 1] = "C250";

        kannsan_tbl[1, 0] = "C251";

        kannsan_tbl[1, 1] = "C252";

        kannsan_tbl[2, 0] = "C253";

        kannsan_tbl[2, 1] = "C254";

        kannsan_tbl[3, 0] = "C255";

        kannsan_tbl[3, 1] = "C256";

        kannsan_tbl[4, 0] = "C257";

        kannsan_tbl[4, 1] = "C258";

        kannsan_tbl[5, 0] = "C259";

        kannsan_tbl[5, 1] = "C260";

        kannsan_tbl[6, 0] = "C261";

        kannsan_tbl[6, 1] = "C262";

        kannsan_tbl[7, 0] = "C263";

        kannsan_tbl[7, 1] = "C264";

        kannsan_tbl[8, 0] = "C265";

        kannsan_tbl[8, 1] = "C266";

        kannsan_tbl[9, 0] = "C267";

        kannsan_tbl[9, 1] = "C268";

        kannsan_tbl[10, 0] = "C269";

        kannsan_tbl[10, 1] = "C270";

        kannsan_tbl[11, 0] = "C271";

        kannsan_tbl[11, 1] = "C272";

        kannsan_tbl[12, 0] = "C273";

        kannsan_tbl[12, 1] = "C274";

        kannsan_tbl[13, 0] = "C275";

        kannsan_tbl[13, 1] = "C276";

        kannsan_tbl[14, 0] = "C265";

        kannsan_tbl[14, 1] = "C266";

        kannsan_tbl[15, 0] = "C267";

        kannsan_tbl[15, 1] = "C268";

        kannsan_tbl[16, 0] = "C269";

        kannsan_tbl[16, 1] = "C270";

        kannsan_tbl[17, 0] = "C271";

        kannsan_tbl[17, 1] = "C272";

        kannsan_tbl[18, 0] = "C273";

        kannsan_tbl[18, 1] = "C274";

        kannsan_tbl[19, 0] = "C275";

        kannsan_tbl[19, 1] = "C276";

        kannsan_tbl[20, 0] = "D249";

        kannsan_tbl[20, 1] = "D250";

        kannsan_tbl[21, 0] = "D251";

        kannsan_tbl[21, 1] = "D252";

        kannsan_tbl[22, 0] = "D253";

        kannsan_tbl[22, 1] = "D254";

        kannsan_tbl[23, 0] = "D255";

        kannsan_tbl[23, 1] = "D256";

        kannsan_tbl[24, 0] = "D257";

        kannsan_tbl[24, 1] = "D258";

        kannsan_tbl[25, 0] = "D259";

        kannsan_tbl[25, 1] = "D260";

        kannsan_tbl[26, 0] = "D261";

        kannsan_tbl[26, 1] = "D262";

        kannsan_tbl[27, 0] = "D263";

        kannsan_tbl[27, 1] = "D264";

        kannsan_tbl[28, 0] = "D265";

        kannsan_tbl[28, 1] = "D266";

        kannsan_tbl[29, 0] = "D267";

        kannsan_tbl[29, 1] = "D268";

        kannsan_tbl[30, 0] = "D269";

        kannsan_tbl[30, 1] = "D270";

        kannsan_tbl[31, 0] = "D271";

        kannsan_tbl[31, 1] = "D272";

        kannsan_tbl[32, 0] = "D273";

        kannsan_tbl[32, 1] = "D274";

        kannsan_tbl[33, 0] = "D275";

        kannsan_tbl[33, 1] = "D276";

        kannsan_tbl[34, 0] = "D265";

        kannsan_tbl[34, 1] = "D266";

        kannsan_tbl[35, 0] = "D267";

        kannsan_tbl[35, 1] = "D268";

        kannsan_tbl[36, 0] = "D269";

        kannsan_tbl[36, 1] = "D270";

        kannsan_tbl[37, 0] = "D271";

        kannsan_tbl[37, 1] = "D272";

        kannsan_tbl[38, 0] = "D273";

        kannsan_tbl[38, 1] = "D274";

        kannsan_tbl[39, 0] = "D275";

        kannsan_tbl[39, 1] = "D276";

        kannsan_tbl[40, 0] = "E249";

        kannsan_tbl[40, 1] = "E250";

        kannsan_tbl[41, 0] = "E251";

        kannsan_tbl[41, 1] = "E252";

        kannsan_tbl[42, 0] = "E253";

        kannsan_tbl[42, 1] = "E254";

        kannsan_tbl[43, 0] = "E255";

        kannsan_tbl[43, 1] = "E256";

        kannsan_tbl[44, 0] = "E257";

        kannsan_tbl[44, 1] = "E258";

        kannsan_tbl[45, 0] = "E259";

        kannsan_tbl[45, 1] = "E260";

        kannsan_tbl[46, 0] = "E261";

        kannsan_tbl[46, 1] = "E262";

        kannsan_tbl[47, 0] = "E263";

        kannsan_tbl[47, 1] = "E264";

        kannsan_tbl[48, 0] = "E265";

        kannsan_tbl[48, 1] = "E266";

        kannsan_tbl[49, 0] = "E267";

        kannsan_tbl[49, 1] = "E268";

        kannsan_tbl[50, 0] = "E269";

        kannsan_tbl[50, 1] = "E270";

        kannsan_tbl[51, 0] = "E271";

        kannsan_tbl[51, 1] = "E272";

        kannsan_tbl[52, 0] = "E273";

        kannsan_tbl[52, 1] = "E274";

        kannsan_tbl[53, 0] = "E275";

        kannsan_tbl[53, 1] = "E276";

        kannsan_tbl[54, 0] = "E265";

        kannsan_tbl[54, 1] = "E266";

        kannsan_tbl[55, 0] = "E267";

        kannsan_tbl[55, 1] = "E268";

        kannsan_tbl[56, 0] = "E269";

        kannsan_tbl[56, 1] = "E270";

        kannsan_tbl[57, 0] = "E271";

        kannsan_tbl[57, 1] = "E272";

        kannsan_tbl[58, 0] = "E273";

        kannsan_tbl[58, 1] = "E274";

        kannsan_tbl[59, 0] = "E275";

        kannsan_tbl[59, 1] = "E276";



        Mode = 0;

        // The column index is the level minus 11, so it must come to 0 or 1. Any other result
        // throws on the lookup, and the catch below turns that into "".
        Mode = YouKaigoKubun - 11;



        // blockid is 1-based, so the row is blockid minus 1 and must fall in 0 to 59. For example,
        // blockid 3 with f_gyoumu becomes 23, which is row 22, "D253".
        rc = kannsan_tbl[blockid - 1, Mode];





      } catch (Exception) {

        //スルー

      }



      // If the lookup threw, rc was never reassigned and is still "".
      return rc;

    }



    /// <summary>
    /// Returns an int code from a 40-row table whose upper 20 rows are used when TeicyouFound is
    /// true. It returns 0 when the level is not allowed or the lookup throws.
    /// </summary>
    private int GetServiceCode_KA26_HA(int blockid, int YouKaigoKubun, bool TeicyouFound)
    {
      int rc = 0;



      try {

        // This is initialized to null for the same reason as in the method above: SET_NUM takes it
        // by ref.
        string strOut = null;

        //二号要支援の場合に限る

        if (YouKaigoKubun != SBLBase.HokenDefined.YOUSHIEN_1 &&

              YouKaigoKubun != SBLBase.HokenDefined.YOUSHIEN_2) {

          if (SBLBase.HokenDefined.Hoken7Mode) {

            SET_NUM(ref strOut, SBLBase.HokenDefined.halgo20_tmpstr5b);

            OUT_WARNINGMSG(strOut);

          }

          // A disallowed level gives 0, the same value the catch path yields.
          return rc;

        }



        // For example, blockid 2 with TeicyouFound becomes 22, which is row 21, {8313,8323}. With
        // Mode 0 the result is 8313.
        if (TeicyouFound) {

          blockid = blockid + 20;

        }



        // Rows 0 to 19 are the 3xxx codes and rows 20 to 39 are the 8xxx codes. Within each pair,
        // the second value is 10 more than the first.
        int[,] kannsan_tbl = new int[,] {{3111,3121},{ 3113,3123},{ 3114,3124},{ 3112,3122},
                                      {3115,3125},{ 3116,3126},{ 3211,3221},{ 3212,3222},
                                      {3213,3223},{ 3315,3325},{ 3316,3326},{ 3214,3224},
                                      {3317,3327},{ 3318,3328},{ 3313,3323},{ 3319,3329},
                                      {3415,3425},{ 3314,3324},{ 3416,3426},{ 3417,3427},
                                      {8311,8321},{ 8313,8323},{ 8314,8324},{ 8312,8322},
                                      {8315,8325},{ 8316,8326},{ 8411,8421},{ 8412,8422},
                                      {8413,8423},{ 8431,8441},{ 8432,8442},{ 8414,8424},
                                      {8433,8443},{ 8434,8444},{ 8415,8425},{ 8435,8445},
                                      {8436,8446},{ 8416,8426},{ 8437,8447},{ 8438,8448}};



        int Mode = YouKaigoKubun - 11;



        // blockid is 1-based, so after the shift it must fall between 1 and 40. When TeicyouFound
        // adds 20, only inputs 1 to 20 stay in range.
        rc = kannsan_tbl[blockid - 1,Mode];





      } catch (Exception) {

        //スルー

      }



      // An out-of-range row or column leaves rc at its starting value of 0.
      return rc;



    }

  }

}
