/*
 * Adds pre-phase adjustments to insurance calculation records for the rule set that starts at
 * STARTDATE_202410, run as logic 0-998 in the SBPHASE_BEFORE10 phase. CalcHP_Core runs on a
 * qualifying record and then calls a fixed series of passes that loop over the PHALGO_STRUCT
 * record range. The passes are care-facility logic tagging, start-date and selection comment
 * conversion, logic tagging for hobetu 628 and 728, base-up add-on tagging, and code replacement.
 * Replacement is driven by a static conversion table and by logics 6555, 6556 and 6507. The passes
 * act on the shared hoken records in the order CalcHP_Core calls them.
 */
using SBLBase;
using SailBoatLib;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Data;

namespace SBLogic
{
	/// <summary>
	/// 2410算定対応SBL－ＨＰ
	/// </summary>
	[ClassInterfaceAttribute(ClassInterfaceType.None)]
	[AutomationProxyAttribute(false)]
	public class SBL998BeforeHP_HKS202410 : SBLBaseHP_HKS202406, ISBLogicHP
	{
		#region 医療情報変換定義
		/// <summary>
		/// 医療情報変換表
		/// 　Id3NcodeConvTable のitem   [Id3]:グループコード [Ncode]:コード [ReplId3]:置き換え後のグループコード [ReplNcode]:置き換え後のコード
		/// </summary>
		private void InitIryoJohoConv()
		{
			// Each entry maps a group code and code to their replacement, and ReplaceIryoJoho
			// looks records up here; for example, a record with group 2 and code 1054 becomes
			// group 2, code 1078. The table is a static field, so entries added here are shared by
			// all instances.
			IryoJohoConv.Add(new Id3NcodeConvElem(1,    2021,     1,         2022));

			IryoJohoConv.Add(new Id3NcodeConvElem(2,    1054,     2,         1078));

			IryoJohoConv.Add(new Id3NcodeConvElem(2,    1055,     2,         1079));

			IryoJohoConv.Add(new Id3NcodeConvElem(4,    20367,    4,         20368));

			IryoJohoConv.Add(new Id3NcodeConvElem(4,    20369,    4,         20374));
		}
		#endregion
		//自分が判定するロジック
		private string[] MyLogic = new string[] { "0-998" };
		//ForwardSupport対応パラメータ
		private string[] MyReadPast = new string[] { };
		//自分の処理するフェーズ
		private short MySBPhase = SBLBase.HokenDefined.SBPHASE_BEFORE10;


		//デフォルトコンストラクタ
		public SBL998BeforeHP_HKS202410()
		{
			// Fills the static conversion table before any calculation reads it.
			InitIryoJohoConv();
		}

		//外部クラスから呼ばれているロジック一覧
		public override uint[] GetLogicsHP()
		{
			// MyLogic's single entry "0-998" is handed to ParseMyLogic to produce the logic
			// numbers this class answers for.
			return ParseMyLogic( MyLogic );
		}

		//外部クラスから呼ばれているForwardSupport対応パラメータ
		public override string[] ReadPast()
		{
			// An empty array, so no past data is requested.
			return MyReadPast;
		}


		public override void Init( object[] oVT )
		{
			base.Init( oVT );
		}

		public override long STARTDATE()
		{
			// Overrides only the start date; the end date is left as the base class sets it.
			return STARTDATE_202410;
		}

		public override long ENDDATE()
		{
			return base.ENDDATE();
		}

		public override short SBPhase()
		{
			return MySBPhase;
		}

		public override void CalcHP( int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf )
		{
			base.CalcHP( AlgoHandle, AlgoRec, Algologic, Algo_Hoken_if_buf );
		}

		//Dictionaryの初期化
		private void InitAppendYJList()
		{
			// The dictionary is static, so once it has been filled, later calls leave it as it is.
			if ( AppendYJList.Count > 0 )
			{
				return;
			}

			AppendYJList["6250404"] = 16716;

		}



		//算定ロジックはここに記述する
		protected override void CalcHP_Core()
		{
			// In Hoken7Mode, records marked id_hogai 1 are skipped. Otherwise the passes run only
			// when rec is the record that LOCATE_LC finds for this logic across R_ALL, so the
			// range-wide loops below run once per parent instead of once per child.
			if ( HokenDefined.Hoken7Mode == true )
			{
				if ( hoken[rec].id_hogai == 1 )
				{
					return;
				}
			}
			else
			{
				//親レコードのみで走らせる
				if ( LOCATE_LC( HokenDefined.R_ALL, logic ) != rec )
				{
					return;
				}
			}

			// Each pass below loops over the whole record range itself rather than working on rec
			// alone.
			KaigoRouken();
			InitAppendYJList();
			KaishibiToAndFromSentakuComment();
            Corona628728();

			BaseupKasan();
            ReplaceIryoJoho();
            ReplaceIryoDX();
			ReplaceIryoDXIgakukanri();

			// Runs last, after every replacement and insertion above.
			ProcessSenteiRyoyou_AddComment( true );
		}

		/// <summary>
		/// Tags records with logic 14959, but only when the person holds care-facility logic 10075
		/// or 10076.
		/// </summary>
		private void KaigoRouken()
		{
			if ( IsKaigoRoukenHeisetsu() || IsKaigoRoukenSonota() )
			{
				// Starts true for 10075. It can also switch on part way through the loop, and once
				// on it stays on for the later records.
				bool bDisableKaishibi = IsKaigoRoukenHeisetsu();
				for( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
				{
					bool bEntry = false;
					int oya_rec = OYA_REC( i );
                    // A record qualifies if it is a first visit, revisit, guidance, category 9,
                    // anything from NAIHUKU through 13, or an injection, or if its parent's id_3
                    // is 71.
                    if ( hoken[i].id_1 == HokenDefined.SHOSHIN || hoken[i].id_1 == HokenDefined.SAISHIN || hoken[i].id_1 == HokenDefined.SHIDOU || hoken[i].id_1 == 9 || (hoken[i].id_1 >= HokenDefined.NAIHUKU && hoken[i].id_1 <= 13) || hoken[i].id_1 == HokenDefined.CHUSHA || hoken[oya_rec].id_3 == 71 )
					{
						// The entry is set unless 16203 is present at level 8. When the flag is
						// off, 16202 at level 8 also blocks it.
						if ( bDisableKaishibi || HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_LC( i, 16202u, 8 ) ) )
						{
							if ( HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_LC( i, 16203u, 8 ) ) )
							{
								bEntry = true;
							}
						}

						// Injections get a second route: lacking 5449 at level 6 sets the entry
						// even if the 16202/16203 check failed.
						if ( hoken[i].id_1 == HokenDefined.CHUSHA )
						{
							if ( HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_LC( i, 5449u, 6 ) ) )
							{
								bEntry = true;
							}
						}

                        //適用外であればココで除外する。
                        if( hoken[i].id_1 >= HokenDefined.NAIHUKU && hoken[i].id_1 <= 13 )
                        {
                            // Fetches the record's code as a string and drops the entry when it
                            // begins with any YJList prefix; for example, a code starting "4219"
                            // matches "421".
                            string ss = HokenDefined.HC07.GetKuKcode( hoken[i].SHOCHI_ID3(), hoken[i].SHOCHI_NCODE(), hoken[i].SHOCHI_SEQ() );
                            foreach( var item in YJList )
                            {
								if ( ss.StartsWith( item ) )
								{
									bEntry = false;
									break;
								}
							}
						}
					}

					// Because && binds before ||, this reads as (flag and 16204) or 16205, so
					// 16205 at level 8 turns the flag on by itself. The flag is set after record i
					// has been judged, so it affects only the records that follow.
					if (bDisableKaishibi && HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 16204u, 8))
                        || HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 16205u, 8)))
					{
						bDisableKaishibi = true;
					}

					if ( bEntry == true )
					{
						ADD_LOGIC_TO_HOKEN_STRUCT( i, 14959 );
					}
				}
			}
		}

		/// <summary>
		/// Holds two independent passes. One is gated by the SBL_REPLACE_KAISHIBI_TO_SENTAKUCOMMENT
		/// setting, and the other runs only outside Hoken7Mode.
		/// </summary>
		private void KaishibiToAndFromSentakuComment()
		{
			//選択理由が開始日理由になっている場合、開始日理由に変換する。
			if ( HokenDefined.GS.SBL_REPLACE_KAISHIBI_TO_SENTAKUCOMMENT == 1 )
			{
				for ( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
				{
					if ( hoken[i].id_hogai != 1 )
					{
						if ( SHOCHI_ID3( i ) == 194 )
						{
							if ( SHOCHI_NCODE( i ) == 0 )
							{
								//開始日理由か？
								int CommentSeq;
								int CommentSikibetsu;
								// Only records with group 194 and code 0 that carry a start-date
								// selection comment are considered; the comment's sequence and
								// identifier come back through the out arguments.
								if ( HasKaishibiSentakuComment( i, out CommentSeq, out CommentSikibetsu ) == true )
								{
									if ( HOKEN_NOT_EXIST( SearchSentakuCommentInShohou( i, CommentSeq, CommentSikibetsu ) ) )
									{
										// When the prescription side holds no matching selection
										// comment, the record is replaced through logic 992 and
										// marked delete_sareta.
										ReplaceKaishibiToSentakuComment( i, 992u, CommentSeq, CommentSikibetsu );
										hoken[i].status.delete_sareta = 1;
									}
								}
							}
						}
					}
				}
			}

			if ( !HokenDefined.Hoken7Mode )
			{
				//対象傷病名コメント処理
				for ( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
				{
					//対象傷病名コメント存在しているか？
					if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, 19151u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
					{
						// Proceeds only when the record carries 19151 and no group 194, code 0
						// record is found at level 6, so a second comment is not inserted.
						if ( HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_CODE( i, 194, 0, 0, 6, 0, 0, 0 ,0 , HokenDefined.R_MUKOU_MUSHI_REC ) ) )
						{
							//開始日欄記載コメントを回収する
							string s = hoken[i].id_6_c_str;

							// Reads the number between "id=" and the next comma, then the number
							// between "nc=" and its comma; the text "id=12,nc=345," gives tanto 12
							// and code 345. A missing marker, a missing comma or a non-numeric
							// value ends processing for this record.
							int cp = s.IndexOf( "id=" );
							if ( cp != -1 )
							{
								int k = s.IndexOf( ",", cp );

								if ( k != -1 )
								{
									int tanto = 0;

									string ss = s.Substring( cp + 3, k - cp - 3 );
									if ( int.TryParse( ss, out tanto ) == true )
									{
										cp = s.IndexOf( "nc=" );
										if ( cp != -1 )
										{
											k = s.IndexOf( ",", cp );

											if ( k != -1 )
											{
												int code = 0;

												ss = s.Substring( cp + 3, k - cp - 3 );
												if ( int.TryParse( ss, out code ) == true )
												{
													try
													{
														int CommentTanto;
														int CommentCode;
														// The insert happens only when both parsed numbers
														// equal those that HasKaishibiSentakuCommentInShohou
														// reports.
														if( HasKaishibiSentakuCommentInShohou( i, out CommentTanto, out CommentCode ) == true )
														{
															if ( tanto == CommentTanto && code == CommentCode )
															{
																System.DateTime dt = new DateTime();

																//日付を取得
																s = hoken[i].id_6_c_str;

																// Year, month and day are the text before '>' in the
																// second, third and fourth pieces after splitting on
																// '<'. With fewer than four pieces, dt keeps the
																// default DateTime value.
																string[] th = s.Split( '<' );
																if ( th.GetLength(0) >= 4 )
																{
																	string yyyy = th[1].Substring( 0, th[1].IndexOf( ">" ) );
																	string mm = th[2].Substring( 0, th[2].IndexOf( ">" ) );
																	string dd = th[3].Substring( 0, th[3].IndexOf( ">" ) );

																	int year;
																	int month;
																	int day;

																	// A failed parse leaves 0, which makes new DateTime
																	// throw, and a missing '>' makes Substring throw.
																	// Either exception reaches the empty catch below,
																	// and no record is inserted.
																	int.TryParse( yyyy, out year );
																	int.TryParse( mm, out month );
																	int.TryParse( dd, out day );

																	dt = new DateTime( year, month, day );
																}

																//選択理由
																int oya = OYA_REC( i );
																int newrec = ( i + 1 );

																// Requests a new record just after record i, passing
																// the parent's group and code and then 194, 0, 0;
																// oya and newrec are passed by ref and may be
																// changed by the call. The loop re-reads
																// MI_SBL_GET_RANGE on each pass, so the inserted
																// record lies inside the range still being walked.
																HokenDefined.SBLF.MI_SBL_INSERT_NOREDO( PHALGO_STRUCT(), ref oya, 992u, ref newrec, SHOCHI_ID3( oya ), SHOCHI_NCODE( oya ), 194, 0, 0 );

																hoken[newrec].status.make_de_tukurareta = 0;

																//生成したレコードは削除不可状態で生成
																hoken[newrec].status.delete_sareta = 1;

																//生成したレコードの単位は時刻
																hoken[newrec].id_10_seikyu = (byte)HokenDefined.TANNI_JIKOKU;

																//生成したレコードに日付を設定する
																HokenDefined.HC07.SetDate( PHALGO_STRUCT(), newrec, dt.Year, dt.Month, dt.Day, 1 );

															}
														}
													}
													catch
													{
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
		}

        /// <summary>
        /// Gives logic 5981 to records whose hobetu is 628. For a hobetu 728 record, it gives 5981
        /// to the records sharing its comeh_no, record i included, except those with id_3 120 and
        /// those already holding 5981 at level 8.
        /// </summary>
        private void Corona628728()
        {
			for ( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
			{
				if ( GET_HOBETU( i ) == 628 )
				{
					ADD_LOGIC_TO_HOKEN_STRUCT( i, 5981 );
				}
				else if ( GET_HOBETU( i ) == 728 )
				{
					//同一comeh_noでid3=120でない項目にロジックを付与
					uint comeh_no = hoken[i].comeh_no;

					// This inner scan covers the whole range for each 728 record, so the cost
					// grows with the square of the record count.
					for ( int j = 0; j < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); j++ )
					{
						if ( hoken[j].comeh_no == comeh_no 
							&& SHOCHI_ID3( j ) != 120
                            && HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_LC(j, 5981u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
                        {
							ADD_LOGIC_TO_HOKEN_STRUCT( j, 5981 );
						}
					}
				}
			}
		}

		private void BaseupKasan()
		{
			for ( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
			{
				// Only records holding 16458 at level 8 are examined.
				if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, 16458u, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
				{
					// Only the LogicNum of each pair is read below.
					LogicPair ipCheck = new LogicPair( 2047u, 14943u );

					LogicPair ipCheck2 = new LogicPair( 2044u, 14943u );

					LogicPair ipCheck3 = new LogicPair( 2051u, 18543u );

					LogicPair ipCheck4 = new LogicPair( 2051u, 18544u );


					// For the first and second pairs, 16461 is added when the logic exists at
					// level 8 and also matches at level 4 with 208 as the extra argument. The two
					// pairs are checked separately, so ADD_LOGIC_TO_HOKEN_STRUCT is called once
					// for each pair that matches.
					if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
					{
						if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck.LogicNum, 4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
						{
 							ADD_LOGIC_TO_HOKEN_STRUCT( i, 16461 );
						}
					}

					if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck2.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
					{
						if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck2.LogicNum, 4, 0, 0, 0, 208, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
						{
							ADD_LOGIC_TO_HOKEN_STRUCT( i, 16461 );
						}
					}

					// Adding 16462 needs the fourth pair's logic at level 8 and no match for the
					// third pair's logic at level 5.
					if ( HOKEN_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck4.LogicNum, 8, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) 
						&& HOKEN_NOT_EXIST( SBL_SEARCH_1_BY_LC( i, ipCheck3.LogicNum, 5, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC ) ) )
					{
						ADD_LOGIC_TO_HOKEN_STRUCT( i, 16462 );
					}
				}
			}
		}



		//介護老人保健施設（併設）の場合
		private bool IsKaigoRoukenHeisetsu()
		{
			// Scans the cp.ho_ct insurance entries, reading ten logic slots for each into In_Data,
			// and returns true at the first 10075. IsKaigoRoukenSonota runs the same search for
			// 10076.
			CPerson cp = new CPerson();
			Array In_Data = new uint[10];

			for( int i = 0; i < cp.ho_ct; i++ )
			{
				HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC( PHALGO_STRUCT(), i, ref In_Data );
				for( int j = 0; j < 10; j++ )
				{
					if ( (uint)In_Data.GetValue( j ) == 10075u )
					{
						return true;
					}
				}

			}

			return false;
		}

		private bool IsKaigoRoukenSonota()
		{
			CPerson cp = new CPerson();
			Array In_Data = new uint[10];

			for( int i = 0; i < cp.ho_ct; i++ )
			{
				HokenDefined.HC07.FI_GET_NUM_PERSON_HONAME_HOLOGIC( PHALGO_STRUCT(), i, ref In_Data );
				for( int j = 0; j < 10; j++ )
				{
					if ( (uint)In_Data.GetValue( j ) == 10076u )
					{
						return true;
					}
				}

			}

			return false;
		}



        /// <summary>
        /// Runs only in Hoken7Mode, and returns early when CHECK_KEISAN_HANNI reports the
        /// calculation date within the range from 0 to STARTDATE_202412.
        /// </summary>
        public void ReplaceIryoJoho()
        {
			if (!HokenDefined.Hoken7Mode)
			{
				return;
			}

            if ( CHECK_KEISAN_HANNI( GET_KEISAN_DATE(), 0L, STARTDATE_202412 ))
            {
                return;
            }

			for ( int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE( PHALGO_STRUCT() ); i++ )
			{
				int replId3;
				int replNcode;
				// A record must have id_hogai 0, a comeh_no no smaller than the value make_cvisit
				// builds here, and a match in the conversion table; Match returns the replacement
				// group and code.
				if ( hoken[i].id_hogai == 0 && hoken[i].comeh_no >= make_cvisit( 2024, 12, 1 ) 
                    && IryoJohoConv.Match( SHOCHI_ID3( i ), SHOCHI_NCODE( i ), out replId3, out replNcode ) )
				{
					ADD_LOGIC_TO_HOKEN_STRUCT( i, 992 );
					// Logic 992 is attached before ReplaceItem2 is called with 992. Because i is
					// passed by ref, the call may move the loop index.
					HokenDefined.HC07.ReplaceItem2( PHALGO_STRUCT(), ref i, 992, RET_HO_FLAG(), replId3, replNcode, 0 );
				}
			}
		}

		#region 医療DX対応 診療情報提供料
		/// <summary>
		/// Re-selects among codes 2026, 2036 and 2037 in group 1 according to which logic the
		/// record holds, checking 6555, 6556 and then 6507 at level 6.
		/// </summary>
		public void ReplaceIryoDX()
		{
			for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
			{
				if (hoken[i].id_hogai == 0)
				{
					int replId3 = 1;
					int replNcode = 0;
					if (SHOCHI_ID3(i) == 1)
					{
						if (SHOCHI_NCODE(i) == 2026 || 
							SHOCHI_NCODE(i) == 2036 ||
							SHOCHI_NCODE(i) == 2037 )
						{
							bool bReplace = false;
							if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6555u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{
								replNcode = 2036;
							}
							else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6556u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{
								replNcode = 2037;
							}
							else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6507u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{ 
								replNcode = 2026;
							}
							// replNcode stays 0 when none of the three logics is present, so
							// nothing changes. For example, a 2026 record holding 6555 becomes
							// 2036, while a 2036 record holding 6555 is left as it is.
							if (replNcode > 0 && SHOCHI_NCODE(i) != replNcode)
							{ 
								bReplace = true;
							}

							if (bReplace)
							{
								ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
								HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i, 992, RET_HO_FLAG(), replId3, replNcode, 0);
							}
						}
					}
				}
			}
		}
		#endregion

		#region 医療DX対応 情報提供料(A)
		/// <summary>
		/// Applies the same selection as ReplaceIryoDX to group 4: 6555 picks 20376, 6556 picks
		/// 20377 and 6507 picks 20371, and only a different code triggers the replacement.
		/// </summary>
		public void ReplaceIryoDXIgakukanri()
		{
			for (int i = 0; i < HokenDefined.SBLF.MI_SBL_GET_RANGE(PHALGO_STRUCT()); i++)
			{
				if (hoken[i].id_hogai == 0)
				{
					int replId3 = 4;
					int replNcode = 0;
					if (SHOCHI_ID3(i) == 4)
					{
						if (SHOCHI_NCODE(i) == 20371 ||
							SHOCHI_NCODE(i) == 20376 ||
							SHOCHI_NCODE(i) == 20377)
						{
							bool bReplace = false;
							if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6555u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{
								replNcode = 20376;
							}
							else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6556u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{
								replNcode = 20377;
							}
							else if (HOKEN_EXIST(SBL_SEARCH_1_BY_LC(i, 6507u, 6, 0, 0, 0, 0, HokenDefined.R_MUKOU_MUSHI_REC)))
							{
								replNcode = 20371;
							}
							if (replNcode > 0 && SHOCHI_NCODE(i) != replNcode)
							{
								bReplace = true;
							}

							if (bReplace)
							{
								ADD_LOGIC_TO_HOKEN_STRUCT(i, 992);
								HokenDefined.HC07.ReplaceItem2(PHALGO_STRUCT(), ref i, 992, RET_HO_FLAG(), replId3, replNcode, 0);
							}
						}
					}
				}
			}
		}
		#endregion

		//例外リスト
		private static string[] YJList = new string[]
		{
			"421",
			"422",
			"423",
			"424",
			"429",
			"3999412",
			"3999413",
			"3999427",
			"3999425",
			"6399407",
			"6399402",
			"6399408",
			"6399406",
			"6399422",
			"6399416",
			"6399420",
			"6399419",
			"6250",
		};

		/// <summary>
		/// Filled with a single entry by InitAppendYJList.
		/// </summary>
		private static System.Collections.Generic.Dictionary<string, int> AppendYJList = new System.Collections.Generic.Dictionary<string, int>();
		
		//変換表
		private static Id3NcodeConvTable IryoJohoConv = new Id3NcodeConvTable();
	}
}
