/*
 * Adds entries to the current record's visit, or asks the user to add them, depending on which
 * entries already exist. CheckTokuteiShikkan looks for an earlier 2337 or 2333 entry and turns the
 * prompt into a replace warning when one is found. It then drops conflicting 2006 entries and
 * queues one of three kinds through QUERYMAKE_SETLOC2. CheckShouniCounsel queues up to two entries
 * from age, existing entries and a disease check. GairaiBaseUpSantei detects the insurance kind,
 * adds a main line and then one sub-line per table present, with IsInputBaseup choosing between an
 * option and a user prompt.
 */
using System;
using SBLBase;
using iAR2;


namespace SBLogic {
	public partial class SBL998HP_HKS202406 : SBLBaseHP_HKS202406, ISBLogicHP {
		/// <summary>特定疾患療養管理算どちらかひとつ</summary>
		public void CheckTokuteiShikkan(int ShounikaGairai_loc) {
			if( !HO_FLAG() ) return;
			// shou_counsel_kirikae_confirm stays 1 unless an earlier entry is found. At -1 it
			// negates the kind passed to QUERYMAKE_SETLOC2 (4, 3 or 2 become -4, -3 or -2) and
			// makes each Format call pass two arguments.
			int td_loc, _tk_loc, shou_counsel_kirikae_confirm=1;
      int[] YMD = new int[6];
			string msg = "項目「{0}」";
			string msg_count = null;
      string mslMsg4User = "";
			// Takes a 2337 hit from the first search, else from the second; if both miss, the same
			// two searches run with 2333.
			td_loc = SBL_SEARCH_1_BY_LC( rec, 2337u, 2, 0, 80, 0, 208, 0,0,0,0,0);
			_tk_loc = SBL_SEARCH_1_BY_LC( rec, 2337u, 5, 0,0,0,0, R_MUKOU_MUSHI_REC,0,0,0,0);
			HOKEN_IF( HOKEN_NOT_EXIST(td_loc) && HOKEN_EXIST(_tk_loc));
			SET_NUM( ref td_loc, _tk_loc );
			HOKEN_END_IF();
			HOKEN_IF( HOKEN_NOT_EXIST(td_loc));
			SET_NUM( ref td_loc, SBL_SEARCH_1_BY_LC( rec, 2333u,2,0,80,0,208, 0,0,0,0,0));
			SET_NUM( ref _tk_loc, SBL_SEARCH_1_BY_LC( rec, 2333u,5,0,0,0,0, 0,0,0,0,0));
			HOKEN_IF( HOKEN_NOT_EXIST(td_loc) && HOKEN_EXIST(_tk_loc));
			SET_NUM( ref td_loc, _tk_loc );
			HOKEN_END_IF();
			HOKEN_END_IF();
			HOKEN_IF( HOKEN_EXIST(td_loc));
		  	// Statements between HOKEN_IF and HOKEN_END_IF are ordinary C#, not skipped by those
		  	// calls, so this block checks HO_FLAG() itself.
		  	if( HO_FLAG() ) {
		    	re_cvisit( hoken[td_loc].comeh_no, out YMD[0],out YMD[1],out YMD[2]);
		      	// The doubled braces survive this Format as {0} and {1}, so the text still takes
		      	// item names later; the visit date shows the year as YMD[0] plus 1900.
		      	msg = "当月の[{0}/{1}/{2}]に項目「{3}」が既に入力されてます。\n" +
		            "項目「{{0}}」を入力すると\n" +
		            "[{4}/{5}/{6}]の項目「{7}」が\n" +
                "月末のレセプト計算時に非算定になります。\n\n" +
		            "項目「{{1}}」";
		      	string tokutei = HC07.GetKU_NAME(PHALGO_STRUCT(),td_loc);
		      	mslMsg4User = string.Format( msg, YMD[0]+1900, YMD[1],YMD[2],tokutei,YMD[0]+1900, YMD[1], YMD[2], tokutei);
		      	msg = mslMsg4User;
				shou_counsel_kirikae_confirm = -1;
			}
			HOKEN_END_IF();
			// Because && binds tighter than ||, this reads as (MI_SBL_HAS_HOKENSHURUI for 4 false
			// and not SEIHO_AGE70OVER) or CHECK_KEISAN_HANNI true.
			HOKEN_IF( !SBLF.MI_SBL_HAS_HOKENSHURUI(PHALGO_STRUCT(),4) && !SEIHO_AGE70OVER( rec ) 
				|| CHECK_KEISAN_HANNI( GET_KEISAN_DATE(), H1804_START_DATE, KEISAN_END_DATE));
			if( !NoMsg_TokuteiSikkan ) {
				int kcount=0, tk_haba, cm_dd, tmp, _cm_loc=0;
				float kday;
				bool aa, bb;
				// A kcount of 2 or more rules out every queue below.
				SBL_COUNT_SUM_LC(  rec, new uint[]{1600u, 0u},
				    7,2,0,80,0,208,0,out kcount,out kday);
				_cm_loc = 0;
				// With CheckHokenChigai at 1 the SAME_ID_KO search is used, at 2 the plain search
				// is narrowed by R_SAME_HOKEN3, and otherwise it runs unnarrowed.
				if(CheckHokenChigai(rec) == 1) {
					td_loc = SBL_SEARCH_1_BY_LC_SAME_ID_KO( rec,2006u,2,-1,144,0,0,0,0,0,0,0);
				}
				else{
					if(CheckHokenChigai(rec) == 2) {
						_cm_loc = R_SAME_HOKEN3;
					}
					td_loc = SBL_SEARCH_1_BY_LC( rec,2006u,2,-1,144,0,0,_cm_loc,0,0,0,0);
				}
				// A 6164 entry clears both kcount and td_loc; a 6166 entry clears only kcount.
				HOKEN_IF( HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,6164u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0)));
				SET_NUM( ref kcount, 0);
				SET_NUM( ref td_loc, NOT_EXIST );
				HOKEN_ELSE_IF( HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,6166u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0)) );
				SET_NUM( ref kcount, 0 );
				HOKEN_END_IF();
				// -1 leaves the queued entry's shinryouka as is; any other value is copied into it
				// after QUERYMAKE_SETLOC2.
				tk_haba = -1;
				cm_dd = LOCATE_LC(R_1RAIIN, 1001u );
				// td_loc blocks queueing only if some 2006 entry lacks a 5924 entry in R_1SHOHOU;
				// when every one has it, or none is returned, td_loc is cleared.
				if( HOKEN_EXIST(td_loc)) {
				aa = true;
				System.Array tokureRouteList = new int[1];
				int tokureRouteIndex = SBL_SEARCH_BY_LC( rec, 2006u,2,-1,144,0,0,0,0,0,0,0,ref tokureRouteList);
				for( tmp = 0; tmp < tokureRouteIndex; tmp += 1 ) {
					HOKEN_IF(  !HOKEN_EXIST(LOCATE_LC_FROM_LOC(R_1SHOHOU,(int)tokureRouteList.GetValue(tmp),5924u))  );
					SET_NUM( ref aa, false );
					HOKEN_END_IF();
					if( !aa ) {
						break;
					}
					HOKEN_IF(  !HOKEN_EXIST(LOCATE_LC_FROM_LOC(R_1SHOHOU,(int)tokureRouteList.GetValue(tmp),5924u))  );
					SET_NUM( ref aa, false );
					HOKEN_END_IF();
					if( !aa ) {
						break;
					}
				}
				HOKEN_IF( aa );
				SET_NUM( ref td_loc, NOT_EXIST );
				HOKEN_END_IF();
				}
				// This 2006 entry is dropped when it carries 5924 and its shinryouka differs from
				// the current record's, or from the 1001 entry's; in that second case tk_haba
				// keeps the 1001 entry's shinryouka.
				_cm_loc = SBL_SEARCH_1_BY_LC( rec, 2006u,5,0,0,0,0,0, 0,0,0,0);
				if( HOKEN_EXIST(_cm_loc)) {
					HOKEN_IF( !( hoken[_cm_loc].shinryouka == hoken[rec].shinryouka));
					HOKEN_IF( HOKEN_EXIST(LOCATE_LC_FROM_LOC(R_1SHOHOU,_cm_loc,5924u)));
					SET_NUM( ref _cm_loc, NOT_EXIST );
					HOKEN_END_IF();
					HOKEN_END_IF();
					if( HOKEN_EXIST(_cm_loc) && HOKEN_EXIST(cm_dd)) {
						HOKEN_IF( !( hoken[_cm_loc].shinryouka == hoken[cm_dd].shinryouka));
						HOKEN_IF( HOKEN_EXIST(LOCATE_LC_FROM_LOC(R_1SHOHOU,_cm_loc,5924u)));
						SET_NUM( ref _cm_loc, NOT_EXIST );
						SET_NUM( ref tk_haba, hoken[cm_dd].shinryouka);
						HOKEN_END_IF();
						HOKEN_END_IF();
					}
				}
				// bb needs kcount below 2, no surviving td_loc or _cm_loc, none of the listed
				// codes, the option or CanTokuteiShikkanSantei, no 1618 or 1624 entry, and no
				// ShounikaGairai_loc.
				if ( kcount < 2 && !HOKEN_EXIST(td_loc) 
						&& !HOKEN_EXIST(_cm_loc) && HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC( 
						rec,2214u,2,0,80,0,96,R_MUKOU_MUSHI_REC,0,0,0,0)) 
						&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,6090u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0))
						&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,2824u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0))
						&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,14111u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0))
						&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,14792u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0))
					   ) {
					aa = ( GS.SBL_NOSHOW_TOKUTEI_WITHZAITAKU == 0 || CanTokuteiShikkanSantei() );
					if(aa && HOKEN_NOT_EXIST(
							SBL_SEARCH_1_BY_LC_ARRAY( rec, 
														new uint[] { 1618u, 1624u, 0u },
														2,0,80,0,96,R_MUKOU_MUSHI_REC,0,0,0,0)) 
						&& HOKEN_NOT_EXIST(ShounikaGairai_loc) 
					   ) {
						bb = true;
					} else {
						bb = false;
					}
				} else {
					bb = false;
				}
					HOKEN_IF( bb );
					// Kind 4 with RYOYO3 when BYOUIN_OR_SHINRYOU is HALGO_BYOUIN and 6089 exists,
					// kind 3 with RYOYO2 for HALGO_BYOUIN without 6001, otherwise kind 2 with
					// RYOYO1.
					HOKEN_IF(BYOUIN_OR_SHINRYOU == HALGO_BYOUIN 
						&& HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,6089u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0)));
					if( HO_FLAG() ) {
						// The text inside the range differs from the text outside it;
						// SBL_NUM_MESSAGEBOX adds a message-number prefix.
						HOKEN_IF( CHECK_KEISAN_HANNI( GET_KEISAN_DATE(), H1804_START_DATE, KEISAN_END_DATE));
						if( HO_FLAG() ) {
							// At 1 the prompt has one placeholder; at -1 the warning keeps {0} and
							// {1}, so the same name fills both.
							if( shou_counsel_kirikae_confirm == 1)
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:69 ":"") + msg, halgo15_tmpstr52);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:69 ":"") + msg, halgo15_tmpstr52, halgo15_tmpstr52);
						}
						HOKEN_ELSE();
						if( HO_FLAG() ) {
							if( shou_counsel_kirikae_confirm == 1 )
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:15 ":"") + msg, halgo15_tmpstr01);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:15 ":"") + msg, halgo15_tmpstr01, halgo15_tmpstr01);
						}
						HOKEN_END_IF();
					}
					QUERYMAKE_SETLOC2( R_1RAIIN, MANSEI_1, 4 * shou_counsel_kirikae_confirm, 
						msg_count, (long)GETTEN_CODE(MANSEI_1,4,0,TEN_TOKUTEISIKKAN_RYOYO3()), 
						out _tk_loc);
					// The shinryouka copy happens only when QUERYMAKE_SETLOC2 returned a location.
					if( HO_FLAG() && HOKEN_EXIST(_tk_loc) && tk_haba != -1 ) {
					hoken[_tk_loc].shinryouka = (byte)tk_haba;
					}
					HOKEN_ELSE_IF( BYOUIN_OR_SHINRYOU == HALGO_BYOUIN 
						&& HOKEN_NOT_EXIST(SBL_SEARCH_1_BY_LC(rec,6001u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0)));
					if( HO_FLAG() ) {
						HOKEN_IF( CHECK_KEISAN_HANNI( GET_KEISAN_DATE(), H1804_START_DATE, KEISAN_END_DATE));
						if( HO_FLAG() ){
							if( shou_counsel_kirikae_confirm == 1 )
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:70 ":"") + msg, halgo15_tmpstr53);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:70 ":"") + msg, halgo15_tmpstr53, halgo15_tmpstr53);
						}
						HOKEN_ELSE();
						if( HO_FLAG() ){
							if( shou_counsel_kirikae_confirm == 1)
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:16 ":"") + msg, halgo15_tmpstr0);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:16 ":"") + msg, halgo15_tmpstr0, halgo15_tmpstr0);
						}
						HOKEN_END_IF();
					}
					QUERYMAKE_SETLOC2( R_1RAIIN, MANSEI_1, 3 * shou_counsel_kirikae_confirm, 
						msg_count, (long)GETTEN_CODE(MANSEI_1,3,0,TEN_TOKUTEISIKKAN_RYOYO2()), 
						out _tk_loc);
					if( HO_FLAG() && HOKEN_EXIST(_tk_loc) && tk_haba != -1 ) {
					hoken[_tk_loc].shinryouka = (byte)tk_haba;
					}
					HOKEN_ELSE();
					if( HO_FLAG() ){
						HOKEN_IF(CHECK_KEISAN_HANNI( GET_KEISAN_DATE(), H1804_START_DATE, KEISAN_END_DATE));
						if( HO_FLAG() ){
							if( shou_counsel_kirikae_confirm == 1 )
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:71 ":"") + msg, halgo15_tmpstr54);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:71 ":"") + msg, halgo15_tmpstr54, halgo15_tmpstr54);
						}
						HOKEN_ELSE();
						if( HO_FLAG() ){
							if( shou_counsel_kirikae_confirm == 1 )
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:17 ":"") + msg, halgo15_tmpstr1);
							else
								msg_count=string.Format( (GS.SBL_NUM_MESSAGEBOX?"SBLogic:998:17 ":"") + msg, halgo15_tmpstr1, halgo15_tmpstr1);
						}
						HOKEN_END_IF();
					}
					QUERYMAKE_SETLOC2( R_1RAIIN, MANSEI_1, 2 * shou_counsel_kirikae_confirm, 
						msg_count, (long)GETTEN_CODE(MANSEI_1,2,0,TEN_TOKUTEISIKKAN_RYOYO1()), 
						out _tk_loc);
					if( HO_FLAG() && HOKEN_EXIST(_tk_loc) && tk_haba != -1 ) {
					hoken[_tk_loc].shinryouka = (byte)tk_haba;
					}
					HOKEN_END_IF();
				HOKEN_END_IF();
			}
			HOKEN_END_IF();
		}
		/// <summary>
		/// The two queues are independent: the first needs G_ShouniCounselAutoInsert, no 1601
		/// entry, an age below 15 (14 passes, 15 fails) and an 8010 entry; the second needs no 2010
		/// entry, no ShounikaGairai_loc and a matching disease.
		/// </summary>
		public void CheckShouniCounsel(int ShounikaGairai_loc, int sick_flag) {
			if( !HO_FLAG() )
				return;
			//小児外来小児加算
			HOKEN_IF( G_ShouniCounselAutoInsert && !HOKEN_EXIST( SBL_SEARCH_1_BY_LC( rec,1601u, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0) ) 
				&& hoken[rec].NENREI() < 15 && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec,8010u,5,0,0,0,0,R_MUKOU_MUSHI_REC,0,0,0,0)));
			QUERYMAKE2( R_1RAIIN, 25, 0,halgo15_tmpstr48, GETTEN_CODE(25,0,0,0));
			HOKEN_END_IF();
			int _ety = SBL_SEARCH_1_BY_LC( rec, 2010u, 2, 0, 80, 0, 96, 0, 0, 0, 0, 0);
			HOKEN_IF( !HOKEN_EXIST(_ety) && HOKEN_NOT_EXIST(ShounikaGairai_loc) );
			// A zero sick_flag leaves the mask at SICK_UIRUSU alone.
			HOKEN_IF(SBLF.MI_SBL_HAS_DISEASE(PHALGO_STRUCT(), hoken[rec].HOK_COMEH_NO(), (SICK_UIRUSU|sick_flag)));
			QUERYMAKE2( R_CAL_1M, UIRUSU, 1, halgo15_tmpstr10, GETTEN_CODE(UIRUSU,1,0,TEN_UIRUS1()));
			HOKEN_END_IF();
			HOKEN_END_IF();
		}

    /// <summary>入力忘れベースアップの保険患者再算定チェック
    /// オプションで保険者種別に関係なく算定出来るように</summary>
    private bool IsInputBaseup(int id3,int ncode){
      // A nonzero option adds the line without asking; otherwise any nonzero CHECK_USER answer
      // counts as yes.
      if( GS202406.SBL_JIDOU_GAIRAI_BASEUP != 0) return true;
      if(CHECK_USER(GetKUName(id3,ncode)) != 0) return true;
      return false;
    }

    /// <summary>外来入力忘れべースアップ算定</summary>
    /// <remarks>
    /// １．産業保健
    /// ２．ハンセン病
    /// ３．健保と自保
    /// 共済は国民健保としているのでそのまま
    /// </remarks>
    public void GairaiBaseUpSantei(){
      if(!Hoken7Mode) return;
    	
      // 保険の取得
    	bool bKenpo = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1000, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bKokuho = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1001, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bJibo = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 1025, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bKyosai = HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 16459, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	// These flags say whether each main line is already present and decide which sub-lines the
    	// loop adds.
    	bool bScInfo1 = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 1, 2027, 0, 4, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bScInfo2 = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 2, 1080, 0, 4, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bScInfo35_1 = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 35, 1357, 0, 4, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	bool bScInfo35_2 = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 35, 1358, 0, 4, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    	
    	// 健康保険(短10、入外ベット数、中長期特掲含む)
    	bKenpo = bKenpo 
    			| HOKEN_EXIST(SBL_SEARCH_1_BY_LC_ARRAY(rec, new uint[]{2324, 16732, 0}, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
    			
    			
    	// 第4表から厚労省コードを取得する
    	if(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, 6546, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
    	{
				// 健保４表を参照
				if(bKenpo)
				{
					// 算定情報に入力された保険の再判定
					if(!bScInfo1 && IsInputBaseup(1, 2027))
					{
						// 健康保険主情報行入力
						CHECKANDMAKE(R_1RAIIN, 1, 2027, GetKUName(1, 2027), GETTEN_CODE(1, 2027, 0, 0));
						bScInfo1 = true;
					}
				}
				// 国保、共済を参照
				else if(bKokuho || bKyosai)
				{
					// Reached only when bKenpo is false, so bKenpo takes precedence; bKokuho and
					// bKyosai share the (2, 1080) line.
					if(!bScInfo2 && IsInputBaseup(2, 1080))
					{
						CHECKANDMAKE(R_1RAIIN, 2, 1080, GetKUName(2, 1080), GETTEN_CODE(2, 1080, 0, 0));
						bScInfo2 = true;
					}
				}
				// 産保もしくはハンセン病を参照
				else if(bJibo && !bScInfo35_1 && !bScInfo35_2)
				{
					// ユーザー選択で産業保健かハンセン病を入力する
					// メッセージ作成
					string Scsangyo = GetKUName(35, 1357);	// 産保
					string Schanse = GetKUName(35, 1358);	// ハンセン病
					string sMessage = Scsangyo + "を算定しますか？" +
						"算定する場合は「はい」、算定しない場合は「いいえ」、" + Schanse + "を算定する場合は「切替」を押してください。";
					// Only IDYES and IDRETRY add a line; any other answer adds none, so no 35
					// sub-lines follow unless one was already present.
					int iLoc = CHECK_USER_KIRIKAE2(sMessage);
					if(iLoc != 0)
					{
						if(iLoc == IDYES)
						{
							CHECKANDMAKE(R_1RAIIN, 35, 1357, GetKUName(35, 1357), GETTEN_CODE(35, 1357, 0, 0));
							bScInfo35_1 = true;
						}
						else if(iLoc == IDRETRY)
						{
							CHECKANDMAKE(R_1RAIIN, 35, 1358, GetKUName(35, 1358), GETTEN_CODE(35, 1358, 0, 0));
							bScInfo35_2 = true;
						}
					}
				}
			}
			// 第1~8表
			for(int i = 7; i >= 0; i--)
			{
				// その表の情報有り
				if(HOKEN_EXIST(SBL_SEARCH_1_BY_LC(rec, (uint)(6547 + i), 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0)))
				{
					// 健康保険
					if(bScInfo1)
					{
						// 対象算定情報を親行から検索
						bool bFind = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 1, 2028 + i, 0, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
						if(!bFind && IsInputBaseup(1, 2028 + i))
						{
							CHECKANDMAKE(R_1RAIIN, 1, 2028 + i, GetKUName(1, 2028 + i), GETTEN_CODE(1, 2028 + i, 0, 0));
						}
					}
					// 国保、共済
					if(bScInfo2)
					{
						// 対象算定情報を親行から検索
						bool bFind = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 2, 1081 + i, 0, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
						// The flags are checked independently, so a record holding both main lines
						// gets both sub-lines.
						if(!bFind && IsInputBaseup(2, 1081 + i))
						{
							CHECKANDMAKE(R_1RAIIN, 2, 1081 + i, GetKUName(2, 1081 + i), GETTEN_CODE(2, 1081 + i, 0, 0));
						}
					}
					// 産保かハンセン病
					if(bScInfo35_1 || bScInfo35_2)
					{
						// 対象算定情報を親行から検索
						bool bFind = HOKEN_EXIST(SBL_SEARCH_1_BY_CODE(rec, 35, 1360 + i, 0, 5, 0, 0, 0, 0, R_MUKOU_MUSHI_REC, 0, 0, 0, 0));
						if(!bFind && IsInputBaseup(35, 1360 + i))
						{
							CHECKANDMAKE(R_1RAIIN, 35, 1360 + i, GetKUName(35, 1360 + i), GETTEN_CODE(35, 1360 + i, 0, 0));
						}
					}
				}
			}
		}
	}
}
