using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.IO;

namespace SCSchemaUpdate
{
	public partial class FormRepair : Form
	{
		/// <summary>
		/// Byte length of every MDCONT field the repair writes; the first 3 bytes of each are the
		/// header written by SetHeader, so 252 content bytes fit per field.
		/// </summary>
		private const int MDCONTSIZE_AFTER = 255;
		/// <summary>
		/// Number of output records held in writeBuffer before they are appended; NextWriteBuffer
		/// flushes when the slot cursor reaches this count.
		/// </summary>
		private const int writeBufferSize = 75;
		
		/// <summary>
		/// One MIDNUM/MVISIT pair to repair, read from the text file or entered by hand and stored
		/// directly as a list box item.
		/// </summary>
		class RaiinPair{
			public int mvisit;
			public int midnum;
			public RaiinPair(int midnum, int mvisit){
				this.midnum = midnum;
				this.mvisit = mvisit;
			}
			/// <summary>
			/// Text the list box shows: MVISIT is decoded by re_cvisit, 1900 is added to the year
			/// and the low three bits give the visit count, so 77689 shows as 2010年4月15日2回目.
			/// </summary>
			public override string ToString (){
				int year, month, day;
				re_cvisit((uint)mvisit, out year, out month, out day);
				return string.Format("{0}：{1}年{2}月{3}日{4}回目({5})", 
				                    midnum, year + 1900, month, day, mvisit % 8 + 1, mvisit);
			}
		}
		
		/// <summary>
		/// Kept as a field because WriteDbfFromWriteBuffer appends through it; it is set back to
		/// null when a repair finishes.
		/// </summary>
		PantbObjectAtl pantbDst;
		/// <summary>
		/// Created on first use by AddMvisitCore and reused; it is opened and closed within each
		/// call.
		/// </summary>
		PantbObjectAtl pantbKanjaShitei;
		
		// 内部計算用
		//
		// STD_YEARに標準年を定義する。
		private static readonly int STD_YEAR =85;		// 標準年
		/// <summary>
		/// Low byte of a visit number: bits 3–7 hold the day and bits 0–2 the visit count minus
		/// one.
		/// </summary>
		private static readonly int MASK_COMEH_DAY =255;	// 11111111(=255)
				
		/// <summary>
		/// Relative path, so the table is looked up in the current directory; passed by ref into
		/// the repack methods, where it only names the table in log messages.
		/// </summary>
		private string MDEAL_DBF = "mdeal.dbf";
		/// <summary>
		/// Set by btnRepair_Click from the backup's field info before SetFieldInfo runs;
		/// SetFieldInfo computes mdatafmtOffset only when it is true.
		/// </summary>
		private bool bExistMDATAFMT = false;
		
		/// <summary>
		/// Key of the previous backup row handled by UpdateMdealSize; -1 means none yet, so the
		/// first row always starts a new group. Reset for each pair.
		/// </summary>
		private int beforeMidnum = -1;
		private int beforeMvisit = -1;
		private int beforeMseq = -1;
		private int beforeMdatafmt = -1;
		
		/// <summary>
		/// Raw copy of one backup row, sized by SetFieldInfo as all MDCONT fields followed by the
		/// other fields.
		/// </summary>
		private byte[] readBuffer;
		
		/// <summary>
		/// OBJ_SEQ of the previous source chunk; it is not reset between rows or pairs, and a value
		/// of 0xffff keeps a following OBJ_SEQ of 0 from starting a new chunk series.
		/// </summary>
		private ushort beforeObjSeq = 0;
		private int currentMdcontNum = 0;
		/// <summary>
		/// currentMdcontNum is the output MDCONT field being filled in the current write slot and
		/// currentMdcontCursor the next byte in it; 3 means only the header space is taken.
		/// </summary>
		private int currentMdcontCursor = 3;
		private ushort currentObjSeq = 0;
		
		/// <summary>
		/// MSEQ given to the next output record: starts at 0 or 50000 for each group and goes up by
		/// one per output record.
		/// </summary>
		private ushort currentMseq = 0;
		
		/// <summary>
		/// Template for the non-MDCONT part of each output record, copied from the first backup row
		/// of a group and carrying currentMseq at mseqOffset.
		/// </summary>
		private byte[] otherFieldsBuffer;

		private int otherFieldsSize = 0;
		
		/// <summary>
		/// Byte offsets counted from the end of the MDCONT area, that is, within otherFieldsBuffer,
		/// as computed by SetFieldInfo.
		/// </summary>
		private int    midnumOffset = 0;
		private int    mvisitOffset = 0;
		private int      mseqOffset = 0;
		private int  mdatafmtOffset = 0;
			
		/// <summary>
		/// Backup MDCONT length and number of MDCONT fields including the unnumbered one; both are
		/// set by SetFieldInfo.
		/// </summary>
		private int    mdcontSizeBefore = -1;
		private int    mdcontNum=-1;
		
		/// <summary>
		/// Scratch bytes reused by every Get3ByteVal call.
		/// </summary>
		private byte[] bbuf3 = new byte[4];
		
		#region 使用しているコントロール
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox tbResult;
		private System.Windows.Forms.ProgressBar progressBar1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox tbBackupMdeal;
		private System.Windows.Forms.Button btnCheck;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Button btnRepair;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox tbBackupMdeal2;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.RadioButton rbChokusetsu;
		private System.Windows.Forms.RadioButton rbTxt;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.Button btnAddMvisit;
		private System.Windows.Forms.Button btnAddYmd;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TextBox tbMvKaisuu;
		private System.Windows.Forms.TextBox tbMvDay;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.TextBox tbMvMonth;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.TextBox tbMvisit;
		private System.Windows.Forms.TextBox tbMvYear;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.ListBox lbKanja;
		private System.Windows.Forms.TextBox tbRepairTxtPath;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.TextBox tbMidnum;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label labelStatus;
		private System.Windows.Forms.Label label15;
		#endregion
		
		public FormRepair()
		{
			InitializeComponent();
			
			// Clears the placeholder progress text set in the designer.
			labelStatus.Text = null;
		}
		
		#region 診断
		/// <summary>
		/// The backup is read here only for its layout (MDCONT length, count of numbered MDCONT
		/// fields, MDATAFMT presence) and is closed again before mdeal.dbf is scanned.
		/// </summary>
		private void btnCheck_Click(object sender, EventArgs e)
		{
			LogOut("診断開始", true);

			// バックアップファイルを開く
			PantbObjectAtl pantbSrc = new PantbObjectAtl();
			if (pantbSrc.OpenDB(tbBackupMdeal.Text, "") != 0)
			{
				LogOut("バックアップmdeal.dbfのオープンに失敗しました。", true);
				return;
			}
			LogOut("バックアップmdeal.dbfのパス：" + tbBackupMdeal.Text, false);
			
			// バックアップのMDCONTの長さを取得
			int mdcontSizeBefore = pantbSrc.GetFldLen ("MDCONT");
			// A 255-byte MDCONT in the backup is the same length the repair produces, so the user
			// must confirm before going on.
			if(mdcontSizeBefore == MDCONTSIZE_AFTER)
			{
				if(MessageBox.Show("バックアップmdeal.dbfとして指定したDBのMDCONTの長さが255バイトです。指定したファイルが正しいかどうか確認してください。\r\n処理を続ける場合は「OK」を、中止する場合は「キャンセル」を押してください。", "警告", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
				{
					pantbSrc.CloseDB();
					return;
				}
			}
			
			// バックアップのMDCONTの数(6でもいいのかもしれないけどね)
			int mdcontNum = 0;
			// Counts numbered fields until GetFldLen returns 0: with MDCONT1–MDCONT5 present the
			// loop stops at i = 6 and mdcontNum is 5, so the scan reads 6 fields counting the
			// unnumbered MDCONT. Unlike the field set by SetFieldInfo, this local excludes MDCONT.
			for(int i = 1; ; i++)
			{
				string str = "MDCONT" + i.ToString();
				if(pantbSrc.GetFldLen(str) == 0)
				{
					mdcontNum = i - 1;
					break;
				}
			}
			
			// MDATAFMTの存在確認
			bool bExistMDATAFMT = false;
			// Presence is tested by substring, so any field whose name contains MDATAFMT counts.
			string fInfo = pantbSrc.GetFieldInfo();
			if(fInfo.IndexOf("MDATAFMT") != -1)
			{
				bExistMDATAFMT = true;
			}
			
			// maxObjSeq below scales 65535 by the backup's content bytes per field over 252: with
			// a 128-byte MDCONT it is 125 × 65535 / 252 = 32507, with 255 bytes it is 65535.
			progressBar1.Value = 0;
			
			// バックアップのMDCONTのOBJ_SEQが取りうる最大値
			// この値の次に0が来たとき、壊れていると判断する。
			ushort maxObjSeq = (ushort)((mdcontSizeBefore - 3) * 65535 / 252);
			
			// バックアップを閉じる
			pantbSrc.CloseDB();
			
			//
			// mdeal.dbfを開く
			//
			if(pantbSrc.OpenDB("mdeal.dbf", "") != 0)
			{
				LogOut("mdeal.dbfのオープンに失敗しました。", true);
				return;
			}
			// recordNum scales the progress bar; count advances for every row walked, deleted or
			// not.
			int recordNum = pantbSrc.GetRecordNumInTable();
			int count = 0;
			// Select(1) gives the first batch size, that many rows are walked from MoveTop with
			// MoveNext, and Select(2) gives the next size until it returns 0; every scan in this
			// file uses this pattern.
			int selCount = pantbSrc.Select(1);

			// Sized to the 255-byte MDCONT of the current table; only bytes 1–2, OBJ_SEQ read
			// little-endian, are used.
			byte[] mdcontBuff = new byte[MDCONTSIZE_AFTER];
			
			byte[] mdatafmtBuff = new byte[1];
			
			// 壊れている可能性があるレコードの患者番号と来院を格納する配列
			List<string> kanjaList = new List<string>();
			List<string> rpairList = new List<string>();
			
			ushort mdcont_before = 0;
			
			tbResult.Text = null;

			// レコードをすべて走査して、壊れているレコードを探す
			while(selCount > 0)
			{
				pantbSrc.MoveTop();
				for(int i = 0; i < selCount; i++)
				{
					if(count % 100 == 0)
					{
						// With MDATAFMT this pass fills 0–50 % of the bar and the backup pass
						// 50–100 %; otherwise this pass fills all of it.
						progressBar1.Value = count * (bExistMDATAFMT ? 50 : 100) / recordNum;
						UpdateStatus(string.Format("mdeal.dbf診断中... ({0}/{1}レコード)", count,  recordNum));
					}
					
					// Rows with a delete mark are counted but not examined.
					if(pantbSrc.GetDeleteMark() == 0)
					{
						pantbSrc.GetM16ReadBuf();
						// j = 0 reads the unnumbered MDCONT and j = 1 up to mdcontNum read MDCONT1
						// onward.
						for(int j = 0; j <= mdcontNum; j++)
						{
							string mdcontField = "MDCONT" + j.ToString();
							if(j == 0)
							{
								mdcontField = "MDCONT";
							}
							pantbSrc.GetFldData(mdcontField, ref mdcontBuff);
							ushort objSeq = BitConverter.ToUInt16(mdcontBuff, 1);
							if(objSeq == 0)
							{
								// A row is reported when a field's OBJ_SEQ is 0 and the field read
								// just before, which can be the last field of the previous row,
								// held exactly maxObjSeq. This pass does not check for duplicates,
								// so a row can be listed once per such field.
								if(mdcont_before == maxObjSeq)
								{
									int midnum = pantbSrc.GetFldDataInt3("MIDNUM");
									int mvisit = pantbSrc.GetFldDataInt3("MVISIT");
									int year, month, day;
									re_cvisit((uint)mvisit, out year, out month, out day);
									
									string displayString = string.Format("患者番号：{0} 来院：{1}年{2}月{3}日{4}回目(来院番号 {5})",
									                                     midnum,year + 1900, month, day, mvisit % 8 + 1, mvisit);
									// Tab-separated line in the format ReadFromTxt parses.
									string pairLine = string.Format("{0}\t{1}", midnum, mvisit);
									
									kanjaList.Add(displayString);
									rpairList.Add(pairLine);
									
									if(tbResult.Text == null || tbResult.Text == "")
									{
										tbResult.Text = "壊れているレコードを発見しました。\r\n";
									}
									tbResult.Text += displayString + "\r\n";
									Application.DoEvents();
								}
							}
							// Carried across fields and rows; it is not reset per row.
							mdcont_before = objSeq;
						}
					}
					
					count++;
					pantbSrc.MoveNext();
				}
				
				selCount = pantbSrc.Select(2);
			}
			
			pantbSrc.CloseDB();
			
			//
			// MDATAFMTがある場合はバックアップmdeal.dbfを開いて、走査する。
			//
			if(bExistMDATAFMT)
			{
				progressBar1.Value = 50;
				if(pantbSrc.OpenDB(tbBackupMdeal.Text, "") != 0)
				{
					LogOut("バックアップmdeal.dbfのオープンに失敗しました。", true);
					return;
				}

				recordNum = pantbSrc.GetRecordNumInTable();
				count = 0;
				selCount = pantbSrc.Select(1);

				while(selCount > 0)
				{
					pantbSrc.MoveTop();
					for(int i = 0; i < selCount; i++)
					{
						if(count % 100 == 0)
						{
							progressBar1.Value = count * 50 / recordNum + 50;
							UpdateStatus(string.Format("バックアップmdeal.dbf診断中... ({0}/{1}レコード)", count, recordNum));
						}
											
						if(pantbSrc.GetDeleteMark() == 0)
						{
							pantbSrc.GetM16ReadBuf();
							pantbSrc.GetFldData("MDATAFMT", ref mdatafmtBuff);
							// In the backup pass only rows with a nonzero MDATAFMT, MIDNUM of at
							// least 1000 and MVISIT of at least 10000 are reported.
							if(mdatafmtBuff[0] != 0)
							{
								int midnum = pantbSrc.GetFldDataInt3("MIDNUM");
								int mvisit = pantbSrc.GetFldDataInt3("MVISIT");
								
								if(midnum >= 1000 && mvisit >= 10000)
								{
									int year, month, day;
									re_cvisit((uint)mvisit, out year, out month, out day);

									string displayString = string.Format("患者番号：{0} 来院：{1}年{2}月{3}日{4}回目(来院番号 {5})",
									                                     midnum,year + 1900, month, day, mvisit % 8 + 1, mvisit);
									string pairLine = string.Format("{0}\t{1}", midnum, mvisit);
									
									// もし重複する場合はスキップする
									if(!rpairList.Contains(pairLine))
									{
										// Reached only for pairs not yet in rpairList, so this
										// pass adds each pair once.
										kanjaList.Add(displayString);
										rpairList.Add(pairLine);

										if(tbResult.Text == null || tbResult.Text == "")
										{
											tbResult.Text = "壊れているレコードを発見しました。\r\n";
										}
										tbResult.Text += displayString + "\r\n";
										Application.DoEvents();
									}
								}
							}
						}
						
						count++;
						pantbSrc.MoveNext();
					}
					
					selCount = pantbSrc.Select(2);
				}
				
				pantbSrc.CloseDB();
			}
			progressBar1.Value = 100;
			
			if (kanjaList.Count > 0){
				string str =  string.Format("{0}件の壊れているレコードを発見しました。\r\nSCRepairRecords.txtに患者番号・来院番号の一覧を出力しました。", kanjaList.Count);
				
				LogOut(str, false);
				for(int i = 0; i < kanjaList.Count; i++)
				{
					LogOut(kanjaList[i], false);
				}
				// Written to the current directory in the system default encoding, replacing any
				// earlier list.
				using (StreamWriter sw = new StreamWriter("SCRepairRecords.txt", false, System.Text.Encoding.Default)){
					for(int i = 0; i < rpairList.Count; i++)
					{
						sw.WriteLine(rpairList[i]);
					}
				}
				
				MessageBox.Show(str);
			}
			else{
				string str = "壊れているレコードは発見されませんでした。mdeal.dbfは正常な状態です。";
				
				LogOut(str, false);
				
				MessageBox.Show(str);
			}
			
			LogOut("診断終了", true);
		}
		
		/// <summary>
		/// Bits 8 and up count months from January of STD_YEAR and bits 3–7 are the day. For 77689:
		/// 77689 &gt;&gt; 8 = 303, year 303 / 12 + 85 = 110 (2010 once callers add 1900), month 303
		/// % 12 + 1 = 4, day (77689 &amp; 255) &gt;&gt; 3 = 121 &gt;&gt; 3 = 15.
		/// </summary>
		public static void re_cvisit(
			uint cvisit,
			out int year,		// 来院年 西暦下２桁
			out int month,	// 来院月
			out int day		// 来院日
		)
		{
			year = (int)((cvisit >> 8) / 12) + STD_YEAR;		// 来院年 標準年を加算する
			month = (int)((cvisit >> 8) % 12) + 1;				// 来院月

			day = (int)((cvisit & MASK_COMEH_DAY) >> 3);		// 来院日
		}
		
		/// <summary>
		/// Inverse of re_cvisit without the count bits: (2010, 4, 15) gives year 110, c_year 25,
		/// ((25 × 12 + 3) &lt;&lt; 8) + (15 &lt;&lt; 3) = 77568 + 120 = 77688; btnAddYmd_Click adds
		/// the visit count minus one.
		/// </summary>
		protected static int make_cvisit(
			int year,	// 来院年 西暦
			int month,	// 来院月
			int day	// 来院日
		)
		{
			int c_year;
			// Only years above 1900 are reduced; smaller values are taken as years since 1900.
			if(year > 1900)
			{
				year -= 1900;
			}
			c_year = year - STD_YEAR;		// 来院年 標準年から算出

			return ((c_year * 12 + (month - 1)) << 8) + (day << 3);
		}
		
		/// <summary>
		/// Each call opens SCSchemaUpdate.log in the current directory, appends one timestamped
		/// line and closes it.
		/// </summary>
		private void LogOut(string line, bool bOutStatus)
		{
			using (StreamWriter sw = new StreamWriter("SCSchemaUpdate.log", true, System.Text.Encoding.Default))
			{
				string tmpLine = string.Format("{0} {1}", System.DateTime.Now.ToString(), line);
				sw.WriteLine(tmpLine);
			}
			if(bOutStatus)
			{
				UpdateStatus(line);
			}
			
		}
		
		/// <summary>
		/// The work runs on the UI thread, so DoEvents is what lets the label repaint and the form
		/// respond during long loops.
		/// </summary>
		private void UpdateStatus(string str)
		{
			labelStatus.Text = str;
			Application.DoEvents();
		}
		#endregion
		
		#region 修復
		/// <summary>
		/// The pair list is built first, so nothing is opened or renamed when there is nothing to
		/// repair.
		/// </summary>
		private void btnRepair_Click(object sender, EventArgs e)
		{
			List<RaiinPair> rpairList = new List<RaiinPair>();
			if(rbTxt.Checked)
			{
				if(!ReadFromTxt(rpairList))
				{
					return;
				}
			}
			else
			{
				for(int i = 0; i < lbKanja.Items.Count; i++)
				{
					// Every list box item is added as a RaiinPair by AddMvisitCore, so the cast
					// holds.
					rpairList.Add((RaiinPair)lbKanja.Items[i]);
				}
			}
			
			if(rpairList.Count == 0)
			{
				MessageBox.Show("修復するレコードがありません。");
				return;
			}
			
			PantbObjectAtl pantbSrc = new PantbObjectAtl();
			pantbDst = new PantbObjectAtl();
			PantbObjectAtl pantbTarget = new PantbObjectAtl();
			PantbObjectAtl pantbNotBak = new PantbObjectAtl();

			LogOut("修復開始", true);
			progressBar1.Value = 0;
			Application.DoEvents();
			
			FileInfo fBackup = new FileInfo(tbBackupMdeal2.Text);			
			
			//バックアップファイルが存在するかどうか
			if(!fBackup.Exists)
			{
				LogOut("バックアップmdeal.dbfが存在しません。", true);
				return;
			}
			
			LogOut("バックアップmdeal.dbfのパス：" + tbBackupMdeal2.Text, false);

			// バックアップのMDCONTの長さを取得
			pantbTarget.OpenDB(tbBackupMdeal2.Text, "");
			int mdcontSizeBefore = pantbTarget.GetFldLen ("MDCONT");
			if(mdcontSizeBefore == MDCONTSIZE_AFTER)
			{
				// 指定したファイルが正しいかを確認する
				if(MessageBox.Show("バックアップmdeal.dbfとして指定したDBのMDCONTの長さが255バイトです。指定したファイルが正しいかどうか確認してください。\r\n処理を続ける場合は「OK」を、中止する場合は「キャンセル」を押してください。", "警告", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
				{
					pantbTarget.CloseDB();
					return;
				}
			}
			pantbTarget.CloseDB();
			
			//バックアップファイルをリネームする
			string tmpPath = fBackup.DirectoryName + @"\t_mdeal.dbf";
			// From here on the backup sits at t_mdeal.dbf in its own directory; each early return
			// below moves it back to the path in tbBackupMdeal2.
			try
			{
				fBackup.MoveTo(tmpPath);
			}
			catch
			{
				LogOut("バックアップmdeal.dbfのリネームに失敗しました", true);
				return;
			}
			
			//リネームされたバックアップファイルを表す変数
			FileInfo fBackupRenamed = new FileInfo(tmpPath);
			
			// mdeal.dbfを開く
			if(pantbNotBak.OpenDB(MDEAL_DBF, "") != 0)
			{
				LogOut("mdeal.dbfのオープンに失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);				
				return;
			}
			
			// mdeal.dbfのインデックス(MIDNUM MVISIT MSEQ)を作成する
			UpdateStatus("mdeal.dbfのインデックス(mdeal.ndx)作成中...");
			// Index files are created beside mdeal.dbf; the second key adds MDATAFMT and is the
			// one used for lookups in the repair loop and in AddMvisitCore.
			if(pantbNotBak.CreateIndexEx("mdeal.ndx", "MIDNUM MVISIT MSEQ", "") != 0)
			{
				//mdeal.dbfを閉じる
				pantbNotBak.CloseDB();
				LogOut("mdeal.ndxの作成に失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);

				return;
			}
			LogOut("mdeal.ndxを作成しました。", false);
			// Set-up steps share the first slice of the bar: with 2 pairs these values are 33/3 =
			// 11, 66/3 = 22 and 100/3 = 33.
			progressBar1.Value = 33 / (rpairList.Count + 1);
			Application.DoEvents();
			
			// mdeal.dbfのインデックス(MIDNUM MVISIT MDATAFMT MSEQ)を作成する
			UpdateStatus("mdeal.dbfのインデックス(mdeal2.ndx)作成中...");
			if(pantbNotBak.CreateIndexEx("mdeal2.ndx", "MIDNUM MVISIT MDATAFMT MSEQ", "") != 0)
			{
				//mdeal.dbfを閉じる
				pantbNotBak.CloseDB();
				LogOut("mdeal2.ndxの作成に失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
				return;
			}
			LogOut("mdeal2.ndxを作成しました。", false);
			
			//念をいれて閉じておく
			pantbNotBak.CloseDB();
			
			progressBar1.Value = 66 / (rpairList.Count + 1);
			Application.DoEvents();
			
			// バックアップファイルを開く
			if(pantbTarget.OpenDB(fBackupRenamed.FullName, "") != 0)
			{
				pantbTarget.CloseDB();
				LogOut("バックアップmdeal.dbfのオープンに失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
				return;
			}

			// 旧バックアップのインデックスを作成する
			UpdateStatus("バックアップmdeal.dbfのインデックス作成中...");

			// bExistMDATAFMT is set here for SetFieldInfo and UpdateMdealSize, and it also picks
			// the backup index key.
			string fInfo = pantbTarget.GetFieldInfo();
			string backupIndexPath;
			if(fInfo.IndexOf("MDATAFMT") != -1)
			{
				bExistMDATAFMT = true;
				// FileInfo.MoveTo updated fBackup to the renamed path, so both FullName values
				// have the same length and this yields t_mdeal2.ndx; the other branch yields
				// t_mdeal.ndx. An existing file of that name is deleted first.
				backupIndexPath = fBackupRenamed.FullName.Substring(0, fBackup.FullName.Length - 4) + "2.ndx";
				if(File.Exists(backupIndexPath))
					File.Delete(backupIndexPath);
				if(pantbTarget.CreateIndexEx(backupIndexPath, "MIDNUM MVISIT MDATAFMT MSEQ", "") != 0)
				{
					//バックアップファイルを閉じる
					pantbTarget.CloseDB();

					LogOut(backupIndexPath + "の作成に失敗しました。", true);
					
					//リネームされたバックアップファイルの名前を元に戻す
					fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
					return;
				}
			}
			else
			{
				bExistMDATAFMT = false;
				backupIndexPath = fBackupRenamed.FullName.Substring(0, fBackup.FullName.Length - 3) + "ndx";
				if(File.Exists(backupIndexPath))
					File.Delete(backupIndexPath);
				if(pantbTarget.CreateIndexEx(backupIndexPath, "MIDNUM MVISIT MSEQ", "") != 0)
				{
					//バックアップファイルを閉じる
					pantbTarget.CloseDB();

					LogOut(backupIndexPath + "の作成に失敗しました。", true);
					
					//リネームされたバックアップファイルの名前を元に戻す
					fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
					return;
				}
			}

			//バックアップファイルを閉じる
			pantbTarget.CloseDB();

			LogOut("バックアップmdeal.dbfのインデックスを作成しました。", false);
			progressBar1.Value = 100 / (rpairList.Count + 1);
			Application.DoEvents();

			// 新mdeal.dbfを開く
			if(pantbDst.OpenDB(MDEAL_DBF, "mdeal.ndx,mdeal2.ndx") != 0)
			{
				LogOut("mdeal.dbfのオープンに失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
				return;
			}
			// mdeal2.ndx (MIDNUM MVISIT MDATAFMT MSEQ) becomes the active index for the key
			// searches below.
			pantbDst.AttachIndex("mdeal2.ndx");
			
			// バックアップファイルを開く
			if(pantbSrc.OpenDB(fBackupRenamed.FullName, backupIndexPath) != 0)
			{
				//念の為閉じる
				pantbDst.CloseDB();
				LogOut("バックアップmdeal.dbfのオープンに失敗しました。", true);
				
				//リネームされたバックアップファイルの名前を元に戻す
				fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
				return;
			}
			// SetFieldInfo, just below, must run after bExistMDATAFMT is set and before the first
			// UpdateMdealSize, because it sizes readBuffer and otherFieldsBuffer and sets the
			// field offsets.
			pantbSrc.AttachIndex(backupIndexPath);

			// フィールド情報から各フィールドのサイズとオフセットを取得する
			SetFieldInfo (pantbSrc.GetFieldInfo());
			
			//
			// 1件ずつ検索して、消して、再び対応したファイルフォーマットで入力する
			//
			byte[][] writeBuffer = new byte[writeBufferSize][];
						
			// For each pair, all its rows in mdeal.dbf are deleted and then rebuilt from the
			// backup's rows with the same key.
			for(int i = 0; i < rpairList.Count; i++)
			{
				RaiinPair rp = rpairList[i];
								
				string str = string.Format("処理中... ({0}/{1}件目) 患者番号：{2} 来院番号：{3}", i + 1, rpairList.Count, rp.midnum, rp.mvisit);
				LogOut(str, true);
				// After set-up each pair gets one slice of the bar: with 2 pairs, 33 and 66 at the
				// start of each, 50 and 83 after deletion.
				progressBar1.Value =  (i + 1) * 100 / (rpairList.Count + 1);
				Application.DoEvents();
				
				// Repack state starts fresh for each pair, so no output record mixes content of
				// two pairs; beforeObjSeq keeps its last value.
				int writeBufferCursor = 0;
				
				beforeMidnum = beforeMvisit = beforeMseq = beforeMdatafmt = -1;
				currentMdcontNum = 0;
				currentMdcontCursor = 3;
				currentObjSeq = 0;
				int cnt = 0;
				
				//
				// バックアップファイルの中身をKEYを元に走査していく
				//
				string indexValue = string.Format("0x{0:x6}{1:x6}", rp.midnum, rp.mvisit);
				// MIDNUM then MVISIT, three bytes each in hex, six bytes in all: MIDNUM 1234 and
				// MVISIT 77689 give 0x0004d2012f79.
				pantbSrc.SetKeyValueAndKeyLength(indexValue, 6);
				int selCount = pantbSrc.Select(1);
				
				// A pair absent from the backup leaves its rows in mdeal.dbf untouched.
				if(selCount > 0)
				{
					//
					// mdeal.dbfのアルゴリズムとセット
					//
					if(bExistMDATAFMT)
					{
						// Six key bytes match every MDATAFMT value of the visit; the seven-byte
						// form below adds MDATAFMT 0 and matches only those rows.
						string indexValueMdeal = string.Format("0x{0:x6}{1:x6}", rp.midnum, rp.mvisit);
						pantbDst.SetKeyValueAndKeyLength(indexValueMdeal, 6);
					}
					else
					{
						string indexValueMdeal = string.Format("0x{0:x6}{1:x6}00", rp.midnum, rp.mvisit);
						pantbDst.SetKeyValueAndKeyLength(indexValueMdeal, 7);
					}
					int selCount2 = pantbDst.Select(1);
					while(selCount2 > 0)
					{
						pantbDst.MoveTop();
						for(int j = 0; j < selCount2; j++)
						{
							if(cnt % 100 == 0)
							{
								string status =  str + string.Format(" mdeal.dbfのレコード削除中 {0}件目", cnt);
								UpdateStatus(status);
							}
							
							// 削除マークをつける
							pantbDst.SetDeleteMark(1);
							// StoreToDB(1) after SetDeleteMark(1) marks the current row deleted; a
							// failure closes both tables and ends the repair.
							if (pantbDst.StoreToDB(1) != 0){
								LogOut("mdeal.dbfのレコード削除に失敗しました。", true);

								//バックアップファイル、新新新mdeal.dbfを閉じる
								pantbDst.CloseDB();
								pantbSrc.CloseDB();
								
								//リネームされたバックアップファイルの名前を元に戻す
								fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
								return;
							}
							
							cnt++;
							pantbDst.MoveNext();
						}
						
						selCount2 = pantbDst.Select(2);
					}
					
					LogOut(string.Format("レコード削除完了 {0}recs", cnt), false);
					cnt = 0;
					
					progressBar1.Value = ((i + 1) * 100 + 50) / (rpairList.Count + 1);
					Application.DoEvents();
					
					
					//
					// レコードを再登録
					//
					while(selCount > 0)
					{
						pantbSrc.MoveTop();
						
						// The 75 buffers of 10000 bytes are allocated once, on the first pair that
						// has backup rows, and reused for later pairs; each must hold a whole
						// output record.
						if(writeBuffer[0] == null)
						{
							for(int k = 0; k < writeBufferSize; k++)
							{
								writeBuffer[k] = new byte[10000];
							}
						}
						
						for(int j = 0; j < selCount; j++)
						{
							if(cnt % 100 == 0)
							{
								string status =  str + string.Format(" mdeal.dbfにレコード追記中 {0}件目", cnt);
								UpdateStatus(status);
							}
							
							// Deleted backup rows are skipped; the rest go through
							// UpdateMdealSize, which may flush full buffers to mdeal.dbf.
							if(pantbSrc.GetDeleteMark() == 0)
							{
								// m_16readに対して(旧)mdeal.dbfのレコードを取得
								int ptr = pantbSrc.GetM16ReadBuf();
							
								// 新mdeal.dbfに変換した内容を書き込む
								if(!UpdateMdealSize(ptr, ref writeBuffer, ref writeBufferCursor, ref MDEAL_DBF)){
									LogOut("バックアップmdeal.dbfの変換中にエラーが発生しました。", true);

									//バックアップファイル、新新新mdeal.dbfを閉じる
									pantbDst.CloseDB();
									pantbSrc.CloseDB();
									
									//リネームされたバックアップファイルの名前を元に戻す
									fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
									return;
								}
							}
							
							cnt++;
							pantbSrc.MoveNext();
						}

						selCount = pantbSrc.Select(2);
					}
					
					// 余ったバッファを書き込む
					if(writeBufferCursor > 0)
					{
						// Appends the output records completed since the last flush.
						if(!WriteDbfFromWriteBuffer(ref writeBuffer, MDEAL_DBF, ref writeBufferCursor))
						{
							LogOut("バックアップmdeal.dbfの変換中にエラーが発生しました。",true);


							//バックアップファイル、新新新mdeal.dbfを閉じる
							pantbDst.CloseDB();
							pantbSrc.CloseDB();
							
							//リネームされたバックアップファイルの名前を元に戻す
							fBackupRenamed.MoveTo(tbBackupMdeal2.Text);
							return;
						}
					}
					
					LogOut(string.Format("レコード再変換完了 {0}recs", cnt), false);
				}
				
				//念の為recon
				pantbDst.Zap();
				pantbSrc.Zap();
			}
			
			pantbDst.CloseDB();
			pantbSrc.CloseDB();
			
			pantbDst = null;
			
			//一時的に作ったバックアップmdeal.dbf用のindex
			if(File.Exists(backupIndexPath))
				File.Delete(backupIndexPath);
			
			// Reached only on success; the temporary backup index was removed just above.
			fBackupRenamed.MoveTo(tbBackupMdeal2.Text); //エラーの場合ここに到達しない
			
			progressBar1.Value = 100;
			Application.DoEvents();
			
			writeBuffer[0] = null;
				
			MessageBox.Show("mdeal.dbfの修復が正常に終了しました。");
			LogOut("修復終了", true);
		}
		
		/// <summary>
		/// テキストファイルから、患者番号と来院のペアを記した一覧を読み込む(検査用)
		/// </summary>
		/// <param name="rList">患者番号・来院が記されたリスト</param>
		/// <returns>エラーの場合はfalse</returns>
		private bool ReadFromTxt(List<RaiinPair> rList)
		{
			// Each line must be MIDNUM, a tab and MVISIT as decimal integers, the format
			// btnCheck_Click writes; any other line, an empty one included, fails the whole read.
			// Pairs are appended in file order and duplicates are kept.
			FileInfo fi = new FileInfo(tbRepairTxtPath.Text);
			if(!fi.Exists)
			{
				MessageBox.Show("指定したテキストファイルが存在しません。");
				return false;
			}
			
			using (StreamReader sr = new StreamReader(tbRepairTxtPath.Text, System.Text.Encoding.Default))
			{
				// 一行読み込む
				string l = sr.ReadLine();
				while(l != null) {
					string[] columns = l.Split(new char[]{'\t'});
					if(columns.Length != 2)
					{
						MessageBox.Show("指定したテキストファイルの形式が正しくありません。");
						return false;
					}
					int midnum;
					int mvisit;
					if(!int.TryParse(columns[0], out midnum) || !int.TryParse(columns[1], out mvisit))
					{
						MessageBox.Show("指定したテキストファイルの形式が正しくありません。");
						return false;
					}
					rList.Add(new RaiinPair(midnum, mvisit));
					l = sr.ReadLine();
				}
			}
			return true;
		}
		
		/// <summary>
		/// フィールド情報文字列から各フィールドのサイズとオフセットを取得する
		/// </summary>
		/// <param name="fInfo">フィールド情報文字列</param>
		private void SetFieldInfo (string fInfo)
		{
			// Expects comma-separated entries, each a name, a second token and the length, split
			// by single spaces. The first loop finds MDCONT, MDCONT1, MDCONT2 and so on in turn,
			// keeps the first length as mdcontSizeBefore and writes 255 in place of each length;
			// with MDCONT through MDCONT5 it ends with mdcontNum 6.
			int ptrOffset;
			int ptrSep;
			
			int idx = -1;

			mdcontNum = -1;
			mdcontSizeBefore = -1;
			do
			{
				mdcontNum++;
				string key = "MDCONT";
				if(mdcontNum != 0)
				{
					key += mdcontNum.ToString();
				}
				
				key += " ";
				// The trailing space makes the search match a whole name, so MDCONT does not match
				// inside MDCONT1.
				idx = fInfo.IndexOf(key);
				if(idx != -1)
				{
					ptrOffset = fInfo.IndexOf(" ", idx + key.Length);
					ptrSep = fInfo.IndexOf(",", ptrOffset);
					if(mdcontSizeBefore == -1)
					{
						mdcontSizeBefore = Int32.Parse(fInfo.Substring(ptrOffset + 1, ptrSep - ptrOffset - 1));
					}
					fInfo =  fInfo.Substring(0, ptrOffset + 1) + MDCONTSIZE_AFTER + fInfo.Substring(ptrSep);
				}
			}while(idx != -1);
			
			string[] fStrs = fInfo.Split(',');
			
			bool bFoundMidnum = false;
			bool bFoundMvisit = false;
			bool bFoundMseq = false;
			bool bFoundMdatafmt = false;
			
			otherFieldsSize = 0;
			midnumOffset = mvisitOffset = mseqOffset = mdatafmtOffset = 0;
			
			// Non-MDCONT fields are summed in listed order into otherFieldsSize, and each offset
			// is the total length before its field; MDCONT entries are skipped, so they are taken
			// to come first in the row. Fields MIDNUM 3, MVISIT 3, MSEQ 2 give offsets 0, 3, 6 and
			// size 8.
			for(int i = 0; i < fStrs.Length; i++){
				string fStr = fStrs[i];
				if(!fStr.StartsWith("MDCONT"))
				{
					int ptr = fStr.LastIndexOf(' ');
					int len = Int32.Parse(fStr.Substring(ptr + 1));
					otherFieldsSize += len;
					
					if(!bFoundMidnum){
						if(fStr.StartsWith("MIDNUM")){
							bFoundMidnum = true;
						}
						else{
							midnumOffset += len;
						}
					}
					
					if(!bFoundMvisit){
						if(fStr.StartsWith("MVISIT")){
							bFoundMvisit = true;
						}
						else{
							mvisitOffset += len;
						}
					}
					
					if(!bFoundMseq){
						if(fStr.StartsWith("MSEQ")){
							bFoundMseq = true;
						}
						else{
							mseqOffset += len;
						}
					}
					
					if(bExistMDATAFMT && !bFoundMdatafmt)
					{
						if(fStr.StartsWith("MDATAFMT"))
						{
							bFoundMdatafmt = true;
						}
						else
						{
							mdatafmtOffset += len;
						}
					}
				}
			}


			// readBuffer matches the backup row layout; otherFieldsBuffer holds the part after the
			// MDCONT fields.
			readBuffer = new byte[mdcontSizeBefore * mdcontNum + otherFieldsSize];
			otherFieldsBuffer = new byte[otherFieldsSize];
		}
		
		//修正後のmdeal.dbfの構造に従うように、MDCONTの数や内容を変更する
		private bool UpdateMdealSize(int ptr, ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
		{	
			//m_16readから修正前のmdeal.dbfのレコードを取得する
			ReadBufferFromPtr(ref readBuffer, ptr, readBuffer.Length);
			
			//現在のレコードの３バイトの情報を取得
			int midnum = Get3ByteVal(ref readBuffer, mdcontSizeBefore * mdcontNum + midnumOffset);
			// Called once per undeleted backup row with the address from GetM16ReadBuf; key fields
			// are read after the MDCONT area, MIDNUM and MVISIT as three-byte values and MSEQ as
			// two bytes.
			int mvisit = Get3ByteVal(ref readBuffer, mdcontSizeBefore * mdcontNum + mvisitOffset);
			ushort mseq = BitConverter.ToUInt16(readBuffer, mdcontSizeBefore * mdcontNum + mseqOffset);
			byte mdatafmt = 0;
			if(bExistMDATAFMT)
			{
				mdatafmt = readBuffer[mdcontSizeBefore * mdcontNum + mdatafmtOffset];
			}
			
			//もし３バイト情報が同じだったら、何もしない
			if(beforeMidnum == midnum && beforeMvisit == mvisit && beforeMseq == mseq && (!bExistMDATAFMT || beforeMdatafmt == mdatafmt))
			{
				// A row with the same MIDNUM, MVISIT, MSEQ and, when present, MDATAFMT as the row
				// just handled adds nothing to the output.
				return true;
			}
			
			
			//所見の修正で一つのレコードで
			//FFFF MSEQ 所見の項目が○、FFFF(終了レコード) 所見の項目が×の動作を予防する
			if(beforeMidnum != midnum || beforeMvisit != mvisit || (mseq < 50000) != (beforeMseq < 50000) || (bExistMDATAFMT && beforeMdatafmt != mdatafmt))
			{
				// A new group starts on a change of MIDNUM or MVISIT, on MSEQ crossing 50000
				// either way, or on a change of MDATAFMT. The unfinished output record is closed
				// first, while otherFieldsBuffer still holds the previous group's fields; then the
				// template is reloaded from this row and MSEQ restarts at 0 or 50000.
				if(beforeMidnum != 0)
				{
					// Nothing is closed while the output record is still empty, that is, on field
					// 0 at cursor 3.
					if(currentMdcontNum != 0 || currentMdcontCursor != 3)
					{
						//余ったmdcontを 0x00で埋める
						if(!NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
						{
							return false;
						}
					}
				}

				currentObjSeq = 0;
				currentMseq = mseq < 50000 ? (ushort)0 : (ushort)50000;
				SetBufOtherFields(ref readBuffer);
				SetBufMseq(ref currentMseq);
			}
			
			beforeMvisit = mvisit;
			beforeMidnum = midnum;
			beforeMseq = mseq;
			beforeMdatafmt = mdatafmt;

			// Walks the backup's MDCONT fields in order; a field starting with 0xfd holds content,
			// and the first field that does not ends this row's content.
			for(int i = 0; i < mdcontNum; i++)
			{
				if(readBuffer[mdcontSizeBefore * i] == 0xfd)
				{
					
					//OBJ_SEQが0のものについて、新しくレコードを作る
					ushort objSeq = BitConverter.ToUInt16(readBuffer, mdcontSizeBefore * i + 1);
					// An OBJ_SEQ of 0 starts a new chunk series in a new output field, unless the
					// previous source chunk had 0xffff; the series' numbering restarts at 0.
					if(objSeq == 0 && beforeObjSeq != 0xffff)
					{
						if(currentMdcontCursor != 3)
						{
							//余ったmdcontを 0x00で埋める
							if(!NextMdcont(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
							{
								return false;
							}
						}
						currentObjSeq = 0;
					}
					
					beforeObjSeq = objSeq;
					
					//レコードの始まりなら mdcontの0番目にfdを入力する
					if(currentMdcontCursor == 3)
					{
						SetHeader(ref writeBuffer, ref writeBufferCursor);
					}
					
					// Copies content bytes without the 3-byte header and re-headers as output
					// fields fill. With 128-byte backup fields each carries 125 bytes: two fill
					// 250 of 252, the third puts 2 bytes there and its other 123 in the next field
					// with OBJ_SEQ 1.
					for(int j = 3; j < mdcontSizeBefore; j++)
					{
						writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + currentMdcontCursor] = readBuffer[mdcontSizeBefore * i + j];
						currentMdcontCursor++;
						//mdcontが満杯なら、新しい mdcontを始める
						if(currentMdcontCursor == MDCONTSIZE_AFTER)
						{
							if(!NextMdcont(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
							{
								return false;
							}
							currentObjSeq++;
							SetHeader(ref writeBuffer, ref writeBufferCursor);
						}
					}
				}
				else
				{
					//残りの部分を０で埋める
					for(int k = MDCONTSIZE_AFTER * currentMdcontNum + currentMdcontCursor; k < MDCONTSIZE_AFTER * mdcontNum; k++)
					{
						// Zeroes the rest of the MDCONT area from the cursor, then closes the
						// output record; the remaining backup fields of this row are not read.
						writeBuffer[writeBufferCursor][k] = 0;
					}
					//１レコード終わったら、記録する
					if(!NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName)){
						return false;
					}
					
					break;
				}
			}
			
			return true;
		}
		
		/// <summary>
		/// Copies size bytes from the native address returned by GetM16ReadBuf, passed as an int;
		/// fixed pins the array during the copy. The caller passes readBuffer.Length, so one whole
		/// backup row is read.
		/// </summary>
		private unsafe void ReadBufferFromPtr(ref byte[] buffer, int pantb_ptr, int size)
		{
			IntPtr ptr = (IntPtr)pantb_ptr;
			
			/* use fixed keyword to disable the memory movebage by managed heap
				 we can use the pointer in this region*/
				fixed (byte* buff = buffer){
				byte *pbTarget = (byte*)ptr.ToPointer();
				
				for(int i = 0; i < size; i++)
				{
					buff[i] = pbTarget[i];
				}
			}
		}
		
		/// <summary>
		/// Builds the value with BitConverter in the machine byte order (little-endian on x86) and
		/// a zero fourth byte, so the result lies in 0 to 16777215.
		/// </summary>
		private int Get3ByteVal(ref byte[] buffer, int offset)
		{
			for(int i = 0; i < 3; i++)
			{
				bbuf3[i] = buffer[(offset) + i];
			}
			bbuf3[3] = 0x00;
			return BitConverter.ToInt32(bbuf3, 0);
		}
		
		/// <summary>
		/// 書き込みバッファのレコードをpantbDstで開いているmdeal.dbfに追加する
		/// </summary>
		/// <returns>エラーの場合はfalse</returns>
		private bool WriteDbfFromWriteBuffer(ref byte[][] writeBuffer, string dbfName, ref int writeBufferCursor)
		{
			// Record size is the sum of all mdeal.dbf field lengths and is recomputed on each
			// flush; that many bytes of each slot overwrite the row buffer, so slots use the same
			// layout: 255-byte MDCONT fields first, then the other fields.
			int recordSize = 0;
			foreach(string fStr in pantbDst.GetFieldInfo().Split(','))
			{
				recordSize += Int32.Parse(fStr.Substring(fStr.LastIndexOf(' ') + 1));
			}
			// Appends slots 0 up to writeBufferCursor − 1 in order; on failure it returns at once
			// and leaves writeBufferCursor unchanged.
			for(int i = 0; i < writeBufferCursor; i++)
			{
				if(pantbDst.Add() != 0)
				{
					LogOut(dbfName + "へのレコード追加に失敗しました。", true);
					return false;
				}
				int ptr = pantbDst.GetM16ReadBuf();
				System.Runtime.InteropServices.Marshal.Copy(writeBuffer[i], 0, (IntPtr)ptr, recordSize);
				if(pantbDst.SetM16ReadBuf(ptr) != 0 || pantbDst.StoreToDB(0) != 0)
				{
					LogOut(dbfName + "へのレコード書き込みに失敗しました。", true);
					return false;
				}
			}
			// Only a full flush empties the pool.
			writeBufferCursor = 0;
			return true;
		}
		
		/// <summary>
		/// Closes the current output record: copies the template in, moves to the next slot at
		/// field 0, cursor 3, and puts the next MSEQ in the template, so a group starting at 50000
		/// writes 50000, 50001 and on. Flushes when all 75 slots are used.
		/// </summary>
		private bool NextWriteBuffer(ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
		{
			SetOtherFields(ref writeBuffer, ref writeBufferCursor);
			writeBufferCursor++;
			currentMdcontNum = 0;
			currentMdcontCursor = 3;
			currentMseq++;
			SetBufMseq(ref currentMseq);
			
			if(writeBufferCursor == writeBufferSize)
			{
				if(!WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName,ref writeBufferCursor)){
					return false;
				}
			}
			return true;
		}
		
		/// <summary>
		/// Zero-pads the current output field after the cursor and moves to the next field; once
		/// currentMdcontNum reaches mdcontNum, the record is closed through NextWriteBuffer.
		/// </summary>
		private bool NextMdcont(ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
		{
			for(int k = currentMdcontCursor; k  < MDCONTSIZE_AFTER; k++)
			{
				writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + k] = 0;
			}
			currentMdcontNum++;
			currentMdcontCursor = 3;
			if(currentMdcontNum == mdcontNum){
				if(!NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName)){
					return false;
				}
				currentMdcontNum = 0;
			}
			return true;
		}
		
		/// <summary>
		/// Writes 0xfd and currentObjSeq, low byte first, into the first 3 bytes of the current
		/// output field; the diagnosis reads OBJ_SEQ from the same bytes.
		/// </summary>
		private void SetHeader(ref byte[][] writeBuffer, ref int writeBufferCursor)
		{
			writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum] = 0xfd;
			//OBJ_SEQを打ち込む
			writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + 1] = (byte)(currentObjSeq & 0xff);
			writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + 2] = (byte)(currentObjSeq >> 8);
		}

		/// <summary>
		/// Fills the current slot from byte 255 × mdcontNum onward, right after the MDCONT area.
		/// </summary>
		private void SetOtherFields(ref byte[][] writeBuffer, ref int writeBufferCursor)
		{
			for(int i = 0; i < otherFieldsSize; i++)
			{
				writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * mdcontNum + i] = otherFieldsBuffer[i];
			}
		}
		
		/// <summary>
		/// Loads the template from the non-MDCONT part of the current backup row; called only when
		/// a new group starts.
		/// </summary>
		private void SetBufOtherFields(ref byte[] readBuffer)
		{
			for(int i = 0; i < otherFieldsSize; i++)
			{
				otherFieldsBuffer[i] = readBuffer[mdcontSizeBefore * mdcontNum + i];
			}
		}
		
		/// <summary>
		/// Stores MSEQ low byte first at mseqOffset, matching how UpdateMdealSize reads it.
		/// </summary>
		private void SetBufMseq(ref ushort mseq)
		{
			otherFieldsBuffer[mseqOffset] = (byte)(mseq & 0xff);
			otherFieldsBuffer[mseqOffset + 1] = (byte)(mseq >> 8);
		}
		#endregion
		
		
		#region イベントハンドラ
		/// <summary>
		/// With no selection SelectedIndex is -1, so a message is shown instead of removing.
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
			if(lbKanja.SelectedIndex == -1)
			{
				MessageBox.Show("削除する来院を指定してください。");
				return;
			}
			
			lbKanja.Items.RemoveAt(lbKanja.SelectedIndex);
		}
		
		private void btnAddYmd_Click(object sender, EventArgs e)
		{
			int midnum;
			if(!int.TryParse(tbMidnum.Text, out midnum))
			{
				MessageBox.Show("患者番号に数字を入力してください。");
				return;
			}
			int mvYear;
			int mvMonth;
			int mvDay;
			int mvKaisuu;
			if(!int.TryParse(tbMvYear.Text, out mvYear) || !int.TryParse(tbMvMonth.Text, out mvMonth) || !int.TryParse(tbMvDay.Text, out mvDay) || !int.TryParse(tbMvKaisuu.Text, out mvKaisuu))
			{
				MessageBox.Show("来院日に数字を入力してください。");
				return;
			}
			
			// Month 1–12, day 1–31 and count 1–8 are the only checks on the date.
			if(mvMonth <= 0 || mvMonth > 12 || mvDay <= 0 || mvDay > 31)
			{
				MessageBox.Show("入力されている来院日が不正です。");
				return;
			}
			
			if(mvKaisuu <= 0 || mvKaisuu > 8)
			{
				MessageBox.Show("回数は1～8の間で入力してください。");
				return;
			}
			
			// The count fills bits 0–2: 2010/4/15, visit 2, gives 77688 + 1 = 77689.
			RaiinPair rp = new RaiinPair(midnum, (make_cvisit(mvYear, mvMonth, mvDay)) + mvKaisuu - 1);
			
			AddMvisitCore(rp);
		}
		
		/// <summary>
		/// Takes MVISIT as an already encoded number, with no range check.
		/// </summary>
		private void btnAddMvisit_Click(object sender, EventArgs e)
		{
			int midnum;
			if(!int.TryParse(tbMidnum.Text, out midnum))
			{
				MessageBox.Show("患者番号に数字を入力してください。");
				return;
			}
			int mvisit;
			if(!int.TryParse(tbMvisit.Text, out mvisit))
			{
				MessageBox.Show("来院番号に数字を入力してください。");
				return;
			}
			
			RaiinPair rp = new RaiinPair(midnum, mvisit);

			AddMvisitCore(rp);

		}

		/// <summary>
		/// 来院追加ボタンのイベントハンドラの共通処理
		/// </summary>
		/// <param name="rp">追加するレコードのペア</param>
		private void AddMvisitCore(RaiinPair rp)
		{
			//リストにすでにあるならreturn
			foreach(RaiinPair rp2 in lbKanja.Items)
			{
				// A pair already listed is refused; otherwise it is added only if mdeal.dbf has a
				// row for it with MDATAFMT 0, found through the seven-byte key on mdeal2.ndx, the
				// index file the repair creates.
				if(rp.mvisit == rp2.mvisit && rp.midnum == rp2.midnum)
				{
					MessageBox.Show("指定した患者番号・来院は既に登録されています。");
					return;
				}
			}

			//存在するかどうか確認
			if(pantbKanjaShitei == null)
			{
				pantbKanjaShitei = new PantbObjectAtl();
			}
			
			if(pantbKanjaShitei.OpenDB("mdeal.dbf", "mdeal2.ndx") != 0)
			{
				MessageBox.Show("mdeal.dbfのオープンに失敗しました。");
				return;
			}
			pantbKanjaShitei.AttachIndex("mdeal2.ndx");
			
			string indexValue = string.Format("0x{0:x6}{1:x6}00", rp.midnum, rp.mvisit);
			pantbKanjaShitei.SetKeyValueAndKeyLength(indexValue, 7);
			
			int selCount = pantbKanjaShitei.Select(1);
			
			//検索でひっかかるなら、存在するということ
			if(selCount == 0)
			{
				MessageBox.Show("指定した患者番号・来院は存在しません。");
				pantbKanjaShitei.CloseDB();
				return;
			}
			pantbKanjaShitei.CloseDB();

			//リストに表示させるList
			lbKanja.Items.Add(rp);
			
		}
		#endregion
	}
}
