/*
 * Shared static helpers: two lazily built DealObject instances, conversion between DateTime and
 * the packed cvisit date (months since STD_YEAR above bit 8, day times 8 in the low byte), a
 * builder that turns a base cvisit and offsets into a hex range key, and InsertTag, which fills
 * placeholder tags in comment text. MakeDealKey relies on both cvisit converters, and CmpExpElem
 * uses InsertTag to render its values.
 */
using System;
using DRSCS;
using DealUtilCS;

namespace SBAddCmt
{
	public class Funcs
	{
		private static DealObject dealMkensa = null;
		/// <summary>
		/// Built on first access and then reused by every caller, rowset state included; DealDeal
		/// below follows the same pattern for the deal table with tag master caching off.
		/// </summary>
		public static DealObject DealMkensa
		{
			get
			{
				if (dealMkensa == null)
				{
					dealMkensa = new DealObject();
					dealMkensa.SetdbfName(5);
					dealMkensa.SetndxName("mkensa.ndx");
					dealMkensa.CreateRowset("mkensa.ndx");
					dealMkensa.SetMaxrec(0);
					dealMkensa.SetexpandDO(1);
					dealMkensa.SetTagMasterCacheMode(1);
				}

				return dealMkensa;
			}
		}

		private static DealObject dealDeal = null;
		public static DealObject DealDeal
		{
			get
			{
				if (dealDeal == null)
				{
					dealDeal = new DealObject();
					dealDeal.SetdbfName((short)eTable.deal);
					dealDeal.SetndxName("dnum.ndx");
					dealDeal.CreateRowset("dnum.ndx");
					dealDeal.SetMaxrec(0);
					dealDeal.SetexpandDO(1);
					dealDeal.SetTagMasterCacheMode(0);
				}

				return dealDeal;
			}
		}

		/// <summary>
		/// Yields a year counted from 1900: 108152 &gt;&gt; 8 = 422, 422 / 12 = 35 plus 85 gives
		/// 120, 422 % 12 = 2 gives March, and (108152 &amp; 255) &gt;&gt; 3 = 15; the low three
		/// bits of the day byte are ignored.
		/// </summary>
		public static void re_cvisit(uint cvisit, out int year, out int month, out int day)
		{
			year = (int)((cvisit >> 8) / 12) + STD_YEAR;
			month = (int)((cvisit >> 8) % 12) + 1;
			day = (int)((cvisit & MASK_COMEH_DAY) >> 3);
		}

		public static DateTime re_cvisit(uint cvisit)
		{
			int y, m, d;
			Funcs.re_cvisit(cvisit, out y, out m, out d);

			// A day field of 0 or past the month's end makes this constructor throw.
			return new DateTime(y+1900, m, d);
		}

		/// <summary>
		/// Inverse of re_cvisit: 2020-03-15 gives 120 then 35, and ((35*12)+2)*256 + 15*8 = 108152.
		/// Years above 1900 are rebased to 1900; smaller years are taken as already rebased.
		/// </summary>
		public static uint make_cvisit(int year, int month, int day)
		{
			if (year > 1900)
			{
				year -= 1900;
			}
			year -= STD_YEAR;

			return (uint)(((year*12)+(month-1))*256 + day*8);
		}

		public static uint make_cvisit(DateTime dt)
		{
			return Funcs.make_cvisit(dt.Year, dt.Month, dt.Day);
		}

		private static readonly int STD_YEAR = 85;
		private static readonly int MASK_COMEH_DAY = 255;	// 日部分のマスク

		/// <summary>
		/// The window runs from m_r1 units before the base to m_r2 units before it; for a positive
		/// offset a false m_e flag moves that bound one day inward, except in RMonth. err is set
		/// only when both bounds are negative; a negative start alone is clamped to 0.
		/// </summary>
		public static string MakeDealKey(int pidnum, int cvisit, eTimeUnit m_rUnit, int m_r1, bool m_e1, int m_r2, bool m_e2, out bool err)
		{
			err = false;
			int cvisit_after = cvisit;
			int cvisit_before = cvisit;

			DateTime base_date = re_cvisit((uint)cvisit);
			switch (m_rUnit) {
				case eTimeUnit.Cvt:
					// Offsets here are raw cvisit values, so 8 is exactly one day in the packed
					// form.
					cvisit_after = cvisit - m_r1;
					if (!m_e1 && m_r1 > 0) {
						cvisit_after += 8;
					}
					cvisit_before = cvisit - m_r2;
					if (!m_e2 && m_r2 > 0) {
						cvisit_before -= 8;
					}
					break;
				case eTimeUnit.Day:
				{
					DateTime wDate = base_date.AddDays(-m_r1);
					if (!m_e1 && m_r1 > 0) {
						wDate = wDate.AddDays(1);
					}
					DateTime wDate2 = base_date.AddDays(-m_r2);
					if (!m_e2 && m_r2 > 0) {
						wDate2 = wDate2.AddDays(-1);
					}
					cvisit_after = (int)Funcs.make_cvisit(wDate);
					cvisit_before = (int)Funcs.make_cvisit(wDate2);
					break;
				}
				case eTimeUnit.Month:
				{
					DateTime wDate = base_date.AddMonths(-m_r1);
					if (!m_e1 && m_r1 > 0) {
						wDate = wDate.AddDays(1);
					}
					DateTime wDate2 = base_date.AddMonths(-m_r2);
					if (!m_e2 && m_r2 > 0) {
						wDate2 = wDate2.AddDays(-1);
					}
					cvisit_after = (int)Funcs.make_cvisit(wDate);
					cvisit_before = (int)Funcs.make_cvisit(wDate2);
					break;
				}
				case eTimeUnit.RMonth:
				{
					// Works on whole months: base 2020-03-15 with m_r1 = 3 starts at 2020-01-01,
					// and m_r2 = 1 ends at 2020-03-31; an offset of 0 keeps the base cvisit.
					if (m_r1 > 0) {
						DateTime wDate = new DateTime(base_date.Year, base_date.Month, 1);
						wDate = wDate.AddMonths(-(m_r1-1));
						cvisit_after = (int)Funcs.make_cvisit(wDate);
					}
					else {
						cvisit_after = cvisit;
					}
					if (m_r2 > 0) {
						DateTime wDate = new DateTime(base_date.Year, base_date.Month, 1);
						wDate = wDate.AddMonths(-(m_r2-1));
						wDate = wDate.AddMonths(1).AddDays(-1);
						cvisit_before = (int)Funcs.make_cvisit(wDate);
					}
					else {
						cvisit_before = cvisit;
					}
					break;
				}
				case eTimeUnit.Week:
				{
					DateTime wDate = base_date.AddDays(-m_r1*7);
					if (!m_e1 && m_r1 > 0) {
						wDate = wDate.AddDays(1);
					}
					DateTime wDate2 = base_date.AddDays(-m_r2*7);
					if (!m_e2 && m_r2 > 0) {
						wDate2 = wDate2.AddDays(-1);
					}
					cvisit_after = (int)Funcs.make_cvisit(wDate);
					cvisit_before = (int)Funcs.make_cvisit(wDate2);
					break;
				}
				case eTimeUnit.Year:
				{
					DateTime wDate = base_date.AddYears(-m_r1);
					if (!m_e1 && m_r1 > 0) {
						wDate = wDate.AddDays(1);
					}
					DateTime wDate2 = base_date.AddYears(-m_r2);
					if (!m_e2 && m_r2 > 0) {
						wDate2 = wDate2.AddDays(-1);
					}
					cvisit_after = (int)Funcs.make_cvisit(wDate);
					cvisit_before = (int)Funcs.make_cvisit(wDate2);
					break;
				}
			}

			if (cvisit_after < 0 && cvisit_before < 0) {
				err = true;
			}
			if (cvisit_after < 0) {
				cvisit_after = 0;
			}

			// Each bound is pidnum as 8 hex digits then cvisit as 6, e.g. pidnum 1 and cvisit
			// 108152 give 0x0000000101a678.
			string ret = string.Format("0x{0:x8}{1:x6}-0x{2:x8}{3:x6}", pidnum, cvisit_after, pidnum, cvisit_before);

			return ret;
		}

		/// <summary>
		/// Fills the idx-th '&lt;' (0-based) with tagval minus double quotes, then writes "=tagval"
		/// after comma field idx+1: "A&lt;&gt;,x,y" with idx 0 and "5" becomes "A&lt;5&gt;,x=5,y".
		/// With too few '&lt;' the string comes back unchanged.
		/// </summary>
		public static string InsertTag(string str, int idx, string tagval)
		{
			int start_idx = str.IndexOf("<");
			if (start_idx != -1)
			{
				int i;
				for (i = 0 ; i < idx ; i++)
				{
					start_idx = str.IndexOf("<", start_idx+1);
					if (start_idx == -1)
					{
						break;
					}
				}
			}
			if (start_idx == -1)
			{
				return str;
			}

			string ret = str.Insert(start_idx+1, tagval.Trim(new char[]{'\"'}));
			string[] target_list = ret.Split(',');
			if (target_list.Length > idx+1)
			{
				string imp_target = target_list[idx+1];
				int start_pos = ret.IndexOf(","+imp_target);
				ret = ret.Insert(start_pos+imp_target.Length+1, "="+tagval);
			}

			return ret;
		}
	}
}
