/*
 * Parses a comma-separated comment string of key=value parts into RecednTagChild entries, and
 * rebuilds them as an rd attribute string or as a list of values. The first part is always
 * skipped. An sc= part stops parsing, an id part sets Id3, and an nc part sets Ncode and also
 * stops. Leading digits in a key become the child's width, and an m part passes its value as the
 * month of the last gy part that had a value. RecednTagChild.ToString formats each value according
 * to its key.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;

namespace SBAddCmt
{
	/// <summary>
	/// 自動挿入に対応させるために作成
	/// <r rd="gy"/>や、<r rd="gy0m1d15"/>等、<r rd="のタグを扱う
	/// </summary>
	public class RecednTag
	{
		int id3;
		int ncode;

		List<RecednTagChild> tc = new List<RecednTagChild>();

		public RecednTag(string commentStr)
		{
			string[] arr = commentStr.Split(new Char[] {','});
			RecednTagChild gy=null;
			for (int i=0; i<arr.Length; i++) {
				if (i<1) {
					continue;
				}
				if (arr[i].StartsWith("sc=")) {
					return;
				}

				string[] arr2 = arr[i].Split(new Char[] {'='});
				// A part with no "=" becomes a key with an empty value.
				if (arr2.Length==1) {
					arr2 = new string[]{arr2[0], ""};
				}
				if (arr2.Length>1) {
					RecednTagChild rdc=new RecednTagChild(arr2[0], arr2[1]);
					string SuujiStr="";

					if (rdc.tagType.Length>0) {
						if (char.IsDigit(rdc.tagType[0])) {
							for (int j=0; j<rdc.tagType.Length; j++) {
								if (!char.IsDigit(rdc.tagType[j])) { //文字が数字でないならばループを抜ける
									break;
								}
								SuujiStr += rdc.tagType[j]; //数字ならば、数字だけの文字列にそれを付け加える
							}
							// Only the leading digits count, so the key "04n" gives width 4.
							rdc.width = int.Parse(SuujiStr);
						}
					}
					if (rdc.tagType == "gy") {
						if (rdc.tagValue != "") {
							gy = rdc;
						}
					}
					else if (rdc.tagType == "m") {
						if (gy!=null) {
							int.TryParse(rdc.tagValue, out gy.month);
						}
					}
					else if (rdc.tagType == "id") {
						id3 = int.Parse(rdc.tagValue);
						// id parts are never added to tc. int.Parse throws on a non-numeric value.
						continue;
					}
					else if (rdc.tagType == "nc") {
						ncode = int.Parse(rdc.tagValue);
						// nc ends the constructor, so any parts after it are ignored.
						return;
					}
					tc.Add(rdc);
				}
			}
		}

		#region getter
		public int Id3 {
			get { return id3; }
		}

		public int Ncode {
			get { return ncode; }
		}
		#endregion

		public string ToRecednStr()
		{
			string txt="rd=\"";

			bool chkm=false, chkd=false;
			foreach (RecednTagChild rd in tc) {
				txt += rd.ToString();
				if (rd.tagType == "m") {
					chkm = true;
				}
				else if (rd.tagType == "d") {
					chkd = true;
				}
			}

			// When an m part is present but no d part, "00" is added in place of the day.
			if (chkm==true && chkd==false) {
				txt+="00";
			}


			txt+="\"";
			return txt;
		}

		/**挿入することが予定される文字列
		 */
		public string[] ToValStr()
		{
			List<string> al = new List<string>();
			foreach (RecednTagChild rd in tc) {
				if (rd.tagType=="id") {
					break;
				}
				al.Add(rd.tagValue);
			}
			return al.ToArray();
		}
		
		/// <summary>
		/// Returns true when every child value is null or empty, and also when there are no
		/// children.
		/// </summary>
		public bool IsNull()
		{
			foreach (RecednTagChild rd in tc) {
				if (!String.IsNullOrEmpty(rd.tagValue)) {
					return false;
				}
			}
			return true;
		}
	}

	public class RecednTagChild
	{
		public string tagType;
		public string tagValue;

		public int month;
		public int width;


		public RecednTagChild(string tagType, string tagValue) {
			this.tagType = tagType;
			this.tagValue = tagValue;
		}

		public override string ToString() {
			// Any key containing "s" returns the raw value, without narrowing or padding.
			if (tagType.Contains("s")) {
				return tagValue; //10文字GOP
			}

			// VbStrConv.Narrow turns full-width characters into half-width ones before any number
			// parsing.
			string str = Strings.StrConv(tagValue, VbStrConv.Narrow, 0);
			if (tagType=="y") { //年だけ
				return str;
			}
			else if (tagType=="gy") { //和暦対応
				int intY;
				int.TryParse(str, out intY);

				// The month comes from a following m part and is 0 without one. Year 2020 gives
				// "502", year 2019 with month 5 gives "501", and year 2019 with no m part gives
				// "431".
				if (intY > 2019 || (intY == 2019 && month >= 5)) {
					string htxt =  string.Format("5{0:D2}", intY - 2018);
					return htxt;
				}

				string txt =  string.Format("4{0:D2}", intY - 1988);
				return txt;
			}
			// Keys containing "n" or "r" that have a width get left-padded with zeros, so width 4
			// and "7" give "0007".
			if (tagType.Contains("n") || tagType.Contains("r")) {
				if (width>0) {
					while (str.Length < width) {
						str = "0" + str;
					}
					return str;
				}
			}
			// These keys are formatted as two digits, so "5" gives "05". A non-numeric value gives
			// "00".
			if (tagType=="m" || tagType=="d" || tagType=="h" || tagType=="mm" || tagType=="ss" || tagType=="02n") {
				int intV;
				int.TryParse(str, out intV);

				string txt =  string.Format("{0:D2}", intV);
				return txt;
			}
			// Any other key contributes nothing to the rd string.
			return "";
		}
	}
}
