/*
 * Groups the records of one prescription or dispensing unit and checks them together. Records are
 * added in file order, each linked to the latest SHRecord added so far, and the group keeps the
 * first record's line. Check runs each record's own check, then three group checks: the group must
 * have an IY or TO record, CZ surcharges must agree with the IY mixing codes and the SH dosage
 * form, and the summed drug price must match the SH unit drug charge.
 */
using System;
using System.Collections.Generic;
using RecednChecker.Master;

namespace RecednChecker
{
	public class ShohoChozai : ICheckable
	{
		private List<IChouzaiShohouRecord> records = new List<IChouzaiShohouRecord>();
		public void Add(IChouzaiShohouRecord record)
		{
			records.Add(record);
			// A record added before any SHRecord gets a null SH. The group checks report through
			// sh, so they need one to have been added.
			if (record is SHRecord)
				sh = record as SHRecord;
			record.SH = sh;
		}

		private SHRecord sh;
		public ShohoChozai(IChouzaiShohouRecord sr)
		{
			this.Add(sr);
			_line = sr.Line;
		}

		private int _line;

		/// <summary>
		/// [CheckFlag:7500120][1.1.1.1.1  処方、調剤]
		/// </summary>
		/// <param name="ew"></param>
		private void CheckIYTO(ErrorWriter ew)
		{
			bool flg = false;
			foreach (IChouzaiShohouRecord r in records)
			{
				if ((r is IYRecordChozai) || (r is TORecordChozai))
				{
					flg = true;
					break;
				}
			}
			if (!flg)
			{
				sh.ErrorOut(ew, ErrorID.IY_AND_TO_NOT_EXIST, "1処方情報レコード（処方情報通し番号にフラグが立つようなレコード）内にはIYレコードまたはTOレコードの少なくともどちらかがなければならない。", "");
			}
		}

		/// <summary>
		/// ・ 該当加算:221 （自家製剤加算）、219 （自家製剤処方せん料加算）、253 （麻薬処方せん料加算）、186 （麻薬による疼痛等の管理に係る処方せん料加算）
		/// </summary>
		/// <param name="ew"></param>
		private void CheckJikaKeiryo(ErrorWriter ew)
		{
			foreach (IChouzaiShohouRecord r in records)
			{
				if (r is CZRecord)
				{
					CZRecord cz = (CZRecord)r;
					foreach (CZRecord.CZKasan kasan in cz.Kasan)
					{
						// 対応するIYの混合区分が記録されている必要がある加算か確認する。
						int kongouKubunCode = JikaAndKeiryoKasan.GetJikaAndKeiryo(kasan.Dencd);

						// A positive code names the mixing category that some IY in this group
						// must carry. The error column is kasan.Num*3+14, so Num 2 reports column
						// 20.
						if (kongouKubunCode > 0)
						{
							bool ok = false;
							foreach (IChouzaiShohouRecord r2 in records)
							{
								if (r2 is IYRecordChozai)
								{
									IYRecordChozai iy = (IYRecordChozai)r2;

									// 対応するIYの混合区分が記録されているかチェック。
									if (iy.KongouKubunCode == kongouKubunCode)
									{
										ok = true;
										break;
									}
								}
							}
							if (!ok)
							{
								cz.ErrorOut(ew, ErrorID.CZ_KONGOU_KUBUN_NOT_EXIST, kasan.Num * 3 + 14, string.Format("加算に対応するIYの混合区分「{0}」を記録した医薬品が存在しない。", kongouKubunCode), "");
							}
						}
						int naigaiyou = JikaAndKeiryoKasan.GetNaitonAndGaiyo(kasan.Dencd);
						// Code 1 passes only with Zaikei 1 or 3, and code 2 only with Zaikei 5; ok
						// set to true marks a mismatch. Other nonzero codes never raise this
						// error.
						if (naigaiyou != 0)
						{
							bool ok = false;
							// 内服薬
							if (naigaiyou == 1)
							{
								if (sh.Zaikei == 1 || sh.Zaikei == 3)
								{;
								}
								else
								{
									ok = true;
								}
							}
							// 外用薬
							if (naigaiyou == 2)
							{

								if (sh.Zaikei == 5)
								{;
								}
								else
								{
									ok = true;
								}
							}
							if (ok)
							{
								cz.ErrorOut(ew, ErrorID.CZ_JIKA_KEIRYO_AND_ZAIKEI_DIFFERENT, kasan.Num * 3 + 14, "自家製剤加算と剤型が一致していません", "");
							}
						}
					}
				}
			}

		}

		private void CheckYakuzairyo(ErrorWriter ew)
		{
			double yakuzaisum = 0;
			foreach (IChouzaiShohouRecord r in records)
			{
				if (r is IYRecordChozai)
				{
					IYRecordChozai iy = (IYRecordChozai)r;
					RecordIyakuhin master = null;
					// The government master lookup is tried first. When it yields no collection or
					// no entry for the code, the XML master for the month is used.
					MasterCollection mc = MasterManager.GetFromDbf(iy.ShinryoTsuki, iy.Dencd);
					if (mc != null)
					{
						master = mc.Iyakuhin[iy.Dencd];
					}
					if (master == null)
					{
						master = MasterManager.Get(iy.ShinryoTsuki).Iyakuhin[iy.Dencd];
					}
					// Each drug adds its unit price times its quantity.
					yakuzaisum += master.Kingaku * iy.Shiyouryou;
				}
			}

			// Up to 15 yen is 1 point, and each further 10 yen or part of it adds 1 point, e.g.
			// 125.0 gives 12 and 125.1 gives 13.
			int wari = yakuzaisum > 0 ? Math.Max(1, (int)Math.Ceiling(Math.Round(yakuzaisum - 5, 5) / 10)) : 0;
			if (sh.TanniYakuzairyo != wari)
			{
				sh.ErrorOut(ew, ErrorID.SH_TANIYAKUZAIRYO_DIFFERENT, "単位薬剤料の合計はSHの単位薬剤料と同じでなければならない。", "");
			}
		}

		public CZRecord[] CZ
		{
			get 
			{
				List<CZRecord> ret = new List<CZRecord>();
				foreach (IChouzaiShohouRecord r in records)
				{
					if (r is CZRecord)
					{
						ret.Add(r as CZRecord);
					}
				}
				return ret.ToArray();
			}
		}

		/// <summary>
		/// Sum of Ten over all records; GetTensu does the same for one insurer.
		/// </summary>
		public int Ten
		{
			get
			{
				int t = 0;
				foreach (IChouzaiShohouRecord r in records)
				{
					t += r.Ten;
				}
				return t;
			}
		}
		public int GetTensu(FutanHoken hoken)
		{
			int t = 0;
			foreach (IChouzaiShohouRecord r in records)
			{
				t += r.GetTensu(hoken);
			}
			return t;
		}

		public void Check(ErrorWriter ew)
		{
			// Record checks run before the group checks, so their errors are written first.
			foreach (IChouzaiShohouRecord r in records)
			{
				r.Check(ew);
			}
			CheckIYTO(ew);
			CheckJikaKeiryo(ew);
			CheckYakuzairyo(ew);
		}

		/// <summary>
		/// Line of the record that started the group.
		/// </summary>
		public int Line
		{
			get
			{
				return _line;
			}
		}
	}
}
