// Stand-in for the SB receipt engine's claim data (SailBoatLib): the rows of one patient's claim, the master items
// they refer to, the patient's insurances and diseases, and the messages and questions of a calculation. A claim
// is built from a small text file (see Parse); Dump shows it after the logics ran.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace SailBoatLib
{
    /// <summary>A master item: name, points and billing codes by price position, logics, drug kind.</summary>
    public class SBMasterItem
    {
        public short id3;
        public int ncode;
        public string name = "";
        public double[] ten = new double[0];
        public int[] dencd = new int[0];
        public List<uint> logics = new List<uint>();
        public string kcode = "";
        /// <summary>Drug flags (narcotic, poison, psychotropic ... : HokenDefined.MA_YAKU etc.) and drug kind.</summary>
        public int kusuri;
        public int kusuriKind;

        public double Ten(int loc) { return loc >= 0 && loc < ten.Length ? ten[loc] : 0; }
        public bool HasTen(int loc) { return loc >= 0 && loc < ten.Length; }
        public int Dencd(int loc) { return loc >= 0 && loc < dencd.Length ? dencd[loc] : 0; }
    }

    /// <summary>An insurance of the patient.</summary>
    public class SBHokenInfo
    {
        /// <summary>Law number (houbetsu: 12 public assistance ...) and kind: 1 main, 2 public expense, 3 work
        /// injury, 4 self-pay, 5 elderly.</summary>
        public int houbetsu;
        public int kind = 1;
        public List<uint> logics = new List<uint>();
    }

    /// <summary>A disease of the patient: the visits it covers, its flags (SICK_ bits) and code.</summary>
    public class SBDisease
    {
        public uint fromComeh;
        public uint toComeh = uint.MaxValue;
        public int flags;
        public int code;
        public bool main;
    }

    public class SBClaim
    {
        public List<CHoken> Rows = new List<CHoken>();
        public Dictionary<long, SBMasterItem> Masters = new Dictionary<long, SBMasterItem>();
        public List<SBHokenInfo> Hokens = new List<SBHokenInfo>();
        public List<SBDisease> Diseases = new List<SBDisease>();
        /// <summary>Units of care service codes (the engine's kaigosc.dbf).</summary>
        public Dictionary<int, int> ServiceUnits = new Dictionary<int, int>();
        public DateTime Birth = new DateTime(1960, 1, 1);
        /// <summary>The patient's number (pidnum of the DRS tables), on every row as person_no.</summary>
        public uint PersonNo;
        /// <summary>Care level (HokenDefined.YOUSHIEN_1 ... YOUKAIGO_5 values).</summary>
        public int Youkaigo;
        public List<string> Errors = new List<string>();
        public List<string> Warnings = new List<string>();
        /// <summary>Questions the logics asked, and the answers given to them in order (0 when none is left).</summary>
        public List<string> Questions = new List<string>();
        public Queue<int> Answers = new Queue<int>();
        /// <summary>Engine settings: scan mode (hoken_mode), start-up modes (ho_kidou_mode), phase, DPC mode, paper.</summary>
        public Dictionary<int, int> HokenMode = new Dictionary<int, int>();
        public Dictionary<int, int> KidouMode = new Dictionary<int, int>();
        public int Phase;
        public int DpcMode;
        public int PaperCode;
        public int DiskOut;
        public int JihiShouhizeiUchiSoto;
        public int YakujoRoujinKenkou;
        /// <summary>Logic calls put off to a later phase: (row, logic, deferred logic, phase).</summary>
        public List<int[]> Deferred = new List<int[]>();
        /// <summary>The row the current logic works on; moved when rows are inserted before it.</summary>
        public int AlgoRec;

        public static long Key(int id3, int ncode) { return ((long)id3 << 32) | (uint)ncode; }

        public SBMasterItem Master(int id3, int ncode)
        {
            SBMasterItem m;
            return Masters.TryGetValue(Key(id3, ncode), out m) ? m : null;
        }

        public int IndexOf(CHoken h) { return Rows.IndexOf(h); }

        /// <summary>Whether row i sits under row loc (loc is its order).</summary>
        public bool IsUnder(int i, int loc) { return Rows[i].oya == loc; }

        public bool IsKouhi(int hoken) { return hoken >= 0 && hoken < Hokens.Count && Hokens[hoken].kind == 2; }

        /// <summary>A new row for the item (id3, ncode) on the visit and date of like, taking the item's logics.</summary>
        public CHoken NewRow(CHoken like, int id3, int ncode, int oya)
        {
            CHoken h = like != null ? like.Clone() : new CHoken();
            h.claim = this;
            h.id3 = (short)id3;
            h.ncode = ncode;
            h.seq = 0;
            h.oya = oya;
            h.id_1 = oya >= 0 ? Rows[oya].id_1 : id3;
            h.id_3 = id3;
            h.id_3_5 = ncode;
            h.id_6 = ncode;
            h.id_9 = id3;
            h.id_6_c_str = "";
            h.id_12 = h.id_13 = h.id_14 = h.id_sum = 0;
            h.id_4_5 = 0;
            h.id_hogai = 0;
            h.state = 0;
            h.status = new HokenStatus();
            h.kekka = new Dictionary<uint, int>();
            h.fields = new Dictionary<int, object>();
            h.statusNo = new Dictionary<int, uint>();
            h.logics = new List<uint>();
            SBMasterItem m = Master(id3, ncode);
            h.ku_dencd = m != null ? (uint)m.Dencd(0) : 0;
            if (m != null) h.logics.AddRange(m.logics);
            return h;
        }

        /// <summary>Puts the row at pos; the orders of later rows and AlgoRec move with it.</summary>
        public void Insert(int pos, CHoken h)
        {
            if (pos < 0 || pos > Rows.Count) pos = Rows.Count;
            foreach (CHoken r in Rows)
                if (r.oya >= pos) r.oya++;
            if (h.oya >= pos) h.oya++;
            Rows.Insert(pos, h);
            if (AlgoRec >= pos) AlgoRec++;
        }

        /// <summary>The position after the last row under the order oya.</summary>
        public int EndOfOrder(int oya)
        {
            int p = oya + 1;
            while (p < Rows.Count && Rows[p].oya == oya) p++;
            return p;
        }

        /// <summary>The position after the last row of the visit.</summary>
        public int EndOfVisit(uint comeh)
        {
            int p = Rows.Count;
            for (int i = 0; i < Rows.Count; i++)
                if (Rows[i].comeh_no == comeh) p = i + 1;
            return p;
        }

        public static SBClaim Load(string path) { return Parse(File.ReadAllText(path, Encoding.UTF8)); }

        /// <summary>
        /// Builds a claim from lines of words (key=value; # starts a comment):
        ///   patient birth=1950-04-01 kaigo=23 id=1
        ///   hoken houbetsu=1 kind=1 logics=10075
        ///   master 2 1060 ten=75,80 name=再診料 logics=1060 dencd=112007410 kcode=... kusuri=... kind=...
        ///   kaigosc 131111 units=816
        ///   sick code=8007 flags=1 main=1 [from=2024-07-01 to=2024-07-31]
        ///   settings hoken_mode=1 kidou7=0 phase=0 dpc=0 paper=0 diskout=0 uchisoto=0
        ///   visit date=2024-07-10 [nyuin=1 admitted=2024-06-01] [doctor=1] [ka=1] [hoken=0] [jikan=1] [past=1]
        ///   oya 2 1060 [days=14] [class=2] [seq=0] [logics=...] [str=...] [minutes=30]   an order of the visit
        ///   ko 21 610 [seq=1] ...                                                         an item under the last order
        ///   answer 1 0 6
        /// </summary>
        public static SBClaim Parse(string text)
        {
            SBClaim c = new SBClaim();
            CHoken visit = null;
            int lastOya = -1;
            int visitOfDay = 0, lastYmd = 0;
            foreach (string raw in text.Replace("\r", "").Split('\n'))
            {
                string line = raw;
                int hash = line.IndexOf('#');
                if (hash >= 0) line = line.Substring(0, hash);
                List<string> words = Split(line);
                if (words.Count == 0) continue;
                Dictionary<string, string> kv = new Dictionary<string, string>();
                List<string> pos = new List<string>();
                for (int i = 1; i < words.Count; i++)
                {
                    int eq = words[i].IndexOf('=');
                    if (eq > 0) kv[words[i].Substring(0, eq)] = words[i].Substring(eq + 1);
                    else pos.Add(words[i]);
                }
                switch (words[0])
                {
                    case "patient":
                        if (kv.ContainsKey("birth")) c.Birth = Date(kv["birth"]);
                        c.Youkaigo = Int(kv, "kaigo", 0);
                        c.PersonNo = (uint)Int(kv, "id", 0);
                        break;
                    case "hoken":
                        c.Hokens.Add(new SBHokenInfo { houbetsu = Int(kv, "houbetsu", 1), kind = Int(kv, "kind", 1), logics = UInts(kv, "logics") });
                        break;
                    case "master":
                        {
                            SBMasterItem m = new SBMasterItem { id3 = (short)int.Parse(pos[0]), ncode = int.Parse(pos[1]) };
                            if (kv.ContainsKey("name")) m.name = kv["name"];
                            if (kv.ContainsKey("ten")) m.ten = Array.ConvertAll(kv["ten"].Split(','), s => double.Parse(s, CultureInfo.InvariantCulture));
                            if (kv.ContainsKey("dencd")) m.dencd = Array.ConvertAll(kv["dencd"].Split(','), int.Parse);
                            m.logics = UInts(kv, "logics");
                            if (kv.ContainsKey("kcode")) m.kcode = kv["kcode"];
                            m.kusuri = Int(kv, "kusuri", 0);
                            m.kusuriKind = Int(kv, "kind", 0);
                            c.Masters[Key(m.id3, m.ncode)] = m;
                        }
                        break;
                    case "kaigosc":
                        c.ServiceUnits[int.Parse(pos[0])] = Int(kv, "units", 0);
                        break;
                    case "sick":
                        c.Diseases.Add(new SBDisease
                        {
                            code = Int(kv, "code", 0), flags = Int(kv, "flags", 0), main = Int(kv, "main", 0) != 0,
                            fromComeh = kv.ContainsKey("from") ? MakeCvisit(Date(kv["from"]), 0) : 0,
                            toComeh = kv.ContainsKey("to") ? MakeCvisit(Date(kv["to"]), 7) : uint.MaxValue,
                        });
                        break;
                    case "settings":
                        c.HokenMode[0] = Int(kv, "hoken_mode", 0);
                        foreach (KeyValuePair<string, string> p in kv)
                            if (p.Key.StartsWith("kidou")) c.KidouMode[int.Parse(p.Key.Substring(5))] = int.Parse(p.Value);
                        c.Phase = Int(kv, "phase", 0);
                        c.DpcMode = Int(kv, "dpc", 0);
                        c.PaperCode = Int(kv, "paper", 0);
                        c.DiskOut = Int(kv, "diskout", 0);
                        c.JihiShouhizeiUchiSoto = Int(kv, "uchisoto", 0);
                        break;
                    case "visit":
                        {
                            DateTime d = Date(kv["date"]);
                            int ymd = d.Year * 10000 + d.Month * 100 + d.Day;
                            visitOfDay = ymd == lastYmd ? visitOfDay + 1 : 0;
                            lastYmd = ymd;
                            visit = new CHoken
                            {
                                claim = c,
                                year = d.Year - 1900, month = (byte)d.Month, day = (byte)d.Day,
                                comeh_no = MakeCvisit(d, visitOfDay),
                                person_no = c.PersonNo,
                                nyuin = Int(kv, "nyuin", 0) != 0,
                                nyuin_date = kv.ContainsKey("admitted") ? Ymd(Date(kv["admitted"])) : 0,
                                doctor = (byte)Int(kv, "doctor", 1),
                                shinryouka = (byte)Int(kv, "ka", 1),
                                hoken = Int(kv, "hoken", 0),
                                jikan = Int(kv, "jikan", 0),
                                id_hogai = (byte)Int(kv, "past", 0),
                            };
                            Age(c, visit);
                            lastOya = -1;
                        }
                        break;
                    case "oya":
                    case "ko":
                        {
                            int oya = words[0] == "ko" ? lastOya : -1;
                            CHoken h = c.NewRow(visit, int.Parse(pos[0]), int.Parse(pos[1]), oya);
                            h.id_hogai = visit.id_hogai;
                            if (words[0] == "oya") h.id_1 = Int(kv, "class", h.id3);
                            h.seq = (byte)Int(kv, "seq", 0);
                            h.days = Int(kv, "days", 0);
                            h.shochi_jikan = Int(kv, "minutes", 0);
                            h.logics.AddRange(UInts(kv, "logics"));
                            if (kv.ContainsKey("str")) h.id_6_c_str = kv["str"];
                            if (kv.ContainsKey("dencd")) h.ku_dencd = uint.Parse(kv["dencd"]);
                            if (kv.ContainsKey("count")) h.id_13 = Int(kv, "count", 1);
                            if (kv.ContainsKey("hoken")) h.hoken = Int(kv, "hoken", 0);
                            // Priced from the master before the logics run: points at its position times its count.
                            h.id_14 = h.MASTER_TEN_D();
                            if (h.id_13 == 0) h.id_13 = 1;
                            h.id_sum = (float)(h.id_14 * h.id_13);
                            c.Rows.Add(h);
                            if (oya < 0) lastOya = c.Rows.Count - 1;
                        }
                        break;
                    case "answer":
                        foreach (string a in pos) c.Answers.Enqueue(int.Parse(a));
                        break;
                    default:
                        throw new FormatException("unknown line: " + raw);
                }
            }
            if (c.Hokens.Count == 0) c.Hokens.Add(new SBHokenInfo());
            return c;
        }

        private static List<string> Split(string line)
        {
            List<string> words = new List<string>();
            StringBuilder w = new StringBuilder();
            bool quote = false, any = false;
            foreach (char ch in line)
            {
                if (ch == '"') { quote = !quote; any = true; continue; }
                if (!quote && char.IsWhiteSpace(ch))
                {
                    if (any) words.Add(w.ToString());
                    w.Length = 0; any = false;
                    continue;
                }
                w.Append(ch); any = true;
            }
            if (any) words.Add(w.ToString());
            return words;
        }

        private static int Int(Dictionary<string, string> kv, string key, int def)
        {
            string v;
            if (!kv.TryGetValue(key, out v)) return def;
            return v.StartsWith("0x") ? Convert.ToInt32(v.Substring(2), 16) : int.Parse(v);
        }

        private static List<uint> UInts(Dictionary<string, string> kv, string key)
        {
            List<uint> l = new List<uint>();
            string v;
            if (kv.TryGetValue(key, out v))
                foreach (string s in v.Split(','))
                    if (s.Length > 0) l.Add(uint.Parse(s));
            return l;
        }

        private static DateTime Date(string s) { return DateTime.ParseExact(s, "yyyy-MM-dd", CultureInfo.InvariantCulture); }
        private static int Ymd(DateTime d) { return d.Year * 10000 + d.Month * 100 + d.Day; }

        private static void Age(SBClaim c, CHoken h)
        {
            DateTime d = h.Date;
            int years = d.Year - c.Birth.Year;
            if (d < c.Birth.AddYears(years)) years--;
            h.age_year = Math.Max(years, 0);
            h.age_day = (int)(d - c.Birth.AddYears(h.age_year)).TotalDays;
        }

        /// <summary>The visit number of a date: ((year - 1985) * 12 + month - 1) * 256 + day * 8 + the visit of the
        /// day (0-7), the packing drsutil's GetShouhizeiRateByCvisit reads.</summary>
        public static uint MakeCvisit(DateTime d, int visitOfDay)
        {
            return (uint)(((d.Year - 1985) * 12 + d.Month - 1) * 256 + d.Day * 8 + (visitOfDay & 7));
        }

        /// <summary>The claim after the logics ran: one line a row, then the messages and questions.</summary>
        public string Dump()
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < Rows.Count; i++)
            {
                CHoken h = Rows[i];
                SBMasterItem m = Master(h.id3, h.ncode);
                string name = m != null && m.name.Length > 0 ? m.name : h.id3 + "-" + h.ncode;
                if (h.id_6_c_str.Length > 0) name += " " + h.id_6_c_str;
                StringBuilder lg = new StringBuilder();
                foreach (uint l in h.logics)
                {
                    int k;
                    lg.Append(' ').Append(l);
                    if (h.kekka.TryGetValue(l, out k)) lg.Append((k & 2) != 0 ? ":invalid" : (k & 1) != 0 ? ":valid" : ":" + k);
                }
                sb.AppendFormat(CultureInfo.InvariantCulture, "{0,3} {1}{2,-4} {3:yyyy-MM-dd} {4}  {5} x{6} = {7}{8}{9}{10}\n",
                    i, h.oya < 0 ? "" : "  ", h.id3 + "-" + h.ncode, h.Date, name, h.id_14, h.id_13, h.id_sum,
                    h.ku_dencd != 0 ? "  code " + h.ku_dencd : "",
                    (h.state & 2) != 0 || h.status.delete_sareta != 0 ? "  (not billed)" : "",
                    lg.Length > 0 ? "  [" + lg.ToString().Trim() + "]" : "");
            }
            foreach (string e in Errors) sb.Append("error: ").Append(e).Append('\n');
            foreach (string w in Warnings) sb.Append("warning: ").Append(w).Append('\n');
            foreach (string q in Questions) sb.Append("asked: ").Append(q).Append('\n');
            return sb.ToString();
        }
    }
}
