/*
 * Builds a readable copy of a UKE receipt file by replacing the codes on SY, SI, IY and TO lines
 * with their names from the code masters. Callers set the UKE path with setUkeFileName and, for
 * the fallback, the nine master paths with SetMaster, then call Make. Make first loads masters
 * from the government master COM database through late binding. Only when that returns a message
 * does it load the file-based masters instead. The pool date range and the DrsUtil instance kept
 * in fields are reused by the range helpers while records are filtered.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;
using DRSUTILCOMLib;
using RecednChecker.Master;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using OleMasVerGovernment = SBAddCmt;


namespace RecednChecker
{
    /// <summary>
    /// UKEファイルからビューア用ファイルを作成するクラスです。
    /// </summary>
    [Guid("3F1EC29D-E2B9-4bf0-866E-B1BB50B3ECF5")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [AutomationProxy(false)]
    public class MakeViewerFile : IMakeViewerFile
    {
        //変数宣言
        string UkeFileName;

        /// <summary>
        /// Fallback master file paths set by SetMaster, in this order: 診療行為, 調剤行為, 傷病名, 医薬品, 特定機材,
        /// 修飾語, コメント, then the two 廃止分 masters.
        /// </summary>
        string mas1;
        string mas2;
        string mas3;
        string mas4;
        string mas5;
        string mas6;
        string mas7;
        string mas8;
        string mas9;


        RecDnInfo.RecdnMaster recmaster_s;//診療行為マスタ
        RecDnInfo.RecdnMaster recmaster_m;//調剤行為マスタ
        RecDnInfo.RecdnMaster recmaster_b;//傷病名マスタ
        RecDnInfo.RecdnMaster recmaster_y;//医薬品マスタ
        RecDnInfo.RecdnMaster recmaster_t;//特定機材マスタ
        RecDnInfo.RecdnMaster recmaster_z;//修飾語マスタ
        RecDnInfo.RecdnMaster recmaster_c;//コメントマスタ

        /// <summary>
        /// Filled only by ReadMaster2; the government path neither resets nor fills these two.
        /// </summary>
        RecDnInfo.RecdnMaster recmaster_h;//診療行為マスタ
        RecDnInfo.RecdnMaster recmaster_i; //医薬品マスタ

        /// <summary>
        /// Created once on the first ReadMasterOlemasDbf2 call and kept. FromKigenToCvisit2 depends
        /// on it, so that method must have run first.
        /// </summary>
        DRSUTILCOMLib.DrsUtil drsutil;
        /// <summary>
        /// Start and end dates of the current government pool, set in ReadMasterOlemasDbf2.
        /// WithinRangeCvisit2 falls back to them when a record has no end date.
        /// </summary>
        int startCvisit;
        int endCvisit;

        /// <summary>
        /// ビューア用ファイルを作成します（レセ電本体から起動されるメソッド）
        /// </summary>
        /// <returns></returns>
        public short Make()
        {
            // Shows the collected messages and returns -1 when no master source loads. Otherwise
            // it writes the view file, shows a completion message and returns 0.
            string msg;
            //現在の年月でマスタを読み込む。
            int curYM = RecDnInfo.make_cvisit(DateTime.Now);

            // 政府マスター対応
            msg = ReadMasterOlemasDbf2(curYM);
            // An empty string means success. Any text, including the COM failure strings, triggers
            // the file-based load, which reassigns each master it manages to load.
            if (msg != "")  //政府マスターがない場合は4社マスター
            {
                //4社１対応
                msg = ReadMaster2(mas1, mas2, mas3, mas4, mas5, mas6, mas7, mas8, mas9);
            }

            if (msg != "")
            {
                MessageBox.Show(msg + "\n処理を中断します");
                return -1;
            }

            //ビューア用ファイルを作ります。
            //レセプト情報のコードをマスタの名称に置き換える。

            string WriteUkeFileName = UkeFileName.Replace(".UKE", "_For_View.txt");
            // Input is read as Shift_JIS, while the output writer uses StreamWriter's default
            // UTF-8. The output name comes from a case-sensitive replace of ".UKE".
            StreamReader sr = new StreamReader(UkeFileName, Encoding.GetEncoding("Shift_Jis"));
            StreamWriter sw = new StreamWriter(WriteUkeFileName);

            while (sr.Peek() != -1)
            {
                string str = sr.ReadLine();
                string wstr = str;
                // The record kind is the first two characters. Shorter lines use the whole line,
                // which matches no case, so they are copied unchanged.
                string head = str.Length >= 2 ? str.Substring(0, 2) : str;
                switch (head)
                {
                    case "SY":
                        //傷病名マスタ参照コメントの入力
                        string[] strSY;
                        strSY = str.Split(',');
                        // Field 1 holds the disease code; when the disease master has it, master
                        // field 6 supplies the name.
                        if (recmaster_b.MasterRec.ContainsKey(strSY[1].Trim()))
                        {
                            string tmpSY;
                            tmpSY = recmaster_b.getFieldValue(int.Parse(strSY[1].Trim()), 6).ToString();
                            // Replace swaps every occurrence of the code text in the line, so the
                            // same digits appearing in another field of that line are replaced
                            // too.
                            wstr = wstr.Replace(strSY[1], tmpSY);
                        }
                        break;
                    case "SI":
                        //診療行為マスタ参照コメントの入力
                        string[] strSI;
                        strSI = str.Split(',');
                        // Procedure, drug and material lines carry the code in field 3 and take
                        // the name from master field 5.
                        if (recmaster_s.MasterRec.ContainsKey(strSI[3].Trim()))
                        {
                            string tmpSI;
                            tmpSI = recmaster_s.getFieldValue(int.Parse(strSI[3].Trim()), 5).ToString();
                            wstr = wstr.Replace(strSI[3], tmpSI);
                        }

                        break;
                    case "IY":
                        //医薬品マスタ参照コメントの入力
                        string[] strIY;
                        strIY = str.Split(',');
                        if (recmaster_y.MasterRec.ContainsKey(strIY[3].Trim()))
                        {
                            string tmpIY;
                            tmpIY = recmaster_y.getFieldValue(int.Parse(strIY[3].Trim()), 5).ToString();
                            wstr = wstr.Replace(strIY[3], tmpIY);
                        }
                        break;
                    case "TO":
                        //特定機材マスタ参照コメントの入力
                        string[] strTO;
                        strTO = str.Split(',');
                        if (recmaster_t.MasterRec.ContainsKey(strTO[3].Trim()))
                        {
                            string tmpTO;
                            tmpTO = recmaster_t.getFieldValue(int.Parse(strTO[3].Trim()), 5).ToString();
                            wstr = wstr.Replace(strTO[3], tmpTO);
                        }
                        break;
                    default:
                        break;
                }
                // Every line is written, changed or not, so the output keeps the input's line
                // count and order.
                sw.WriteLine(wstr);
            }
            sw.Close();
            sr.Close();
            sw = null;
            sr = null;
            MessageBox.Show("出力が完了しました。");

            return 0;
        }

        public string getUkeFileName()
        {
            return UkeFileName;
        }

        public void setUkeFileName(string File)
        {
            UkeFileName = File;
        }

        public void SetMaster(
            string m1,
            string m2,
            string m3,
            string m4,
            string m5,
            string m6,
            string m7,
            string m8,
            string m9)
        {
            // Only stores the paths; nothing is read until Make needs the fallback.
            mas1 = m1;
            mas2 = m2;
            mas3 = m3;
            mas4 = m4;
            mas5 = m5;
            mas6 = m6;
            mas7 = m7;
            mas8 = m8;
            mas9 = m9;
        }

        /// <summary>
        /// ４社版マスタファイルを読み込む処理。
        /// </summary>
        /// <param name="mas1"></param>
        /// 	  <param name="mas2"></param>
        /// <param name="mas3"></param>
        /// <param name="mas4"></param>
        /// <param name="mas5"></param>
        /// <param name="mas6"></param>
        /// <param name="mas7"></param>
        /// <param name="mas8"></param>
        /// <param name="mas9"></param>
        /// <returns></returns>
        private string ReadMaster2(
            string mas1,
            string mas2,
            string mas3,
            string mas4,
            string mas5,
            string mas6,
            string mas7,
            string mas8,
            string mas9)
        {
            // Each master loads in its own try, so one missing file does not stop the others.
            // Every failure appends a line to the returned text, and an empty result means all
            // nine loaded. The parameters shadow the fields, and Make passes the fields
            // themselves.
            string ret = "";
            try
            {
                recmaster_s = new RecDnInfo.RecdnMaster(mas1, 0);
            }
            catch
            {
                ret += "診療行為マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_m = new RecDnInfo.RecdnMaster(mas2, 1);
            }
            catch
            {
                ret += "調剤行為マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_b = new RecDnInfo.RecdnMaster(mas3, 2);
            }
            catch
            {
                ret += "傷病名マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_y = new RecDnInfo.RecdnMaster(mas4, 3);
            }
            catch
            {
                ret += "医薬品マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_t = new RecDnInfo.RecdnMaster(mas5, 4);
            }
            catch
            {
                ret += "特定機材マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_z = new RecDnInfo.RecdnMaster(mas6, 5);
            }
            catch
            {
                ret += "修飾語マスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_c = new RecDnInfo.RecdnMaster(mas7, 6);
            }
            catch
            {
                ret += "コメントマスタが見つかりませんでした。\n";
            }
            try
            {
                recmaster_h = new RecDnInfo.RecdnMaster(mas8, 7);
            }
            catch
            {
                ret += "診療行為マスタ（廃止分）が見つかりませんでした。\n";
            }
            try
            {
                recmaster_i = new RecDnInfo.RecdnMaster(mas9, 7);
            }
            catch
            {
                ret += "医薬品マスタ（廃止分）が見つかりませんでした。\n";
            }
            return ret;
        }

        /// <summary>
        /// (8 政府マスタ対応版) 
        /// レセ電フォルダ内の OLEデータベース（政府用） から マスタ取得する。
        /// </summary>
        /// <param name="cvisit"></param>
        /// <returns></returns>
        public string ReadMasterOlemasDbf2(int cvisit)
        {
            // 複数回だと重くなることを考慮し、常駐させておく。
            if (drsutil == null)
                drsutil = new DrsUtil();

            string ret = "";
            string mastertype;

            // マスタ ロード先。
            recmaster_s = new RecDnInfo.RecdnMaster();//診療行為マスタ
            // Each master filled from the government pool starts empty on every call, so repeated
            // calls do not mix entries from different dates.
            recmaster_m = new RecDnInfo.RecdnMaster();//調剤行為マスタ
            recmaster_b = new RecDnInfo.RecdnMaster();//傷病名マスタ
            recmaster_y = new RecDnInfo.RecdnMaster();//医薬品マスタ
            recmaster_t = new RecDnInfo.RecdnMaster();//特定機材マスタ
            recmaster_z = new RecDnInfo.RecdnMaster();//修飾語マスタ
            recmaster_c = new RecDnInfo.RecdnMaster();//コメントマスタ


            OleMasVerGovernment.LateBindComObj dbMain;
            OleMasVerGovernment.LateBindComObj masVer = null;
            OleMasVerGovernment.LateBindComObj pool = null;

            string ctrlName = "DrsOleMasVerGovMaster";


            // めんどくさいけど遅延バインドで作らないといけないですね。
            object obj = Interaction.CreateObject("OLEMAS32.DrsOleDbMain");
            // The DrsOleDbMain object is created by ProgID at run time and then asked to create
            // the DrsOleMasVerGovMaster control. All later calls go through LateBindComObj by
            // member name.
            dbMain = new OleMasVerGovernment.LateBindComObj(obj);
            object obj2 = dbMain.InvokeMethod("CreateObject", ctrlName);
            if (obj2 != null)
            {
                masVer = new OleMasVerGovernment.LateBindComObj(obj2);
            }

            if (masVer == null)
            {
                // This non-empty text makes Make fall back to the file masters.
                return "masver == null";
            }

            // 1：検索年月の設定。
            obj2 = masVer.InvokeMethod("GetPool", cvisit);
            // GetPool selects the pool for cvisit. A null result makes this method return "pool ==
            // null".
            if (obj2 != null)
            {
                pool = new OleMasVerGovernment.LateBindComObj(obj2);
            }

            // 2：プールから MasterRecord 引き出し
            // プールから レコード数を調べて、ほとんど全部のマスタのコードを引き出す。
            // CombinedFields に ','で区切った codeStr が複数入ると思われる。
            if (pool != null)
            {
                // Record count and the pool's own date range; the range is stored in fields for
                // WithinRangeCvisit2.
                int count = (int)pool.InvokeMethod("GetRecordNumInBuf");
                startCvisit = (int)pool.GetProperty("StartDate");
                endCvisit = (int)pool.GetProperty("EndDate");

                for (int i = 0; i < count; i++)
                {
                    // Get takes a 16-bit index, so the loop counter is narrowed to ushort.
                    ushort i16 = (ushort)i;
                    OleMasVerGovernment.LateBindComObj poolmaster = new OleMasVerGovernment.LateBindComObj(pool.InvokeMethod("Get", i16));
                    string dencd = (string)poolmaster.GetProperty("Dencd"); ;
                    int kigen = (int)poolmaster.GetProperty("Kigen");
                    string[] records = ((string)poolmaster.GetProperty("CombinedFields")).Split(',');
                    // Records whose Dencd is "0" are skipped before any range test.
                    if (dencd == "0")
                        continue;
                    // Only entries whose validity period covers cvisit are kept, so each master
                    // holds the version valid for that date.
                    if (WithinRangeCvisit2((uint)kigen, cvisit))
                    {

                        mastertype = records[1];  // S=>診療行為, Y=>医薬品, etc
                        // The first and last characters around the kind letter are stripped; for
                        // example, a quoted "S" becomes S. This needs at least two characters.
                        mastertype = mastertype.Remove(0, 1);
                        mastertype = mastertype.Remove(mastertype.Length - 1, 1);
                        // Kind letters not listed are ignored. The number passed with each kind
                        // matches the kind index used by ReadMaster2.
                        switch (mastertype)
                        {
                            case "S": recmaster_s.AddMasterRec(records, 0); break;
                            case "M": recmaster_m.AddMasterRec(records, 1); break;
                            case "B": recmaster_b.AddMasterRec(records, 2); break;
                            case "Y": recmaster_y.AddMasterRec(records, 3); break;
                            case "T": recmaster_t.AddMasterRec(records, 4); break;
                            case "Z": recmaster_z.AddMasterRec(records, 5); break;
                            case "C": recmaster_c.AddMasterRec(records, 6); break;
                            default: break;
                        }


                    }
                }
            }
            else
            {
                ret = "pool == null";
            }


            return ret;

        }

        // 該当日が政府開始日から終了日までの間かの確認
        public bool WithinRangeCvisit2(uint kikan, int targetCvisit)
        {
            int startCvisit;
            int endCvisit;
            // The period bounds are decoded from the packed kikan, and both bounds are inclusive.
            FromKigenToCvisit2(kikan, out startCvisit, out endCvisit);
            // A zero end means the record has no end date. In that case both start and end come
            // from the pool's range, discarding any decoded start. For example, 0x00050000 decodes
            // a start but its end is 0, so the pool's StartDate..EndDate is used.
            if (endCvisit == 0)
            {
                startCvisit = this.startCvisit;
            }
            if (endCvisit == 0)
            {
                endCvisit = this.endCvisit;
            }
            // With a decoded end but a zero high half, start stays 0 and any target up to the end
            // passes.
            if (startCvisit <= targetCvisit && targetCvisit <= endCvisit)
                return true;

            return false;
        }

        public void FromKigenToCvisit2(uint ku_kigen, out int startCvisit, out int endCvisit)
        {
            startCvisit = 0;
            endCvisit = 0;
            // For example, 0x00120034 gives sKigen 0x0012 and eKigen 0x0034; a half that is 0
            // leaves its bound at 0.
            int sKigen = (int)(ku_kigen >> 16);   // [上位2バイト] 日付=>periodStartFrom1980Cvisit
            int eKigen = (int)ku_kigen & 0xFFFF; // [下位2バイト] 終了日付=>periodEndFrom1980Cvisit
            int year;
            int month;
            int day;
            if (sKigen != 0)
            {
                // Each nonzero half is turned into a calendar date through drsutil and then into a
                // cvisit value with make_cvisit.
                drsutil.fromKIGEN(sKigen, out year, out month, out day);
                DateTime dt = new DateTime(year, month, day);
                startCvisit = RecDnInfo.make_cvisit(dt);
            }
            if (eKigen != 0)
            {
                drsutil.fromKIGEN(eKigen, out year, out month, out day);
                DateTime dt = new DateTime(year, month, day);
                endCvisit = RecDnInfo.make_cvisit(dt) + 7;// 最終週延長対応（7日足すだけ？？）
            }
            return;
        }


    }
}
