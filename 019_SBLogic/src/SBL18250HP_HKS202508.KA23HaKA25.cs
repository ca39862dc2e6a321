/*
 * Maps a block id, a care-level value and a few flags to a service code by indexing fixed
 * two-dimensional tables. There are two families: the KA23 pair rejects YOUSHIEN_1 and YOUSHIEN_2
 * and reads one of five columns, while the KA25 pair accepts only those two levels. In every
 * method a flag adds a fixed offset to the block id so the lookup lands in a later block of rows,
 * and the row index is the shifted block id minus one. The GENSAN variants return string codes and
 * fall back to an empty string; the other two return integer codes and fall back to 0. A rejected
 * level calls SET_NUM and OUT_WARNINGMSG only when HokenDefined.Hoken7Mode is set, and any
 * exception during the lookup is swallowed so the fallback value is returned.
 */
using System;

using SBLBase ;



namespace SBLogic
{
 public partial class SBL18250HP_HKS202508 : SBLBaseHP_HKS202406, ISBLogicHP
 {
  #region [med_GetServiceCode_KA23_HAGENSAN] KA23介護支援料算出
  /// <summary>
  /// Returns the string code for blockid and YouKaigoKubun. blockid is meant to stay within 1 to
  /// 23, but a larger value reads into the next block rather than failing. Only an index below zero
  /// or past the table end falls back to the empty string.
  /// </summary>
  private string GetServiceCode_KA23_HA_GENSAN(int blockid, int YouKaigoKubun, bool f_sintai, bool f_kourei, bool f_gyoumu)
  {
   string ret = "";
   string warnmsg = null;
   // The table has 69 rows by 5 columns in three blocks of 23 rows: C, D, then E codes. In each
   // block, rows 15 to 20 repeat the codes of rows 9 to 14. Rows 21 to 23 hold one code in all
   // five columns, so the level does not change the result there.
   string[,] arServiceCode = new string[,]
   {
    {"C324","C325","C326","C327","C328"},
    {"C329","C330","C331","C332","C333"},
    {"C334","C335","C336","C337","C338"},
    {"C339","C340","C341","C342","C343"},
    {"C344","C345","C346","C347","C348"},
    {"C349","C350","C351","C352","C353"},
    {"C354","C355","C356","C357","C358"},
    {"C359","C360","C361","C362","C363"},
    {"C364","C365","C366","C367","C368"},
    {"C369","C370","C371","C372","C373"},
    {"C374","C375","C376","C377","C378"},
    {"C379","C380","C381","C382","C383"},
    {"C384","C385","C386","C387","C388"},
    {"C389","C390","C391","C392","C393"},
    {"C364","C365","C366","C367","C368"},
    {"C369","C370","C371","C372","C373"},
    {"C374","C375","C376","C377","C378"},
    {"C379","C380","C381","C382","C383"},
    {"C384","C385","C386","C387","C388"},
    {"C389","C390","C391","C392","C393"},
    {"C394","C394","C394","C394","C394"},
    {"C395","C395","C395","C395","C395"},
    {"C396","C396","C396","C396","C396"},
    {"D324","D325","D326","D327","D328"},
    {"D329","D330","D331","D332","D333"},
    {"D334","D335","D336","D337","D338"},
    {"D339","D340","D341","D342","D343"},
    {"D344","D345","D346","D347","D348"},
    {"D349","D350","D351","D352","D353"},
    {"D354","D355","D356","D357","D358"},
    {"D359","D360","D361","D362","D363"},
    {"D364","D365","D366","D367","D368"},
    {"D369","D370","D371","D372","D373"},
    {"D374","D375","D376","D377","D378"},
    {"D379","D380","D381","D382","D383"},
    {"D384","D385","D386","D387","D388"},
    {"D389","D390","D391","D392","D393"},
    {"D364","D365","D366","D367","D368"},
    {"D369","D370","D371","D372","D373"},
    {"D374","D375","D376","D377","D378"},
    {"D379","D380","D381","D382","D383"},
    {"D384","D385","D386","D387","D388"},
    {"D389","D390","D391","D392","D393"},
    {"D394","D394","D394","D394","D394"},
    {"D395","D395","D395","D395","D395"},
    {"D396","D396","D396","D396","D396"},
    {"E324","E325","E326","E327","E328"},
    {"E329","E330","E331","E332","E333"},
    {"E334","E335","E336","E337","E338"},
    {"E339","E340","E341","E342","E343"},
    {"E344","E345","E346","E347","E348"},
    {"E349","E350","E351","E352","E353"},
    {"E354","E355","E356","E357","E358"},
    {"E359","E360","E361","E362","E363"},
    {"E364","E365","E366","E367","E368"},
    {"E369","E370","E371","E372","E373"},
    {"E374","E375","E376","E377","E378"},
    {"E379","E380","E381","E382","E383"},
    {"E384","E385","E386","E387","E388"},
    {"E389","E390","E391","E392","E393"},
    {"E364","E365","E366","E367","E368"},
    {"E369","E370","E371","E372","E373"},
    {"E374","E375","E376","E377","E378"},
    {"E379","E380","E381","E382","E383"},
    {"E384","E385","E386","E387","E388"},
    {"E389","E390","E391","E392","E393"},
    {"E394","E394","E394","E394","E394"},
    {"E395","E395","E395","E395","E395"},
    {"E396","E396","E396","E396","E396"}
   };

   int jj = 0;
   try
   {  
    // Levels YOUSHIEN_1 and YOUSHIEN_2 are turned away before any lookup, so they return the empty
    // string whether or not the warning is raised.
    if (YouKaigoKubun == HokenDefined.YOUSHIEN_1 || YouKaigoKubun == HokenDefined.YOUSHIEN_2)
    {
     if (HokenDefined.Hoken7Mode)
     {
      SET_NUM(ref warnmsg, HokenDefined.halgo20_tmpstr5a);
      OUT_WARNINGMSG(warnmsg);
     }
     return (ret);
    }
    // Only the first true flag counts, in the order f_kourei, f_gyoumu, f_sintai. f_kourei keeps
    // the C block even if other flags are also set, and with no flag set the C block is used as
    // well.
    if (f_kourei)
    {
     blockid = blockid;
    }
    else if (f_gyoumu)
    {
     // Example: blockid 3, YouKaigoKubun 2 and only f_gyoumu set gives blockid 26, row index 25
     // and column index 1, which is D335.
     blockid = blockid + 23;
    }
    else if (f_sintai)
    {
     blockid = blockid + 46;
    }
    // YouKaigoKubun 1 selects column 0 and 5 selects column 4; 0 or 6 falls outside the columns.
    jj = YouKaigoKubun -1;
    // ret is assigned only when the indexing succeeds, so an out-of-range row or column leaves it
    // empty.
    ret = arServiceCode[blockid-1, jj];
   }
   catch (System.Exception)
   {
   }
   // This return is reached after a successful lookup and after a swallowed exception alike. A
   // caller sees the same empty string for invalid input and for a rejected level.
   return (ret);
  }
  #endregion
  #region [med_GetServiceCode_KA23_HA] KA23介護支援料サービスコード取得
  /// <summary>
  /// Returns the integer code for blockid and YouKaigoKubun, moving to the second half of the table
  /// when TeicyouFound is true. A rejected level or a failed index gives 0.
  /// </summary>
  private int GetServiceCode_KA23_HA(int blockid, int YouKaigoKubun, bool TeicyouFound)
  {
   int ret = 0;
   try
   {
    string warnmsg = null;
    if (YouKaigoKubun == HokenDefined.YOUSHIEN_1 || YouKaigoKubun == HokenDefined.YOUSHIEN_2)
    {
     if (HokenDefined.Hoken7Mode)
     {
      SET_NUM(ref warnmsg, HokenDefined.halgo20_tmpstr5a);
      OUT_WARNINGMSG(warnmsg);
     }
     return (ret);
    }

    // TeicyouFound shifts the row by 23 into the second block, which starts at the 8311 row.
    if (TeicyouFound) { blockid = blockid +23; }
    int[,] arServiceCode;
    // The table has 46 rows by 5 columns in two blocks of 23 rows. The last three rows of each
    // block repeat a single code across all five columns.
    arServiceCode = new int[,]{
                              {3111, 3121, 3131, 3141, 3151},{3281, 3282, 3283, 3284, 3285},{3286, 3287, 3288, 3289, 3290},
                              {3112, 3122, 3132, 3142, 3152},{3291, 3292, 3293, 3294, 3295},{3296, 3297, 3298, 3299, 3300},
                              {3211, 3221, 3231, 3241, 3251},{3212, 3222, 3232, 3242, 3252},{3213, 3223, 3233, 3243, 3253},
                              {3301, 3302, 3303, 3304, 3305},{3306, 3307, 3308, 3309, 3310},
                              {3214, 3224, 3234, 3244, 3254},{3311, 3312, 3313, 3314, 3315},{3316, 3317, 3318, 3319, 3320},
                              {3257, 3258, 3259, 3260, 3261},{3321, 3322, 3323, 3324, 3325},{3326, 3327, 3328, 3329, 3330},
                              {3263, 3264, 3265, 3266, 3267},{3331, 3332, 3333, 3334, 3335},{3336, 3337, 3338, 3339, 3340},
                              {3255, 3255, 3255, 3255, 3255},{3271, 3271, 3271, 3271, 3271},{3272, 3272, 3272, 3272, 3272},

                              {8311, 8321, 8331, 8341, 8351},{8461, 8462, 8463, 8464, 8465},{8466, 8467, 8468, 8469, 8470},
                              {8312, 8322, 8332, 8342, 8352},{8471, 8472, 8473, 8474, 8475},{8476, 8477, 8478, 8479, 8480},
                              {8411, 8421, 8431, 8441, 8451},{8412, 8422, 8432, 8442, 8452},{8413, 8423, 8433, 8443, 8453},
                              {8481, 8482, 8483, 8484, 8485},{8486, 8487, 8488, 8489, 8490},
                              {8414, 8424, 8434, 8444, 8454},{8491, 8492, 8493, 8494, 8495},{8496, 8497, 8498, 8499, 8500},
                              {7802, 7803, 7804, 7805, 7806},{8561, 8562, 8563, 8564, 8565},{8566, 8567, 8568, 8569, 8570},
                              {7808, 7809, 7810, 7811, 7812},{8571, 8572, 8573, 8574, 8575},{8576, 8577, 8578, 8579, 8580},
                              {8455, 8455, 8455, 8455, 8455},{8456, 8456, 8456, 8456, 8456},{8457, 8457, 8457, 8457, 8457}
                              };
    int jj = 0;
    jj = YouKaigoKubun - 1;
    // Example: blockid 2, YouKaigoKubun 3 and TeicyouFound gives row index 24 and column index 2,
    // which is 8463. A level of 0 or 6 indexes outside the columns and returns 0.
    ret = arServiceCode[blockid-1, jj];
   }
   catch (System.Exception)
   {
   }
   // Any lookup failure is caught above, so this returns 0 exactly as a rejected level does.
   return (ret);
  }
        #endregion

  #region [med_GetServiceCode_KA25_GENSAN] KA25予防支援料算出
  /// <summary>
  /// Returns the string code for the two support levels, with blockId meant to stay within one
  /// block of 30 rows. Other levels or a failed lookup give an empty string.
  /// </summary>
  private string GetServiceCode_KA25_GENSAN(int blockId, int youkaigokubun, bool f_sintai, bool f_kourei, bool f_gyoumu)
  {
   string ret = "";
   string warnmsg = null;
   // The table has 90 rows by 2 columns in three blocks of 30 rows: C, D, then E codes. In each
   // block, rows 21 to 30 repeat the codes of rows 11 to 20.
   string[,] arServiceCode = new string[,]
   {
    {"C201","C202"},
    {"C203","C204"},
    {"C205","C206"},
    {"C207","C208"},
    {"C209","C210"},
    {"C211","C212"},
    {"C213","C214"},
    {"C215","C216"},
    {"C217","C218"},
    {"C219","C220"},
    {"C221","C222"},
    {"C223","C224"},
    {"C225","C226"},
    {"C227","C228"},
    {"C229","C230"},
    {"C231","C232"},
    {"C233","C234"},
    {"C235","C236"},
    {"C237","C238"},
    {"C239","C240"},
    {"C221","C222"},
    {"C223","C224"},
    {"C225","C226"},
    {"C227","C228"},
    {"C229","C230"},
    {"C231","C232"},
    {"C233","C234"},
    {"C235","C236"},
    {"C237","C238"},
    {"C239","C240"},

    {"D201","D202"},
    {"D203","D204"},
    {"D205","D206"},
    {"D207","D208"},
    {"D209","D210"},
    {"D211","D212"},
    {"D213","D214"},
    {"D215","D216"},
    {"D217","D218"},
    {"D219","D220"},
    {"D221","D222"},
    {"D223","D224"},
    {"D225","D226"},
    {"D227","D228"},
    {"D229","D230"},
    {"D231","D232"},
    {"D233","D234"},
    {"D235","D236"},
    {"D237","D238"},
    {"D239","D240"},
    {"D221","D222"},
    {"D223","D224"},
    {"D225","D226"},
    {"D227","D228"},
    {"D229","D230"},
    {"D231","D232"},
    {"D233","D234"},
    {"D235","D236"},
    {"D237","D238"},
    {"D239","D240"},

    {"E201","E202"},
    {"E203","E204"},
    {"E205","E206"},
    {"E207","E208"},
    {"E209","E210"},
    {"E211","E212"},
    {"E213","E214"},
    {"E215","E216"},
    {"E217","E218"},
    {"E219","E220"},
    {"E221","E222"},
    {"E223","E224"},
    {"E225","E226"},
    {"E227","E228"},
    {"E229","E230"},
    {"E231","E232"},
    {"E233","E234"},
    {"E235","E236"},
    {"E237","E238"},
    {"E239","E240"},
    {"E221","E222"},
    {"E223","E224"},
    {"E225","E226"},
    {"E227","E228"},
    {"E229","E230"},
    {"E231","E232"},
    {"E233","E234"},
    {"E235","E236"},
    {"E237","E238"},
    {"E239","E240"}

   };

   int jj = 0;
   try
   {  
    // The test is the reverse of the KA23 pair: every level except YOUSHIEN_1 and YOUSHIEN_2 is
    // rejected, and halgo20_tmpstr5b is used for the warning instead of halgo20_tmpstr5a.
    if (youkaigokubun != HokenDefined.YOUSHIEN_1 && youkaigokubun != HokenDefined.YOUSHIEN_2)
    {
     if (HokenDefined.Hoken7Mode)
     {
      SET_NUM(ref warnmsg, HokenDefined.halgo20_tmpstr5b);
      OUT_WARNINGMSG(warnmsg);
     }
     return (ret);
    }
    // The precedence is the same as in the KA23 method (f_kourei, then f_gyoumu, then f_sintai),
    // but each block is 30 rows, so the offsets are 30 and 60.
    if (f_kourei)
    {
     blockId = blockId;
    }
    else if (f_gyoumu)
    {
     blockId = blockId + 30;
    }
    else if (f_sintai)
    {
     blockId = blockId + 60;
    }
    // The column is the level minus 11, so the lookup succeeds only for level values 11 and 12;
    // anything else lands in the catch and returns empty. Example: blockId 5, level 12 and only
    // f_sintai gives row index 64 and column 1, which is E210.
    jj = youkaigokubun - 11;
    ret = arServiceCode[blockId-1, jj];
   }
   catch (System.Exception)
   {
   }
   // Reached both after a lookup and after a swallowed exception, so an empty result can mean a
   // rejected level or a bad index.
   return (ret);
  }
  #endregion
  #region [med_GetServiceCode_KA25] KA25介護予防支援料サービスコード取得
  /// <summary>
  /// Returns the integer code for the support levels. The row comes from blockId shifted by
  /// f_TeichoFound or f_RouketsuFound, and the column comes from both the level and
  /// f_YakingensanFound.
  /// </summary>
  private int GetServiceCode_KA25(int blockId, int youkaigokubun, bool f_YakingensanFound, bool f_TeichoFound, bool f_RouketsuFound)
  {
   int ret = 0;
   try
   {
    string warnmsg = null;
    if (youkaigokubun != HokenDefined.YOUSHIEN_1 && youkaigokubun != HokenDefined.YOUSHIEN_2)
    {
     if (HokenDefined.Hoken7Mode)
     {
      SET_NUM(ref warnmsg, HokenDefined.halgo20_tmpstr5b);
      OUT_WARNINGMSG(warnmsg);
     }
     return (ret);
    }

    // f_TeichoFound wins over f_RouketsuFound, and with neither set the first block of 30 rows is
    // used.
    if (f_TeichoFound) { blockId = blockId +30; }
    else if (f_RouketsuFound) { blockId = blockId + 60; }

    int[,] arServiceCode;
    // The table has 90 rows by 4 columns in three blocks of 30 rows, each block built from
    // alternating groups of 4 and 6 rows. The columns come in pairs per level, and
    // f_YakingensanFound selects the second column of each pair.
    arServiceCode = new int[,]{
                              {1111,1115,1121,1125},
                              {1811,1812,1813,1814},
                              {1311,1315,1321,1325},
                              {1821,1822,1823,1824},

                              {3111,3113,3115,3117},
                              {3121,3123,3125,3127},
                              {3131,3133,3135,3137},
                              {3141,3143,3145,3147},
                              {3151,3152,3153,3154},
                              {3155,3156,3157,3158},

                              {1411,1413,1421,1423},
                              {1831,1832,1833,1834},
                              {1511,1513,1521,1523},
                              {1841,1842,1843,1844},

                              {3211,3213,3215,3217},
                              {3221,3223,3225,3227},
                              {3231,3233,3235,3237},
                              {3241,3243,3245,3247},
                              {3251,3252,3253,3254},
                              {3255,3256,3257,3258},

                              {1611,1613,1621,1623},
                              {1851,1852,1853,1854},
                              {1711,1713,1721,1723},
                              {1861,1862,1863,1864},

                              {3311,3313,3315,3317},
                              {3321,3323,3325,3327},
                              {3331,3333,3335,3337},
                              {3341,3343,3345,3347},
                              {3351,3352,3353,3354},
                              {3355,3356,3357,3358},

                              {8011,8015,8021,8025},
                              {8031,8032,8033,8034},
                              {8211,8215,8221,8225},
                              {8041,8042,8043,8044},

                              {8651,8653,8655,8657},
                              {8659,8661,8663,8665},
                              {8667,8669,8671,8673},
                              {8675,8677,8679,8681},
                              {8811,8812,8813,8814},
                              {8815,8816,8817,8818},

                              {8311,8313,8321,8323},
                              {8051,8052,8053,8054},
                              {8411,8413,8421,8423},
                              {8061,8062,8063,8064},

                              {8683,8685,8687,8689},
                              {8691,8693,8695,8697},
                              {8699,8701,8703,8705},
                              {8707,8709,8711,8713},
                              {8819,8820,8821,8822},
                              {8823,8824,8825,8826},

                              {8511,8513,8521,8523},
                              {8071,8072,8073,8074},
                              {8611,8613,8621,8623},
                              {8081,8082,8083,8084},

                              {8715,8717,8719,8721},
                              {8723,8725,8727,8729},
                              {8731,8733,8735,8737},
                              {8739,8741,8743,8745},
                              {8827,8828,8829,8830},
                              {8831,8832,8833,8834},

                              {9011,9015,9021,9025},
                              {9031,9032,9033,9034},
                              {9211,9215,9221,9225},
                              {9041,9042,9043,9044},

                              {9651,9653,9655,9657},
                              {9659,9661,9663,9665},
                              {9667,9669,9671,9673},
                              {9675,9677,9679,9681},
                              {9811,9812,9813,9814},
                              {9815,9816,9817,9818},

                              {9311,9313,9321,9323},
                              {9051,9052,9053,9054},
                              {9411,9413,9421,9423},
                              {9061,9062,9063,9064},

                              {9683,9685,9687,9689},
                              {9691,9693,9695,9697},
                              {9699,9701,9703,9705},
                              {9707,9709,9711,9713},
                              {9819,9820,9821,9822},
                              {9823,9824,9825,9826},

                              {9511,9513,9521,9523},
                              {9071,9072,9073,9074},
                              {9611,9613,9621,9623},
                              {9081,9082,9083,9084},

                              {9715,9717,9719,9721},
                              {9723,9725,9727,9729},
                              {9731,9733,9735,9737},
                              {9739,9741,9743,9745},
                              {9827,9828,9829,9830},
                              {9831,9832,9833,9834}

    };
    int jj = 0;
    // Columns 0 and 1 belong to level 11 and columns 2 and 3 to level 12; the flag picks the odd
    // column of the pair. Example: blockId 1, level 12 and f_YakingensanFound gives column 3 and
    // code 1125.
    if (f_YakingensanFound)
    {
     jj = (youkaigokubun - 11) * 2 + 1;
    }
    else
    {
     jj =(youkaigokubun - 11) * 2;
    }
    // Example with an offset: blockId 2, level 11, f_TeichoFound and no f_YakingensanFound gives
    // row index 31 and column 0, which is 8031.
    ret = arServiceCode[blockId - 1, jj];
   }
   catch (System.Exception)
   {
   }
   // An out-of-range row or column is caught silently and returns 0, the same value a rejected
   // level returns.
   return (ret);
  }
        #endregion
 }
}
