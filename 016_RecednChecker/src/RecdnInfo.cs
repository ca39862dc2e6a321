/*
 * Parses a Shift_JIS receipt data file into typed record arrays chosen by the two-character tag
 * that starts each line, chains the parsed records in file order through PrevRec and NextRec, and
 * reports fields whose Shift_JIS byte length exceeds fixed limits. Master code tables come either
 * from comma-separated files through ReadMaster or from a COM master pool. ReadMasterOlemasDbf
 * must run first for the pool path, because it creates the empty tables, the DrsUtil helper and
 * the pool that the other pool methods and WithinRangeCvisit use. AlreadyReadMaster is shared, so
 * once ReadMaster or LoadAllRecFromDbf sets it, both stop loading.
 */
using DRSUTILCOMLib;
using SBAddCmt;
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;

namespace RecednChecker
{
    /// <summary>
    /// Holds one parsed receipt file and the master tables used to look up its codes. Each call to
    /// SetRecDnInfo replaces every record array, and sizes each array to exactly the number of
    /// lines carrying its tag, so an array is empty rather than null when the file has no such
    /// lines.
    /// </summary>
    public class RecDnInfo
    {
        //レセプト全体のレコードのタグを格納
        public string[] AllRecords;

        //ファイルから直接読み込んで作ったクラス
        //医療機関情報レコード
        public RecdnRecIryoInfo[] IRRecords;
        //レセプト共通レコード
        public RecdnRecCommon[] RERecords;
        //保険部レコード
        public RecdnRecHoken[] HORecords;
        //公費部レコード
        public RecdnRecKouhi[] KORecords;
        //傷病名部レコード
        public RecdnRecByoumei[] SYRecords;
        //摘要部レコード
        public RecdnRecTekiyo[] TJRecords;
        //日計表部レコード
        public RecdnRecNikkei[] NIRecords;
        //症状詳記レコード
        public RecdnRecDetail[] SJRecords;
        //臓器提供者レセプト情報レコード
        public RecdnRecZouki[] TIRecords;
        //臓器提供者レセプトレコード
        public RecdnRecZoukiRec[] TRRecords;
        //臓器提供者レセプト請求レコード
        public RecdnRecZoukiSeikyu[] TSRecords;
        //レセプト件数集計レコード
        public RecdnRecShinryou[] GORecords;
        //返戻再審査一次判定返戻レコード
        public RecdnRecHenrei[] HENRecords;

        /// <summary>
        /// Set by SetRecDnInfo to the path it was given, after the first counting pass has finished
        /// reading that file.
        /// </summary>
        public string UkeFileName;//読み込んだファイルの名前
        //ファイルから直接読み込んだレコード
        //上記の短縮形マスタファイル名
        public RecdnMaster recmaster_s;
        /// <summary>
        /// With recmaster_s, these nine tables map a code string to the trimmed columns of one
        /// master row. ReadMaster fills all nine from files. ReadMasterOlemasDbf replaces only s
        /// through c with empty tables for the pool path. Within this class, only ReadMaster
        /// assigns recmaster_h and recmaster_i, and it builds both with key mode 7.
        /// </summary>
        public RecdnMaster recmaster_m;
        public RecdnMaster recmaster_b;
        public RecdnMaster recmaster_y;
        public RecdnMaster recmaster_t;
        public RecdnMaster recmaster_z;
        public RecdnMaster recmaster_c;
        public RecdnMaster recmaster_h;
        public RecdnMaster recmaster_i;

        public string sname;
        public string mname;
        public string bname;
        public string yname;
        public string tname;
        public string zname;
        public string cname;
        public string hname;

        /// <summary>
        /// Set to true by ReadMaster only when all nine files load, and by LoadAllRecFromDbf after
        /// a pool load. While it is true, both methods return without loading, so the second source
        /// never overwrites the first.
        /// </summary>
        public bool AlreadyReadMaster;
        public bool AlreadyReadMaster2;
        /// <summary>
        /// Set once ReadMasterOlemasDbf has obtained a pool. Later calls then return at once, so a
        /// call with a different cvisit keeps the pool and the date bounds of the first successful
        /// call.
        /// </summary>
        public bool AlreadyLoadDbf;
        //各検索に使うマスタ群
        public MasterSet master;

        /// <summary>
        /// Created on the first ReadMasterOlemasDbf call. FromKigenToCvisit calls it without
        /// creating it, so WithinRangeCvisit and LoadAllRecFromDbf need ReadMasterOlemasDbf to have
        /// run first.
        /// </summary>
        private DRSUTILCOMLib.DrsUtil drsutil;
        /// <summary>
        /// Lower and upper bounds read from the pool's StartDate and EndDate. WithinRangeCvisit
        /// uses them in place of a record's limit whenever that half of the packed limit is zero.
        /// </summary>
        private int startCvisit;
        private int endCvisit;
        /// <summary>
        /// Chain of late-bound COM objects. dbMain creates masVer, masVer returns pool for one
        /// cvisit, and pool serves the master rows read by the Load and GetField methods.
        /// </summary>
        private LateBindComObj dbMain;
        private LateBindComObj masVer;
        private LateBindComObj pool;

        public RecdnInfoMSG RecdnErrMSG = new RecdnInfoMSG();

        /// <summary>
        /// 与えられた文字列が数値かどうか判定
        /// </summary>
        /// <param name="stTarget"></param>
        /// <returns></returns>
        public bool IsNumeric(string stTarget)
        {
            // NumberStyles.Any with a null provider accepts signs, surrounding white space,
            // decimal points, exponents and group separators, read by the current culture.
            // SetRecDnInfo uses it to send two-character numeric tags such as "12" to the return
            // records, while letter tags such as "RE" fail the parse.
            double dNum;
            return Double.TryParse(stTarget, NumberStyles.Any, null, out dNum);
        }

        /// <summary>
        /// レセプト構造体に情報入力
        /// </summary>
        /// <param name="FileName"></param>
        public void SetRecDnInfo(string FileName)
        {
            // Reads the file three times. The first pass counts lines per tag to size the arrays.
            // The second pass stores every line's tag by line number. The third pass parses each
            // line into its array and links records backward, and a final loop then links them
            // forward.
            string line;
            // One counter per record array. The same variables are reset and reused as write
            // indexes in the third pass.
            int I_IR = 0;
            int i_RE = 0;
            int i_HO = 0;
            int i_KO = 0;
            int i_SY = 0;
            int i_TJ = 0;
            int i_NI = 0;
            int i_SJ = 0;
            int i_TI = 0;
            int i_TR = 0;
            int i_TS = 0;
            int i_GO = 0;
//09/12変更
            int i_HEN = 0;
            // Counts every line, including lines whose tag matches no branch, so it equals the
            // file's line count and sizes the tag table built in the second pass.
            int RECLINE = 0;

            // Sentinel that becomes PrevRec of the first parsed record, so every parsed record has
            // a non-null PrevRec. Its own tag fields and links stay null.
            RecdnRec prevClass = new RecdnRec();

//09/12変更開始
            //Recファイルが文字コードがShift-JIS限定かどうか未確認の為、Shift-JIS追加
            using (StreamReader sReader = new StreamReader(FileName, Encoding.GetEncoding("Shift_Jis")))
//09/12変更終了
            {
                //セクションごとのレコードの数
                while (sReader.Peek() >= 0)
                {
                    line = sReader.ReadLine();
                    // A line shorter than two characters keeps its whole text as the tag. An empty
                    // line gives "", which matches no branch and fails IsNumeric, so it is only
                    // counted in RECLINE.
                    string f2 = line.Length >= 2 ? line.Substring(0, 2) : line;
                    //IR
                    if (f2 == "IR")
                    {
                        I_IR += 1;
                    }//RE
                    else if (f2 == "RE")
                    {
                        i_RE += 1;
                    }//HO
                    else if (f2 == "HO")
                    {
                        i_HO += 1;
                    }//KO
                    else if (f2 == "KO")
                    {
                        i_KO += 1;
                    }//SY
                    else if (f2 == "SY")
                    {
                        i_SY += 1;
                    }//TJ
                    else if (f2 == "SI" || f2 == "IY" || f2 == "TO" || f2 == "CO")
                    {
                        i_TJ += 1;
                    }//NI
                    else if (f2 == "NI")
                    {
                        i_NI += 1;
                    }//SJ
                    else if (f2 == "SJ")
                    {
                        i_SJ += 1;
                    }//TI
                    else if (f2 == "TI")
                    {
                        i_TI += 1;
                    }//TR
                    else if (f2 == "TR")
                    {
                        i_TR += 1;
                    }//GO
                    else if (f2 == "GO")
                    {
                        i_GO += 1;
                    }//TS
                    else if (f2 == "TS")
                    {
                        i_TS += 1;
                    }//数字
                    else if (IsNumeric(f2))
                    {
                        i_HEN += 1;
                    }
                    RECLINE += 1;
                }

                // Each array is sized to its exact count, so the third pass relies on the file
                // being unchanged between reads. A tag with no lines gives an empty array, which
                // the CheckDataLength methods loop over zero times.
                IRRecords = new RecdnRecIryoInfo[I_IR];
                RERecords = new RecdnRecCommon[i_RE];
                HORecords = new RecdnRecHoken[i_HO];
                KORecords = new RecdnRecKouhi[i_KO];
                SYRecords = new RecdnRecByoumei[i_SY];
                TJRecords = new RecdnRecTekiyo[i_TJ];
                NIRecords = new RecdnRecNikkei[i_NI];
                SJRecords = new RecdnRecDetail[i_SJ];
                TIRecords = new RecdnRecZouki[i_TI];
                TRRecords = new RecdnRecZoukiRec[i_TR];
                TSRecords = new RecdnRecZoukiSeikyu[i_TS];
                GORecords = new RecdnRecShinryou[i_GO];
                HENRecords = new RecdnRecHenrei[i_HEN];
                // Recorded only after the counting pass, so if opening or reading the file throws,
                // the previous file name is kept.
                UkeFileName = FileName;
            }

            //セクションごとのデータの入力開始
            //最初にすべてのレセプトレコードのタグを配列に記録

            string[] lines = new string[RECLINE];
//09/12変更開始
            using (StreamReader sReader = new StreamReader(FileName, Encoding.GetEncoding("Shift_Jis")))//ファイル名
//09/12変更終了
            {
                // i_TS is borrowed as the line index here and reset to zero before the third pass
                // uses it for the TS array again.
                i_TS = 0;

                while (sReader.Peek() >= 0)
                {
                    line = sReader.ReadLine();

                    // Slot n holds the tag of file line n, counting from zero. Every record
                    // constructor reads slots no-1 and no+1 to learn its neighbours' tags.
                    lines[i_TS] = line.Length >= 2 ? line.Substring(0, 2) : line;

                    i_TS++;
                }
            }

            // The new array is discarded at once. AllRecords ends up referencing the same tag
            // table that was passed to every record constructor.
            AllRecords = new string[RECLINE];
            AllRecords = lines;


//09/12変更開始
            using (StreamReader sReader = new StreamReader(FileName, Encoding.GetEncoding("Shift_Jis")))//ファイル名
//09/12変更終了
            {
                //セクションごとのレコードの数
                I_IR = 0;
                // Counters go back to zero because they now serve as the next free slot in each
                // array, which is also passed on as the record's LocalNo.
                i_RE = 0;
                i_HO = 0;
                i_KO = 0;
                i_SY = 0;
                i_TJ = 0;
                i_NI = 0;
                i_SJ = 0;
                i_TI = 0;
                i_TR = 0;
                i_TS = 0;
                i_GO = 0;
                i_HEN = 0;
                // From here RECLINE is the zero-based number of the line being parsed, passed to
                // each constructor as its LineNo.
                RECLINE = 0;

                string f;
                //
                RecDnInfo.RecdnRec nextClass = new RecDnInfo.RecdnRec();
                // Holds the shinryoDate of the most recent RE record, so each tekiyo line that
                // follows it inherits the treatment month of its receipt. It stays 0 until the
                // first RE line is read.
                int recSinryoDate = 0;
                while (sReader.Peek() >= 0)
                {
                    line = sReader.ReadLine();
                    f = line.Length >= 2 ? line.Substring(0, 2) : line;
                    if (f == "IR")
                    {
                        // Each constructor receives the raw line, its line number, the full tag
                        // table and its slot index. The new record is linked to the record parsed
                        // just before it, and then becomes the previous record for the next line.
                        IRRecords[I_IR] = (new RecdnRecIryoInfo(line, RECLINE, lines, I_IR));
                        IRRecords[I_IR].PrevRec = prevClass;//
                        prevClass = IRRecords[I_IR];
                        I_IR += 1;
                    }
                    else if (f == "RE")
                    {
                        // The RE record must be stored before recSinryoDate is read from it, and
                        // i_RE must be incremented after that, because tekiyo lines later read
                        // RERecords[i_RE - 1] as their owning receipt.
                        RERecords[i_RE] = (new RecdnRecCommon(line, RECLINE, lines, i_RE));
                        RERecords[i_RE].PrevRec = prevClass;//

                        prevClass = RERecords[i_RE];
                        // A failed parse inside the RecdnRecCommon constructor leaves shinryoDate
                        // at 0, and following tekiyo lines then inherit 0.
                        recSinryoDate = RERecords[i_RE].shinryoDate;
                        i_RE += 1;
                    }
                    else if (f == "HO")
                    {
                        // Missing required HO fields leave the record in the array with its errmsg
                        // set, so the later length checks still visit it.
                        HORecords[i_HO] = (new RecdnRecHoken(line, RECLINE, lines, i_HO));
                        HORecords[i_HO].PrevRec = prevClass;//

                        prevClass = HORecords[i_HO];
                        i_HO += 1;
                    }
                    else if (f == "KO")
                    {
                        KORecords[i_KO] = (new RecdnRecKouhi(line, RECLINE, lines, i_KO));
                        KORecords[i_KO].PrevRec = prevClass;//
                        prevClass = KORecords[i_KO];
                        i_KO += 1;
                    }
                    else if (f == "SY")
                    {
                        SYRecords[i_SY] = (new RecdnRecByoumei(line, RECLINE, lines, i_SY));
                        SYRecords[i_SY].PrevRec = prevClass;//
                        prevClass = SYRecords[i_SY];
                        i_SY += 1;
                    }//諸定義票や症状詳記のように摘要を持つが症状詳記ではない、という種類のものに対応
                    //ガイドライン的にはSJが症状詳記と区別されるようになるらしい
                    else if (f == "SI" || f == "IY" || f == "TO" || f == "CO")
                    {
                        // Besides the back link, a tekiyo record receives the current treatment
                        // month and the recno of the latest RE record. This needs at least one RE
                        // line before it: with none, i_RE - 1 is -1 and the indexing throws
                        // IndexOutOfRangeException out of SetRecDnInfo.
                        TJRecords[i_TJ] = (new RecdnRecTekiyo(line, RECLINE, lines, i_TJ));
                        TJRecords[i_TJ].PrevRec = prevClass;//
                        // ShinryoDate comes from the RE branch above, not from the tekiyo line
                        // itself.
                        TJRecords[i_TJ].ShinryoDate = recSinryoDate;
//10/18変更開始
                        TJRecords[i_TJ].ReceptNum = RERecords[i_RE - 1].recno;
//10/18変更終了
                        prevClass = TJRecords[i_TJ];
                        // The slot advances only after ReceptNum is set, so if the RE lookup
                        // throws, the rest of the file is left unparsed.
                        i_TJ += 1;
                    }
                    else if (f == "NI")
                    {
                        NIRecords[i_NI] = (new RecdnRecNikkei(line, RECLINE, lines, i_NI));
                        NIRecords[i_NI].PrevRec = prevClass;//
                        prevClass = NIRecords[i_NI];
                        i_NI += 1;
                    }
                    else if (f == "SJ")
                    {
                        SJRecords[i_SJ] = (new RecdnRecDetail(line, RECLINE, lines, i_SJ));
                        SJRecords[i_SJ].PrevRec = prevClass;//
                        prevClass = SJRecords[i_SJ];
                        i_SJ += 1;
                    }
                    else if (f == "TI")
                    {
                        TIRecords[i_TI] = (new RecdnRecZouki(line, RECLINE, lines, i_TI));
                        TIRecords[i_TI].PrevRec = prevClass;//
                        prevClass = TIRecords[i_TI];
                        i_TI += 1;
                    }
                    else if (f == "TR")
                    {
                        TRRecords[i_TR] = (new RecdnRecZoukiRec(line, RECLINE, lines, i_TR));
                        TRRecords[i_TR].PrevRec = prevClass;//
                        prevClass = TRRecords[i_TR];
                        i_TR += 1;
                    }
                    else if (f == "TS")
                    {
                        // i_TS now indexes TSRecords again. Its earlier use as a line counter was
                        // cleared before this pass.
                        TSRecords[i_TS] = (new RecdnRecZoukiSeikyu(line, RECLINE, lines, i_TS));
                        TSRecords[i_TS].PrevRec = prevClass;//
                        prevClass = TSRecords[i_TS];
                        i_TS += 1;
                    }
                    else if (f == "GO")
                    {
                        GORecords[i_GO] = (new RecdnRecShinryou(line, RECLINE, lines, i_GO));
                        GORecords[i_GO].PrevRec = prevClass;//
                        prevClass = GORecords[i_GO];
                        i_GO += 1;
                    }
                    else if (IsNumeric(f))
                    {
                        // Numeric tags use the same IsNumeric test as the counting pass, so this
                        // array's size and its indexes stay in step.
                        HENRecords[i_HEN] = (new RecdnRecHenrei(line, RECLINE, lines, i_HEN));
                        HENRecords[i_HEN].PrevRec = prevClass;//
                        prevClass = HENRecords[i_HEN];
                        i_HEN += 1;
                    }
                    // Advances even for lines with an unknown tag, so LineNo always equals the
                    // physical line index and matches the slot in the tag table.
                    RECLINE += 1;
                }

                // The walk starts from the last parsed record. For a file with no parsable lines
                // it starts from the sentinel and links nothing.
                nextClass = prevClass;//一番最後のレコードを書いておく?

                // Runs RECLINE - 1 times, once per link between adjacent lines. For lines IR, RE,
                // HO, RECLINE is 3 and hit runs 1 then 0: the first pass sets RE.NextRec to HO,
                // the second sets IR.NextRec to RE.
                int hit = RECLINE - 2;
                //なんか配列が最後一個多いので無視
                //ややこしいので、わかる範囲で抜き出した最後のレコード(hit番)からニーモニック名を用いて指定した配列(tsやgoと書いてあるが実際には全種の入った配列になる)に時々若干アドレスがずれた状態でのClassインスタンスを統括するようにした

                for (; hit >= 0; hit--)//一番後ろからいくつ前のレコードを見るか、ってことだと思うので一番最後以外すべてを確認
                {
                    // The previous line's tag, taken from the tag table, chooses the array, and
                    // the previous record's LocalNo chooses the slot. The record found there gets
                    // NextRec pointing forward, and the walk then steps back onto it.
                    if (nextClass.prevRec == "IR")
                    {
                        // NextRec must be set before nextClass moves, because after the move the
                        // reference to the later record is gone.
                        IRRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = IRRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else  if (nextClass.prevRec == "RE")
                    {
                        RERecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = RERecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "HO")
                    {
                        HORecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = HORecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "KO")
                    {
                        KORecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = KORecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "SY")
                    {
                        SYRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = SYRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "SI" || nextClass.prevRec == "IY" || nextClass.prevRec == "TO" || nextClass.prevRec == "CO")
                    {
                        // The four tekiyo tags share one array, so each of them uses TJRecords
                        // with the previous record's LocalNo.
                        TJRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;//摘要ク住むを生成元のレセプトirecから検索してきてるが、復数回使うindex配列が複数種類あるようになってしまいその状態では、順序が邪魔になってくる問題
                        nextClass = TJRecords[(nextClass.PrevRec).LocalNo];//
                    }
                    else if (nextClass.prevRec == "NI")
                    {
                        NIRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = NIRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "SJ")
                    {
                        SJRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = SJRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "TI")
                    {
                        TIRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = TIRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "TR")
                    {
                        TRRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = TRRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "TS")
                    {
                        TSRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = TSRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.prevRec == "GO")
                    {
                        GORecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = GORecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.PrevRec is RecdnRecHenrei)
                    {
                        // Return records have numeric tags that no string branch lists, so they
                        // are recognised by their runtime type instead.
                        HENRecords[(nextClass.PrevRec).LocalNo].NextRec = nextClass;
                        nextClass = HENRecords[(nextClass.PrevRec).LocalNo];
                    }
                    else if (nextClass.PrevRec != null)
                    {
                        // Reached when the previous line's tag is null, as for the first line,
                        // whose PrevRec is the sentinel. The sentinel gets NextRec set to the
                        // first record, and later passes that find neither a tag nor a PrevRec on
                        // the sentinel do nothing.
                        nextClass.PrevRec.NextRec = nextClass;
                        nextClass = nextClass.PrevRec;
                    }
                }
            }//using
        }

        /******************************
        * 短縮形マスタファイルの情報を読み込ミ
        * 作成日＞2007/10/09
        * コメント改良 2012/05/28 承認
        * @param mas1:診療行為マスタファイル
        * @param mas2:調剤行為分マスタファイル
        * @param mas3:傷病名マスタファイル
        * @param mas4:医薬品マスタファイル
        * @param mas5:特定器材マスタファイル
        * @param mas6:修飾語マスタファイル
        * @param mas7:コメントマスタファイル
        * @param mas8:診療行為マスタ（廃止分）
        * @param mas9:医薬品マスタ（廃止分）
        ******************************/
        //11/21変更開始
        public string ReadMaster(string mas1, string mas2, string mas3, string mas4, string mas5,
                string mas6, string mas7, string mas8, string mas9)
        {
            // Loads all nine comma-separated master files, each in its own try so that one missing
            // file does not stop the rest. Returns the joined error messages, or "" when every
            // file loaded or the masters were already read.
            string ret = "";
                // When masters were already loaded, whether from files or from the pool, nothing
                // is reread and "" is returned.
                if (!AlreadyReadMaster)
                {
                    // Stays true only if all nine constructors succeed. A single failure keeps
                    // AlreadyReadMaster false, so a later call tries all nine files again.
                    bool kuhaku = true;
                    //短縮形マスタファイル名
                    try
                    {
                        // Mode 0 takes the key from column 2. The RecdnMaster constructor throws
                        // for a missing file and also for a repeated key, and both cases end in
                        // the same not-found message.
                        recmaster_s = new RecdnMaster(mas1, 0);
                    }
                    catch (System.Exception e)
                    {
                        kuhaku = false;
                        // Only this first message carries the exception text. The other eight
                        // catches add a fixed message without details.
                        ret += "診療行為マスタが見つかりませんでした。\n" + e.ToString();
                    }
                    try
                    {
                        recmaster_m = new RecdnMaster(mas2, 1);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "調剤行為マスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        recmaster_b = new RecdnMaster(mas3, 2);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "傷病名マスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        recmaster_y = new RecdnMaster(mas4, 3);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "医薬品マスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        recmaster_t = new RecdnMaster(mas5, 4);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "特定器材マスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        recmaster_z = new RecdnMaster(mas6, 5);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "修飾語マスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        recmaster_c = new RecdnMaster(mas7, 6);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "コメントマスタが見つかりませんでした。\n";
                    }
                    try
                    {
                        // Both retired-code tables use mode 7, which keys rows by column 5 instead
                        // of column 2.
                        recmaster_h = new RecdnMaster(mas8, 7);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "診療行為マスタ（廃止分）が見つかりませんでした。\n";
                    }
                    try
                    {
                        // Same key mode as recmaster_h, so both retired tables are looked up by
                        // the sixth column.
                        recmaster_i = new RecdnMaster(mas9, 7);
                    }
                    catch 
                    {
                        kuhaku = false;
                        ret += "医薬品マスタ（廃止分）が見つかりませんでした。\n";
                    }
                    // A partial load keeps the tables that did load but leaves the flag false.
                    if (kuhaku)
                    {
                        AlreadyReadMaster = true;
                    }
                    else
                    {
                        AlreadyReadMaster = false;
                    }
                }
            // An empty string means success or no work done. Callers tell these apart only through
            // AlreadyReadMaster.
            return ret;

        }
        //11/21変更終了

        /// <summary>
        /// 個別マスタファイルからの読み込み
        /// </summary>
        /// <param name="cvisit"></param>
        public string ReadMasterOlemasDbf(int cvisit)
        {
            // Created here and nowhere else in this class. FromKigenToCvisit depends on it
            // existing before any pool record is range-checked.
            if (this.drsutil == null)
            {
                this.drsutil = new DRSUTILCOMLib.DrsUtilClass();
            }
            string ret = "";
            // After a successful call nothing below runs again, so the pool, the bounds and the
            // emptied tables from that first call remain.
            if (!AlreadyLoadDbf)
            {
                // Replaces seven tables with empty ones that AddMasterRec fills later. Any rows
                // that ReadMaster loaded into them are dropped, while recmaster_h and recmaster_i
                // are left as they were.
                recmaster_s = new RecdnMaster();
                recmaster_m = new RecdnMaster();
                recmaster_b = new RecdnMaster();
                recmaster_y = new RecdnMaster();
                recmaster_t = new RecdnMaster();
                recmaster_z = new RecdnMaster();
                recmaster_c = new RecdnMaster();

                    // ProgID of the object that the database main object is asked to create, which
                    // then serves the pool.
                    string ProgID = "DrsOleMasVerGovMaster";
                    // Creates the COM object from its ProgID by late binding through Visual Basic
                    // interop. If the ProgID is not registered, the exception propagates to the
                    // caller.
                    object DbMain = Microsoft.VisualBasic.Interaction.CreateObject("OLEMAS32.DrsOleDbMain");
                    this.dbMain = new LateBindComObj(DbMain);
                    //CreateObject
                    object MasVerObj = this.dbMain.InvokeMethod("CreateObject", ProgID);
                    // When CreateObject returns null, masVer keeps whatever value it had before
                    // this call.
                    if (MasVerObj != null)
                        this.masVer = new LateBindComObj(MasVerObj);
                    // Returns early without setting AlreadyLoadDbf, so the next call recreates the
                    // empty tables and tries again.
                    if (this.masVer == null)
                    {
                        return "masver == null";
                    }
                    // Cleared first so that a failed GetPool leaves pool null, which the Load and
                    // GetField methods test before using it.
                    this.pool = null;
                    //GetPool
                    object PoolObj = this.masVer.InvokeMethod("GetPool", cvisit);
                    if (PoolObj != null)
                        this.pool = new LateBindComObj(PoolObj);
                    // Without a pool the date bounds stay unchanged and AlreadyLoadDbf stays
                    // false.
                    if (this.pool != null)
                    {
                        // The bounds must be read before LoadAllRecFromDbf, since
                        // WithinRangeCvisit replaces any zero half of a record's limit with them.
                        startCvisit = (int)this.pool.GetProperty("StartDate");
                        endCvisit = (int)this.pool.GetProperty("EndDate");
                        AlreadyLoadDbf = true;
                    }
                    else
                    {
                        ret = "pool == null";
                    }
            }
            // "" on success, otherwise the name of the COM object that could not be obtained.
            return ret;

        }
        /// <summary>
        /// 個別マスタファイルからの読み込み
        /// Class用パース後に持ってくるよう変更 2012/03/19承認
        /// </summary>
        /// <param name="cvisit"></param>
        public void LoadAllRecFromDbf(int cvisit)
        {
            // Loads every pool row valid on cvisit into the seven empty tables. It does nothing
            // when masters were already read, including by ReadMaster, so pool rows never mix with
            // file rows this way.
            if(!AlreadyReadMaster)
            {
                // Without a pool the flag stays false, and a later ReadMaster call can still load
                // from files.
                if (pool != null)
                {
                    // LoadAll's result is overwritten. Only the buffer count from
                    // GetRecordNumInBuf controls the loop.
                    int re = (int)pool.InvokeMethod("LoadAll");
                    re = (int)pool.InvokeMethod("GetRecordNumInBuf");
                    for (int i = 0; i < re; i++)
                    {
                        // Get takes its index as an unsigned 16-bit value, so the loop counter is
                        // narrowed before each call.
                        UInt16 i16 = (UInt16)i;
                        LateBindComObj lrec = new LateBindComObj(pool.InvokeMethod("Get", i16));
                        // Kigen packs the start and end validity limits, 16 bits each, and is
                        // decoded by FromKigenToCvisit.
                        int vst = (int)lrec.GetProperty("Kigen");
                        string combFields = (string)lrec.GetProperty("CombinedFields");
                        string type = (string)lrec.GetProperty("MasterType");
                        // Rows with an empty type or a limit that excludes cvisit are skipped. The
                        // range check calls drsutil, which ReadMasterOlemasDbf must have created.
                        if (type != "" && WithinRangeCvisit((uint)vst, cvisit))
                        {
                            // A comma inside a quoted value would also split here, shifting every
                            // later column.
                            string[] splitedRec = combFields.Split(',');
                            // The type letter picks both the table and the key mode. The mode
                            // passed must match the one ReadMaster uses for that table, 0 to 6, so
                            // keys are taken from the same column.
                            switch (type)
                            {
                                case "S":
                                    recmaster_s.AddMasterRec(splitedRec, 0);
                                    break;
                                case "M":
                                    recmaster_m.AddMasterRec(splitedRec, 1);
                                    break;
                                case "B":
                                    recmaster_b.AddMasterRec(splitedRec, 2);
                                    break;
                                case "Y":
                                    recmaster_y.AddMasterRec(splitedRec, 3);
                                    break;
                                case "T":
                                    recmaster_t.AddMasterRec(splitedRec, 4);
                                    break;
                                case "Z":
                                    recmaster_z.AddMasterRec(splitedRec, 5);
                                    break;
                                case "C":
                                    recmaster_c.AddMasterRec(splitedRec, 6);
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                    // Set even when every row was filtered out, so the tables may stay empty while
                    // later loads are blocked.
                    AlreadyReadMaster = true;
                }
            }
        }

        /// <summary>
        /// 統合フォーマットを使う際にレセ記録時点のマスタ情報を読むメソッド
        /// </summary>
        public void LoadOneRecFromDbf(int dencd)
        {
            // Adds the pool's row for one code to its table without a date check. Rows already
            // there are replaced, because AddMasterRec overwrites on a repeated key.
            if (this.pool != null)
            {
                // The code is set as a string filter, then Select returns the matching buffer
                // indexes. Only the first match is used, and no match adds nothing.
                short nRet = (short)pool.InvokeMethod("SetCDencd", dencd.ToString());
                System.Array recs = (System.Array)pool.InvokeMethod("Select");
                if (recs.Length > 0)
                {
                    // The returned array must be a ushort array, or the cast throws
                    // InvalidCastException.
                    ushort index = ((ushort[])(recs))[0];
                    LateBindComObj lrec = new LateBindComObj(pool.InvokeMethod("Get", index));
                    int vst = (int)lrec.GetProperty("Kigen");
                    string combFields = (string)lrec.GetProperty("CombinedFields");
                    string type = (string)lrec.GetProperty("MasterType");
                    // Split before the type is known, since every table takes the same column
                    // array.
                    string[] splitedRec = combFields.Split(',');

                    // An unknown type letter adds nothing. Each known letter uses the same table
                    // and mode as in LoadAllRecFromDbf.
                    switch (type)
                    {
                        case "S":
                            recmaster_s.AddMasterRec(splitedRec, 0);

                            break;
                        case "M":
                            recmaster_m.AddMasterRec(splitedRec, 1);

                            break;
                        case "B":
                            recmaster_b.AddMasterRec(splitedRec, 2);

                            break;
                        case "Y":
                            recmaster_y.AddMasterRec(splitedRec, 3);

                            break;
                        case "T":
                            recmaster_t.AddMasterRec(splitedRec, 4);

                            break;
                        case "Z":
                            recmaster_z.AddMasterRec(splitedRec, 5);

                            break;
                        case "C":
                            recmaster_c.AddMasterRec(splitedRec, 6);

                            break;
                        default:
                            break;
                    }
                }
            }
 
        }


        /// <summary>
        /// Fetches the row for recdncode from the pool, stores it in its table, and returns the
        /// 1-based column num from that table. Returns "" when there is no pool, no match, an
        /// unknown type, or no table key equal to the code's decimal text.
        /// </summary>
        public string GetFieldByDbf(int recdncode, int num)
        {
            
            string ret = "";
            if (this.pool != null)
            {
                // The filter is the code's decimal text, the same text getFieldValue later uses as
                // its lookup key.
                short nRet = (short)pool.InvokeMethod("SetCDencd", recdncode.ToString());
                System.Array recs = (System.Array)pool.InvokeMethod("Select");
                if (recs.Length > 0)
                {
                    ushort index = ((ushort[])(recs))[0];
                    LateBindComObj lrec = new LateBindComObj(pool.InvokeMethod("Get", index));
                    string combFields = (string)lrec.GetProperty("CombinedFields");
                    string type = (string)lrec.GetProperty("MasterType");
                    string[] splitedRec = combFields.Split(',');

                    // The row is stored first, so getFieldValue finds it only if the row's
                    // stripped column 2, or column 22 for comments, equals recdncode.ToString().
                    switch (type)
                    {
                        case "S":
                            recmaster_s.AddMasterRec(splitedRec, 0);
                            // For example, num 1 returns the first column with its quotes removed,
                            // and num 0 or num past the row length returns "".
                            ret = recmaster_s.getFieldValue(recdncode, num);
                            break;
                        case "M":
                            recmaster_m.AddMasterRec(splitedRec, 1);
                            ret = recmaster_m.getFieldValue(recdncode, num);
                            break;
                        case "B":
                            recmaster_b.AddMasterRec(splitedRec, 2);
                            ret = recmaster_b.getFieldValue(recdncode, num);
                            break;
                        case "Y":
                            recmaster_y.AddMasterRec(splitedRec, 3);
                            ret = recmaster_y.getFieldValue(recdncode, num);
                            break;
                        case "T":
                            recmaster_t.AddMasterRec(splitedRec, 4);
                            ret = recmaster_t.getFieldValue(recdncode, num);
                            break;
                        case "Z":
                            recmaster_z.AddMasterRec(splitedRec, 5);
                            ret = recmaster_z.getFieldValue(recdncode, num);
                            break;
                        case "C":
                            recmaster_c.AddMasterRec(splitedRec, 6);
                            ret = recmaster_c.getFieldValue(recdncode, num);
                            break;
                        default:
                            break;
                    }
                }
            }
            // Stays "" on every path where nothing was found.
            return ret;

        }

        /// <summary>
        /// 有効期限が対象の来院日の範囲内かどうか
        /// </summary>
        /// <param name="kikan"></param>
        /// <param name="targetCvisit"></param>
        /// <returns></returns>
        public bool WithinRangeCvisit(uint kikan, int targetCvisit)
        {
            // Decodes the record's packed limit and compares cvisit against it inclusively at both
            // ends. A zero start or end means no limit of its own, and the pool's bound is used
            // instead.
            int start;
            int end;
            FromKigenToCvisit(kikan, out start, out end);
            // A limit with a zero upper half, meaning no start limit of its own, falls back to the
            // pool's StartDate read in ReadMasterOlemasDbf. If no pool was read this is 0, so
            // every cvisit passes the lower test.
            if (start == 0)
            {
                start = this.startCvisit;
            }
            if (end == 0)
            {
                end = this.endCvisit;
            }
            // The end value from FromKigenToCvisit already has 7 added, so any cvisit that falls
            // on the end day is still inside.
            if (start <= targetCvisit && targetCvisit <= end)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 期限(上位16bit:開始、下位16bit:終了)を来院日の形式に変換
        /// </summary>
        /// <param name="ku_kigen"></param>
        /// <param name="startCvisit"></param>
        /// <param name="endCvisit"></param>
        public void FromKigenToCvisit(uint ku_kigen, out int startCvisit, out int endCvisit)
        {
            // Both outputs start at 0, which callers read as no limit when a half of ku_kigen is
            // zero.
            startCvisit = 0;
            endCvisit = 0;
            // The upper 16 bits hold the start and the lower 16 the end. For ku_kigen 0x0000ABCD
            // the start is 0 and only the end is decoded.
            int startKigen = (int)(ku_kigen >> 16);
            int endKigen = (int)(ku_kigen & 0xFFFF);
            int year;
            int month;
            int day;
            if (startKigen != 0)
            {
                // drsutil turns the 16-bit limit into year, month and day. new DateTime throws
                // ArgumentOutOfRangeException if these do not form a valid date, and nothing here
                // catches it.
                drsutil.fromKIGEN(startKigen, out year, out month, out day);
                DateTime startDate = new DateTime(year, month, day);
                startCvisit = make_cvisit(startDate);
            }
            if (endKigen != 0)
            {
                drsutil.fromKIGEN(endKigen, out year, out month, out day);
                DateTime endDate = new DateTime(year, month, day);
                // make_cvisit leaves the low three bits zero. Adding 7 sets them all, so any value
                // for that day compares at or below the end. For 2000-04-15 the end is 46968 + 7 =
                // 46975.
                endCvisit = make_cvisit(endDate) + 7;
            }
        }

        /// <summary>
        /// 日付を来院日の形式に変換
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static int make_cvisit(DateTime date)
        {
            // Packs a date as months since January 1985 shifted left by 8, plus the day shifted
            // left by 3, leaving three low bits free.
            int year = date.Year - 1900;
            int month = date.Month;
            int day = date.Day;
            int cvisit = 0;
            // Dates before 1985 give 0, the same value that WithinRangeCvisit treats as no limit.
            if (year < 85)
            {
                return cvisit;
            }
            // For 2000-04-15, year is 100, so (100 - 85) * 12 + 4 - 1 = 183. Shifted left by 8
            // this is 46848, and adding 15 << 3 = 120 gives 46968.
            cvisit = (year - 85) * 12 + month - 1;
            cvisit <<= 8;
            cvisit += day << 3;
            return cvisit;
        }

        /// <summary>
        /// 来院日の形式を日付に変換
        /// </summary>
        /// <param name="vst"></param>
        /// <returns></returns>
        public static DateTime ConvertVST_Date(int vst)
        {
            // Reverses make_cvisit. Zero, negative or undecodable input returns default(DateTime),
            // 0001-01-01, instead of throwing.
            DateTime ret = new DateTime();
            int rest = vst;
            try
            {
                if (rest > 0)
                {
                    // 3072 is 12 * 256, one year of months in the packed form. For 46968: 46968 /
                    // 3072 = 15 gives 2000, the remainder 888 / 256 = 3 gives month 4, and 120 / 8
                    // gives day 15.
                    int year = rest / 3072 + 1985;
                    rest -= (year - 1985) * 3072;
                    int month = rest / 256 + 1;
                    rest -= (month - 1) * 256;
                    // Integer division by 8 drops the low three bits, so 46975, an end limit with
                    // 7 added, also decodes to the 15th.
                    int day = rest / 8;
                    // An impossible date, such as day 0 or month 13, makes the constructor throw.
                    // The empty catch then returns the default date.
                    ret = new DateTime(year, month, day);
                }
            }
            catch (System.Exception)
            {
            }
            return ret;
        }

        /// <summary>
        /// 医療機関情報レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_IR(RecdnRecIryoInfo[] ii)
        {
            // Returns a comma-joined list of "line/item" entries for IR fields whose Shift_JIS
            // byte count exceeds the limit, with the trailing comma removed, or "" when all fit.
            string ret = "";
            for (long i = 0; i < ii.Length; i++)
            {
                // Item numbers count the tag as item 1, so the first data field is 2. Numbers are
                // measured as their decimal text, so for example kikan 12 is 2 bytes against a
                // limit of 1.
                ret += CheckLength(ii[i].kikan.ToString(), 1, "審査支払機関", ii[i].LineNo, 2);
                ret += CheckLength(ii[i].prefecture.ToString(), 2, "都道府県", ii[i].LineNo, 3);
                ret += CheckLength(ii[i].ten.ToString(), 1, "点数表", ii[i].LineNo, 4);
                // shinryouCode at the next step is nullable. A null value becomes "" and always
                // fits.
                ret += CheckLength(ii[i].iryouCode.ToString(), 7, "医療機関コード", ii[i].LineNo, 5);
                ret += CheckLength(ii[i].shinryouCode.ToString(), 2, "診療科コード", ii[i].LineNo, 6);
                // Full-width characters take 2 bytes in Shift_JIS, so 21 of them are 42 bytes and
                // exceed 40. A null name is skipped by CheckLength.
                ret += CheckLength(ii[i].iryouName, 40, "医療機関名称", ii[i].LineNo, 7);
                ret += CheckLength(ii[i].date.ToString(), 5, "請求年月", ii[i].LineNo, 8);
                ret += CheckLength(ii[i].multiVol.ToString(), 2, "マルチボリューム識別情報", ii[i].LineNo, 9);
                ret += CheckLength(ii[i].tel, 15, "電話番号", ii[i].LineNo, 10);
            }
            if (ret != "")
            {
                // Only the last separator is trimmed. Entries keep their internal commas as
                // separators.
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// レセプト共通レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_RE(RecdnRecCommon[] com)
        {
            // Same output form as the IR check. Every nullable field whose source column was empty
            // becomes "" and passes.
            string ret = "";
            for (long i = 0; i < com.Length; i++)
            {
                // A record whose parse stopped early keeps recno 0, and its "0" fits, so parse
                // failures are not reported here.
                ret += CheckLength(com[i].recno.ToString(), 6, "レセプト番号", com[i].LineNo, 2);
                ret += CheckLength(com[i].recSyubetu.ToString(), 4, "レセプト種別", com[i].LineNo, 3);
                ret += CheckLength(com[i].shinryoDate.ToString(), 5, "診療年月", com[i].LineNo, 4);
                // For an RE record at LineNo 4 whose name is 41 bytes, this adds "5/5," because
                // CheckLength adds 1 to the zero-based line number.
                ret += CheckLength(com[i].name, 40, "氏名", com[i].LineNo, 5);
                ret += CheckLength(com[i].sex.ToString(), 1, "性別", com[i].LineNo, 6);
                ret += CheckLength(com[i].birth.ToString(), 7, "生年月日", com[i].LineNo, 7);
                ret += CheckLength(com[i].kyufuwariai.ToString(), 3, "給付割合", com[i].LineNo, 8);
                ret += CheckLength(com[i].nyuinDate.ToString(), 7, "入院年月日", com[i].LineNo, 9);
                ret += CheckLength(com[i].byoutou, 8, "病棟区分", com[i].LineNo, 10);
                ret += CheckLength(com[i].futan.ToString(), 1, "負担額区分", com[i].LineNo, 11);
                ret += CheckLength(com[i].rectokki, 10, "レセプト特記事項", com[i].LineNo, 12);
                ret += CheckLength(com[i].byousyou.ToString(), 4, "病床数", com[i].LineNo, 13);
                ret += CheckLength(com[i].karteNo, 20, "カルテ番号等", com[i].LineNo, 14);
                ret += CheckLength(com[i].waribikitanka.ToString(), 2, "割引点数単価", com[i].LineNo, 15);
                ret += CheckLength(com[i].yobi1.ToString(), 1, "予備", com[i].LineNo, 16);
                ret += CheckLength(com[i].yobi2.ToString(), 1, "予備", com[i].LineNo, 17);
                ret += CheckLength(com[i].kobetuSinryou.ToString(), 2, "個別診療費", com[i].LineNo, 18);
                ret += CheckLength(com[i].kensakunum, 30, "検索番号", com[i].LineNo, 19);
                ret += CheckLength(com[i].ShiyouDateInfo.ToString(), 5, "記録条件使用年月情報", com[i].LineNo, 20);
                ret += CheckLength(com[i].seikyuInfo, 40, "請求情報", com[i].LineNo, 21);
                ret += CheckLength(com[i].yobi3.ToString(), 2, "予備", com[i].LineNo, 22);
                ret += CheckLength(com[i].yobi4.ToString(), 3, "予備", com[i].LineNo, 23);
                ret += CheckLength(com[i].yobi5.ToString(), 3, "予備", com[i].LineNo, 24);
                ret += CheckLength(com[i].yobi6.ToString(), 3, "予備", com[i].LineNo, 25);
                ret += CheckLength(com[i].yobi7.ToString(), 3, "予備", com[i].LineNo, 26);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 保険部レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_HO(RecdnRecHoken[] ho)
        {
            // Fields left unset because a required HO field was missing are null strings or 0, so
            // they produce no entry here.
            string ret = "";
            for (long i = 0; i < ho.Length; i++)
            {
                // The payer number is held in name. Its 8-byte limit is checked on the raw string.
                ret += CheckLength(ho[i].name, 8, "保険者番号", ho[i].LineNo, 2);
                ret += CheckLength(ho[i].kigou, 40, "被保険者証等の記号", ho[i].LineNo, 3);
                ret += CheckLength(ho[i].bangou, 40, "被保険者証等の番号", ho[i].LineNo, 4);
                ret += CheckLength(ho[i].days.ToString(), 2, "診療実日数", ho[i].LineNo, 5);
                ret += CheckLength(ho[i].ten.ToString(), 8, "合計点数", ho[i].LineNo, 6);
                ret += CheckLength(ho[i].yobi.ToString(), 5, "予備", ho[i].LineNo, 7);
                ret += CheckLength(ho[i].ryouyoutimes.ToString(), 2, "回数", ho[i].LineNo, 8);
                ret += CheckLength(ho[i].ryouyoukingaku.ToString(), 8, "合計金額", ho[i].LineNo, 9);
                ret += CheckLength(ho[i].jiyu.ToString(), 1, "業務上の事由", ho[i].LineNo, 10);
                ret += CheckLength(ho[i].syoumeisyobangou.ToString(), 3, "証明証番号", ho[i].LineNo, 11);
                ret += CheckLength(ho[i].futankingaku.ToString(), 9, "負担金額・医療区分", ho[i].LineNo, 12);
                ret += CheckLength(ho[i].genmen.ToString(), 1, "減免区分", ho[i].LineNo, 13);
                ret += CheckLength(ho[i].gengakuwariai.ToString(), 3, "減免割合", ho[i].LineNo, 14);
                ret += CheckLength(ho[i].gengakukingaku.ToString(), 6, "減免金額", ho[i].LineNo, 15);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 公費部レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_KO(RecdnRecKouhi[] ko)
        {
            // Same pattern for public-expense records. Item numbers follow the field order after
            // the tag.
            string ret = "";
            for (long i = 0; i < ko.Length; i++)
            {
                ret += CheckLength(ko[i].name, 8, "負担者番号", ko[i].LineNo, 2);
                ret += CheckLength(ko[i].jyukyusyabangou.ToString(), 7, "受給者番号", ko[i].LineNo, 3);
                ret += CheckLength(ko[i].ninnikyufukubun.ToString(), 1, "任意給付区分", ko[i].LineNo, 4);
                ret += CheckLength(ko[i].days.ToString(), 2, "診療実日数", ko[i].LineNo, 5);
                ret += CheckLength(ko[i].ten.ToString(), 8, "合計得点", ko[i].LineNo, 6);
                ret += CheckLength(ko[i].futankingaku.ToString(), 8, "負担金額・公費", ko[i].LineNo, 7);
                ret += CheckLength(ko[i].gairaiichibufutan.ToString(), 6, "外来一部負担金", ko[i].LineNo, 8);
                ret += CheckLength(ko[i].nyuinichibufutan.ToString(), 6, "入院一部負担金", ko[i].LineNo, 9);
                ret += CheckLength(ko[i].yobi.ToString(), 5, "予備", ko[i].LineNo, 10);
                ret += CheckLength(ko[i].ryouyoutimes.ToString(), 2, "回数", ko[i].LineNo, 11);
                ret += CheckLength(ko[i].ryouyoukingaku.ToString(), 8, "合計金額", ko[i].LineNo, 12);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 傷病名部レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_SY(RecdnRecByoumei[] sy)
        {
            // dencd is kept as a string, so a leading zero counts toward the 7-byte limit.
            string ret = "";
            for (long i = 0; i < sy.Length; i++)
            {
                ret += CheckLength(sy[i].dencd, 7, "傷病名コード", sy[i].LineNo, 2);
                ret += CheckLength(sy[i].kaishibi.ToString(), 7, "診療開始日", sy[i].LineNo, 3);
                ret += CheckLength(sy[i].tenki.ToString(), 1, "転帰区分", sy[i].LineNo, 4);
                // The modifier codes share one 80-byte field, checked as a whole.
                ret += CheckLength(sy[i].syuusyoku, 80, "修飾語コード", sy[i].LineNo, 5);
                ret += CheckLength(sy[i].byname, 40, "傷病名称", sy[i].LineNo, 6);
                ret += CheckLength(sy[i].syusyoubyou, 2, "主傷病", sy[i].LineNo, 7);
                ret += CheckLength(sy[i].comment, 40, "補足コメント", sy[i].LineNo, 8);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 摘要部レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_TJ(RecdnRecTekiyo[] tj)
        {
            // Each tekiyo tag has its own field layout, so items and limits differ by tag, and a
            // record with any other tag is not checked.
            string ret = "";
            for (long i = 0; i < tj.Length; i++)
            {
                // SI and IY share this layout except for item 5, which the inner test chooses.
                if (tj[i].RecShikibetsu == "SI" || tj[i].RecShikibetsu == "IY")
                {
                    ret += CheckLength(tj[i].recShinryoShikibetsu.ToString(), 2, "診療識別", tj[i].LineNo, 2);
                    ret += CheckLength(tj[i].FutanKubun, 1, "負担区分", tj[i].LineNo, 3);
                    ret += CheckLength(tj[i].Dencd.ToString(), 9, "診療行為コード", tj[i].LineNo, 4);
                    if (tj[i].RecShikibetsu == "SI")
                    {
                        // For SI, item 5 is the quantity, limited to 8 bytes. For IY, item 5 is
                        // the amount used, limited to 11.
                        ret += CheckLength(tj[i].Vol.ToString(), 8, "数量データ", tj[i].LineNo, 5);
                    }
                    else
                    {
                        ret += CheckLength(tj[i].Siyouryou, 11, "使用料", tj[i].LineNo, 5);
                    }
                    ret += CheckLength(tj[i].Ten.ToString(), 7, "点数", tj[i].LineNo, 6);
                    ret += CheckLength(tj[i].Times.ToString(), 3, "回数", tj[i].LineNo, 7);
                    ret += CheckLength(tj[i].CommentCode1.ToString(), 9, "コメントコード", tj[i].LineNo, 8);
                    ret += CheckLength(tj[i].CommentStr1, 100, "文字データ", tj[i].LineNo, 9);
                    ret += CheckLength(tj[i].CommentCode2.ToString(), 9, "コメントコード", tj[i].LineNo, 10);
                    ret += CheckLength(tj[i].CommentStr2, 100, "文字データ", tj[i].LineNo, 11);
                    ret += CheckLength(tj[i].CommentCode3.ToString(), 9, "コメントコード", tj[i].LineNo, 12);
                    ret += CheckLength(tj[i].CommentStr3, 100, "文字データ", tj[i].LineNo, 13);
                }
                else if (tj[i].RecShikibetsu == "TO")
                {
                    // TO records have a longer layout with unit, unit price and product names, so
                    // their comment fields sit at items 12 to 17.
                    ret += CheckLength(tj[i].recShinryoShikibetsu.ToString(), 2, "診療識別", tj[i].LineNo, 2);
                    ret += CheckLength(tj[i].FutanKubun, 1, "負担区分", tj[i].LineNo, 3);
                    ret += CheckLength(tj[i].Dencd.ToString(), 9, "特定器材コード", tj[i].LineNo, 4);
                    ret += CheckLength(tj[i].Siyouryou, 9, "使用料", tj[i].LineNo, 5);
                    ret += CheckLength(tj[i].Ten.ToString(), 7, "点数", tj[i].LineNo, 6);
                    ret += CheckLength(tj[i].Times.ToString(), 3, "回数", tj[i].LineNo, 7);
                    ret += CheckLength(tj[i].Tanni.ToString(), 3, "単位コード", tj[i].LineNo, 8);
                    ret += CheckLength(tj[i].Tanka, 11, "単価", tj[i].LineNo, 9);
                    ret += CheckLength(tj[i].TokuteiKizaiName, 40, "特定器材名称", tj[i].LineNo, 10);
                    // The product-name field allows 300 bytes, the longest limit in the tekiyo
                    // checks.
                    ret += CheckLength(tj[i].NameOrSize, 300, "商品名及び企画又はサイズ", tj[i].LineNo, 11);
                    ret += CheckLength(tj[i].CommentCode1.ToString(), 9, "コメントコード", tj[i].LineNo, 12);
                    ret += CheckLength(tj[i].CommentStr1, 100, "文字データ", tj[i].LineNo, 13);
                    ret += CheckLength(tj[i].CommentCode2.ToString(), 9, "コメントコード", tj[i].LineNo, 14);
                    ret += CheckLength(tj[i].CommentStr2, 100, "文字データ", tj[i].LineNo, 15);
                    ret += CheckLength(tj[i].CommentCode3.ToString(), 9, "コメントコード", tj[i].LineNo, 16);
                    ret += CheckLength(tj[i].CommentStr3, 100, "文字データ", tj[i].LineNo, 17);
                }
                else if (tj[i].RecShikibetsu == "CO")
                {
                    // CO records carry one comment, with a 76-byte text limit at item 5.
                    ret += CheckLength(tj[i].recShinryoShikibetsu.ToString(), 2, "診療識別", tj[i].LineNo, 2);
                    ret += CheckLength(tj[i].FutanKubun, 1, "負担区分", tj[i].LineNo, 3);
                    ret += CheckLength(tj[i].CommentCode1.ToString(), 9, "コメントコード", tj[i].LineNo, 4);
                    ret += CheckLength(tj[i].CommentStr1, 76, "文字データ", tj[i].LineNo, 5);
                }
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 日計表部レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_NI(RecdnRecNikkei[] ni)
        {
            // Checks each day's value from 1 to 31 at 3 bytes each. Day d is item d + 1, so day 31
            // is item 32.
            string ret = "";
            for (long i = 0; i < ni.Length; i++)
            {
                for (int day = 1; day < 32; day++)
                {
                    // A null day becomes "" and passes. Slot 0 of info is never read.
                    ret += CheckLength(ni[i].info[day].ToString(), 3, day.ToString() + "日の情報", ni[i].LineNo, day + 1);
                }
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 症状詳記レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_SJ(RecdnRecDetail[] sj)
        {
            string ret = "";
            for (long i = 0; i < sj.Length; i++)
            {
                // The detail text may run to 2400 bytes. The division code is held as a string.
                ret += CheckLength(sj[i].kubun, 2, "症状詳記区分", sj[i].LineNo, 2);
                ret += CheckLength(sj[i].data, 2400, "症状詳記データ", sj[i].LineNo, 3);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 臓器提供者レセプト情報レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_TI(RecdnRecZouki[] ti)
        {
            // Same pattern for donor information records. Nullable numbers whose columns were
            // empty are not flagged.
            string ret = "";
            for (long i = 0; i < ti.Length; i++)
            {
                ret += CheckLength(ti[i].zoukiKubun.ToString(), 1, "臓器提供区分", ti[i].LineNo, 2);
                ret += CheckLength(ti[i].iryouKubun.ToString(), 1, "臓器提供医療機関区分", ti[i].LineNo, 3);
                ret += CheckLength(ti[i].prefecture.ToString(), 2, "都道府県", ti[i].LineNo, 4);
                ret += CheckLength(ti[i].ten.ToString(), 1, "点数表", ti[i].LineNo, 5);
                ret += CheckLength(ti[i].iryouCode.ToString(), 7, "医療機関コード", ti[i].LineNo, 6);
                ret += CheckLength(ti[i].shinryouCode.ToString(), 2, "診療科コード", ti[i].LineNo, 7);
                ret += CheckLength(ti[i].iryouName, 40, "医療機関名称", ti[i].LineNo, 8);
                ret += CheckLength(ti[i].iryouPlace, 80, "医療機関所在地", ti[i].LineNo, 9);
                ret += CheckLength(ti[i].tel, 15, "電話番号", ti[i].LineNo, 10);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 臓器提供者レセプトレコードの桁数チェック
        /// </summary>
        public string CheckDataLength_TR(RecdnRecZoukiRec[] tr)
        {
            string ret = "";
            for (long i = 0; i < tr.Length; i++)
            {
                // Same pattern for donor receipt records, with the ward division limited to 9
                // bytes here against 8 in the RE check.
                ret += CheckLength(tr[i].RecNo.ToString(), 6, "レセプト番号", tr[i].LineNo, 2);
                ret += CheckLength(tr[i].RecSyubetu.ToString(), 4, "臓器提供者レセプト種別", tr[i].LineNo, 3);
                ret += CheckLength(tr[i].shinryouDate.ToString(), 5, "診療年月", tr[i].LineNo, 4);
                ret += CheckLength(tr[i].name, 40, "氏名", tr[i].LineNo, 5);
                ret += CheckLength(tr[i].sex.ToString(), 1, "男女区分", tr[i].LineNo, 6);
                ret += CheckLength(tr[i].birth.ToString(), 7, "生年月日", tr[i].LineNo, 7);
                ret += CheckLength(tr[i].yobi1.ToString(), 3, "予備", tr[i].LineNo, 8);
                ret += CheckLength(tr[i].nyuinDate.ToString(), 7, "入院年月", tr[i].LineNo, 9);
                ret += CheckLength(tr[i].byoutou, 9, "病棟区分", tr[i].LineNo, 10);
                ret += CheckLength(tr[i].yobi2.ToString(), 1, "予備", tr[i].LineNo, 11);
                ret += CheckLength(tr[i].rectokki, 10, "レセプト特記事項", tr[i].LineNo, 12);
                ret += CheckLength(tr[i].yobi3.ToString(), 4, "予備", tr[i].LineNo, 13);
                ret += CheckLength(tr[i].karteNo, 20, "カルテ番号等", tr[i].LineNo, 14);
                ret += CheckLength(tr[i].waribikitanka.ToString(), 2, "割引点数単価", tr[i].LineNo, 15);
                ret += CheckLength(tr[i].yobi4.ToString(), 1, "予備", tr[i].LineNo, 16);
                ret += CheckLength(tr[i].yobi5.ToString(), 1, "予備", tr[i].LineNo, 17);
                ret += CheckLength(tr[i].yobi6.ToString(), 2, "予備", tr[i].LineNo, 18);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 臓器提供者レセプト請求レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_TS(RecdnRecZoukiSeikyu[] ts)
        {
            // Four numeric fields of donor claim records, with totals limited to 8 bytes.
            string ret = "";
            for (long i = 0; i < ts.Length; i++)
            {
                ret += CheckLength(ts[i].days.ToString(), 2, "診療実日数", ts[i].LineNo, 2);
                ret += CheckLength(ts[i].ten.ToString(), 8, "合計点数", ts[i].LineNo, 3);
                ret += CheckLength(ts[i].ryouyoutimes.ToString(), 2, "回数", ts[i].LineNo, 4);
                ret += CheckLength(ts[i].ryouyoukingaku.ToString(), 8, "合計金額", ts[i].LineNo, 5);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// レセプト件数集計レコードの桁数チェック
        /// </summary>
        public string CheckDataLength_GO(RecdnRecShinryou[] go)
        {
            // The grand-total points field is allowed 10 bytes, wider than any per-receipt total.
            string ret = "";
            for (long i = 0; i < go.Length; i++)
            {
                ret += CheckLength(go[i].total.ToString(), 6, "総件数", go[i].LineNo, 2);
                ret += CheckLength(go[i].ten.ToString(), 10, "総合計点数", go[i].LineNo, 3);
                ret += CheckLength(go[i].multiVol.ToString(), 2, "マルチボリューム識別情報", go[i].LineNo, 4);
            }
            if (ret != "")
            {
                ret = ret.TrimEnd(',');
            }
            return ret;
        }

        /// <summary>
        /// 桁数を超えていれば「行番号/項目番号,」を返す
        /// </summary>
        private string CheckLength(string data, int bytes, string name, int line, int index)
        {
            // Returns "line/item," when data is too long and "" otherwise. Null data counts as
            // fitting.
            string ret = "";
            if (data == null)
            {
                return ret;
            }
            // Measures encoded bytes rather than characters, so full-width text reaches the limit
            // at half as many characters.
            if (Encoding.GetEncoding("Shift_Jis").GetByteCount(data) > bytes)
            {
                // Converts the zero-based LineNo to a 1-based line number before it is reported.
                line++;
                ret = line.ToString() + "/" + index.ToString() + ",";
            }
            return ret;
        }

        /// <summary>
        /// 指定した行が属するレセプトのカルテ番号を取得
        /// </summary>
        public string getKarteNo(int RecordLine, RecdnRecCommon[] RERecords)
        {
            // Returns the chart number of the last RE record whose line is at or before
            // RecordLine. Returns "" when RecordLine comes before the first RE or the array is
            // empty.
            string ret = "";
            for (int i = 0; i < RERecords.Length; i++)
            {
                // RE records are stored in file order, so LineNo rises through the array and the
                // first later record ends the scan.
                if (RERecords[i].LineNo <= RecordLine)
                {
                    ret = RERecords[i].karteNo;
                }
                else if (RERecords[i].LineNo > RecordLine)
                {
                    break;
                }
            }
            return ret;
        }

        /// <summary>
        /// マスタ記載
        /// </summary>
        public class RecdnMaster
        {
            /// <summary>
            /// Column count taken from the first row added. Later rows are not compared against it.
            /// </summary>
            public int fieldnum;
            /// <summary>
            /// キーマスターの登録されたすべての情報を保管する連想配列(コード→string[] 系電算フォーマットの行)
            /// </summary>
            public Dictionary<string, string[]> MasterRec;

            /******************************
            * @param recdncode:レセ電コード,項目数
            * @date 2012/05/10
            * コメント改良 2012/05/28 承認
            * 指定した項目を返す
            ******************************/
            public string getFieldValue(int recdncode, int num)
            {
                
                // Looks up the row by the code's decimal text and returns column num counted from
                // 1. Returns "" for an unknown key or num outside 1 to the row length.
                string ret = "";
                //strにあらたにキー設定
                string str = recdncode.ToString();
                // The code 999 is looked up as "0000999" instead of "999". Every other code is
                // used as plain decimal text, with no leading zeros.
                if (str == "999")//踏襲以下略 //診療所コードと999
                {
                    str = "000" + "0" + "999";//EGMasPoolのコードがこうなってるだけっぽいです
                }
                if (MasterRec.ContainsKey(str))
                {
                    // For a row of 10 columns, num 10 returns the last column and num 11 returns
                    // "".
                    if (num >= 1 && num <= MasterRec[str].Length)
                    {
                        ret = MasterRec[str][num - 1];
                    }
                }
                return ret;
            }

            /************************************************************/
            /*短縮形マスター用コンストラクタ************/              /************************************************************/
            public RecdnMaster(string MName, int mode)
            {
                // Builds the table from a comma-separated file in which each line is one master
                // row. mode chooses which quoted columns form the key.
                MasterRec = new System.Collections.Generic.Dictionary<string, string[]>();
                using (StreamReader sReader = new StreamReader(MName, Encoding.GetEncoding("Shift_Jis")))
                {
                    while (sReader.Peek() >= 0)
                    {
                        string line = sReader.ReadLine();
                        string[] splitedRec = line.Split(',');
                        // Only the first line sets fieldnum. Lines with a different column count
                        // are still stored.
                        if (fieldnum == 0)
                        {
                            fieldnum = splitedRec.Length; 
                        }
                        string key = "";
                        // Modes 0 to 5 key the row by column 2 with its first and last characters,
                        // the quotes, removed. For "\"123\"" the key is "123".
                        if (mode == 0 || mode == 1 || mode == 2 || mode == 3 || mode == 4 || mode == 5)//診療行為、調剤行為、修飾語、医薬品、特定器材名称、傷病名マスタ
                        {
                            key = splitedRec[2];
                            key = key.Remove(0, 1);
                            key = key.Remove(key.Length - 1, 1);
                        }
                        else if (mode == 6)//コメント
                        {
                            // Comment rows are keyed by columns 2, 3 and 4 joined after stripping.
                            // Values "1", "2" and "3" give the key "123".
                            string f = splitedRec[2];
                            f = f.Remove(0, 1);
                            f = f.Remove(f.Length - 1, 1);
                            string s = splitedRec[3];
                            s = s.Remove(0, 1);
                            s = s.Remove(s.Length - 1, 1);
                            string t = splitedRec[4];
                            t = t.Remove(0, 1);
                            t = t.Remove(t.Length - 1, 1);
                            key = f + s + t;

                        }
                        else if (mode == 7)//廃止分
                        {
                            // Retired-code rows use column 5 as their key.
                            key = splitedRec[5];
                            key = key.Remove(0, 1);
                            key = key.Remove(key.Length - 1, 1);
                        }
                        else if (mode == 8)//傷病名
                        {
                            // Mode 8 keys by column 1.
                            key = splitedRec[1];
                            key = key.Remove(0, 1);
                            key = key.Remove(key.Length - 1, 1);
                        }
                        else if (mode == 9 || mode ==11)//共用名
                        {
                            // Modes 9 and 11 join columns 1 and 2.
                            string f = splitedRec[1];
                            f = f.Remove(0, 1);
                            f = f.Remove(f.Length - 1, 1);

                            string t = splitedRec[2];
                            t = t.Remove(0, 1);
                            t = t.Remove(t.Length - 1, 1);
                            key = f + t ;

                        }
                        else if (mode == 10)//医薬品一般名
                        {
                            // Mode 10 joins columns 1 and 3, skipping column 2.
                            string f = splitedRec[1];
                            f = f.Remove(0, 1);
                            f = f.Remove(f.Length - 1, 1);
                            string t = splitedRec[3];
                            t = t.Remove(0, 1);
                            t = t.Remove(t.Length - 1, 1);
                            key = f + t;
                        }
                        // The line is split again for the stored values. Trim removes every
                        // leading and trailing double quote, not just one of each.
                        string[] a = line.Split(',');

                        for (int i = 0; i < a.Length; i++)
                        {
                            a[i] = a[i].Trim('\"');
                        }

                        // Dictionary.Add throws ArgumentException on a repeated key. In ReadMaster
                        // that makes the whole table count as not found.
                        MasterRec.Add(key, a);
                    }
                }
            }
            /************************************************************/
            /*個別用マスター用コンストラクタ************/              /************************************************************/
            public RecdnMaster()
            {
                // Empty table for the pool path. fieldnum stays 0 until the first AddMasterRec
                // call.
                MasterRec = new System.Collections.Generic.Dictionary<string, string[]>();
            }
            /// <summary>
            /// コメント、および、診療行為に使用されているため、
            /// 総合システムに取得してきたすべてのRecを登録する
            /// </summary>
            public void AddMasterRec(string[] splitedRec, int mode)
            {
                // Adds or replaces one pool row. Modes 0 to 5 key by stripped column 2 and mode 6
                // by stripped column 22, so comment rows need at least 23 columns. Any other mode
                // uses the empty key.
                string key = "";
                if (fieldnum == 0)
                {
                    fieldnum = splitedRec.Length;
                }
                string f = splitedRec[1];
                if (mode == 0 || mode == 1 || mode == 2 || mode == 3 || mode == 4 || mode == 5)//診療行為、調剤行為、修飾語、医薬品、特定器材名称、傷病名マスタ
                {
                    key = splitedRec[2];
                    key = key.Remove(0, 1);
                    key = key.Remove(key.Length - 1, 1);
                }
                else if (mode == 6)//コメント
                {
                    // The comment key comes from column 22 here, unlike the three joined columns
                    // that the file constructor uses for comments.
                    key = splitedRec[22];
                    key = key.Remove(0, 1);
                    key = key.Remove(key.Length - 1, 1);
                }
 
                // The caller's array is trimmed in place and stored itself, so later changes to
                // that array also change the stored row.
                for (int i = 0; i < splitedRec.Length; i++)
                {
                    splitedRec[i] = splitedRec[i].Trim('\"');
                }

                // Unlike the file constructor, a repeated key replaces the older row, so the last
                // row added for a code wins.
                if (!MasterRec.ContainsKey(key))
                {
                    MasterRec.Add(key, splitedRec);
                }
                else
                {
                    MasterRec[key] = splitedRec;
                }

                return;
            }



        }

        /// <summary>
        /// レセデータファイル情報
        /// </summary>
        [ComVisible(false)]
        public class RecdnRec
        {
            //現在の検索結果対象レコードか 2015/07/07承認
            public int isTekiyo;
            //イベント毎の行番号
            public int LineNo;
            //レセ毎の行番号
            public int LocalNo;
            //次のレコード
            public string nextRec;
            //前のレコード
            public string prevRec;
            //次のレコード(class)
            public RecdnRec NextRec;
            //前のレコード(class)
            public RecdnRec PrevRec;
            //レコード毎のエラー
            public string errmsg;
        }

        //ファイルから直接読み込んで作ったクラス
        /// <summary>
        /// 医療機関情報レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecIryoInfo : RecdnRec
        {
            /// <summary>
            /// The number at the start of each field comment is the byte width that
            /// CheckDataLength_IR enforces for that field.
            /// </summary>
            public int kikan;//1 審査支払機関
            public int prefecture;//2 都道府県
            public int ten;//1 点数単価
            public int iryouCode;//7 医療機関コード
            /// <summary>
            /// Nullable so that an empty column stays distinct from the code 0.
            /// </summary>
            public int? shinryouCode;//2 診療科コード
            public string iryouName;//40 保険医療機関名称
            public int date;//5 請求書年月
            public int multiVol;//2 マルチボリューム識別
            public string tel;//15 電話番号

            /// <summary>
            /// Splits the line on commas, records its position and neighbours, then parses fields 1
            /// to 9. Any exception, for example from a short line, is swallowed and leaves the
            /// remaining fields at their defaults.
            /// </summary>
            public RecdnRecIryoInfo(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    // -1 marks the record as not yet selected in a search. Every record
                    // constructor in this class sets the same value.
                    this.isTekiyo = -1;//現在の検索結果対象であるかのフラグ
                    this.LineNo = no;//送られてきた行番号
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        // Stores the previous line's tag, not a record. The first line has none,
                        // so prevRec stays null, which the back-link loop relies on.
                        this.prevRec = Connection[no - 1];
                    }
                    // The last line has no next tag, so nextRec stays null there.
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    // Index in IRRecords, used by the back-link loop to find this record from the
                    // one after it.
                    this.LocalNo = localno;

                    // Fields 1 to 8 are required except field 5, the department code. Each missing
                    // field overwrites errmsg, so with fields 2 and 4 empty only "5," remains,
                    // with its comma kept.
                    for (int i = 1; i <= 8; i++)//
                    {
                        if (data[i] == "" || data[i] == null)
                        {
                            if (i != 5)
                            {
                                this.errmsg = (i + 1).ToString() + ",";
                            }
                        }
                    }

                    // TryParse leaves 0 when the text is empty or not a number, so unlike the
                    // int.Parse calls these never throw.
                    int.TryParse(data[1], out  kikan);//審査支払機関
                    int.TryParse(data[2], out prefecture);//都道府県
                    int.TryParse(data[3], out  ten);//点数単価
                    int.TryParse(data[4], out iryouCode);//医療機関コード
                    this.iryouName = data[6];//保険医療機関名称

                    int.TryParse(data[7], out  date);//5 請求書年月
                    int.TryParse(data[8], out  multiVol);//2 マルチボリューム識別

                    // int.Parse on non-numeric text throws here, and the empty catch then leaves
                    // tel unset.
                    if (data[5] == "")
                        this.shinryouCode = null;
                    else
                        this.shinryouCode = int.Parse(data[5]);//診療科コード

                    // A line with fewer than ten fields throws here and leaves tel null.
                    tel = data[9];//電話番号
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// レセプト共通レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecCommon : RecdnRec
        {
            /// <summary>
            /// The number at the start of each field comment is the byte width checked by
            /// CheckDataLength_RE.
            /// </summary>
            public int recno;//6 レセプト番号
            public int recSyubetu;//4 レセプト種別
            public int shinryoDate;//5 診療年月
            public string name;//40 氏名
            public int sex;//1 性別
            public int birth;//7 生年月日
            /// <summary>
            /// The nullable fields from here on are null when their column is empty.
            /// </summary>
            public int? kyufuwariai;//3 給付割合
            public int? nyuinDate;//7 入院年月日
            public string byoutou;//8 病棟区分
            public int? futan;//1 負担額区分
            public string rectokki;//10 レセプト特記事項
            public int? byousyou;//4 病床数
            public string karteNo;//20 カルテ番号等
            public int? waribikitanka;//2 割引点数単価
            public int? yobi1;//1 予備
            public int? yobi2;//1 予備
            public int? kobetuSinryou;//2 個別診療費
            public string kensakunum;//30 検索番号
            public int? ShiyouDateInfo;//5 記録条件使用年月情報
            public string seikyuInfo;//40 請求情報
            public int? yobi3;//2 予備
            public int? yobi4;//3 予備
            public int? yobi5;//3 予備
            public int? yobi6;//3 予備
            public int? yobi7;//3 予備

            #region パース
            /// <summary>
            /// 
            /// </summary>
            /// <param name="str"></param>
            /// <param name="no"></param>
            /// <param name="Connection"></param>
            public RecdnRecCommon(string str, int no, string[] Connection,int localno)
            {
                // Every parse uses int.Parse, so the first bad or empty required number ends
                // parsing and leaves all later fields at their defaults.
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//現在の検索結果対象であるかのフラグ
                    this.LineNo = no;//送られてきた行番号
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    // Fields 1 to 6 are required. errmsg keeps only the last missing one, as its
                    // 1-based item number.
                    for (int i = 1; i <= 6; i++)//
                    {
                        if (data[i] == "" || data[i] == null)
                        {
                            this.errmsg = (i + 1).ToString() + ",";
                        }
                    }
                    // Trims the trailing comma, so a missing field 3 leaves errmsg as "4".
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }

                    // Parsing runs even when errmsg reports a missing field. An empty recno
                    // throws, leaving recno 0 and every later field unset.
                    this.recno = int.Parse(data[1]);//レセプト番号
                    this.recSyubetu = int.Parse(data[2]);//レセプト種別
                    this.shinryoDate = int.Parse(data[3]);//診療年月
                    this.name = data[4];//氏名
                    this.sex = int.Parse(data[5]);//性別
                    this.birth = int.Parse(data[6]);//生年月日

                    /******************************/

                    if (data[7] == "")
                        this.kyufuwariai = null;
                    else
                        this.kyufuwariai = int.Parse(data[7]);//給付割合
                    if (data[8] == "")
                        this.nyuinDate = null;
                    else
                        this.nyuinDate = int.Parse(data[8]);//入院年月
                    this.byoutou = data[9];
                    if (data[10] == "")
                        this.futan = null;
                    else
                        this.futan = int.Parse(data[10]);//負担額区分
                    this.rectokki = data[11];//レセプト特記事項
                    if (data[12] == "")
                        this.byousyou = null;
                    else
                        this.byousyou = int.Parse(data[12]);//病床数
                    karteNo = data[13];//カルテ番号等
                    if (data[14] == "")
                        this.waribikitanka = null;
                    else
                        this.waribikitanka = int.Parse(data[14]);//割引点数単価
                    if (data[15] == "")
                        this.yobi1 = null;
                    else
                        this.yobi1 = int.Parse(data[15]);//予備
                    if (data[16] == "")
                        this.yobi2 = null;
                    else
                        this.yobi2 = int.Parse(data[16]);//予備
                    if (data[17] == "")
                        this.kobetuSinryou = null;
                    else
                        this.kobetuSinryou = int.Parse(data[17]);//個別診療費
                    // An empty search number becomes "" rather than null, while the other string
                    // fields copy the column as it is.
                    if (data[18] == "")
                        this.kensakunum = "";
                    else
                        this.kensakunum = data[18];//検索番号
                    if (data[19] == "")
                        this.ShiyouDateInfo = null;
                    else
                        this.ShiyouDateInfo = int.Parse(data[19]);//記録条件使用年月情報
                    // Plain copy, so an empty request-information column gives "".
                    this.seikyuInfo = data[20];//請求情報
                    if (data[21] == "")
                        this.yobi3 = null;
                    else
                        this.yobi3 = int.Parse(data[21]);//予備
                    if (data[22] == "")
                        this.yobi4 = null;
                    else
                        this.yobi4 = int.Parse(data[22]);//予備
                    if (data[23] == "")
                        this.yobi5 = null;
                    else
                        this.yobi5 = int.Parse(data[23]);//予備
                    if (data[24] == "")
                        this.yobi6 = null;
                    else
                        this.yobi6 = int.Parse(data[24]);//予備
                    // Column 25 is the last read. A line with fewer than 26 columns throws before
                    // this point, and the fields not yet reached stay null.
                    if (data[25] == "")
                        this.yobi7 = null;
                    else
                        this.yobi7 = int.Parse(data[25]);//予備
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 保険部レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecHoken : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_HO.
            /// </summary>
            public string name;//8 保険者番号
            public string kigou;//40 保険者証等の記号
            public string bangou;//40 保険者証等の番号
            public int days;//2 実日数
            public int ten;//8 合計点数
            public int? yobi;//5 予備
            public int? ryouyoutimes;//2 療養の給付回数
            public int? ryouyoukingaku;//8 療養の給付合計金額
            public int? jiyu;//1 業務上の事由
            public int? syoumeisyobangou;//3 証明書番号
            public int? futankingaku;//9 負担金額・医療区分
            public int? genmen;//1 減免区分
            public int? gengakuwariai;//3 減免率
            public int? gengakukingaku;//6 減免金額

            #region パース
            /// <summary>
            /// 
            /// </summary>
            /// <param name="str"></param>
            /// <param name="no"></param>
            /// <param name="Connection"></param>
            public RecdnRecHoken(string str, int no, string[] Connection, int localno)
            {
                // Required fields are checked first and parsed only when all are present. The
                // optional fields after them are parsed either way.
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    for (int i = 1; i <= 5; i++)//
                    {
                        if (data[i] == "" || data[i] == null)
                        {
                            // Field 2, the card symbol, may be empty. Fields 1 and 3 to 5 are
                            // required.
                            if (i != 2)
                            {
                                this.errmsg = (i + 1).ToString() + ",";
                            }
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        // With a required field missing, name, kigou, bangou, days and ten stay at
                        // their defaults, and parsing continues with the optional columns.
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        this.name = data[1];//保険者番号
                        this.kigou = data[2];//保険者証等の記号
                        this.bangou = data[3];//保険者証等の番号
                        // Reached only when required fields are non-empty. Non-numeric text still
                        // throws, and the catch skips every optional field.
                        this.days = int.Parse(data[4]);//実日数
                        this.ten = int.Parse(data[5]);//合計点数
                    }

                    /******************************/

                    if (data[6] == "")
                        this.yobi = null;
                    else
                        this.yobi = int.Parse(data[6]);//予備
                    // Each optional column is null when empty and parsed otherwise.
                    if (data[7] == "")
                        this.ryouyoutimes = null;
                    else
                        this.ryouyoutimes = int.Parse(data[7]);//療養の給付回数
                    if (data[8] == "")
                        this.ryouyoukingaku = null;
                    else
                        this.ryouyoukingaku = int.Parse(data[8]);//療養の給付合計金額
                    if (data[9] == "")
                        this.jiyu = null;
                    else
                        this.jiyu = int.Parse(data[9]);//業務上の事由
                    if (data[10] == "")
                        this.syoumeisyobangou = null;
                    else
                        this.syoumeisyobangou = int.Parse(data[10]);//証明書番号
                    if (data[11] == "")
                        this.futankingaku = null;
                    else
                        this.futankingaku = int.Parse(data[11]);//負担金額・医療区分
                    if (data[12] == "")
                        this.genmen = null;
                    else
                        this.genmen = int.Parse(data[12]);//減免区分
                    if (data[13] == "")
                        this.gengakuwariai = null;
                    else
                        this.gengakuwariai = int.Parse(data[13]);//減免率
                    if (data[14] == "")
                        this.gengakukingaku = null;
                    else
                        this.gengakukingaku = int.Parse(data[14]);//減免金額
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 公費部レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecKouhi : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_KO.
            /// </summary>
            public string name;//8 負担者番号
            public int? jyukyusyabangou;//7 受給者番号
            public int? ninnikyufukubun;//1 任意給付区分
            public int days;//2 実日数
            public int ten;//8 合計点数
            public int? futankingaku;//8 負担金額
            public int? gairaiichibufutan;//6 外来一部負担金
            public int? nyuinichibufutan;//6 入院一部負担金
            public int? yobi;//5 予備
            public int? ryouyoutimes;//2 療養の給付回数
            public int? ryouyoukingaku;//8 療養の給付合計金額
            #region パース

            /// <summary>
            /// Fields 1, 4 and 5 are required. Fields 2 and 3 are read as nullable numbers after
            /// the required check, whatever its result.
            /// </summary>
            public RecdnRecKouhi(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    
                    for (int i = 1; i <= 5; i++)//
                    {
                        if (data[i] == "" || data[i] == null)
                        {
                            // Columns 2 and 3, the recipient number and optional-benefit flag, are
                            // excluded from the required check.
                            if (i != 2 && i != 3)
                            {
                                this.errmsg = (i + 1).ToString() + ",";
                            }
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        // Filled only when no required field was missing.
                        this.name = data[1];//負担者番号
                        this.days = int.Parse(data[4]);//実日数
                        this.ten = int.Parse(data[5]);//合計点数
                    }

                    /******************************/
                    if (data[2] == "")
                        this.jyukyusyabangou = null;
                    else
                        this.jyukyusyabangou = int.Parse(data[2]);//受給者番号
                    // A non-numeric recipient number in column 2 throws before this point and
                    // leaves every later field null.
                    if (data[3] == "")
                        this.ninnikyufukubun = null;
                    else
                        this.ninnikyufukubun = int.Parse(data[3]);//任意給付区分

                    if (data[6] == "")
                        this.futankingaku = null;
                    else
                        this.futankingaku = int.Parse(data[6]);//負担金額
                    if (data[7] == "")
                        this.gairaiichibufutan = null;
                    else
                        this.gairaiichibufutan = int.Parse(data[7]);//外来一部負担金
                    if (data[8] == "")
                        this.nyuinichibufutan = null;
                    else
                        this.nyuinichibufutan = int.Parse(data[8]);//入院一部負担金
                    if (data[9] == "")
                        this.yobi = null;
                    else
                        this.yobi = int.Parse(data[9]);//予備
                    if (data[10] == "")
                        this.ryouyoutimes = null;
                    else
                        this.ryouyoutimes = int.Parse(data[10]);//療養の給付回数
                    if (data[11] == "")
                        this.ryouyoukingaku = null;
                    else
                        this.ryouyoukingaku = int.Parse(data[11]);//療養の給付合計金額

                    
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 傷病名部レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecByoumei : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_SY.
            /// </summary>
            public string dencd;//7 傷病名コード
            public int kaishibi;//7 診療開始日
            public int tenki;//1 転帰区分
            public string syuusyoku;//80 修飾語コード
            public string byname;//40 傷病名称
            public string syusyoubyou;//2 主傷病
            public string comment;//40 補足コメント

            #region パース

            /// <summary>
            /// Fields 1 to 3 are required and parsed only when present. Fields 4 to 7 are copied as
            /// text in either case.
            /// </summary>
            public RecdnRecByoumei(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    
                    for (int i = 1; i <= 3; i++)//
                    {
                        // errmsg keeps only the last missing field's item number.
                        if (data[i] == "" || data[i] == null)
                        {
                            this.errmsg = (i + 1).ToString() + ",";
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        // The disease code stays a string, so leading zeros are kept.
                        this.dencd = data[1];//傷病名コード
                        this.kaishibi = int.Parse(data[2]);//診療開始日
                        this.tenki = int.Parse(data[3]);//転帰区分
                    }

                    // Copied even when required fields were missing. A line with fewer than eight
                    // columns throws here and leaves later strings null.
                    this.syuusyoku = data[4];//修飾語コード
                    this.byname = data[5];//傷病名称
                    this.syusyoubyou = data[6];//主傷病
                    this.comment = data[7];//補足コメント
                     
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 日計表部レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecNikkei : RecdnRec
        {
            /// <summary>
            /// Indexes 1 to 31 are the days of the month. Index 0 is never set.
            /// </summary>
            public int?[] info = new int?[32];//3 日の記録情報（式）

            #region パース

            /// <summary>
            /// Parses one value per day. An empty column gives null, and non-numeric text ends
            /// parsing, leaving the later days null.
            /// </summary>
            public RecdnRecNikkei(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    for (int i = 1; i <= 31; i++)
                    {
                        if (data[i] == "")
                        {
                            info[i] = null;
                        }
                        else
                        {
                            // With fewer than 32 columns, the missing days throw on indexing and
                            // stay null.
                            info[i] = int.Parse(data[i]);
                        }
                    }   
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 症状詳記レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecDetail : RecdnRec
        {
//09/09変更開始
            public string kubun;//2 症状詳記区分
//09/09変更終了
            public string data;//2400 症状詳記データ

            #region パース

            /// <summary>
            /// Stores the division code and the detail text as strings without parsing them.
            /// </summary>
            public RecdnRecDetail(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    // Text after a third comma is not kept, because the text field is only the
                    // split column 2.
                    this.LocalNo = localno;

//09/09変更開始
                    this.kubun = data[1];
//09/09変更終了
                    this.data = data[2];
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 臓器提供者レセプト情報レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecZouki : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_TI.
            /// </summary>
            public int zoukiKubun;//1 臓器提供区分
            public int iryouKubun;//1 臓器提供医療機関区分
            public int? prefecture;//2 都道府県
            public int? ten;//1 点数表
            public int? iryouCode;//7 医療機関コード
            public int? shinryouCode;//2 診療科コード
            public string iryouName;//40 医療機関名称
            public string iryouPlace;//80 医療機関所在地
            public string tel;//15 電話番号

            #region パース

            /// <summary>
            /// Fields 1 and 2 are required. Unlike the HO and KO records, the optional fields here
            /// are parsed only when both required fields are present.
            /// </summary>
            public RecdnRecZouki(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    
                    for (int i = 1; i <= 2; i++)//
                    {
                        // errmsg keeps only the last missing required item number.
                        if (data[i] == "" || data[i] == null)
                        {
                            this.errmsg = (i + 1).ToString() + ",";
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        // On a missing required field these assignments and all later ones are
                        // skipped, leaving the optional fields null.
                        this.zoukiKubun = int.Parse(data[1]);//臓器提供区分
                        this.iryouKubun = int.Parse(data[2]);//臓器提供医療機関区分

                        /******************************/

                        if (data[3] == "")
                            this.prefecture = null;
                        else
                            this.prefecture = int.Parse(data[3]);//都道府県
                        if (data[4] == "")
                            this.ten = null;
                        else
                            this.ten = int.Parse(data[4]);//点数表
                        if (data[5] == "")
                            this.iryouCode = null;
                        else
                            iryouCode = int.Parse(data[5]);//医療機関コード
                        if (data[6] == "")
                            this.shinryouCode = null;
                        else
                            this.shinryouCode = int.Parse(data[6]);//診療科コード
                        // Name, address and phone are copied as text, so an empty column gives "".
                        this.iryouName = data[7];//医療機関名称
                        this.iryouPlace = data[8];//医療機関所在地
                        this.tel = data[9];//電話番号
                    }
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 臓器提供者レセプトレコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecZoukiRec : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_TR.
            /// </summary>
            public int RecNo;//6 レセプト番号
            public int RecSyubetu;//4 臓器提供者レセプト種別
            public int shinryouDate;//5 診療年月
            public string name;//40 氏名
            public int sex;//1 男女区分
            public int birth;//7 生年月日
            public int? yobi1;//3 予備
            public int? nyuinDate;//7 入院年月
            public string byoutou;//9 病棟区分
            public int? yobi2;//1 予備
            public string rectokki;//10 レセプト特記事項
            public int? yobi3;//4 予備
            public string karteNo;//20 カルテ番号等
            public int? waribikitanka;//2 割引点数単価
            public int? yobi4;//1 予備
            public int? yobi5;//1 予備
            public int? yobi6;//2 予備

            #region パース

            /// <summary>
            /// Fields 1 to 6 are required. Every other field is filled only when all six are
            /// present.
            /// </summary>
            public RecdnRecZoukiRec(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    for (int i = 1; i <= 6; i++)//
                    {
                        // errmsg keeps only the last missing item number.
                        if (data[i] == "" || data[i] == null)
                        {
                            this.errmsg = (i + 1).ToString() + ",";
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        // A non-numeric value here throws, and the catch leaves every later field
                        // at its default.
                        this.RecNo = int.Parse(data[1]);
                        this.RecSyubetu = int.Parse(data[2]);
                        this.shinryouDate = int.Parse(data[3]);
                        this.name = data[4]; 
                        this.sex = int.Parse(data[5]);//記録は必須らしい
                        this.birth = int.Parse(data[6]);//記録は必須らしい

                        /******************************/

                        if (data[7] == "")
                            this.yobi1 = null;
                        else
                            this.yobi1 = int.Parse(data[7]);//予備
                        if (data[8] == "")
                            this.nyuinDate = null;
                        else
                            this.nyuinDate = int.Parse(data[8] );
                        // Ward division and special notes are copied as text without parsing.
                        this.byoutou = data[9];
                        if (data[10] == "")
                            this.yobi2 = null;
                        else
                            this.yobi2 = int.Parse(data[10] ); ;//予備
                        this.rectokki = data[11];
                        if (data[12] == "")
                            this.yobi3 = null;
                        else
                            this.yobi3 = int.Parse(data[12] ); ;//予備
                        this.karteNo = data[13];//カルテ番号等
                        if (data[14] == "")
                            this.waribikitanka = null;
                        else
                            this.waribikitanka = int.Parse(data[14] ); ;//割引点数単価
                        if (data[15] == "")
                            this.yobi4 = null;
                        else
                            this.yobi4 = int.Parse(data[15] ); ;//予備
                        if (data[16] == "")
                            this.yobi5 = null;
                        else
                            this.yobi5 = int.Parse( data[16] ); //予備
                        if (data[17] == "")
                            this.yobi6 = null;
                        else
                            this.yobi6 = int.Parse( data[17] );
                    }
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 臓器提供者レセプト請求レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecZoukiSeikyu : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_TS.
            /// </summary>
            public int days;//2 実日数
            public int ten;//8 合計点数
            public int? ryouyoutimes;//2 療養の給付回数
            public int? ryouyoukingaku;//8 療養の給付合計金額

            #region パース

            /// <summary>
            /// Fields 1 and 2 are required and parsed only when present. Fields 3 and 4 are parsed
            /// either way.
            /// </summary>
            public RecdnRecZoukiSeikyu(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    for (int i = 1; i <= 2; i++)//
                    {
                        // errmsg keeps only the last missing item number.
                        if (data[i] == "" || data[i] == null)
                        {
                            this.errmsg = (i + 1).ToString() + ",";
                        }
                    }
                    //記録が正しいかどうかに関わらず記録することだけはする
                    if (errmsg != null)
                    {
                        errmsg = errmsg.TrimEnd(',');
                    }
                    else
                    {
                        // Parsed only when both required fields are present.
                        this.days = int.Parse(data[1]);
                        this.ten = int.Parse(data[2]);
                    }

                    /******************************/

                    if (data[3] == "")
                        this.ryouyoutimes = null;
                    else
                        this.ryouyoutimes = int.Parse(data[3]);//療養の給付回数
                    // Empty gives null. A line with fewer than five columns throws on indexing and
                    // leaves this null.
                    if (data[4] == "")
                        this.ryouyoukingaku = null;
                    else
                        this.ryouyoukingaku = int.Parse(data[4]);//療養の給付合計金額

                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// レセプト件数集計レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecShinryou : RecdnRec
        {
            /// <summary>
            /// Field comments give the byte widths used by CheckDataLength_GO.
            /// </summary>
            public int? total;//6 総件数
            public int? ten;//10 総合計点数
            public int multiVol;//2 マルチボリューム識別情報

            #region パース

            /// <summary>
            /// total and ten are optional. Only multiVol, field 3, is required, and a missing value
            /// is reported as item 4.
            /// </summary>
            public RecdnRecShinryou(string str, int no, string[] Connection, int localno)
            {
                string[] data = str.Split(',');
                int recNo = data.Length;

                try
                {
                    this.isTekiyo = -1;//摘要 
                    this.LineNo = no;
                    //前後のレコードがある場合にはClassに記録しておく
                    if (no - 1 >= 0)
                    {
                        this.prevRec = Connection[no - 1];
                    }
                    if (no + 1 <= Connection.Length - 1)
                    {
                        this.nextRec = Connection[no + 1];
                    }
                    this.LocalNo = localno;

                    //必須項目かどうかをチェックするもの
                    if (data[1] == "")
                        this.total = null;
                    else
                        this.total = int.Parse(data[1]);
                    // Empty gives null. Non-numeric text throws and leaves multiVol at 0.
                    if (data[2] == "")
                        this.ten = null;
                    else
                        this.ten = int.Parse(data[2]);

                    if (data[3] == "")
                    {
                        // Set directly to the item number, with no trailing comma to trim.
                        this.errmsg = "4";
                    }
                    else
                        this.multiVol = int.Parse(data[3]);
                }
                catch
                {
                }
            }
            #endregion
        }

        /// <summary>
        /// 返戻再審査一次判定返戻レコード
        /// </summary>
        [ComVisible(false)]
        public class RecdnRecHenrei : RecdnRec
        {
            /// <summary>
            /// Holds the whole raw line unsplit.
            /// </summary>
            private string recBody;//無駄な領域が多すぎて作る意味無いのでは

            #region パース

            /// <summary>
            /// Has no try block, so, unlike the other record types, any exception here propagates
            /// to SetRecDnInfo.
            /// </summary>
            public RecdnRecHenrei(string str, int no, string[] Connection, int localno)
            {
                this.isTekiyo = -1;//摘要 
                this.LineNo = no;
                //前後のレコードがある場合にはClassに記録しておく
                if (no - 1 >= 0)
                {
                    this.prevRec = Connection[no - 1];
                }
                if (no + 1 <= Connection.Length - 1)
                {
                    this.nextRec = Connection[no + 1];
                }
                this.LocalNo = localno;

                // Keeps the complete line, including its numeric tag, without splitting it into
                // fields.
                recBody = str;//無駄な領域が多すぎて作る意味無いのでは
            }
            #endregion
        }
    }
}
