using System;

namespace SBAddCmt
{
	/// <summary>
	/// Every member goes through late binding with InvokeMember, so a misspelled member name or a
	/// wrong argument type fails only at run time, not at compile time.
	/// </summary>
	public class DealObject : IDisposable
	{
		//続柄ドキュメントオブジェクト用
		private object deal;
		private System.Type tDeal;

		/// <summary>
		///続柄ドキュメントオブジェクトのコンストラクタ
		/// </summary>
		public DealObject()
		{
			// The component is found by ProgID at run time, so it must be registered on the
			// machine; if it is not, CreateObject throws.
			this.deal = Microsoft.VisualBasic.Interaction.CreateObject("DrsDealObjectDll.Document");
			this.tDeal = this.deal.GetType();
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ dbfName（SET）
		///データファイルの識別子を指定
		/// </summary>
		/// <param name="dbfName"></param>
		public void SetdbfName(System.Int16 dbfName)
		{
			// The argument is boxed as Int16, so the component receives a 16-bit integer; pass the
			// same width the component expects.
			this.tDeal.InvokeMember("dbfName", System.Reflection.BindingFlags.SetProperty, null, this.deal, new Object[] {dbfName});
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ ndxName（SET）
		///検索キーとなるインデックスを指定
		/// </summary>
		/// <param name="ndxName"></param>
		public void SetndxName(System.String ndxName)
		{
			this.tDeal.InvokeMember("ndxName", System.Reflection.BindingFlags.SetProperty, null, this.deal, new Object[] {ndxName});
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド CreateRowset
		///指定したインデックスを使用して、
		/// Rowsetを作成
		/// </summary>
		/// <param name="indexname"></param>
		/// <returns></returns>
		public System.Int16 CreateRowset(System.String indexname)
		{
			// The casts assume the component returns a 16-bit value; a value of any other boxed
			// type makes the unboxing cast throw InvalidCastException.
			return ((System.Int16 )(this.tDeal.InvokeMember("CreateRowset", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, new Object[] {indexname})));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ recnum（SET）
		///１度にデータベースに問合わせにいくレコードの件数を指定
		/// </summary>
		/// <param name="Maxrec"></param>
		public void SetMaxrec(System.Int16 Maxrec)
		{
			// The component property is named recnum even though this method is named SetMaxrec;
			// keep the string as it stands.
			this.tDeal.InvokeMember("recnum", System.Reflection.BindingFlags.SetProperty, null, this.deal, new Object[] {Maxrec});
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ expandDO（SET）
		///若返りなどに関し、続柄から根拠データを
		///逐次検索するかどうかを指定
		/// </summary>
		/// <param name="expandDO"></param>
		public void SetexpandDO(System.Int16 expandDO)
		{
			this.tDeal.InvokeMember("expandDO", System.Reflection.BindingFlags.SetProperty, null, this.deal, new Object[] {expandDO});
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド OpenDbf
		///データベースのオープン
		/// </summary>
		/// <returns></returns>
		public System.Int16 OpenDbf()
		{
			return ((System.Int16 )(this.tDeal.InvokeMember("OpenDbf", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド ReadFromDB
		///続柄コードに一致した最初のレコードを
		///データベースから読み込む
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public System.Int16 ReadFromDB(System.String key)
		{
			// Reads only the first record whose relationship code matches key; use MoveNext to
			// reach any further rows.
			return ((System.Int16 )(this.tDeal.InvokeMember("ReadFromDB", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, new Object[] {key})));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド MoveTop
		///現在のRowsetの最初のレコードを求める
		/// </summary>
		public void MoveTop()
		{
			this.tDeal.InvokeMember("MoveTop", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, null);
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド MoveNext
		///Rowまたはcacheにある続柄データの次のレコードを読み込む
		/// </summary>
		/// <returns></returns>
		public System.Int16 MoveNext()
		{
			// The returned status is the only way to tell when stepping has gone past the last
			// row, so callers should check it on every call.
			return ((System.Int16 )(this.tDeal.InvokeMember("MoveNext", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド IsOpenDbf
		///データベースのopen状態を調べる
		/// </summary>
		/// <returns></returns>
		public System.Int16 IsOpenDbf()
		{
			return ((System.Int16 )(this.tDeal.InvokeMember("IsOpenDbf", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト メソッド CloseDbf
		///データベースをクローズする
		/// </summary>
		/// <returns></returns>
		public System.Int16 CloseDbf()
		{
			return ((System.Int16 )(this.tDeal.InvokeMember("CloseDbf", System.Reflection.BindingFlags.InvokeMethod, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ ID（GET）
		///識別子を取る
		/// </summary>
		/// <returns></returns>
		public System.Int16 GetID()
		{
			return ((System.Int16 )(this.tDeal.InvokeMember("ID", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ ncode（GET）
		///SKの続柄コードを取る
		/// </summary>
		/// <returns></returns>
		public System.Int32 Getncode()
		{
			 // ncode is unboxed as Int32 while most other results are Int16; each cast must match
			 // the exact boxed type the component returns.
			 return ((System.Int32 )(this.tDeal.InvokeMember("ncode", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ tagString（GET）
		///続柄タグを取る
		/// </summary>
		/// <returns></returns>
		public System.String GettagString()
		{
			// May return null if the component yields no value, because a null reference passes
			// the cast to String.
			return ((System.String )(this.tDeal.InvokeMember("tagString", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ dvisit（GET）
		///適用日を取る
		/// </summary>
		/// <returns></returns>
		public System.Int32 Getdvisit()
		{
			return ((System.Int32 )(this.tDeal.InvokeMember("dvisit", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ kdata（GET）
		///続柄のキャプションを取る
		/// </summary>
		/// <returns></returns>
		public System.String Getkdata()
		{
			 return ((System.String )(this.tDeal.InvokeMember("kdata", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

		/// <summary>
		///続柄ドキュメントオブジェクト プロパティ changeFlag（GET）
		///SKの属性変更の有無を取る
		/// </summary>
		/// <returns></returns>
		public System.Int16 GetChangeFlag()
		{
			return ((System.Int16)(this.tDeal.InvokeMember("changeFlag", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

	    /// <summary>
	    ///続柄ドキュメントオブジェクト プロパティ tagShozokuKeyValue（GET）
		///続柄タグの所属フィールド値を取る
	    /// </summary>
	    /// <returns></returns>
		public System.Int32 GettagShozokuKeyValue()
		{
			 return ((System.Int32 )(this.tDeal.InvokeMember("tagShozokuKeyValue", System.Reflection.BindingFlags.GetProperty, null, this.deal, null)));
		}

	    /// <summary>
	    ///続柄ドキュメントオブジェクト プロパティ TagMasterCacheMode（SET）
		///続柄タグマスターのメモリー保持のON/OFFを指定
	    /// </summary>
	    /// <param name="val"></param>
		public void SetTagMasterCacheMode(System.Int16 val)
		{
			this.tDeal.InvokeMember("TagMasterCacheMode", System.Reflection.BindingFlags.SetProperty, null, this.deal, new Object[] {val});
		}

		/// <summary>
		///リソースの解放
		/// </summary>
		public void Dispose()
		{
			// ReleaseComObject drops this wrapper's reference to the component; any call through
			// deal after Dispose throws, and Dispose does not call CloseDbf, so close the data
			// file first if it was opened.
			System.Runtime.InteropServices.Marshal.ReleaseComObject(this.deal);		
		}
	}
}
