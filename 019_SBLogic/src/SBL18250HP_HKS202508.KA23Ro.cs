/*
 * Looks up a four-character code from a fixed table, choosing the row from a 1-based block id
 * shifted by a category flag and the column from YouKaigoKubun. The method first rejects the two
 * YOUSHIEN kinds. When HokenDefined.Hoken7Mode is set, it also shows a warning through the
 * inherited SET_NUM and OUT_WARNINGMSG helpers. Otherwise it offsets the block id into one of
 * three 35-row bands, fills a 105 by 5 table on every call and reads one cell. An early exit or an
 * exception both return the empty string, so an empty result means no code was produced.
 */
using System;
using System.Windows.Forms;
using System.Data.Odbc;
namespace SBLogic
{
	public partial class SBL18250HP_HKS202508 : SBLBase.SBLBaseHP_HKS202406, SBLBase.ISBLogicHP
	{
		/// <summary>
		/// blockId counts from 1 within a band of 35 rows, and YouKaigoKubun picks the column as
		/// YouKaigoKubun - 1. Of the three flags, only the first true one in the order f_kourei,
		/// f_gyoumu, f_shintai has any effect.
		/// </summary>
		private string GetServiceCode_KA23_RO_GENSAN(int blockId, int YouKaigoKubun
			, bool f_shintai, bool f_kourei, bool f_gyoumu
			)
		{
			// Stays empty unless the final lookup succeeds, so it is also the result of the early
			// return and of the catch path.
			string ret = "";
			// Set only on the Hoken7Mode warning path; it stays null otherwise.
			string msg = null;
			string[,] scode;
			int taikei_no = 0;

			try
			{
				// Checked before the flags and before the table is built, so these two kinds never
				// reach the lookup whatever blockId holds.
				if(YouKaigoKubun == SBLBase.HokenDefined.YOUSHIEN_1 || YouKaigoKubun == SBLBase.HokenDefined.YOUSHIEN_2)
					{	//要支援はエラー
						// Without Hoken7Mode the rejection is silent: the caller gets "" and no
						// message is shown.
						if(SBLBase.HokenDefined.Hoken7Mode)
						{	//介護予防と同じメッセージ
                            // msg is passed by ref to SET_NUM together with the halgo20_tmpstr5a
                            // constant, and whatever it holds afterwards is handed to
                            // OUT_WARNINGMSG.
                            SET_NUM(ref msg, SBLBase.HokenDefined.halgo20_tmpstr5a);
                            OUT_WARNINGMSG(msg);
						}

						// ret is still empty here, so the caller receives "" exactly as in the
						// exception path.
						return ret;
					}
            
				// f_kourei wins when several flags are true; when no flag is set, blockId is
				// likewise left unchanged, so the first band, with the C codes, is used in both
				// cases.
				if(f_kourei)
				{			//要介護者
					blockId = blockId;
				}
				else if(f_gyoumu)
				{			//事業対象者
					// Moves into the second band, rows 35 to 69, which hold the D codes. Example:
					// blockId 3 becomes 38 and is later read at row 37.
					blockId += 35;
				}
				else if(f_shintai)
				{			//身体合併症対象者
					// Moves into the third band, rows 70 to 104, which hold the E codes; this is
					// reached only when both f_kourei and f_gyoumu are false.
					blockId += 70;
				}
            
            
				// Rebuilt on every call. The row index is blockId - 1 after the band offset, and
				// the column index is YouKaigoKubun - 1. Each band of 35 rows repeats the same
				// layout, with only the leading letter changing.
				scode = new string[105,5];
			
				// Rows 0 to 21 of each band run through consecutive codes, five per row, from 201
				// up to 310.
				scode[ 0,0] = "C201";  scode[ 0,1] = "C202";  scode[ 0,2] = "C203";  scode[ 0,3] = "C204";  scode[ 0,4] = "C205";
				scode[ 1,0] = "C206";  scode[ 1,1] = "C207";  scode[ 1,2] = "C208";  scode[ 1,3] = "C209";  scode[ 1,4] = "C210";
				scode[ 2,0] = "C211";  scode[ 2,1] = "C212";  scode[ 2,2] = "C213";  scode[ 2,3] = "C214";  scode[ 2,4] = "C215";
				scode[ 3,0] = "C216";  scode[ 3,1] = "C217";  scode[ 3,2] = "C218";  scode[ 3,3] = "C219";  scode[ 3,4] = "C220";
				scode[ 4,0] = "C221";  scode[ 4,1] = "C222";  scode[ 4,2] = "C223";  scode[ 4,3] = "C224";  scode[ 4,4] = "C225";
				scode[ 5,0] = "C226";  scode[ 5,1] = "C227";  scode[ 5,2] = "C228";  scode[ 5,3] = "C229";  scode[ 5,4] = "C230";
				scode[ 6,0] = "C231";  scode[ 6,1] = "C232";  scode[ 6,2] = "C233";  scode[ 6,3] = "C234";  scode[ 6,4] = "C235";
				scode[ 7,0] = "C236";  scode[ 7,1] = "C237";  scode[ 7,2] = "C238";  scode[ 7,3] = "C239";  scode[ 7,4] = "C240";
				scode[ 8,0] = "C241";  scode[ 8,1] = "C242";  scode[ 8,2] = "C243";  scode[ 8,3] = "C244";  scode[ 8,4] = "C245";
				scode[ 9,0] = "C246";  scode[ 9,1] = "C247";  scode[ 9,2] = "C248";  scode[ 9,3] = "C249";  scode[ 9,4] = "C250";
				scode[10,0] = "C251";  scode[10,1] = "C252";  scode[10,2] = "C253";  scode[10,3] = "C254";  scode[10,4] = "C255";
				scode[11,0] = "C256";  scode[11,1] = "C257";  scode[11,2] = "C258";  scode[11,3] = "C259";  scode[11,4] = "C260";
				scode[12,0] = "C261";  scode[12,1] = "C262";  scode[12,2] = "C263";  scode[12,3] = "C264";  scode[12,4] = "C265";
				scode[13,0] = "C266";  scode[13,1] = "C267";  scode[13,2] = "C268";  scode[13,3] = "C269";  scode[13,4] = "C270";
				scode[14,0] = "C271";  scode[14,1] = "C272";  scode[14,2] = "C273";  scode[14,3] = "C274";  scode[14,4] = "C275";
				scode[15,0] = "C276";  scode[15,1] = "C277";  scode[15,2] = "C278";  scode[15,3] = "C279";  scode[15,4] = "C280";
				scode[16,0] = "C281";  scode[16,1] = "C282";  scode[16,2] = "C283";  scode[16,3] = "C284";  scode[16,4] = "C285";
				scode[17,0] = "C286";  scode[17,1] = "C287";  scode[17,2] = "C288";  scode[17,3] = "C289";  scode[17,4] = "C290";
				scode[18,0] = "C291";  scode[18,1] = "C292";  scode[18,2] = "C293";  scode[18,3] = "C294";  scode[18,4] = "C295";
				scode[19,0] = "C296";  scode[19,1] = "C297";  scode[19,2] = "C298";  scode[19,3] = "C299";  scode[19,4] = "C300";
				scode[20,0] = "C301";  scode[20,1] = "C302";  scode[20,2] = "C303";  scode[20,3] = "C304";  scode[20,4] = "C305";
				scode[21,0] = "C306";  scode[21,1] = "C307";  scode[21,2] = "C308";  scode[21,3] = "C309";  scode[21,4] = "C310";
				// Rows 22 to 27 repeat the codes of rows 16 to 21. So blockId 23 and blockId 17
				// both give C281 in column 0.
				scode[22,0] = "C281";  scode[22,1] = "C282";  scode[22,2] = "C283";  scode[22,3] = "C284";  scode[22,4] = "C285";
				scode[23,0] = "C286";  scode[23,1] = "C287";  scode[23,2] = "C288";  scode[23,3] = "C289";  scode[23,4] = "C290";
				scode[24,0] = "C291";  scode[24,1] = "C292";  scode[24,2] = "C293";  scode[24,3] = "C294";  scode[24,4] = "C295";
				scode[25,0] = "C296";  scode[25,1] = "C297";  scode[25,2] = "C298";  scode[25,3] = "C299";  scode[25,4] = "C300";
				scode[26,0] = "C301";  scode[26,1] = "C302";  scode[26,2] = "C303";  scode[26,3] = "C304";  scode[26,4] = "C305";
				scode[27,0] = "C306";  scode[27,1] = "C307";  scode[27,2] = "C308";  scode[27,3] = "C309";  scode[27,4] = "C310";
				// Rows 28 and 29 continue with 311 to 320, and rows 30 and 31 repeat those same
				// codes.
				scode[28,0] = "C311";  scode[28,1] = "C312";  scode[28,2] = "C313";  scode[28,3] = "C314";  scode[28,4] = "C315";
				scode[29,0] = "C316";  scode[29,1] = "C317";  scode[29,2] = "C318";  scode[29,3] = "C319";  scode[29,4] = "C320";
				scode[30,0] = "C311";  scode[30,1] = "C312";  scode[30,2] = "C313";  scode[30,3] = "C314";  scode[30,4] = "C315";
				scode[31,0] = "C316";  scode[31,1] = "C317";  scode[31,2] = "C318";  scode[31,3] = "C319";  scode[31,4] = "C320";
				// The last three rows of each band hold one code across all five columns, so for
				// blockId 33 to 35 YouKaigoKubun does not change the result as long as it stays
				// between 1 and 5.
				scode[32,0] = "C321";  scode[32,1] = "C321";  scode[32,2] = "C321";  scode[32,3] = "C321";  scode[32,4] = "C321";
				scode[33,0] = "C322";  scode[33,1] = "C322";  scode[33,2] = "C322";  scode[33,3] = "C322";  scode[33,4] = "C322";
				scode[34,0] = "C323";  scode[34,1] = "C323";  scode[34,2] = "C323";  scode[34,3] = "C323";  scode[34,4] = "C323";
				// Start of the D band. It matches the C band row for row, so a D row index is the
				// C row with the same number plus 35 (C201 at row 0, D201 at row 35).
				scode[35,0] = "D201";  scode[35,1] = "D202";  scode[35,2] = "D203";  scode[35,3] = "D204";  scode[35,4] = "D205";
				scode[36,0] = "D206";  scode[36,1] = "D207";  scode[36,2] = "D208";  scode[36,3] = "D209";  scode[36,4] = "D210";
				scode[37,0] = "D211";  scode[37,1] = "D212";  scode[37,2] = "D213";  scode[37,3] = "D214";  scode[37,4] = "D215";
				scode[38,0] = "D216";  scode[38,1] = "D217";  scode[38,2] = "D218";  scode[38,3] = "D219";  scode[38,4] = "D220";
				scode[39,0] = "D221";  scode[39,1] = "D222";  scode[39,2] = "D223";  scode[39,3] = "D224";  scode[39,4] = "D225";
				scode[40,0] = "D226";  scode[40,1] = "D227";  scode[40,2] = "D228";  scode[40,3] = "D229";  scode[40,4] = "D230";
				scode[41,0] = "D231";  scode[41,1] = "D232";  scode[41,2] = "D233";  scode[41,3] = "D234";  scode[41,4] = "D235";
				scode[42,0] = "D236";  scode[42,1] = "D237";  scode[42,2] = "D238";  scode[42,3] = "D239";  scode[42,4] = "D240";
				scode[43,0] = "D241";  scode[43,1] = "D242";  scode[43,2] = "D243";  scode[43,3] = "D244";  scode[43,4] = "D245";
				scode[44,0] = "D246";  scode[44,1] = "D247";  scode[44,2] = "D248";  scode[44,3] = "D249";  scode[44,4] = "D250";
				scode[45,0] = "D251";  scode[45,1] = "D252";  scode[45,2] = "D253";  scode[45,3] = "D254";  scode[45,4] = "D255";
				scode[46,0] = "D256";  scode[46,1] = "D257";  scode[46,2] = "D258";  scode[46,3] = "D259";  scode[46,4] = "D260";
				scode[47,0] = "D261";  scode[47,1] = "D262";  scode[47,2] = "D263";  scode[47,3] = "D264";  scode[47,4] = "D265";
				scode[48,0] = "D266";  scode[48,1] = "D267";  scode[48,2] = "D268";  scode[48,3] = "D269";  scode[48,4] = "D270";
				scode[49,0] = "D271";  scode[49,1] = "D272";  scode[49,2] = "D273";  scode[49,3] = "D274";  scode[49,4] = "D275";
				scode[50,0] = "D276";  scode[50,1] = "D277";  scode[50,2] = "D278";  scode[50,3] = "D279";  scode[50,4] = "D280";
				scode[51,0] = "D281";  scode[51,1] = "D282";  scode[51,2] = "D283";  scode[51,3] = "D284";  scode[51,4] = "D285";
				scode[52,0] = "D286";  scode[52,1] = "D287";  scode[52,2] = "D288";  scode[52,3] = "D289";  scode[52,4] = "D290";
				scode[53,0] = "D291";  scode[53,1] = "D292";  scode[53,2] = "D293";  scode[53,3] = "D294";  scode[53,4] = "D295";
				scode[54,0] = "D296";  scode[54,1] = "D297";  scode[54,2] = "D298";  scode[54,3] = "D299";  scode[54,4] = "D300";
				scode[55,0] = "D301";  scode[55,1] = "D302";  scode[55,2] = "D303";  scode[55,3] = "D304";  scode[55,4] = "D305";
				scode[56,0] = "D306";  scode[56,1] = "D307";  scode[56,2] = "D308";  scode[56,3] = "D309";  scode[56,4] = "D310";
				scode[57,0] = "D281";  scode[57,1] = "D282";  scode[57,2] = "D283";  scode[57,3] = "D284";  scode[57,4] = "D285";
				scode[58,0] = "D286";  scode[58,1] = "D287";  scode[58,2] = "D288";  scode[58,3] = "D289";  scode[58,4] = "D290";
				scode[59,0] = "D291";  scode[59,1] = "D292";  scode[59,2] = "D293";  scode[59,3] = "D294";  scode[59,4] = "D295";
				scode[60,0] = "D296";  scode[60,1] = "D297";  scode[60,2] = "D298";  scode[60,3] = "D299";  scode[60,4] = "D300";
				scode[61,0] = "D301";  scode[61,1] = "D302";  scode[61,2] = "D303";  scode[61,3] = "D304";  scode[61,4] = "D305";
				scode[62,0] = "D306";  scode[62,1] = "D307";  scode[62,2] = "D308";  scode[62,3] = "D309";  scode[62,4] = "D310";
				scode[63,0] = "D311";  scode[63,1] = "D312";  scode[63,2] = "D313";  scode[63,3] = "D314";  scode[63,4] = "D315";
				scode[64,0] = "D316";  scode[64,1] = "D317";  scode[64,2] = "D318";  scode[64,3] = "D319";  scode[64,4] = "D320";
				scode[65,0] = "D311";  scode[65,1] = "D312";  scode[65,2] = "D313";  scode[65,3] = "D314";  scode[65,4] = "D315";
				scode[66,0] = "D316";  scode[66,1] = "D317";  scode[66,2] = "D318";  scode[66,3] = "D319";  scode[66,4] = "D320";
				scode[67,0] = "D321";  scode[67,1] = "D321";  scode[67,2] = "D321";  scode[67,3] = "D321";  scode[67,4] = "D321";
				scode[68,0] = "D322";  scode[68,1] = "D322";  scode[68,2] = "D322";  scode[68,3] = "D322";  scode[68,4] = "D322";
				scode[69,0] = "D323";  scode[69,1] = "D323";  scode[69,2] = "D323";  scode[69,3] = "D323";  scode[69,4] = "D323";
				// Start of the E band, at offset 70, with the same layout again.
				scode[70,0] = "E201";  scode[70,1] = "E202";  scode[70,2] = "E203";  scode[70,3] = "E204";  scode[70,4] = "E205";
				scode[71,0] = "E206";  scode[71,1] = "E207";  scode[71,2] = "E208";  scode[71,3] = "E209";  scode[71,4] = "E210";
				scode[72,0] = "E211";  scode[72,1] = "E212";  scode[72,2] = "E213";  scode[72,3] = "E214";  scode[72,4] = "E215";
				scode[73,0] = "E216";  scode[73,1] = "E217";  scode[73,2] = "E218";  scode[73,3] = "E219";  scode[73,4] = "E220";
				scode[74,0] = "E221";  scode[74,1] = "E222";  scode[74,2] = "E223";  scode[74,3] = "E224";  scode[74,4] = "E225";
				scode[75,0] = "E226";  scode[75,1] = "E227";  scode[75,2] = "E228";  scode[75,3] = "E229";  scode[75,4] = "E230";
				scode[76,0] = "E231";  scode[76,1] = "E232";  scode[76,2] = "E233";  scode[76,3] = "E234";  scode[76,4] = "E235";
				scode[77,0] = "E236";  scode[77,1] = "E237";  scode[77,2] = "E238";  scode[77,3] = "E239";  scode[77,4] = "E240";
				scode[78,0] = "E241";  scode[78,1] = "E242";  scode[78,2] = "E243";  scode[78,3] = "E244";  scode[78,4] = "E245";
				scode[79,0] = "E246";  scode[79,1] = "E247";  scode[79,2] = "E248";  scode[79,3] = "E249";  scode[79,4] = "E250";
				scode[80,0] = "E251";  scode[80,1] = "E252";  scode[80,2] = "E253";  scode[80,3] = "E254";  scode[80,4] = "E255";
				scode[81,0] = "E256";  scode[81,1] = "E257";  scode[81,2] = "E258";  scode[81,3] = "E259";  scode[81,4] = "E260";
				scode[82,0] = "E261";  scode[82,1] = "E262";  scode[82,2] = "E263";  scode[82,3] = "E264";  scode[82,4] = "E265";
				scode[83,0] = "E266";  scode[83,1] = "E267";  scode[83,2] = "E268";  scode[83,3] = "E269";  scode[83,4] = "E270";
				scode[84,0] = "E271";  scode[84,1] = "E272";  scode[84,2] = "E273";  scode[84,3] = "E274";  scode[84,4] = "E275";
				scode[85,0] = "E276";  scode[85,1] = "E277";  scode[85,2] = "E278";  scode[85,3] = "E279";  scode[85,4] = "E280";
				scode[86,0] = "E281";  scode[86,1] = "E282";  scode[86,2] = "E283";  scode[86,3] = "E284";  scode[86,4] = "E285";
				scode[87,0] = "E286";  scode[87,1] = "E287";  scode[87,2] = "E288";  scode[87,3] = "E289";  scode[87,4] = "E290";
				scode[88,0] = "E291";  scode[88,1] = "E292";  scode[88,2] = "E293";  scode[88,3] = "E294";  scode[88,4] = "E295";
				scode[89,0] = "E296";  scode[89,1] = "E297";  scode[89,2] = "E298";  scode[89,3] = "E299";  scode[89,4] = "E300";
				scode[90,0] = "E301";  scode[90,1] = "E302";  scode[90,2] = "E303";  scode[90,3] = "E304";  scode[90,4] = "E305";
				scode[91,0] = "E306";  scode[91,1] = "E307";  scode[91,2] = "E308";  scode[91,3] = "E309";  scode[91,4] = "E310";
				scode[92,0] = "E281";  scode[92,1] = "E282";  scode[92,2] = "E283";  scode[92,3] = "E284";  scode[92,4] = "E285";
				scode[93,0] = "E286";  scode[93,1] = "E287";  scode[93,2] = "E288";  scode[93,3] = "E289";  scode[93,4] = "E290";
				scode[94,0] = "E291";  scode[94,1] = "E292";  scode[94,2] = "E293";  scode[94,3] = "E294";  scode[94,4] = "E295";
				scode[95,0] = "E296";  scode[95,1] = "E297";  scode[95,2] = "E298";  scode[95,3] = "E299";  scode[95,4] = "E300";
				scode[96,0] = "E301";  scode[96,1] = "E302";  scode[96,2] = "E303";  scode[96,3] = "E304";  scode[96,4] = "E305";
				scode[97,0] = "E306";  scode[97,1] = "E307";  scode[97,2] = "E308";  scode[97,3] = "E309";  scode[97,4] = "E310";
				scode[98,0] = "E311";  scode[98,1] = "E312";  scode[98,2] = "E313";  scode[98,3] = "E314";  scode[98,4] = "E315";
				scode[99,0] = "E316";  scode[99,1] = "E317";  scode[99,2] = "E318";  scode[99,3] = "E319";  scode[99,4] = "E320";
				scode[100,0] = "E311";  scode[100,1] = "E312";  scode[100,2] = "E313";  scode[100,3] = "E314";  scode[100,4] = "E315";
				scode[101,0] = "E316";  scode[101,1] = "E317";  scode[101,2] = "E318";  scode[101,3] = "E319";  scode[101,4] = "E320";
				scode[102,0] = "E321";  scode[102,1] = "E321";  scode[102,2] = "E321";  scode[102,3] = "E321";  scode[102,4] = "E321";
				scode[103,0] = "E322";  scode[103,1] = "E322";  scode[103,2] = "E322";  scode[103,3] = "E322";  scode[103,4] = "E322";
				scode[104,0] = "E323";  scode[104,1] = "E323";  scode[104,2] = "E323";  scode[104,3] = "E323";  scode[104,4] = "E323";
				
				// YouKaigoKubun values 1 to 5 give columns 0 to 4; any other value indexes outside
				// the second dimension and throws.
				taikei_no = YouKaigoKubun - 1;
				// Worked example: blockId 3 with f_gyoumu and YouKaigoKubun 2 reads scode[37,1],
				// which is D212. Rows are range-checked only by the array itself. A blockId above
				// 35 in the C or D band therefore reads into the following band (blockId 36 with
				// f_kourei gives row 35, D201). An exception, and so "", happens only when blockId
				// - 1 falls outside 0 to 104.
				ret = scode[blockId - 1,taikei_no];
            
			}
			catch(Exception ex)
			{
				// Any exception, such as an out-of-range index, ends up here and its text is
				// discarded. Because ret was not assigned, "" is returned and nothing is shown to
				// the user.
				ex.ToString();
			}

			// Reached both after a successful lookup and after the catch block.
			return ret;
		}
	}
}
