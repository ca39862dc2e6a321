/*
 * Holds a static lookup table that maps dispensing fee codes to two classification values, one per
 * column. Both getters call Init the first time either of them runs, guarded by bInit, and then
 * share the same table. Each getter filters the table on the code and reads its own column from
 * the first matching row. A code that is not in the table gives 0. The private constructor means
 * the class is only used through its static members.
 */
using System.Linq;

namespace RecednChecker
{
	#region 調剤基本料と計量調剤加算
    /// <summary>
    /// 調剤基本料と計量調剤加算の調剤情報レコード内の調剤料のリストを扱います。
    /// </summary>
	public class JikaAndKeiryoKasan
	{
		/// <summary>
		/// 要素外からアクセスされないように
		/// </summary>
		private JikaAndKeiryoKasan() { }

		#region Init		************************************************
		/// <summary>
		/// 初期化
		/// </summary>
		private static void Init()
		{
			// The columns are typed int so that the (int) casts in both getters succeed. The
			// column name dencd must match the name used in the Select filter strings.
			dt.Columns.Add( "jika_and_keiryo", typeof( int ) );
			dt.Columns.Add( "dencd", typeof( int ) );
			dt.Columns.Add( "naiton_and_gaiyo", typeof( int ) );
			// Each row holds: first-column value, code, second-column value. Every row whose first
			// value is 2 carries 1 or 2 in the last column. For example,
			// GetNaitonAndGaiyo(430001670) returns 2.
			dt.Rows.Add( new object[] { 2,			430001070, 1 } );
			dt.Rows.Add( new object[] { 2,			430001170, 1 } );
			dt.Rows.Add( new object[] { 2,			430001270, 1 } );
			dt.Rows.Add( new object[] { 2,			430001370, 1 } );
			dt.Rows.Add( new object[] { 2,			430001470, 1 } );
			dt.Rows.Add( new object[] { 2,			430001570, 1 } );
			dt.Rows.Add( new object[] { 2,			430001670, 2 } );
			dt.Rows.Add( new object[] { 2,			430001770, 2 } );
			dt.Rows.Add( new object[] { 2,			430001870, 2 } );
			dt.Rows.Add( new object[] { 2,			430001970, 1 } );
			dt.Rows.Add( new object[] { 2,			430002070, 1 } );
			dt.Rows.Add( new object[] { 2,			430002170, 1 } );
			dt.Rows.Add( new object[] { 2,			430002270, 1 } );
			dt.Rows.Add( new object[] { 2,			430002370, 1 } );
			dt.Rows.Add( new object[] { 2,			430002470, 1 } );
			dt.Rows.Add( new object[] { 2,			430002570, 2 } );
			dt.Rows.Add( new object[] { 2,			430002670, 2 } );
			dt.Rows.Add( new object[] { 2,			430002770, 2 } );
			// Every row from here down has 1 in the first column and 0 in the last, so
			// GetNaitonAndGaiyo returns 0 for these codes, the same as for an unknown code.
			dt.Rows.Add( new object[] { 1,			430002870, 0 } );
			dt.Rows.Add( new object[] { 1,			430002970, 0 } );
			dt.Rows.Add( new object[] { 1,			430003270, 0 } );
			dt.Rows.Add( new object[] { 1,			430003370, 0 } );
			dt.Rows.Add( new object[] { 1,			430003470, 0 } );
			dt.Rows.Add( new object[] { 1,			430003570, 0 } );
			dt.Rows.Add( new object[] { 1,			430003670, 0 } );
			dt.Rows.Add( new object[] { 1,			430003770, 0 } );
			dt.Rows.Add( new object[] { 1,			430003870, 0 } );
			dt.Rows.Add( new object[] { 1,			430003970, 0 } );
			dt.Rows.Add( new object[] { 1,			430004070, 0 } );
			dt.Rows.Add( new object[] { 1,			430004170, 0 } );
			// The flag is set only after all columns and rows exist. If the public flag is reset
			// to false, the next call runs Init again, and DataTable.Columns.Add throws on the
			// duplicate column name.
			bInit = true;
		}
		#endregion
		#region Static Public		********************************************
		/// <summary>
		/// Select句で対象のレコードを取得し、jika_and_keiryoを取得する
		/// </summary>
		/// <param name="dencd">レセプト電算処理用コード</param>
		/// <returns>調基料加(1:入院／2:外来),計量調剤加算(3:入院、4:外来)</returns>
		public static int GetJikaAndKeiryo( int dencd )
		{
			// Builds the table lazily, so the first call of either getter pays the setup cost.
			if ( bInit == false )
			{
				Init();
			}
			// For code 430001070 the filter is "dencd=430001070", which compares numbers because
			// the column is int. Each code appears once in the table, so the first row is the only
			// match.
			System.Data.DataRow[] rows = dt.Select( "dencd=" + dencd.ToString() );
			if ( rows.Length == 0 )
			{
				// An unknown code returns 0, a value outside the 1–4 range given in the return
				// description.
				return 0;
			}
			else
			{
				return (int)rows[0]["jika_and_keiryo"];
			}
		}
		/// <summary>
		/// Select句で対象のレコードを取得し、naiton_and_gaiyoを取得する
		/// </summary>
		/// <param name="dencd">レセプト電算処理用コード</param>
		/// <returns>1:内服、2:外用、0:対象外</returns>
		public static int GetNaitonAndGaiyo( int dencd )
		{
			if ( bInit == false )
			{
				Init();
			}
			// Uses the same lookup as GetJikaAndKeiryo and differs only in the column it reads.
			System.Data.DataRow[] rows = dt.Select( "dencd=" + dencd.ToString() );
			if ( rows.Length == 0 )
			{
				// An unknown code returns 0, the same value the table stores for first-column-1
				// rows, so the caller cannot tell the two cases apart.
				return 0;
			}
			else
			{
				return (int)rows[0]["naiton_and_gaiyo"];
			}
		}
		#endregion

		#region フィールド	************************************************
		/// <summary>
		/// Select文を作成するためのデータテーブル
		/// </summary>
		private static System.Data.DataTable dt = new System.Data.DataTable();
		/// <summary>
		/// 初期化を行っていない場合はfalse
		/// </summary>
		public static bool bInit = false;
		#endregion
	}
	#endregion
}
