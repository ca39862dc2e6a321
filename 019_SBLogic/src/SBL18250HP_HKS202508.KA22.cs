/*
 * Maps a service block number, a care level and a few flags to KA-22 billing values: units from
 * the unit tables and hardcoded service codes. GetKaigoTen reads a per-level unit array from one
 * of two hashtables keyed by the logic number, and GetKaigoCodeTen pairs that unit value with a
 * master code taken from rec at the same level position. GetServiceCode_KA22_GENSAN and
 * GetServiceCode_KA22 work alone: they shift the block number into one of three groups of rows
 * chosen by flags, then read a cell from a fixed table by care level. The two support levels yield
 * no code, and every method swallows exceptions so that a failed lookup comes back as 0 or an
 * empty string.
 */
namespace SBLogic
{
    using System;
    using AR = SBLBase.AtenaResult;
    using HD = SBLBase.HokenDefined;
    using HJ = SBLBase.HokenJyogai;
    using NK = SBLBase.NinteiKekka;
    using SBLBase;
    using SRV = SBLBase.SBLServiceFieldsHP;
    using YU = SBLBase.myYmdUtil;

    public partial class SBL18250HP_HKS202508 : SBLBaseHP_HKS202406, ISBLogicHP
    {
        /// <summary>
        /// 単位数を返す
        /// </summary>
        /// <param name="logic">Hashtableキー</param>
        /// <param name="YouKaigoKubun">介護度数値</param>
        /// <returns></returns>
        private int GetKaigoTen(uint logic, int YouKaigoKubun)
        {
            // Any cast or index failure below, such as a hashtable entry that is not an int[] or a
            // level beyond the array, is caught, and the method returns 0.
            try
            {
                // The two support levels and the care levels are kept in separate tables, so the
                // level decides which hashtable is read and which constant the index counts from.
                if (YouKaigoKubun == HD.YOUSHIEN_1 || YouKaigoKubun == HD.YOUSHIEN_2)
                {
                    // A logic key missing from the chosen table gives 0 rather than an exception.
                    if (this.htTaniByKaigoShien.ContainsKey((int)logic))
                    {
                        // Index 0 is YOUSHIEN_1 and index 1 is YOUSHIEN_2, so each support array
                        // needs at least two entries.
                        return ((int[])this.htTaniByKaigoShien[(int)logic])[YouKaigoKubun - HD.YOUSHIEN_1];
                    }
                }
                else if (this.htTaniByKaigoKubun.ContainsKey((int)logic))
                {
                    // The index counts from YOUKAIGO_1, so position 0 is care level 1 and each
                    // later level takes the next slot.
                    return ((int[])this.htTaniByKaigoKubun[(int)logic])[YouKaigoKubun - HD.YOUKAIGO_1];
                }
            }
            catch (Exception) { }

            // Reached for a missing key, a swallowed exception, or a support level whose key is
            // absent from htTaniByKaigoShien.
            return 0;
        }

        /// <summary>
        /// 介護報酬点数取得: the units of the service for the care level (iBangouHanni, 0 when the service has none for
        /// it) and its service code, the row's master code at the care level's position (iKaigoCodeTen as a number,
        /// sTCode as text).
        /// </summary>
        private void GetKaigoCodeTen(uint logic, int YouKaigoKubun, ref int iKaigoCodeTen, ref int iBangouHanni, ref string sTCode)
        {
            // The units come first and are independent of the code lookup below; a 0 here means
            // the service has no units for this level.
            iBangouHanni = GetKaigoTen(logic, YouKaigoKubun);
            // The position uses the same offset rule as GetKaigoTen, so the unit array and the
            // master code are read at matching positions for the same level.
            int pos = (YouKaigoKubun == HokenDefined.YOUSHIEN_1 || YouKaigoKubun == HokenDefined.YOUSHIEN_2)
                ? YouKaigoKubun - HokenDefined.YOUSHIEN_1 : YouKaigoKubun - HokenDefined.YOUKAIGO_1;
            // Reads the code from the current rec and not from a parameter, so rec must already
            // hold the row for this service before the call.
            iKaigoCodeTen = GETDENCD_LOC(rec, pos);
            // A zero code becomes an empty string rather than "0", so callers can treat an empty
            // sTCode as no code.
            sTCode = iKaigoCodeTen != 0 ? iKaigoCodeTen.ToString() : "";
        }

        /// <summary>
        /// サービスコード（KA-22 減算）作成
        /// </summary>
        /// <param name="blockId">サービス種類ブロック番号</param>
        /// <param name="youkaigokubun">要介護区分コード</param>
        /// <param name="f_sintai">ブロック番号に42を加える場合true</param>
        /// <param name="f_kourei">ブロック番号をそのまま使う場合true</param>
        /// <param name="f_gyoumu">ブロック番号に21を加える場合true</param>
        /// <returns>サービスコード</returns>
        private string GetServiceCode_KA22_GENSAN(int blockId, int youkaigokubun, bool f_sintai, bool f_kourei, bool f_gyoumu)
        {
            string bn2;
            string value;
            string[,] arr;

            // Stays empty on the support-level path and whenever the table lookup throws, so an
            // empty string is the failure result.
            bn2 = "";

            try
            {
                value = null;

                // The table below has columns only for care levels, so a support level gets no
                // code.
                if (youkaigokubun == HD.YOUSHIEN_1 || youkaigokubun == HD.YOUSHIEN_2)
                {
                    // When Hoken7Mode is set, a warning built by SET_NUM from HD.halgo20_tmpstr5a
                    // is passed to OUT_WARNINGMSG before the empty result is returned.
                    if (HD.Hoken7Mode)
                    {
                        SET_NUM(ref value, HD.halgo20_tmpstr5a);
                        OUT_WARNINGMSG(value);
                    }
                    // Returns the empty string without reading the table.
                    return bn2;
                }

                // The flags are tested in this order, so f_kourei wins over f_gyoumu, which wins
                // over f_sintai; with none set the block stays in the first group of rows.
                if (f_kourei)
                {
                    blockId = blockId + 0;
                }
                else if (f_gyoumu)
                {
                    // The table holds three groups of 21 rows, so adding 21 moves the block from
                    // the C rows into the matching D row.
                    blockId = blockId + 21;
                }
                else if (f_sintai)
                {
                    // Adding 42 moves the block into the E rows, the third group of 21.
                    blockId = blockId + 42;
                }

                // There are 63 rows of five columns, one column per care level; the last row of
                // each group holds "0" for the fourth and fifth columns, so those levels return
                // the string "0" and not an empty string.
                arr = new string[,]{
                 //要介護1~5
                 { "C201", "C202", "C203", "C204", "C205"},
                 { "C206", "C207", "C208", "C209", "C210"},
                 { "C211", "C212", "C213", "C214", "C215"},
                 { "C216", "C217", "C218", "C219", "C220"},
                 { "C221", "C222", "C223", "C224", "C225"},
                 { "C226", "C227", "C228", "C229", "C230"},
                 { "C231", "C232", "C233", "C234", "C235"},
                 { "C236", "C237", "C238", "C239", "C240"},
                 { "C241", "C242", "C243", "C244", "C245"},
                 { "C246", "C247", "C248", "C249", "C250"},
                 { "C251", "C252", "C253", "C254", "C255"},
                 { "C256", "C257", "C258", "C259", "C260"},
                 { "C261", "C262", "C263", "C264", "C265"},
                 { "C266", "C267", "C268", "C269", "C270"},
                 { "C271", "C272", "C273", "C274", "C275"},
                 { "C276", "C277", "C278", "C279", "C280"},
                 { "C281", "C282", "C283", "C284", "C285"},
                 { "C286", "C287", "C288", "C289", "C290"},
                 { "C291", "C292", "C293", "C294", "C295"},
                 { "C296", "C297", "C298", "C299", "C300"},
                 { "C301", "C302", "C303",    "0",    "0"},
                 { "D201", "D202", "D203", "D204", "D205"},
                 { "D206", "D207", "D208", "D209", "D210"},
                 { "D211", "D212", "D213", "D214", "D215"},
                 { "D216", "D217", "D218", "D219", "D220"},
                 { "D221", "D222", "D223", "D224", "D225"},
                 { "D226", "D227", "D228", "D229", "D230"},
                 { "D231", "D232", "D233", "D234", "D235"},
                 { "D236", "D237", "D238", "D239", "D240"},
                 { "D241", "D242", "D243", "D244", "D245"},
                 { "D246", "D247", "D248", "D249", "D250"},
                 { "D251", "D252", "D253", "D254", "D255"},
                 { "D256", "D257", "D258", "D259", "D260"},
                 { "D261", "D262", "D263", "D264", "D265"},
                 { "D266", "D267", "D268", "D269", "D270"},
                 { "D271", "D272", "D273", "D274", "D275"},
                 { "D276", "D277", "D278", "D279", "D280"},
                 { "D281", "D282", "D283", "D284", "D285"},
                 { "D286", "D287", "D288", "D289", "D290"},
                 { "D291", "D292", "D293", "D294", "D295"},
                 { "D296", "D297", "D298", "D299", "D300"},
                 { "D301", "D302", "D303",    "0",    "0"},
                 { "E201", "E202", "E203", "E204", "E205"},
                 { "E206", "E207", "E208", "E209", "E210"},
                 { "E211", "E212", "E213", "E214", "E215"},
                 { "E216", "E217", "E218", "E219", "E220"},
                 { "E221", "E222", "E223", "E224", "E225"},
                 { "E226", "E227", "E228", "E229", "E230"},
                 { "E231", "E232", "E233", "E234", "E235"},
                 { "E236", "E237", "E238", "E239", "E240"},
                 { "E241", "E242", "E243", "E244", "E245"},
                 { "E246", "E247", "E248", "E249", "E250"},
                 { "E251", "E252", "E253", "E254", "E255"},
                 { "E256", "E257", "E258", "E259", "E260"},
                 { "E261", "E262", "E263", "E264", "E265"},
                 { "E266", "E267", "E268", "E269", "E270"},
                 { "E271", "E272", "E273", "E274", "E275"},
                 { "E276", "E277", "E278", "E279", "E280"},
                 { "E281", "E282", "E283", "E284", "E285"},
                 { "E286", "E287", "E288", "E289", "E290"},
                 { "E291", "E292", "E293", "E294", "E295"},
                 { "E296", "E297", "E298", "E299", "E300"},
                 { "E301", "E302", "E303",    "0",    "0"}};

                // The block number is 1-based, so it is shifted to a 0-based row; a block of 0, or
                // a shifted block above 63, throws and leaves the result empty.
                blockId = blockId - 1;
                // The column is youkaigokubun - 1, not an offset from YOUKAIGO_1 as in
                // GetKaigoTen. For example, block 3 with f_gyoumu becomes 24, row index 23, and
                // level 2 picks column 1, giving "D212".
                bn2 = arr[blockId, youkaigokubun - 1];
            }
            catch (Exception) { }

            // Returns a code from the table, the string "0" for an unfilled cell, or an empty
            // string.
            return bn2;
        }


        /// <summary>
        /// サービスコード（KA-22 12ヶ月目以前）限度額本体作成
        /// </summary>
        /// <param name="blockId">サービス種類ブロック番号</param>
        /// <param name="youkaigokubun">要介護区分コード</param>
        /// <param name="f_YakingensanFound">薬機法要件該当の場合true</param>
        /// <param name="f_TeichoFound">定期巡回利用の場合true</param>
        /// <param name="f_RouketsuFound">老健移行支援加算の場合true</param>
        /// <returns>サービスコード</returns>
        private int GetServiceCode_KA22(int blockId, int youkaigokubun, bool f_YakingensanFound, bool f_TeichoFound, bool f_RouketsuFound)
        {
            int bn;

            // Stays 0 on the support-level path and whenever the table lookup throws, so 0 is the
            // failure result.
            bn = 0;

            try
            {
                string value = null;

                // The table has no columns for support levels, so they return 0 here, with the
                // same optional Hoken7Mode warning as GetServiceCode_KA22_GENSAN.
                if (youkaigokubun == HD.YOUSHIEN_1 || youkaigokubun == HD.YOUSHIEN_2)
                {
                    if (HD.Hoken7Mode)
                    {
                        SET_NUM(ref value, HD.halgo20_tmpstr5a);
                        OUT_WARNINGMSG(value);
                    }
                    // Returns 0 without reading the table.
                    return bn;
                }
                // f_TeichoFound is tested first, so it wins when both flags are set; with neither
                // set the block stays in the first 31 rows.
                if (f_TeichoFound)
                {
                    blockId = blockId + 31;
                }
                else if (f_RouketsuFound)
                {
                    // Adding 62 moves the block into the third group of 31 rows.
                    blockId = blockId + 62;
                }
                // There are 93 rows in three groups of 31, and each row holds two columns per care
                // level. The last row of each group has only six codes, so levels 4 and 5 return 0
                // there.
                int[,] arr = new int[,]{
                 { 1111, 1115, 1121, 1125, 1131, 1135, 1141, 1145, 1151, 1155},
                 { 1601, 1602, 1603, 1604, 1605, 1606, 1607, 1608, 1609, 1610},
                 { 1311, 1315, 1321, 1325, 1331, 1335, 1341, 1345, 1351, 1355},
                 { 1611, 1612, 1613, 1614, 1615, 1616, 1617, 1618, 1619, 1620},
                 { 3111, 3115, 3121, 3125, 3131, 3135, 3141, 3145, 3151, 3155},
                 { 3211, 3215, 3221, 3225, 3231, 3235, 3241, 3245, 3251, 3255},
                 { 3311, 3315, 3321, 3325, 3331, 3335, 3341, 3345, 3351, 3355},
                 { 3411, 3415, 3421, 3425, 3431, 3435, 3441, 3445, 3451, 3455},
                 { 3461, 3462, 3463, 3464, 3465, 3466, 3467, 3468, 3469, 3470},
                 { 3471, 3472, 3473, 3474, 3475, 3476, 3477, 3478, 3479, 3480},
                 { 1411, 1413, 1421, 1423, 1431, 1433, 1441, 1443, 1451, 1453},
                 { 1621, 1622, 1623, 1624, 1625, 1626, 1627, 1628, 1629, 1630},
                 { 1511, 1513, 1521, 1523, 1531, 1533, 1541, 1543, 1551, 1553},
                 { 1631, 1632, 1633, 1634, 1635, 1636, 1637, 1638, 1639, 1640},
                 { 3511, 3513, 3521, 3523, 3531, 3533, 3541, 3543, 3551, 3553},
                 { 3611, 3613, 3621, 3623, 3631, 3633, 3641, 3643, 3651, 3653},
                 { 3711, 3713, 3721, 3723, 3731, 3733, 3741, 3743, 3751, 3753},
                 { 3811, 3813, 3821, 3823, 3831, 3833, 3841, 3843, 3851, 3853},
                 { 3861, 3862, 3863, 3864, 3865, 3866, 3867, 3868, 3869, 3870},
                 { 3871, 3872, 3873, 3874, 3875, 3876, 3877, 3878, 3879, 3880},
                 { 3009, 3013, 3017, 3021, 3025, 3029, 3033, 3037, 3041, 3045},
                 { 1641, 1642, 1643, 1644, 1645, 1646, 1647, 1648, 1649, 1650},
                 { 3057, 3061, 3065, 3069, 3073, 3077, 3081, 3085, 3089, 3093},
                 { 1651, 1652, 1653, 1654, 1655, 1656, 1657, 1658, 1659, 1660},
                 { 4011, 4013, 4021, 4023, 4031, 4033, 4041, 4043, 4051, 4053},
                 { 4111, 4113, 4121, 4123, 4131, 4133, 4141, 4143, 4151, 4153},
                 { 4211, 4213, 4221, 4223, 4231, 4233, 4241, 4243, 4251, 4253},
                 { 4311, 4313, 4321, 4323, 4331, 4333, 4341, 4343, 4351, 4353},
                 { 4361, 4362, 4363, 4364, 4365, 4366, 4367, 4368, 4369, 4370},
                 { 4371, 4372, 4373, 4374, 4375, 4376, 4377, 4378, 4379, 4380},
                 { 1561, 1565, 1571, 1572, 1581, 1582, 0,    0,    0,    0},
                 { 8011, 8015, 8021, 8025, 8031, 8035, 8041, 8045, 8051, 8055},
                 { 8501, 8502, 8503, 8504, 8505, 8506, 8507, 8508, 8509, 8510},
                 { 8211, 8215, 8221, 8225, 8231, 8235, 8241, 8245, 8251, 8255},
                 { 8511, 8512, 8513, 8514, 8515, 8516, 8517, 8518, 8519, 8520},
                 { 7209, 7213, 7217, 7221, 7225, 7229, 7233, 7237, 7241, 7245},
                 { 7257, 7261, 7265, 7269, 7273, 7277, 7281, 7285, 7289, 7293},
                 { 7305, 7309, 7313, 7317, 7321, 7325, 7329, 7333, 7337, 7341},
                 { 7353, 7357, 7361, 7365, 7369, 7373, 7377, 7381, 7385, 7389},
                 { 8561, 8562, 8563, 8564, 8565, 8566, 8567, 8568, 8569, 8570},
                 { 8571, 8572, 8573, 8574, 8575, 8576, 8577, 8578, 8579, 8580},
                 { 8311, 8313, 8321, 8323, 8331, 8333, 8341, 8343, 8351, 8353},
                 { 8521, 8522, 8523, 8524, 8525, 8526, 8527, 8528, 8529, 8530},
                 { 8411, 8413, 8421, 8423, 8431, 8433, 8441, 8443, 8451, 8453},
                 { 8531, 8532, 8533, 8534, 8535, 8536, 8537, 8538, 8539, 8540},
                 { 7397, 7399, 7401, 7403, 7405, 7407, 7409, 7411, 7413, 7415},
                 { 7421, 7423, 7425, 7427, 7429, 7431, 7433, 7435, 7437, 7439},
                 { 7445, 7447, 7449, 7451, 7453, 7455, 7457, 7459, 7461, 7463},
                 { 7469, 7471, 7473, 7475, 7477, 7479, 7481, 7483, 7485, 7487},
                 { 8581, 8582, 8583, 8584, 8585, 8586, 8587, 8588, 8589, 8590},
                 { 8591, 8592, 8593, 8594, 8595, 8596, 8597, 8598, 8599, 8600},
                 { 7009, 7013, 7017, 7021, 7025, 7029, 7033, 7037, 7041, 7045},
                 { 8541, 8542, 8543, 8544, 8545, 8546, 8547, 8548, 8549, 8550},
                 { 7057, 7061, 7065, 7069, 7073, 7077, 7081, 7085, 7089, 7093},
                 { 8551, 8552, 8553, 8554, 8555, 8556, 8557, 8558, 8559, 8560},
                 { 7493, 7495, 7497, 7499, 7501, 7503, 7505, 7507, 7509, 7511},
                 { 7517, 7519, 7521, 7523, 7525, 7527, 7529, 7531, 7533, 7535},
                 { 7541, 7543, 7545, 7547, 7549, 7551, 7553, 7555, 7557, 7559},
                 { 7565, 7567, 7569, 7571, 7573, 7575, 7577, 7579, 7581, 7583},
                 { 8601, 8602, 8603, 8604, 8605, 8606, 8607, 8608, 8609, 8610},
                 { 8611, 8612, 8613, 8614, 8615, 8616, 8617, 8618, 8619, 8620},
                 { 8461, 8465, 8471, 8472, 8473, 8474, 0,    0,    0,    0},
                 { 9011, 9015, 9021, 9025, 9031, 9035, 9041, 9045, 9051, 9055},
                 { 9501, 9502, 9503, 9504, 9505, 9506, 9507, 9508, 9509, 9510},
                 { 9211, 9215, 9221, 9225, 9231, 9235, 9241, 9245, 9251, 9255},
                 { 9511, 9512, 9513, 9514, 9515, 9516, 9517, 9518, 9519, 9520},
                 { 7609, 7613, 7617, 7621, 7625, 7629, 7633, 7637, 7641, 7645},
                 { 7657, 7661, 7665, 7669, 7673, 7677, 7681, 7685, 7689, 7693},
                 { 7705, 7709, 7713, 7717, 7721, 7725, 7729, 7733, 7737, 7741},
                 { 7753, 7757, 7761, 7765, 7769, 7773, 7777, 7781, 7785, 7789},
                 { 9561, 9562, 9563, 9564, 9565, 9566, 9567, 9568, 9569, 9570},
                 { 9571, 9572, 9573, 9574, 9575, 9576, 9577, 9578, 9579, 9580},
                 { 9311, 9313, 9321, 9323, 9331, 9333, 9341, 9343, 9351, 9353},
                 { 9521, 9522, 9523, 9524, 9525, 9526, 9527, 9528, 9529, 9530},
                 { 9411, 9413, 9421, 9423, 9431, 9433, 9441, 9443, 9451, 9453},
                 { 9531, 9532, 9533, 9534, 9535, 9536, 9537, 9538, 9539, 9540},
                 { 7797, 7799, 7801, 7803, 7805, 7807, 7809, 7811, 7813, 7815},
                 { 7821, 7823, 7825, 7827, 7829, 7831, 7833, 7835, 7837, 7839},
                 { 7845, 7847, 7849, 7851, 7853, 7855, 7857, 7859, 7861, 7863},
                 { 7869, 7871, 7873, 7875, 7877, 7879, 7881, 7883, 7885, 7887},
                 { 9581, 9582, 9583, 9584, 9585, 9586, 9587, 9588, 9589, 9590},
                 { 9591, 9592, 9593, 9594, 9595, 9596, 9597, 9598, 9599, 9600},
                 { 7105, 7109, 7113, 7117, 7121, 7125, 7129, 7133, 7137, 7141},
                 { 9541, 9542, 9543, 9544, 9545, 9546, 9547, 9548, 9549, 9550},
                 { 7153, 7157, 7161, 7165, 7169, 7173, 7177, 7181, 7185, 7189},
                 { 9551, 9552, 9553, 9554, 9555, 9556, 9557, 9558, 9559, 9560},
                 { 7893, 7895, 7897, 7899, 7901, 7903, 7905, 7907, 7909, 7911},
                 { 7917, 7919, 7921, 7923, 7925, 7927, 7929, 7931, 7933, 7935},
                 { 7941, 7943, 7945, 7947, 7949, 7951, 7953, 7955, 7957, 7959},
                 { 7965, 7967, 7969, 7971, 7973, 7975, 7977, 7979, 7981, 7983},
                 { 9601, 9602, 9603, 9604, 9605, 9606, 9607, 9608, 9609, 9610},
                 { 9611, 9612, 9613, 9614, 9615, 9616, 9617, 9618, 9619, 9620},
                 { 9461, 9465, 9471, 9472, 9473, 9474, 0,    0,    0,    0}};

                //列の計算
                int cols = (youkaigokubun - 1) * 2 + (f_YakingensanFound ? 1 : 0);
                // The row is the 1-based block minus one, and the column is (youkaigokubun - 1) *
                // 2, plus one when f_YakingensanFound is set. For example, block 2 with
                // f_TeichoFound becomes 33, row index 32, and level 3 with the flag gives column
                // 5, that is 8506.
                bn = arr[blockId - 1, cols];
            }
            catch (Exception) { }

            // Returns a code from the table, or 0 for a support level, an unfilled cell or an
            // index outside the table.
            return bn;
        }
    }
}
