/*
 * Holds one found value as a date, a result string and a name. ValArr flattens it into year, month
 * and day strings followed by the result, leaving out a default date or an empty result. ToString
 * builds a tab-separated label that shows the date only for years after 1900 and the result only
 * when it is non-empty, and always ends with the name.
 */
using System;
using System.Collections.Generic;

namespace SBAddCmt
{
	/// <summary>
	/// 探し出した値を三次元に拡張したものです。リストに入って、行とコメントタグになると思います。
	/// </summary>
	public class CmpValItem
	{
		public DateTime dt;
		public string kensakekka;
		public string name;

		public CmpValItem(DateTime dt)
		{
			this.dt=dt;
			// The name stays null here, and string concatenation in ToString turns it into
			// nothing.
			this.kensakekka="";
		}
		public CmpValItem(DateTime dt,String kensakekka,string name)
		{
			this.dt=dt;
			this.kensakekka=kensakekka;
			this.name=name;
		}

		/**実施日の年・月・日
		 * 続いてkensakekka
		 */
		public string[] ValArr {
			get {
				List<string> list = new List<string>();
				if (dt != default(System.DateTime)) {
					list.Add(dt.Year.ToString());
					list.Add(dt.Month.ToString());
					list.Add(dt.Day.ToString());
				}
					

				if (kensakekka!="") {
					list.Add(kensakekka);
				}

				return list.ToArray();
			}
		}

		public override string ToString()
		{
			string txt="";
			if (dt.Year>1900) {
				txt+="実施日："+dt.ToString("yyyy年MM月dd日")+"\t";
			}

			if (kensakekka!=null && kensakekka!="" )
			{
				txt += "検査結果：" + kensakekka + "\t";
			}
			txt+=name;

			return txt;
		}
	}
}
