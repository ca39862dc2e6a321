/*
 * Exposes SBReadCmt to COM for reading per-item display settings from the SB comment master.
 * Callers pass the master connection to InitOlemas, set cvisit to choose the pool, and assign RdCS
 * before GetUserSettings, which combines the pool's patterns with per-user dictionary data;
 * IsShowWindowByDefault uses the pool alone. eTable and eTimeUnit declared here are used by Funcs.
 */
using DrslgonLib;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SBAddCmt
{
	public enum CommentType
	{
		Jissibi = 0,		// 実施日
		KensaKekka,		// 商品検査結果通知書
		userSelect		// ユーザーselect
	}

	// ISBAddCmt のインターフェイス定義
	[Guid("9BEDB2C0-086E-4d14-9C03-5C5889ED9A72"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	ComVisible(true)]
	interface ISBAddCmt
	{
		void InitOlemas(object polemas);
		void Init(object[] oVT);
		void CalcHP(int AlgoHandle, int AlgoRec, int Algologic, int Algo_Hoken_if_buf);
		object SBReadCmt {get;set;}
	}

	// ISBReadCmt のインターフェイス定義
	[Guid("02CD0681-7613-43de-9199-C102EC1452B7"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	ComVisible(true)]
	interface ISBReadCmt
	{
		void InitOlemas(object polemas);
		int cvisit {get;set;}
		short GetUserSettings(short oId3, int oNcode, short uid, out short nShow, out short nCountItems);
		short IsShowWindowByDefault(short oId3, int oNcode);
	}

	public enum ResDicYoushiki
	{
		SentakuKekka = 0,
		Chokkin = 1,
	}

	public enum eTable
	{
		undefined = 0,
		deal = 1,
		keika = 2,
		mkensa = 3,
		yakuzai = 4,
		logic = 5,
	}

	public enum eTimeUnit
	{
		Cvt = 0,
		Day = 1,
		Week = 2,
		Month = 3,
		RMonth = 4,
		Year = 5,
	}

	public enum kGreater
	{
		None = 0,
		Greater = 1,
		Shorter = 2,
	}

	public enum kYakuzaiShurui
	{
		Kouutsu = 0,
		Kouseishin = 1,
		YJCode = 2,
	}

	[ClassInterface(ClassInterfaceType.None)]
	[ComDefaultInterface(typeof(ISBReadCmt))]
	[ComVisible(true)]
	[Guid("BF87CC6A-E5CE-4984-820A-60DAC7530540")]
	public class SBReadCmt: ISBReadCmt
	{
		DrslgonLib.DrsLogon drslogin;
		LateBindComObj dbmain, masverSBC;
		ResDicCS rdCS;

		// member data
		private int _cvisit;
		public int cvisit 
		{
			get{ return _cvisit; }
			set { _cvisit = value; }
		}
		public ResDicCS RdCS
		{
			get{ return rdCS; }
			set { rdCS = value; }
		}

		public SBReadCmt()
		{
			this.drslogin = new DrsLogonClass();

			this.dbmain = null;
			this.masverSBC = null;

			this.rdCS = null;
			_cvisit = 0;
		}

		// olemasを引数で受け取る版
		public void InitOlemas(object pOlemas)
		{
			// Exceptions are caught and dropped, so a failure reports nothing here and leaves
			// masverSBC null.
			try
			{
				this.dbmain = new LateBindComObj(pOlemas);
				this.masverSBC = new LateBindComObj(dbmain.InvokeMethod("CreateObject", "DrsOleMasVerSBComment"));
			}
			catch (System.Exception ex)
			{
				string msg = ex.Message;
			}
		}

		#region IF関数群
		// GetUserSettings
		public short GetUserSettings(short oId3, int oNcode, short uid, out short nShow, out short nCountItems)
		{
			nShow = 0;
			nCountItems = 0;
			short ret = 0;

			// A pool is fetched for the current cvisit on every call; without a COM object the
			// method returns 0 with both outputs 0.
			LateBindComObj pool = new LateBindComObj(masverSBC.InvokeMethod("GetPool", this.cvisit));
			if (pool.objCom == null)
			{
				return ret;
			}
			pool.InvokeMethod("SetCId3Ncode", oId3, oNcode);
			Array bufIndex = (Array)pool.InvokeMethod("Select");
			if (bufIndex.Length == 0)
			{
				// パターン数が0の場合
				return ret;
			}

			// Bp is read from the first pattern only, and kids are gathered without duplicates in
			// first-seen order, so kids 7, 7, 9 give 7, 9.
			int Bp = 0;
			List<int> kid_list = new List<int>();
			for (int i = 0 ; i < bufIndex.Length ; i++)
			{
				ushort index = (ushort)bufIndex.GetValue(i);
				LateBindComObj retObj = new LateBindComObj(pool.InvokeMethod("Get", index));
				int kid = (int)retObj.GetProperty("kid");
				if (i == 0)
				{
					Bp = (short)retObj.GetProperty("Bp");
				}
				if (!kid_list.Contains(kid))
				{
					kid_list.Add(kid);
				}
			}
			if (kid_list.Count == 0)
			{
				return ret;
			}

			List<int> disp_list = new List<int>();
			// Only kids whose user dictionary read succeeds add their Rdm length to nCountItems
			// and their Disp to disp_list.
			for (int i = 0 ; i < kid_list.Count ; i++)
			{
				int kid = kid_list[i];
				this.rdCS.SetId3NcKidUid(oId3, oNcode, kid, uid);
				if (rdCS.ReadResDic())
				{
					nCountItems += (short)rdCS.Rdm.Length;
					disp_list.Add(rdCS.Disp);
				}
			}

			// The result is 1 only when some user dictionary was found; nShow becomes 1 if any
			// says AlwaysView and otherwise stays 0.
			if (disp_list.Count > 0)
			{
				ret = 1;
				if (disp_list.Contains((int)eDisp.AlwaysView))
				{
					nShow = 1;
				}
				else if (disp_list.Contains((int)eDisp.AlwaysInvisible))
				{
					nShow = 0;
				}
				else if (disp_list.Contains((int)eDisp.Normal))
				{
					nShow = 0;
				}
			}
			else if (Bp == 2 || Bp == 3)
			{
				// With no user dictionary, a first-pattern Bp of 2 or 3 still shows the window
				// while the result stays 0.
				nShow = 1;
			}

			return ret;
		}

		/// <summary>
		/// Applies the same Bp rule to the first pattern only, with no user data: 1 for Bp 2 or 3,
		/// otherwise 0.
		/// </summary>
		public short IsShowWindowByDefault(short oId3, int oNcode)
		{
			LateBindComObj pool = new LateBindComObj(masverSBC.InvokeMethod("GetPool", this.cvisit));
			if (pool.objCom == null)
			{
				return 0;
			}
			pool.InvokeMethod("SetCId3Ncode", oId3, oNcode);
			Array bufIndex = (Array)pool.InvokeMethod("Select");
			if (bufIndex.Length == 0)
			{
				// パターン数が0の場合
				return 0;
			}

			ushort index = (ushort)bufIndex.GetValue(0);
			LateBindComObj retObj = new LateBindComObj(pool.InvokeMethod("Get", index));
			int Bp = (short)retObj.GetProperty("Bp");
			short ret = 0;
			if (Bp == 2 || Bp == 3)
			{
				ret = 1;
			}

			return ret;
		}
		#endregion 
	}
}
