/*
 * Holds one insurance-change entry (kind, display title and explanation, tags and change date) and
 * can render its date as an indexed tag fragment that is appended to a tag string.
 */
using System;


namespace OnLineSK
{
	public class HokenChangeInfo
	{
		public int nKind;          //保険変更情報追加理由種別　{1:高額療養費,2:限度額適用認定証,3:限度額特例認定証}
		public string strTitle;  		//情報の表示用
		public string strExplanation;   //情報の表示用
		public string[] strTags;  		//請求請求用のタグ
		public DateTime dateChange = new DateTime();   //変更日付

		public HokenChangeInfo(int nKind, string strTitle, string strExplanation, DateTime dateChange, params string[] strTags)
		{
			this.nKind = nKind;
			this.strTitle = strTitle;
			this.strExplanation = strExplanation;
			this.dateChange = dateChange;
			this.strTags = strTags;
		}

		public string GetSETagStr(int index)
		{
			string str = "";
			// Dates in or before year 1900, including the default DateTime (year 1), give an empty
			// string; otherwise index 2 yields ",TG_H_CHDATE[2]=Y M D" with unpadded month and
			// day.
			if (this.dateChange.Year > 1900)
			{
				str += string.Format(",TG_H_CHDATE[{0}]={1} {2} {3}", index,
					this.dateChange.Year, this.dateChange.Month, this.dateChange.Day);
			}

			return str;
		}

	}
}
