/*
 * Defines record classes that each pair a record identifier with a list of field definitions, and
 * the COM-visible CheckUKE class that checks receipt files and answers master-table lookups. A
 * client usually calls Init with a month, which copies the master tables for that month from
 * MasterCache into the RecDnInfo held in ri. GetRecednMasterInfo then reads single fields from
 * those tables, and Check reads and checks every file matching a name pattern through AllReceipts,
 * sending errors to a writer chosen by inspecting the call stack. The YYMM form of Check first
 * resolves nine master file paths from RecednChecker.xml beside the assembly, falling back to
 * fixed default names in that folder. Two helpers read settings through a native profile-string
 * call, moving the process's current directory to the assembly's folder for the length of that
 * call.
 */
using System;
using System.IO;
using System.Data.OleDb;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

using System.Xml;
using RecednChecker.Checkable;
using RecednChecker.Master;


namespace RecednChecker
{
#region TK, ST
	/// <summary>
	/// TKレコードのためのクラス
	/// </summary>
	///
	public class TKRecord : PelsaliaRecord
	{
		/// <summary>
		/// Static, so one definition list is built once and shared by every TKRecord. The
		/// identifier and the code entries are HISSU, and the KANJI entry is SHOURYAKU_KANOU.
		/// </summary>
		private static readonly FieldDefCollection _defs = new FieldDefCollection(new[]
			                                                                         {
				                                                                         new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
				                                                                         new FieldDef("コメントコード", FieldType.SUUJI, 9, true, Necessary.HISSU),
				                                                                         new FieldDef("文字データ", FieldType.KANJI, 76, false, Necessary.SHOURYAKU_KANOU)
			                                                                         });

		/// <summary>
		/// The line and its number go straight to PelsaliaRecord; this class adds nothing of its
		/// own at construction.
		/// </summary>
		internal TKRecord(string line, int lineNo) : base(line, lineNo)
		{

		}

		/// <summary>
		/// Every TK record returns the same shared static instance, so changing the list would
		/// affect all of them.
		/// </summary>
		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}


		/// <summary>
		/// Fixed identifier for this record kind; it is the same as the two-character value the
		/// first definition describes.
		/// </summary>
		public override string GetShikibetsu()
		{
			return "TK";
		}
	}
	/// <summary>
	/// STレコードのためのクラス
	/// </summary>
	///
	public class STRecord : PelsaliaRecord
	{
		/// <summary>
		/// Static and shared by all STRecord instances. There are sixteen definitions: six leading
		/// HISSU fields, then five pairs of 分割対象点数 and 分割後点数, one pair for 保険 and one for each of
		/// 第一 to 第四公費. Only the pair fields are SHOURYAKU_KANOU.
		/// </summary>
		private static readonly FieldDefCollection _defs = new FieldDefCollection(new[]
			                                                                          {
				                                                                          new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
				                                                                          new FieldDef("医師番号", FieldType.EISUU, 29, false, Necessary.HISSU),
				                                                                          new FieldDef("処方月日", FieldType.SUUJI, 8, true, Necessary.HISSU),
				                                                                          new FieldDef("調剤月日", FieldType.SUUJI, 8, true, Necessary.HISSU),
				                                                                          new FieldDef("処方箋受付回", FieldType.SUUJI, 2, false, Necessary.HISSU),
				                                                                          new FieldDef("分割指示回数", FieldType.SUUJI, 2, false, Necessary.HISSU),
				                                                                          new FieldDef("保険 分割対象点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("保険 分割後点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第一公費 分割対象点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第一公費 分割後点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU), 
																						  new FieldDef("第二公費 分割対象点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第二公費 分割後点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU), 
																						  new FieldDef("第三公費 分割対象点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第三公費 分割後点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第四公費 分割対象点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
				                                                                          new FieldDef("第四公費 分割後点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU)
			                                                                          });

		/// <summary>
		/// Construction is left entirely to PelsaliaRecord.
		/// </summary>
		internal STRecord(string line, int lineNo) : base(line, lineNo)
		{

		}

		/// <summary>
		/// Returns the single shared list for every ST record.
		/// </summary>
		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}


		/// <summary>
		/// Fixed identifier for this record kind.
		/// </summary>
		public override string GetShikibetsu()
		{
			return "ST";
		}
	}
#endregion
	/// <summary>
	/// With ClassInterfaceType.None no class interface is generated, so COM callers reach this
	/// class only through ICheckUKE. Registered clients find it by this fixed Guid, so changing the
	/// Guid breaks them.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), ComVisible(true), AutomationProxy(false)]
	[Guid("9D80DDE0-D4E4-46d0-BE9E-F54315C2193D")]
	public class CheckUKE : ICheckUKE
	{
		/// <summary>
		/// Holds the master tables and the AlreadyReadMaster and AlreadyLoadDbf flags that Init,
		/// InitByComeh and GetRecednMasterInfo share. The YYMM overload of Check swaps in a fresh
		/// instance.
		/// </summary>
		RecDnInfo ri;
		/// <summary>
		/// mas1 to mas9 are written only by xmlFileReady, in the order s, m, b, y, t, z, c, h, i.
		/// </summary>
		private string mas1;
		private string mas2;
		private string mas3;
		private string mas4;
		private string mas5;
		private string mas6;
		private string mas7;
		private string mas8;
		private string mas9;

		/// <summary>
		/// Creating ri here means a lookup made before Init finds an empty RecDnInfo rather than a
		/// null reference.
		/// </summary>
		public CheckUKE()
		{
			ri = new RecDnInfo();
		}

		/// <summary>
		/// Loads the master set for month NYYMM through the process-wide MasterCache and points
		/// ri's nine tables at it.
		/// </summary>
		public void Init(int NYYMM)
		{
			try
			{
				MasterCache.InitMasterCache(NYYMM);

				MasterSet ms = MasterCache.Get(NYYMM);

				// The nine table references are copied only when the cached set is not the one
				// ri.master already refers to. Setting AlreadyReadMaster tells GetRecednMasterInfo
				// not to call Init(0) later.
				if (ri.master != ms)
			    {
                    ri.recmaster_s = ms.recmaster_s;
                    ri.recmaster_m = ms.recmaster_m;
                    ri.recmaster_b = ms.recmaster_b;
                    ri.recmaster_y = ms.recmaster_y;
                    ri.recmaster_t = ms.recmaster_t;
                    ri.recmaster_z = ms.recmaster_z;
                    ri.recmaster_c = ms.recmaster_c;
                    ri.recmaster_h = ms.recmaster_h;
                    ri.recmaster_i = ms.recmaster_i;
					ri.AlreadyReadMaster = true;
			    }
			}
			catch (Exception ex)
			{
				// Any exception from the cache or from the copying is shown in a message box and
				// swallowed. The caller gets no error, and AlreadyReadMaster keeps whatever value
				// it had before.
				MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// Passes cvisit unchanged to RecDnInfo; this route to master data does not go through
		/// MasterCache.
		/// </summary>
		public void InitByComeh(int cvisit)
		{
			ri.ReadMasterOlemasDbf(cvisit);
		}

		/// <summary>
		/// Lookup works in two stages. The DBF-backed stage runs first and only when a DBF has been
		/// loaded; if it finds nothing, the cached master tables are searched, with Init(0) called
		/// first if none were copied yet.
		/// </summary>
		public string GetRecednMasterInfo(string RecednCode, string MasterTypeInitial, int FieldNumber)
		{
			string ret = "";

			// Stage one consults only tables s, m, b, y, t, z and c. When their answer is null or
			// empty it tries GetFieldByDbf, and it returns only a non-empty result.
			if (ri.AlreadyLoadDbf == true)
			{
				// Int32.Parse accepts leading zeros, so "001234" gives 1234. A non-numeric code
				// throws FormatException, and one beyond int range throws OverflowException;
				// nothing in this method catches either.
				int nRecednCode = Int32.Parse(RecednCode);

				switch (MasterTypeInitial)
				{
					case "s":
						ret = ri.recmaster_s.getFieldValue(nRecednCode, FieldNumber);
						break;
					case "m":
						ret = ri.recmaster_m.getFieldValue(nRecednCode, FieldNumber);
						break;
					case "b":
						ret = ri.recmaster_b.getFieldValue(nRecednCode,
						                                   FieldNumber);
						break;
					case "y":
						ret = ri.recmaster_y.getFieldValue(nRecednCode, FieldNumber);
						break;
					case "t":
						ret = ri.recmaster_t.getFieldValue(nRecednCode, FieldNumber);
						break;
					case "z":
						ret = ri.recmaster_z.getFieldValue(nRecednCode,
						                                   FieldNumber);
						break;
					case "c":
						ret = ri.recmaster_c.getFieldValue(nRecednCode,
						                                   FieldNumber);
						break;
				}

				// 情報がなければ、DBF から取得する
				if (String.IsNullOrEmpty(ret))
				{
					// The DBF lookup uses only the code and the field number; MasterTypeInitial
					// plays no part in it.
					ret = ri.GetFieldByDbf(nRecednCode,
												   FieldNumber);
				}

				if(!String.IsNullOrEmpty(ret))
					return ret;
			}

			// Stage two is reached when no DBF is loaded or stage one found nothing. Init(0) runs
			// only if no master set has ever been copied into ri.
			if(!ri.AlreadyReadMaster)
				Init(0);

			// The code is parsed again because nRecednCode exists only inside the first block.
			int nRecednCode2 = Int32.Parse(RecednCode);

			// Unlike stage one, this switch also covers h and i.
			switch (MasterTypeInitial)
			{
				case "s":
					ret = ri.recmaster_s.getFieldValue(nRecednCode2, FieldNumber);
					break;
				case "m":
					ret = ri.recmaster_m.getFieldValue(nRecednCode2, FieldNumber);
					break;
				case "b":
					ret = ri.recmaster_b.getFieldValue(nRecednCode2,
													   FieldNumber);
					break;
				case "y":
					ret = ri.recmaster_y.getFieldValue(nRecednCode2, FieldNumber);
					break;
				case "t":
					ret = ri.recmaster_t.getFieldValue(nRecednCode2, FieldNumber);
					break;
				case "z":
					ret = ri.recmaster_z.getFieldValue(nRecednCode2,
													   FieldNumber);
					break;
				case "c":
					ret = ri.recmaster_c.getFieldValue(nRecednCode2,
													   FieldNumber);
					break;
				// h and i are answered only here; no DBF fallback is ever tried for them.
				case "h":
					ret = ri.recmaster_h.getFieldValue(nRecednCode2,
													   FieldNumber);
					break;
				case "i":
					ret = ri.recmaster_i.getFieldValue(nRecednCode2,
													   FieldNumber);
					break;
			}

			// An initial outside the nine cases matches nothing, so ret keeps whatever stage one
			// left in it.
			return ret;
		}

		/// <summary>
		/// Always answers false, whatever state the checker is in.
		/// </summary>
		public bool ForTestCheck()
		{
			return false;
		}

        /// <summary>
        /// Resolves the nine master file paths for month YYMM, replaces ri, then hands the paths
        /// and file name to the ten-argument overload.
        /// </summary>
        public int Check(string UkeFileName, string YYMM)
        {
            // Each path starts empty, so a matching block that names only some masters leaves the
            // rest empty. Those empty paths are still passed on as they are.
            string mass, masm, masb, masy, mast, masz, masc, mash, masi;
            mass = "";
            masm = "";
            masb = "";
            masy = "";
            mast = "";
            masz = "";
            masc = "";
            mash = "";
            masi = "";

            // The config file is found next to the executing assembly, not in the current
            // directory.
            string xmlFileName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\RecednChecker.xml";

            // mas stays true until any s to i element is read inside a matching block. If it is
            // still true after the scan, or the file is absent, all nine default paths are used
            // together.
            bool mas = true;

            if(File.Exists(xmlFileName))
            {
                System.Xml.XmlTextReader xtr = new System.Xml.XmlTextReader(xmlFileName);
                // Clearing the resolver stops the reader from fetching external DTDs or entities
                // named in the file.
                xtr.XmlResolver = null;
                
                while(xtr.Read())
                {
                    // Only a master node with at least two attributes starts a block. Its end tag
                    // carries no attributes, so the end tag is never taken for a new block.
                    if (xtr.LocalName.Equals("master") && xtr.AttributeCount >= 2)
                    {
                        

                        // GetAttribute returns null when sta or to is missing, and int.Parse then
                        // throws. Neither that exception nor a bad YYMM is caught here.
                        int sta = int.Parse(xtr.GetAttribute("sta"));
                        int to = int.Parse(xtr.GetAttribute("to"));

                        int yymm = int.Parse(YYMM);

                        // The range is inclusive at both ends. For example, sta 100 and to 200
                        // accept YYMM "150" and also "200", but skip "201". Children of a skipped
                        // block are ignored, because the outer loop reacts only to master nodes.
                        if (yymm >= sta && yymm <= to)
                        {

                            // Reads the block's child nodes until it reaches a node named master,
                            // either the block's end tag or the start of the next block.
                            while (xtr.Read())
                            {
                                // ReadString takes the element's text as a path. If no file exists
                                // there, the fixed default name beside the assembly is used
                                // instead, and every branch below follows the same pattern for its
                                // own master kind.
                                if (xtr.LocalName.Equals("s"))
                                {
                                    mass = xtr.ReadString();

                                    if (!File.Exists(mass))
                                    {
                                        mass = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_s.csv";
                                    }

                                    // Once any master element is seen in a covering block, the
                                    // all-defaults branch below is skipped.
                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("m"))
                                {
                                    masm = xtr.ReadString();

                                    if (!File.Exists(masm))
                                    {
                                        masm = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_m.csv";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("b"))
                                {
                                    masb = xtr.ReadString();

                                    if (!File.Exists(masb))
                                    {
                                        masb = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_b.txt";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("y"))
                                {
                                    masy = xtr.ReadString();

                                    if (!File.Exists(masy))
                                    {
                                        masy = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_y.csv";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("t"))
                                {
                                    mast = xtr.ReadString();

                                    if (!File.Exists(mast))
                                    {
                                        mast = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_t.csv";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("z"))
                                {
                                    masz = xtr.ReadString();

                                    if (!File.Exists(masz))
                                    {
                                        masz = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_z.txt";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("c"))
                                {
                                    masc = xtr.ReadString();

                                    if (!File.Exists(masc))
                                    {
                                        masc = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_c.csv";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("h"))
                                {
                                    mash = xtr.ReadString();

                                    if (!File.Exists(mash))
                                    {
                                        mash = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDSP.txt";
                                    }

                                    mas = false;
                                }
                                else if (xtr.LocalName.Equals("i"))
                                {
                                    masi = xtr.ReadString();

                                    if (!File.Exists(masi))
                                    {
                                        masi = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDYP.txt";
                                    }

                                    mas = false;
                                }

                                // After this break the outer loop keeps reading. A later block
                                // whose range also covers YYMM therefore overwrites any paths it
                                // names.
                                if (xtr.LocalName.Equals("master")) break;
                            }
                        }
                    }
                }

                xtr.Close();
            }

            // No covering block supplied any master element, so every path is set to its default
            // file in the assembly folder.
            if (mas)
            {
                mass = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_s.csv";
                masm = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_m.csv";
                masb = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_b.txt";
                masy = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_y.csv";
                mast = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_t.csv";
                masz = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_z.txt";
                masc = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_c.csv";
                mash = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDSP.txt";
                masi = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDYP.txt";
            }

            // The new RecDnInfo drops the tables and flags that Init or InitByComeh set. A later
            // GetRecednMasterInfo therefore starts again from AlreadyReadMaster and AlreadyLoadDbf
            // as the fresh instance has them.
            ri = new RecDnInfo();

            // The ten-argument overload passes only UkeFileName on to the single-argument Check.
            return Check(UkeFileName
                           , mass
                           , masm
                           , masb
                           , masy
                           , mast
                           , masz
                           , masc
                           , mash
                           , masi
                          );
        }

		/// <summary>
		/// Takes nine master paths but forwards only UkeFileName, so the result depends on the file
		/// name alone.
		/// </summary>
		public int Check(string UkeFileName, string mass, string masm, string masb, string masy, string mast, string masz, string masc, string mash, string masi)
		{
			return Check(UkeFileName);
		}

		/// <summary>
		/// Checks every file matching UkeFileName, times the whole run and, for interactive
		/// callers, shows the collected errors. It always returns 0.
		/// </summary>
		public int Check(string UkeFileName)
		{
			// Master downloads are initialised before any file is read, unless
			// SkipRecednMasterInstall is exactly 1.
			if (DrsIni.Settings.SkipRecednMasterInstall != 1)
			{
				RecednMasterDownloads.Init();
			}

			// One writer collects errors for every file checked in this call.
			ErrorWriter ew;

			// When called from AutoFCTest code, errors go to UkeCheckResult.txt beside the
			// assembly. Otherwise they go to a form that is shown at the end.
			if (FromAutoFC())
			{
				ew = new CsvErrorWriter(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\UkeCheckResult.txt");
			}
			else
			{
				ew = new FormErrorWriter();
			}

			// DateTime ticks are 100-nanosecond units, measured here around the reading and
			// checking loop only.
			long beforehit = DateTime.Now.Ticks;
			// UkeFileName is split at its last backslash (or slash) into a folder and a file pattern,
			// so wildcards in the name check every matching file. A name with neither gives
			// LastIndexOfAny -1: the folder becomes "" and the whole name is the pattern.
			int sep = UkeFileName.LastIndexOfAny(new[] { '\\', '/' });
			// Each matching file is read whole by ReadAllReceipts and then checked into the shared
			// writer. Directory.GetFiles does not guarantee any particular file order.
			foreach (string file in Directory.GetFiles(UkeFileName.Substring(0, sep + 1), UkeFileName.Substring(sep + 1)))
			{
				AllReceipts allReceipts = AllReceipts.ReadAllReceipts(file);
				allReceipts.Check(ew);
			}

			long afterhit = DateTime.Now.Ticks;
			// Dividing by 10,000,000 ticks per second gives seconds; for example, 25,000,000 ticks
			// becomes 2.5.
			double tim = (afterhit - beforehit) / 10000000.0;

			// The stack is inspected a second time. Because it is the same call chain, the result
			// matches the first test, so the cast to FormErrorWriter below holds.
			if (FromAutoFC())
			{
				//結果は何もしない
			}
			else
			{
				((FormErrorWriter) ew).ElapsedTime = tim;

				((FormErrorWriter)ew).Show();
			}
			// The return value does not reflect whether any errors were found.
			return 0;
		}

		/// <summary>
		/// True when any frame on the current call stack belongs to a type in the AutoFCTest
		/// namespace, compared without regard to case.
		/// </summary>
		private bool FromAutoFC()
		{
			// StackTrace(true) also gathers file and line information for each frame, though only
			// the method's type is used here.
			StackTrace st = new StackTrace(true);

			// Frames are checked from the innermost outward, and the first matching frame ends the
			// search.
			for (int i = 0; i < st.FrameCount; i++)
			{
				// ReflectedType is null for some frames, and Namespace for types outside any
				// namespace (a host's own classes); such a frame is no AutoFCTest frame.
				Type type = st.GetFrame(i).GetMethod().ReflectedType;
				if (type != null && string.Equals(type.Namespace, "AutoFCTest", StringComparison.CurrentCultureIgnoreCase))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Unlike the YYMM Check, this reads every s to i element anywhere in the file, ignoring
		/// master blocks and month ranges. A later element overwrites an earlier one of the same
		/// kind.
		/// </summary>
		private bool xmlFileReady()
		{
			// The same config file location as used by the YYMM Check.
			string xmlFileName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\RecednChecker.xml";

			// The return value is true when the config file exists and false when the defaults
			// were applied.
			bool mas = true;

			if (File.Exists(xmlFileName))
			{
				System.Xml.XmlTextReader xtr = new System.Xml.XmlTextReader(xmlFileName);
				xtr.XmlResolver = null;

				// A kind that never appears in the file keeps whatever its field already held,
				// which is null on first use.
				while (xtr.Read())
				{
					if (xtr.LocalName.Equals("s"))
					{
						mas1 = xtr.ReadString();

						if (!File.Exists(mas1))
						{
							mas1 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_s.csv";
						}
					}
					else if (xtr.LocalName.Equals("m"))
					{
						mas2 = xtr.ReadString();

						if (!File.Exists(mas2))
						{
							mas2 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_m.csv";
						}
					}
					else if (xtr.LocalName.Equals("b"))
					{
						mas3 = xtr.ReadString();

						if (!File.Exists(mas3))
						{
							mas3 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_b.txt";
						}
					}
					else if (xtr.LocalName.Equals("y"))
					{
						mas4 = xtr.ReadString();

						if (!File.Exists(mas4))
						{
							mas4 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_y.csv";
						}
					}
					else if (xtr.LocalName.Equals("t"))
					{
						mas5 = xtr.ReadString();

						if (!File.Exists(mas5))
						{
							mas5 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_t.csv";
						}
					}
					else if (xtr.LocalName.Equals("z"))
					{
						mas6 = xtr.ReadString();

						if (!File.Exists(mas6))
						{
							mas6 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_z.txt";
						}
					}
					else if (xtr.LocalName.Equals("c"))
					{
						mas7 = xtr.ReadString();

						if (!File.Exists(mas7))
						{
							mas7 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_c.csv";
						}
					}
					else if (xtr.LocalName.Equals("h"))
					{
						mas8 = xtr.ReadString();

						if (!File.Exists(mas8))
						{
							mas8 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDSP.txt";
						}
					}
					else if (xtr.LocalName.Equals("i"))
					{
						mas9 = xtr.ReadString();

						if (!File.Exists(mas9))
						{
							mas9 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDYP.txt";
						}
					}
				}

				// The reader is closed only after the whole file has been scanned.
				xtr.Close();
			}
			else
			{
				// With no config file, every path is set to its default in the assembly folder.
				mas = false;
				mas1 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_s.csv";
				mas2 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_m.csv";
				mas3 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_b.txt";
				mas4 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_y.csv";
				mas5 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_t.csv";
				mas6 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_z.txt";
				mas7 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_c.csv";
				mas8 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDSP.txt";
				mas9 = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\recdnchk_DlPutDYP.txt";
			}

			return mas;
		}

		/// <summary>cdrsの設定ファイルcdrs.iniから文字列を読み出すAPIを使って読み出す</summary>
		/// <returns></returns>
		[DllImport(@"cdrs_ini.dll", EntryPoint = "DRS_GetProfileString")]
		private static extern int GetProfileString(string lpFileName, string lpAppName, string Key, string defStr, StringBuilder retStr, uint lpSize);


		/// <summary>cdrsの設定ファイルが実行ファイルと同じフォルダにあるときはそのまま、
		/// DLLとともにあるときはDLLの場所からcdrs.iniを読み出すためにディレクトリを移動</summary>
		/// <param name="lpFileName">読み出したいファイル名(通常はcdrs.ini)</param>
		/// <param name="lpAppName">読み出したいセクション名(通常は処理区分SectionNameであらわされるもの)</param>
		/// <param name="Key">読み出したいキー</param>
		/// <param name="defStr">キーに記載がなかったり、型違いのときに使うデフォルト値</param>
		/// <param name="retStr"></param>
		/// <param name="lpSize"></param>
		/// <returns></returns>
		public static int DRSGetProfileString(string lpFileName, string lpAppName, string Key, string defStr, StringBuilder retStr, uint lpSize)
		{
			// The current directory belongs to the whole process; it is saved here so it can be
			// put back after the native call.
			string orgDir = Directory.GetCurrentDirectory();

			//現在のカレントディレクトリをDLLのロケーションに合わせる
			Directory.SetCurrentDirectory(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));

			//ファイルを読みだす
			int ret = GetProfileString(lpFileName, lpAppName, Key, defStr, retStr, lpSize);

			// Restoring the directory means the caller sees its original current directory once
			// this returns.
			Directory.SetCurrentDirectory(orgDir);
			return ret;
		}




		/// <summary>
		/// 設定ファイルcdrs.iniから文字列を読み出すAPIを通じて基本型で読み出す。
		/// 型が非対応だったり、変換に失敗したらデフォルト値を返す。
		/// </summary>
		/// <param name="lpFileName">読み出したいファイル名(通常はcdrs.ini)</param>
		/// <param name="lpAppName">読み出したいセクション名(通常は処理区分SectionNameであらわされるもの)</param>
		/// <param name="Key">読み出したいキー</param>
		/// <param name="defStr">キーに記載がなかったり、型違いのときに使うデフォルト値</param>
		/// <param name="type">int,short,floatのうちのどれか。すべて小文字で。</param>
		/// <returns></returns>
		public string DRSGetProfileString(string lpFileName, string lpAppName, string Key, string defStr, Type type)
		{
			// The builder's capacity of 256 is passed as lpSize, so the native call is told the
			// buffer's size.
			StringBuilder ret = new StringBuilder(256);
			DRSGetProfileString(lpFileName, lpAppName, Key, defStr, ret, (uint)ret.Capacity);

			// When the native call falls back to defStr, tmp holds the default and is validated
			// the same way as a value read from the file.
			string tmp = ret.ToString();
			try
			{
				// The parsed value is thrown away; parsing only checks the text. For example, with
				// type int, "12" passes but "12a" throws and falls to defStr. Types other than
				// int, short and float are never checked.
				if (type == typeof(int)) int.Parse(tmp);
				else if (type == typeof(short)) short.Parse(tmp);
				else if (type == typeof(float)) float.Parse(tmp);
			}
			catch
			{
				// The message names the file, section, key and rejected value. defStr is then used
				// as it is, without being checked itself.
				MessageBox.Show(lpFileName + " に設定されている\n[" + lpAppName + "]\n" + Key + "=" + tmp + "\nは不正な値です。デフォルトの値(" + defStr + ")を使用します。", "エラー");
				tmp = defStr;
			}


			// Trimming applies both to a value read from the file and to the default.
			return tmp.Trim();
		}

	}

	/// <summary>
	/// 返戻請求
	/// </summary>
	public class HENRecord : PelsaliaRecord
	{
		/// <summary>
		/// An empty definition list, created anew for each HENRecord instead of shared.
		/// </summary>
		private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[] {});

		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}

		internal HENRecord(string line, int lineNo)
			: base(line, lineNo)
		{

		}

		public override string GetShikibetsu()
		{
			return "HEN";
		}
	}


	/// <summary>
	/// TRレコードのためのクラス
	/// </summary>
	public class TRRecord : PelsaliaRecord
	{
		/// <summary>
		/// Like HENRecord, each TRRecord gets its own empty definition list.
		/// </summary>
		private readonly FieldDefCollection _defs = new FieldDefCollection(new FieldDef[] {});

		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}

		internal TRRecord(string line, int lineNo)
			: base(line, lineNo)
		{

		}

		public override string GetShikibetsu()
		{
			return "TR";
		}
	}

	//SJ 症状詳記

	/// <summary>
	/// SJレコードのためのクラス
	/// </summary>
	///
	public class SJRecord : PelsaliaRecord
	{
		/// <summary>
		/// Per instance rather than static. Of the three definitions, only 症状詳記区分 is
		/// SHOURYAKU_KANOU.
		/// </summary>
		private readonly FieldDefCollection _defs = new FieldDefCollection(new[]
			                                                                   {
				                                                                   new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
				                                                                   new FieldDef("症状詳記区分", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
				                                                                   new FieldDef("症状詳記データ", FieldType.KANJI, 2400, false, Necessary.HISSU)
			                                                                   });

		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}

		internal SJRecord(string line, int lineNo)
			: base(line, lineNo)
		{

		}

		/// <summary>
		/// Adds nothing to PelsaliaRecord's checks; it only calls them.
		/// </summary>
		public override void Check(ErrorWriter ew)
		{
			base.Check(ew);
		}

		public override string GetShikibetsu()
		{
			return "SJ";
		}
	}

	/// <summary>
	/// Splits an RI line on commas in the constructor and exposes the numeric fields through
	/// SIRecord's overridable properties. FutanKubun is fixed at NONE.
	/// </summary>
	class RIRecord : SIRecord
	{
		/// <summary>
		/// Filled by the constructor, except seikyuTsuki and seinenGappi, which change only through
		/// their setters.
		/// </summary>
		private int shinryoShikibetsu;
		private int seikyuTsuki;
		private int seinenGappi;
		private int dencd;
		private int ten;
		private int kingaku;
		private int kaisuu;
		/// <summary>
		/// One slot per day of the month; index 0 holds day 1.
		/// </summary>
		private int[] santeibi = new int[31];

		private readonly int[] fMaxLen = { 2,2,9,8,7,9,3,
			9,100,9,100,9,100, 3,3,3,3,3,
			3,3,3,3,3, 3,3,3,3,3,
			3,3,3,3,3, 3,3,3,3,3,
			3,3,3,3,3, 3,3,3,3,3,
			3
		};

		private readonly bool[] fNessesary = { true,false,true,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false
		};

		private readonly bool[] fFixed = { true,false,true,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false,false,false,false,false,false,false,false,
			false,false,false,false
		};

		private readonly string[] fName = { "レコード識別情報", "診療識別", "診療行為コード", "数量データ", "点数", "金額", "回数",
			"コメントコード1", "文字データ1", "コメントコード2", "文字データ2", "コメントコード3", "文字データ3",
			"1日の情報", "2日の情報", "3日の情報", "4日の情報", "5日の情報", "6日の情報", "7日の情報", "8日の情報", "9日の情報",
			"10日の情報", "11日の情報", "12日の情報", "13日の情報", "14日の情報", "15日の情報", "16日の情報", "17日の情報", "18日の情報", "19日の情報",
			"20日の情報", "21日の情報", "22日の情報", "23日の情報", "24日の情報", "25日の情報", "26日の情報", "27日の情報", "28日の情報", "29日の情報",
			"30日の情報", "31日の情報"
		};

		/// <summary>
		/// There are 44 definitions: seven leading fields, three comment code and text pairs, and
		/// 31 day fields. The day fields sit at positions 13 to 43, the same indices the
		/// constructor reads into santeibi.
		/// </summary>
		private readonly FieldDefCollection _defs = new FieldDefCollection(new[]
					                                                           {
						                                                           new FieldDef("レコード識別情報", FieldType.EISUU, 2, true, Necessary.HISSU),
						                                                           new FieldDef("診療識別", FieldType.SUUJI, 2, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("診療行為コード", FieldType.SUUJI, 9, true, Necessary.HISSU),
						                                                           new FieldDef("数量データ", FieldType.SUUJI, 8, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("点数", FieldType.SUUJI, 7, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("金額", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("回数", FieldType.SUUJI, 3, false, Necessary.HISSU),
						                                                           new FieldDef("コメント１ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("コメント１ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("コメント２ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("コメント２ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("コメント３ コード", FieldType.SUUJI, 9, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("コメント３ 文字データ", FieldType.KANJI, 100, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("１９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２２日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２３日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２４日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２５日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２６日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２７日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２８日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("２９日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("３０日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU),
						                                                           new FieldDef("３１日の情報", FieldType.SUUJI, 3, false, Necessary.SHOURYAKU_KANOU)
					                                                           }
			                                                     );

		/// <summary>
		/// Every RI record reports NONE, regardless of its content.
		/// </summary>
		override public FutanHoken FutanKubun
		{
			get { return FutanHoken.NONE; }
		}
		 
		internal RIRecord(string line, int lineNo)
			: base(line, lineNo)
		{
			// The line is split on every comma, with no handling of quoted fields. Each guard
			// below checks that an index exists before reading it. TryParse writes 0 on failure,
			// so missing, empty or non-numeric fields all read as 0. For example,
			// "RI,11,123456789" gives ShinryoShikibetsu 11, Dencd 123456789 and 0 for the rest.
			string[] ss = line.Split(new[]{','});
			if(ss.Length >= 2)
				int.TryParse(ss[1], out shinryoShikibetsu);

			if (ss.Length >= 3)
				int.TryParse(ss[2], out dencd);

			// Index 3 goes into suuryo, which is not one of this class's own fields.
			if(ss.Length >= 4)
				int.TryParse(ss[3], out suuryo);

			if(ss.Length >= 5)
				int.TryParse(ss[4], out ten);

			if(ss.Length >= 6)
				int.TryParse(ss[5], out kingaku);

			if(ss.Length >= 7)
				int.TryParse(ss[6], out kaisuu);

			// The day values are read only when all 44 fields are present. A shorter line leaves
			// all 31 days at 0, even if some day fields exist.
			if(ss.Length >= 44)
			{
				for (int i = 0; i < 31; i++)
				{
					// ss[13] becomes santeibi[0] (day 1), and ss[43] becomes santeibi[30] (day
					// 31).
					int.TryParse(ss[i+13], out santeibi[i]);
				}
			}

		}

		public override FieldDefCollection Defs
		{
			get { return _defs; }
		}

		public override string GetShikibetsu()
		{
			return "RI";
		}

		/// <summary>
		/// Value of the second field, or 0 when it was missing or not numeric.
		/// </summary>
		public override int ShinryoShikibetsu
		{
			get { return shinryoShikibetsu; }
		}

		/// <summary>
		/// Never parsed from the line; it changes only through this setter.
		/// </summary>
		public override int SeikyuTsuki
		{
			get { return seikyuTsuki; }
			set { seikyuTsuki = value; }
		}

		public override int Dencd
		{
			get { return dencd; }
		}

		public override int Ten
		{
			get { return ten; }
		}

		public override int Kaisuu
		{
			get { return kaisuu; }
		}

		/// <summary>
		/// Returns the array itself, so a caller changing an element changes this record's data.
		/// </summary>
		public override int[] Santeibi
		{
			get { return santeibi; }
		}

		/// <summary>
		/// Never parsed from the line; it changes only through this setter.
		/// </summary>
		public override int SeinenGappi
		{
			get { return seinenGappi; }
			set { seinenGappi = value; }
		}

		/// <summary>
		/// Not an override, so callers must hold an RIRecord to read it.
		/// </summary>
		public int Kingaku
		{
			get { return kingaku; }
		}

		/// <summary>
		/// Only delegates to SIRecord's check; RI adds no checks of its own.
		/// </summary>
		public override void Check(ErrorWriter ew)
		{
			base.Check(ew);
		}
	}
}
