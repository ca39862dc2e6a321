/*
 * Exposes a COM-visible API over an XmlManager that the constructor builds with a shared list of
 * OnLineInfo entries. Callers load entries, ask XmlManager to write request XML, and then start an
 * import thread that reads the result XML back into the same entries. Callers then read results by
 * index. Import methods come in two forms: one posts to the window handle stored by
 * SetMessageInfo, and the CS form calls a supplied OnLineSKEventHandler. A few import methods
 * block on a semaphore until Reference_Result sees a final status code. Errors are kept in a pool
 * whose slots line up with entry indexes, and the Multi results live in two separate lists filled
 * by the ReadMulti methods. Date strings are parsed into inclusive DateTime bounds before they
 * reach XmlManager or the folder cleanup routine.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;
using System.Runtime.InteropServices;

namespace OnLineSK
{
    [ComVisible(true),
    Guid("4068E5C0-63A6-4c55-92DA-DFAA4C533CA1"),
    ClassInterface(ClassInterfaceType.None),
    ComDefaultInterface(typeof(IOnlineSKBase))]
    public class OnLineSKBase : IOnlineSKBase
    {
        //  これインスタンスメソッドにするにはスレッドセーフなメソッドでないとだめ。
        private static int netID; //  ネットワーク種別ID
                 /// <summary>
                 /// Static like netID: SetIryoukikanBango on any instance changes what the static
                 /// IryoukikanBango property returns for all instances.
                 /// </summary>
                 private static string iryoukikanBango; //  医療機関番号
        /// <summary>
        /// Static with a default of 5 until SetIkkatsuRetryTime replaces it; the setter names its
        /// parameter second.
        /// </summary>
        private static int ikkatsuRetryTime = 5;

        /// <summary>
        /// Created in the constructor with this instance and the same oliArr object; every export,
        /// import thread, folder setting and PDF call goes through it.
        /// </summary>
        private XmlManager xm;
        /// <summary>
        /// Entries addressed by the nIndex arguments of the public methods; each entry's OrgLoc
        /// holds the index of the entry it was added with, and this field is never reassigned, so
        /// Clear/Add/Insert/RemoveAt all act on the list object handed to XmlManager.
        /// </summary>
        protected OnLineInfoArray oliArr = new OnLineInfoArray();
        /// <summary>
        /// Filled only by ReadMultiUploadResult, which clears it first; the GetMultiUploadResult*
        /// methods index into it with 0-based bounds.
        /// </summary>
        protected List<IkkatsuUploadResult> aIkkatsuUploadResult = new List<IkkatsuUploadResult>();
        /// <summary>
        /// Filled only by ReadMultiDownloadResult, which clears it first; read by the
        /// GetMultiDownloadResult* methods and GetMultiDownloadResultInfo2.
        /// </summary>
        protected List<IkkatsuDownloadResult> aIkkatsuDownloadResult = new List<IkkatsuDownloadResult>();
        /// <summary>
        /// Stays IntPtr.Zero until SetMessageInfo runs; the non-CS import methods pass it to
        /// MakeImportThread as the notification target.
        /// </summary>
        private IntPtr SChWnd = IntPtr.Zero;
        /// <summary>
        /// Replaced with a fresh Semaphore(0, 1) before each blocking import, so a release left
        /// over from an earlier call cannot satisfy the next wait.
        /// </summary>
        private Semaphore semReference;
        /// <summary>
        /// Read by GetErrorMsg and GetErrorMsgCount; a null slot means no error for that index.
        /// Rebuilt by the yakuzai/tokuteikenshin imports and ImportMultiResultXml, padded by
        /// SetError, and emptied by ClearError.
        /// </summary>
        private List<IError> errorPool = new List<IError>();
        /// <summary>
        /// Holds default(DateTime), 0001-01-01, until SetShikakuKakuninbi is called.
        /// </summary>
        private DateTime shikakuKakuninbi = new DateTime();   //  資格確認日
        /// <summary>
        /// Only stored here and exposed through DifferenceMode; this class does not otherwise
        /// branch on it.
        /// </summary>
        private int differenceMode;     //  差分取得モード
        /// <summary>
        /// Written together with Util.SetComparMode by SetCompareMode, so the copy here and the one
        /// in Util stay equal.
        /// </summary>
        private int compareMode;    //  比較モード
        /// <summary>
        /// Zero until SetReqMedicalTreatment runs; passed unchanged into the yakuzai and
        /// tokuteikenshin export calls.
        /// </summary>
        private int ReqMedicalTreatmentFlag;

        /// <summary>
        /// XmlManager receives both oliArr and this, so it must be built before any other method
        /// touches xm.
        /// </summary>
        public OnLineSKBase()
        {
            //  インスタンスを作ったらすぐにやらないとダメ。
            xm = new XmlManager(oliArr, this);
        }

        #region IOnlineSKBase メンバ

        public void SetMessageInfo(IntPtr hPosted, uint nUserMessage, ushort nClientId)
        {
            // Hands the handle, message number and client id to XmlManager, and keeps the handle
            // so later import calls can pass it as the notification target.
            xm.SetMessageInfo(hPosted, nUserMessage, nClientId);
            SChWnd = hPosted;
        }


        //  全健保情報のクリア
        public void ClearAllHoken()
        {
            // Empties the entry list and XmlManager's cache in the same call; afterward every
            // index-based getter takes its out-of-range path until entries are added again.
            oliArr.Clear();
            xm.ClearCache();
        }


        //  レセコンから健保情報をセットする場合
        public int AddHokenStr(String strPebuf, String strHobuf)
        {
            // The entry gets this instance so it can use shared settings; after the Add its OrgLoc
            // is set to its own index, which starts a new group for GetSamePatientList. For
            // example, with two entries present, the new one lands at index 2, gets OrgLoc 2, and
            // 2 is returned.
            OnLineInfo oli = new OnLineInfo(this);

            oli.SetHokenStr(strPebuf, strHobuf);
            oliArr.Add(oli);
            oli.OrgLoc = oliArr.Count - 1;
            return oliArr.Count - 1;
        }


        //  レセコンから健保情報をセットする場合
        public int SetHokenStr(int Index, String strPebuf, String strHobuf)
        {
            // Unlike most accessors here, this check rejects only indexes below 0 or at/after
            // Count, returning -1; on success it returns the same index it was given.
            if ((Index < 0) || (Index >= oliArr.Count))
            {
                return -1;
            }

            oliArr[Index].SetHokenStr(strPebuf, strHobuf);
            return Index;
        }


        /// <summary>
        /// Same flow as AddHokenStr, but it takes the structured PERB/HOBUF pair instead of
        /// strings: append, set OrgLoc to the new index, and return that index.
        /// </summary>
        public int AddHoken(PERB person, HOBUF hobuf)
        {
            OnLineInfo oli = new OnLineInfo(this);

            oli.SetHoken(person, hobuf);
            oliArr.Add(oli);
            oli.OrgLoc = oliArr.Count - 1;
            return oliArr.Count - 1;
        }


        public int GetHokenCount()
        {
            // A list holding just one entry flagged NotHitFlag is reported as empty, returning 0.
            // With two or more entries the raw Count is returned, even if some of them are
            // flagged.
            if ((oliArr.Count == 1) && (oliArr[0].NotHitFlag))
            {
                return 0;
            }
            return oliArr.Count;
        }

        //  照会要求Xml出力＆照会要求送信
        public void ExportShikakuRequestXml(int nIndex)
        {
            Logger.LogOut("ExportShikakuRequestXml nIndex=" + nIndex.ToString());
            // Indexes at or past Count return silently without logging a failure or sending
            // anything.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            if (nIndex == -1)
            {   //  最初のひとつだけ
                // -1 passes the whole list to the list overload of ExportAndReadyXml, which
                // decides which entries go into the request.
                xm.ExportAndReadyXml(oliArr);
            }
            else
            {   //  引数で指定されたものだけ
                // Any other valid index sends only that single entry through the single-entry
                // overload.
                xm.ExportAndReadyXml(oliArr[nIndex]);
            }
        }


        //  (健保照会結果XmlのThreadを作る)
        //  結果要求Xml生成＆結果要求送信＆Thread作成
        public int ImportShikakuResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportShikakuRequestXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // Forces non-OCR mode before the thread starts; the OCR import methods set it to true.
            // The Itakusaki, MultiDownload, Homon and Online imports do not touch it, so they run
            // with whichever mode was set last.
            xm.SetOCRMode(false);
            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        /// <summary>
        /// CS form: the handler replaces the window handle, and IntPtr.Zero is passed so no window
        /// message target is given to the thread.
        /// </summary>
        public int ImportShikakuResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportShikakuRequestXmlCS msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            xm.SetOCRMode(false);
            return xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        /// <summary>
        /// Returns null for an index at or past Count; the yakuzai and tokuteikenshin variants
        /// return "" in that case.
        /// </summary>
        public string GetShikakuResultXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return null;
            return oliArr[nIndex].ResultXml;
        }

        /// <summary>
        /// Gives the path recorded on the entry; it does not check whether the file exists.
        /// </summary>
        public string GetShikakuResultXmlFileName(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return null;

            return oliArr[nIndex].ResultXmlFile;
        }

        /// <summary>
        /// Returns 1 both when the file was deleted and when it was not there, and 0 for an
        /// out-of-range index or when File.Delete throws. The entry itself stays in the list.
        /// </summary>
        public int DeleteShikakuResultXmlFile(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;

            OnLineInfo oli = oliArr[nIndex];
            if (System.IO.File.Exists(oli.ResultXmlFile))
            {
                try
                {
                    System.IO.File.Delete(oli.ResultXmlFile);
                }
                catch (System.Exception)
                {
                    return 0;
                }
            }
            return 1;
        }

        /// <summary>
        /// Bounds are checked against errorPool, not oliArr, so the two counts can differ. The
        /// return codes are -1 for out of range, 1 for a null slot or empty code (with the ref
        /// strings left untouched), and 9 when both strings were filled.
        /// </summary>
        public int GetErrorMsg(int nIndex, ref string pnErrorCode, ref string pnErrorMsg)
        {
            if ((nIndex < -1) || (nIndex >= this.errorPool.Count))
                return -1;

            if (errorPool[nIndex] == null)
                return 1;
            if (String.IsNullOrEmpty(errorPool[nIndex].ErrorCode))
                return 1;

            // 気混乱するのでメンバだけを読むのは廃止、常にErrorPoolからの取得とする。
            pnErrorCode = errorPool[nIndex].ErrorCode;
            pnErrorMsg = errorPool[nIndex].ErrorMessage;
            return 9;
        }

        //  健保情報の問合わせ
        public void GetHokenStr(int nIndex, ref String pstrPebuf, ref String pstrHobuf)
        {
            // Out-of-range indexes leave both ref strings exactly as the caller passed them.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            oliArr[nIndex].GetHokenStr(ref pstrPebuf, ref pstrHobuf);
        }

        /// <summary>
        /// Same as GetHokenStr, but it fills the structured PERB and HOBUF.
        /// </summary>
        public void GetHoken(int nIndex, ref PERB perb, ref HOBUF hobuf)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;

            oliArr[nIndex].GetHoken(ref perb, ref hobuf);
        }

        /// <summary>
        /// The result code is both written to pnResult and returned, so a caller can use either; -1
        /// means the index was out of range.
        /// </summary>
        public int GetShikakuResult(int nIndex, ref int pnResult, ref String pstrReason, ref int pnChange)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return -1;
            pnResult = oliArr[nIndex].Result;
            pstrReason = oliArr[nIndex].Reason;
            pnChange = oliArr[nIndex].Changed;
            return oliArr[nIndex].Result;
        }


        //  XMLに含まれていた照合情報のみ返す
        public String GetReference(int nIndex)
        {
            // Returns null for out-of-range indexes; otherwise it returns the entry's
            // ReferenceUpdate string, which SetReference can overwrite.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return null;
            else
                return oliArr[nIndex].ReferenceUpdate;
        }


        //  XMLに含まれていた照合情報のみ設定する
        public void SetReference(int nIndex, String strRef)
        {
            // Overwrites only ReferenceUpdate on the entry; nothing is sent until
            // RegisterHokenReference runs.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;

            oliArr[nIndex].ReferenceUpdate = strRef;
        }


        //  照合情報確定要求書Xmlを作成し送信、結果送信Xmlを受け取る
        public int RegisterHokenReference(int nIndex, int msec, int nDelete)
        {
            // Returns 0 on every path, including success, so the outcome reaches the caller only
            // through the messages sent to SChWnd.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;


            bool bRet = false;

            if (nIndex == -1)
            {
                // -1 sends the whole list; a null handler is given because this form reports
                // through the window handle.
                bRet = xm.ExportAndReadyXmlReference(oliArr, null);
            }
            else
            {
                bRet = xm.ExportAndReadyXmlReference(oliArr[nIndex], null);
            }

            // The import thread starts only if XmlManager prepared the request; otherwise the
            // method returns without waiting.
            if (bRet)
            {
                // The semaphore must exist before MakeImportThread starts, because the thread may
                // call Reference_Result at once.
                this.semReference = new Semaphore(0, 1);
                xm.MakeImportThread(msec, nDelete, new OnLineSKEventHandler(this.Reference_Result), SChWnd);

                // Blocks the caller for up to msec milliseconds. With msec 0 the wait returns
                // immediately, and -1 waits without a limit.
                bool bAcquired = this.semReference.WaitOne(msec);
                if (!bAcquired)
                {
                    // If no final status arrived in time, the client gets XML_TIMEOUT through
                    // XmlManager; the import thread itself is not stopped here.
                    xm.SendMsgToClient(XmlManager.XML_TIMEOUT, "タイムアウト");
                }
            }

            return 0;
        }

        /// <summary>
        /// Used as the handler by the blocking imports. Only XML_TIMEOUT, XML_RESULTOK and
        /// XML_RESULTNG wake the waiting caller; any other lparam is ignored.
        /// </summary>
        public void Reference_Result(int wparam, int lparam, string msg)
        {
            if ((lparam == XmlManager.XML_TIMEOUT) || (lparam == XmlManager.XML_RESULTOK) || (lparam == XmlManager.XML_RESULTNG))
            {
                this.semReference.Release();
            }
        }

        /// <summary>
        /// Non-blocking form: the supplied handler goes to both the export and the import thread,
        /// and the method returns 0 as soon as the thread is started.
        /// </summary>
        public int RegisterHokenReferenceCS(int nIndex, int msec, int nDelete, OnLineSKEventHandler handler)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;

            bool bRet = false;

            if (nIndex == -1)
            {
                bRet = xm.ExportAndReadyXmlReference(oliArr, handler);
            }
            else
            {
                bRet = xm.ExportAndReadyXmlReference(oliArr[nIndex], handler);
            }

            if (bRet)
            {
                xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
            }

            return 0;
        }


        //  Stop
        public void StopWaitResultXml()
        {
            // Asks XmlManager to end its import thread; use this to stop a wait started by any of
            // the Import methods.
            xm.EndThread();
        }

        //  XML出力フォルダを設定する
        public void SetXmlFolder(String strRequestFolder, String strResultFolder)
        {
            // Trailing backslashes are removed so the stored folders have no final separator. A
            // null argument throws at TrimEnd.
            xm.SetXmlFolder(strRequestFolder.TrimEnd('\\'), strResultFolder.TrimEnd('\\'));
        }

        // 顔認証データ取り込み用フォルダを設定する --2012.04.06
        public void SetFaceXmlFolder(String strResultFolder)
        {
            // Trailing backslashes are removed before the folder is stored, as in SetXmlFolder.
            xm.SetFaceXmlFolder(strResultFolder.TrimEnd('\\'));
        }

        /// <summary>
        /// Static getter over a static field, readable without an instance; the value is whatever
        /// the last SetNetID call on any instance stored.
        /// </summary>
        public static int NetID
        {
            get { return netID; }
        }


        /// <summary>
        /// Writes the static field, so the value applies to every OnLineSKBase in the process, not
        /// only this one.
        /// </summary>
        public void SetNetID(int netID)
        {
            OnLineSKBase.netID = netID;
        }

        /// <summary>
        /// Static read of the shared number; it stays null until some instance calls
        /// SetIryoukikanBango.
        /// </summary>
        public static String IryoukikanBango
        {
            get
            {
                return iryoukikanBango;
            }
        }


        //  医療機関番号設定
        public void SetIryoukikanBango(String iryoukikanBango)
        {
            // Writes the static field through the class name, because the parameter has the same
            // name as the field.
            OnLineSKBase.iryoukikanBango = iryoukikanBango;
        }


        //  資格確認日
        public DateTime ShikakuKakuninbi
        {
            // Returns default(DateTime) until the setter runs.
            get { return shikakuKakuninbi; }
        }

        //  資格確認日を設定する
        public void SetShikakuKakuninbi(int year, int month, int day)
        {
            // An impossible date such as month 13 throws ArgumentOutOfRangeException from
            // DateTime, and the exception is not caught here.
            shikakuKakuninbi = new DateTime(year, month, day);
        }


        //  確認結果テキストを取得する
        public String GetKakuninResultText(int nIndex, int nMode)
        {
            // Returns "" for an out-of-range index; otherwise the entry builds the text for the
            // given nMode.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";
            return oliArr[nIndex].MakeKakuninResultText(nMode);
        }

        #endregion

        #region ---顔認証＆OCR対応で急遽追加した関数---

        /// <summary>
        /// OnLineInfoクラスのオブジェクトを返します。
        /// </summary>
        /// <param name="index"></param>
        /// <returns>OnLineInfoのオブジェクトです。</returns>
        public OnLineInfo GetOnLineInfo(int index)
        {
            // Has no bounds check, so the index goes straight to the list indexer.
            return oliArr[index];
        }

        /// <summary>
        /// OnLineInfoクラスのオブジェクトを追加します。
        /// </summary>
        /// <param name="oli">追加するOnLineInfoです。</param>
        public void AddHoken(OnLineInfo oli)
        {
            // Returns nothing; the new entry's index is Count - 1 right after the call, and that
            // value is also stored as its OrgLoc.
            oliArr.Add(oli);
            oli.OrgLoc = oliArr.Count - 1;
        }

        /// <summary>
        /// 初期化していないので使わないほうがよいかも。
        /// </summary>
        /// <param name="second"></param>
        public void SetIkkatsuRetryTime(int second)
        {
            // Changes the static value seen by every instance.
            ikkatsuRetryTime = second;
        }

        public static int IkkatsuRetryTime
        {
            get { return ikkatsuRetryTime; }
        }

        /// <summary>
        /// エラーメッセージを表示する(1)か、しない(0)かを指定する。
        /// 他はダメ。
        /// </summary>
        /// <param name="value"></param>
        public void ShowErrMsg(int value)
        {
            // Any nonzero value turns dialogs on; only 0 turns them off.
            if (value != 0)
            {
                Logger.ShowDialog = true;
            }
            else
            {
                Logger.ShowDialog = false;
            }
        }

        #endregion ---顔認証＆OCR対応で急遽追加した関数---

        #region ---薬剤、特定健診対応で急遽追加した関数---

        /// <summary>
        /// 薬剤、特定健診照会要求対象期間の設定
        /// 範囲指定を行うがControlChar.FS以外の場合は無視される。
        /// </summary>
        /// <param name="nIndex">インデックスです。－１の場合はすべて</param>
        /// <param name="StartYear">開始年、ゼロの場合は指定しない。</param>
        /// <param name="StartMonth">開始月</param>
        /// <param name="StartDay">開始日</param>
        /// <param name="EndYear">終了年、ゼロの場合は指定しない。</param>
        /// <param name="EndMonth">終了月</param>
        /// <param name="EndDay">終了日</param>
        /// <param name="LastYear">初回終了年、ゼロの場合は指定しない。</param>
        /// <param name="LastMonth">初回終了月</param>
        /// <param name="LastDay">初回終了日</param>
        public void SetYakuzaiKikan(int nIndex, int StartYear, int StartMonth, int StartDay, int EndYear, int EndMonth, int EndDay, int LastYear, int LastMonth, int LastDay)
        {
            // Indexes at or past Count are ignored silently.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;

            try
            {
                // A year of 1900 or below, including 0, leaves the existing YJStart unchanged.
                if (StartYear > 1900)
                {
                    oliArr[nIndex].YJStart = new DateTime(StartYear, StartMonth, StartDay);
                }
                // Same rule for YJEnd: a year of 1900 or below keeps the previous value.
                if (EndYear > 1900)
                {
                    oliArr[nIndex].YJEnd = new DateTime(EndYear, EndMonth, EndDay);
                }
                // Same rule for YJLast: a year of 1900 or below keeps the previous value.
                if (LastYear > 1900)
                {
                    oliArr[nIndex].YJLast = new DateTime(LastYear, LastMonth, LastDay);
                }
            }
            catch (System.Exception ex)
            {
                // An impossible date shows its message in a message box. Dates assigned before the
                // failing one keep their new values: for example, a valid start with end month 13
                // sets YJStart but not YJEnd or YJLast.
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }

        }

        //  薬剤情報、特定健診情報共通処理
        //  照会要求Xml出力＆照会要求送信
        public void ExportYakuzaiRequestXml(int nIndex, int nKind)
        {
            Logger.LogOut("ExportYakuzaiRequestXml nIndex=" + nIndex.ToString());
            // Out-of-range indexes return without logging a failure.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // Unlike ExportShikakuRequestXml, -1 sends nothing here; only a single explicit entry
            // can be exported.
            if (nIndex == -1)
            {   //  最初のひとつだけ
                return;
            }
            else
            {   //  引数で指定されたものだけ
                // Passes the flag stored by SetReqMedicalTreatment along with nKind.
                xm.ExportAndReadyXmlYakuzai(oliArr[nIndex], nKind, this.ReqMedicalTreatmentFlag);
            }
        }


        //  (健保照会結果XmlのThreadを作る)
        //  結果要求Xml生成＆結果要求送信＆Thread作成
        public void ImportYakuzaiResultXml(int msec, int nDelete)
        {
            // Blocking import: a fresh semaphore is created, the thread reports through
            // Reference_Result, and the caller waits up to msec.
            this.semReference = new Semaphore(0, 1);
            xm.MakeImportThread(msec, nDelete, new OnLineSKEventHandler(this.Reference_Result), SChWnd);
            bool bAcquired = this.semReference.WaitOne(msec);

            if (!bAcquired)
            {
                xm.SendMsgToClient(XmlManager.XML_TIMEOUT, "タイムアウト");
            }


            // After the wait, whether or not it timed out, the error pool is rebuilt with one slot
            // per entry in list order, so GetErrorMsg(i) reads entry i. Each OnLineInfo is stored
            // as its own IError.
            this.errorPool.Clear();
            foreach (OnLineInfo ol in this.oliArr)
            {
                this.errorPool.Add(ol);
            }
        }

        /// <summary>
        /// Same lookup as GetShikakuResultXml, but it returns "" rather than null for an index at
        /// or past Count.
        /// </summary>
        public String GetYakuzaiResultXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";
            return oliArr[nIndex].ResultXml;
        }

        /// <summary>
        /// Returns "" for an index at or past Count; otherwise it returns the stored path without
        /// checking the file.
        /// </summary>
        public String GetYakuzaiResultXmlFileName(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";

            return oliArr[nIndex].ResultXmlFile;
        }


        //  Xmlファイルで何にもしないバージョン
        public int DeleteYakuzaiResultXmlFile(int nIndex)
        {
            // Despite its name, this touches no file: it removes the entry from the list. Later
            // entries shift down by one index, and their OrgLoc values stay as they were.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return -1;

            oliArr.RemoveAt(nIndex);

            return 0;
        }


        //  薬剤情報、特定健診情報共通処理
        //  照会要求Xml出力＆照会要求送信
        public void ExportTokuteikenshinRequestXml(int nIndex, int nKind)
        {
            Logger.LogOut("ExportTokuteikenshinRequestXml nIndex=" + nIndex.ToString());
            // Same guard as ExportYakuzaiRequestXml: indexes at or past Count return silently.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // -1 sends nothing here as well; only an explicit index is exported.
            if (nIndex == -1)
            {   //  最初のひとつだけ
                return;
            }
            else
            {   //  引数で指定されたものだけ
                // Uses the tokuteikenshin export with nKind and the stored
                // ReqMedicalTreatmentFlag.
                xm.ExportAndReadyXmlTokuteikenshin(oliArr[nIndex], nKind, this.ReqMedicalTreatmentFlag);
            }
        }


        //  (健保照会結果XmlのThreadを作る)
        //  結果要求Xml生成＆結果要求送信＆Thread作成
        public void ImportTokuteikenshinResultXml(int msec, int nDelete)
        {
            // Same blocking pattern as ImportYakuzaiResultXml: fresh semaphore, Reference_Result
            // as the handler, and a wait of up to msec.
            this.semReference = new Semaphore(0, 1);
            xm.MakeImportThread(msec, nDelete, new OnLineSKEventHandler(this.Reference_Result), SChWnd);
            bool bAcquired = this.semReference.WaitOne(msec);

            if (!bAcquired)
            {
                xm.SendMsgToClient(XmlManager.XML_TIMEOUT, "タイムアウト");
            }


            // The error pool is rebuilt with one slot per entry in list order after the wait,
            // whether or not it timed out.
            this.errorPool.Clear();
            foreach (OnLineInfo ol in this.oliArr)
            {
                this.errorPool.Add(ol);
            }
        }

        /// <summary>
        /// Returns "" for an index at or past Count.
        /// </summary>
        public String GetTokuteikenshinResultXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";
            return oliArr[nIndex].ResultXml;
        }

        /// <summary>
        /// Returns "" for an index at or past Count; otherwise it returns the stored path.
        /// </summary>
        public String GetTokuteikenshinResultXmlFileName(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";

            return oliArr[nIndex].ResultXmlFile;
        }


        //  Xmlファイルで何にもしないバージョン
        public int DeleteTokuteikenshinResultXmlFile(int nIndex)
        {
            // Removes the entry only and deletes no file; later entries move down one index.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return -1;

            oliArr.RemoveAt(nIndex);

            return 0;
        }
        #endregion ---薬剤、特定健診対応で急遽追加した関数---

        #region ---今度はCom貫通対応で急遽追加した関数---

        /// <summary>
        /// Returns the constant 1 and does no setup; XmlManager is already created by the
        /// constructor.
        /// </summary>
        public int Init()
        {
            return 1;
        }
        public void Exit()
        {
        }

        /// <summary>
        /// Parses "y/m/d h:m:s" text in which each part after the year may be left off. Missing
        /// parts take the defaults set below: the earliest value for a start, the latest for an
        /// end. For example, an end of "2024/2" gives 2024-02-29 23:59:59.9999999, and a start of
        /// "2024/2" gives 2024-02-01 00:00:00.
        /// </summary>
        private bool ParseStartKikan(string str, ref DateTime dt, bool isStart)
        {
            int year;
            int month;
            int day;
            int hour;
            int min;
            int sec;

            // Defaults are 1900-01-01 00:00:00 for a start and 2100-12-31 23:59:59 for an end; any
            // part the string supplies replaces them.
            if (isStart)
            {
                year = 1900;
                month = 1;
                day = 1;
                hour = 0;
                min = 0;
                sec = 0;

            }
            else
            {
                year = 2100;
                month = 12;
                day = 31;
                hour = 23;
                min = 59;
                sec = 59;
            }

            // String.Split always returns at least one element, so the date part is always
            // present; text after the first space is read as the time.
            string[] dateTime = str.Split(' ');
            string[] date;

            if (dateTime.Length >= 1)
            {
                date = dateTime[0].Split('/');
                if (date.Length >= 1)
                {
                    // 年指定があるときセット
                    if (!Int32.TryParse(date[0], out year))
                    {
                        return false;
                    }

                    // 月指定があるときセット
                    if (date.Length >= 2)
                    {
                        if (!Int32.TryParse(date[1], out month))
                        {
                            return false;
                        }
                    }

                    // 日付があるときはセット
                    if (date.Length < 3)
                    {
                        // When the day is missing, an end date gets the last day of its month: the
                        // first of the month, plus one month, minus one day. For example, 2023/2
                        // becomes 28 and 2024/2 becomes 29.
                        if (!isStart)
                        {   //  終了の場合指定の月末
                            DateTime dtTemp = new DateTime(year, month, 1);
                            DateTime dtTemp2 = dtTemp.AddMonths(1);
                            DateTime dtTemp3 = dtTemp2.AddDays(-1);
                            day = dtTemp3.Day;
                        }
                    }
                    else
                    {
                        if (!Int32.TryParse(date[2], out day))
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    return false;
                }

                // 時間はあるときセット
                if (dateTime.Length >= 2)
                {
                    string[] time = dateTime[1].Split(':');
                    if (time.Length >= 1)
                    {
                        // 時間があるときセット
                        if (!Int32.TryParse(time[0], out hour))
                        {
                            return false;
                        }

                        // 分指定があるときセット
                        if (time.Length >= 2)
                        {
                            if (!Int32.TryParse(time[1], out min))
                            {
                                return false;
                            }

                            // 秒指定があるときセット
                            if (time.Length >= 3)
                            {
                                if (!Int32.TryParse(time[2], out sec))
                                {
                                    return false;
                                }
                            }
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            // Out-of-range numbers that passed TryParse, such as month 13, throw here from
            // DateTime instead of returning false.
            dt = new DateTime(year, month, day, hour, min, sec);
            if (!isStart)
            {
                // An end bound is moved to the last tick of its second, so a comparison with <=
                // includes the whole final second; for example, 23:59:59 becomes 23:59:59.9999999.
                dt = dt.AddSeconds(1).AddTicks(-1);
            }
            return true;

        }


        /// <summary>
        /// Parses compact digit text, yyyyMMddHHmmss, with trailing parts optional, by cutting it
        /// into two-character pieces. The first two pieces form the year, and the rest are month,
        /// day, hour, minute and second. For example, a start of "20240315" gives 2024-03-15
        /// 00:00:00, and an end of "202402" gives 2024-02-29 23:59:59.9999999.
        /// </summary>
        private bool ParseFaceTaishoKikan(string str, ref DateTime dt, bool isStart)
        {
            int year;
            int month;
            int day;
            int hour;
            int min;
            int sec;

            if (isStart)
            {
                year = 1900;
                month = 1;
                day = 1;
                hour = 0;
                min = 0;
                sec = 0;

            }
            else
            {
                year = 2100;
                month = 12;
                day = 31;
                hour = 23;
                min = 59;
                sec = 59;
            }

            string[] date;

            // The number of pieces is Length / 2 rounded down, so an odd final character is not
            // read: "2024031" yields only "20", "24" and "03".
            date = new string[str.Length / 2];
            for (int i = 0; i < date.Length; i++)
            {
                date[i] = str.Substring(i * 2, Math.Min(2, str.Length - i * 2));
            }

            // An empty string yields no pieces and skips all parsing, so dt receives the defaults
            // for the given mode.
            if (date.Length >= 1)
            {
                // 年指定があるときセット
                if (date.Length >= 2)
                {
                    // yyyymmのような書き方しかないのでそうする。
                    string strYear = date[0] + date[1];
                    // The year needs two pieces; text shorter than four characters reaches the
                    // else branch below and returns false.
                    if (!Int32.TryParse(strYear, out year))
                    {
                        return false;
                    }

                    // 月指定があるときセット
                    if (date.Length >= 3)
                    {
                        if (!Int32.TryParse(date[2], out month))
                        {
                            return false;
                        }
                    }

                    // 日付があるときはセット
                    if (date.Length < 4)
                    {
                        // When there is no day piece, an end date gets the last day of the month,
                        // as in ParseStartKikan. A year-only end such as "2024" keeps month 12 and
                        // gets day 31.
                        if (!isStart)
                        {   //  終了の場合指定の月末
                            DateTime dtTemp = new DateTime(year, month, 1);
                            DateTime dtTemp2 = dtTemp.AddMonths(1);
                            DateTime dtTemp3 = dtTemp2.AddDays(-1);
                            day = dtTemp3.Day;
                        }
                    }
                    else
                    {
                        if (!Int32.TryParse(date[3], out day))
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    return false;
                }

                // 時間はあるときセット
                if (date.Length >= 5)
                {
                    // 時間があるときセット
                    if (!Int32.TryParse(date[4], out hour))
                    {
                        return false;
                    }

                    // 分指定があるときセット
                    if (date.Length >= 6)
                    {
                        if (!Int32.TryParse(date[5], out min))
                        {
                            return false;
                        }

                        // 秒指定があるときセット
                        if (date.Length >= 7)
                        {
                            if (!Int32.TryParse(date[6], out sec))
                            {
                                return false;
                            }
                        }
                    }
                }
            }
            // Values that parsed but are out of range, such as month "13" or day "32", throw here;
            // the public callers catch this where they have a try block.
            dt = new DateTime(year, month, day, hour, min, sec);
            if (!isStart)
            {
                // An end bound is stretched to the last tick of its second, so the whole final
                // second falls inside the range.
                dt = dt.AddSeconds(1).AddTicks(-1);
            }
            return true;

        }


        /// <summary>
        /// Empty or null strings keep the open defaults. Returns 0 when a string fails to parse or
        /// DateTime throws, and 1 after XmlManager has the range. The raw strings are passed on
        /// with the parsed dates.
        /// </summary>
        public int SetFaceTaishoKikan(string strStart, string strEnd)
        {
            DateTime dtStart = new DateTime(1900, 1, 1);
            // This default end is midnight at the start of 2100-12-31, while a parsed end is
            // pushed to the last tick of its day or second.
            DateTime dtEnd = new DateTime(2100, 12, 31);
            try
            {
                if (!String.IsNullOrEmpty(strStart) && !ParseFaceTaishoKikan(strStart, ref dtStart, true))
                {
                    return 0;
                }
                if (!String.IsNullOrEmpty(strEnd) && !ParseFaceTaishoKikan(strEnd, ref dtEnd, false))
                {
                    return 0;
                }
                xm.SetStartKikan(dtStart, dtEnd, strStart, strEnd);
            }
            catch (Exception)
            {
                return 0;
            }

            return 1;
        }


        public int SetYakuzaiXmlHozonFolder(string strYakuzaiFolder)
        {
            // Trailing backslashes are removed, and XmlManager's return value is passed straight
            // back to the caller.
            return xm.SetYakuzaiXmlHozonFolder(strYakuzaiFolder.TrimEnd('\\'));
        }


        public int SetTokuteikenshinXmlHozonFolder(string strKenshinFolder)
        {
            // Same trimming and pass-through as SetYakuzaiXmlHozonFolder, for the tokuteikenshin
            // folder.
            return xm.SetTokuteikenshinXmlHozonFolder(strKenshinFolder.TrimEnd('\\'));
        }


        /// <summary>
        /// Fills the outputs with empty strings and 0 whatever lPidnum is.
        /// </summary>
        public void GetYakuzaiXmlProp(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize)
        {
            pbstrFileName = "";
            pbstrUpdateTime = "";
            plSize = 0;
        }

        /// <summary>
        /// Like GetYakuzaiXmlProp, it returns empty strings and 0 for any lPidnum.
        /// </summary>
        public void GetTokuteikenshinXmlProp(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize)
        {
            pbstrFileName = "";
            pbstrUpdateTime = "";
            plSize = 0;
        }

        public void GetLastYakuzaiXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd)
        {
            // Passes straight through to XmlManager with the caller's ref strings.
            xm.GetLastYakuzaiXmlInfo(lPidnum, ref pstrStart, ref pstrEnd);
        }

        /// <summary>
        /// 限度額適用認定証提供区分の値を設定する。
        /// </summary>
        /// <param name="nIndex">インデックスです。ー1の場合はすべてのインデックスが対象です。</param>
        /// <param name="lTeikyoFlag">限度額適用認定証情報</param>
        public void SetGendogakutekiyoNinteishoTeikyo(int nIndex, int lTeikyoFlag)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;

            // GetGendogakutekiyoNinteishoTeikyo reads the property
            // GendogakutekiyoNinteishoTeikyo2, not the one written here.
            oliArr[nIndex].GendogakutekiyoNinteishoTeikyo = lTeikyoFlag;
        }

        public int SetYakuzaiPdfHozonFolder(string strYakuzaiFolder)
        {
            // Trims trailing backslashes and returns XmlManager's result.
            return xm.SetYakuzaiPdfHozonFolder(strYakuzaiFolder.TrimEnd('\\'));
        }


        public void GetYakuzaiPdfInfo(int lPidnum, ref string pstrUpdate)
        {
            // Passes false as the third argument to XmlManager with the caller's ref string.
            xm.GetYakuzaiPdfInfo(lPidnum, ref pstrUpdate, false);
        }

        public int OpenYakuzaiPdf(int lPidnum)
        {
            // Returns XmlManager's result unchanged.
            return xm.OpenYakuzaiPdf(lPidnum);
        }


        public int SetTokuteikenshinPdfHozonFolder(string strTokuteikenshinFolder)
        {
            // Trims trailing backslashes and returns XmlManager's result.
            return xm.SetTokuteikenshinPdfHozonFolder(strTokuteikenshinFolder.TrimEnd('\\'));
        }


        public void GetTokuteikenshinPdfInfo(int lPidnum, ref string pstrUpdate)
        {
            // Same call shape as GetYakuzaiPdfInfo, with false as the third argument.
            xm.GetTokuteikenshinPdfInfo(lPidnum, ref pstrUpdate, false);
        }


        public int OpenTokuteikenshinPdf(int lPidnum)
        {
            // Returns XmlManager's result unchanged.
            return xm.OpenTokuteikenshinPdf(lPidnum);
        }

        public void GetYakuzaiEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd)
        {
            // Out-of-range indexes leave all three outputs as passed in.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // Copies the flag and the two time strings from the yakuzai properties of the entry.
            plTeikyoFlag = oliArr[nIndex].YakuzaiConsFlag;
            pbstrStart = oliArr[nIndex].YakuzaiConsTime;
            pbstrEnd = oliArr[nIndex].YakuzaiAvailTime;
        }

        public void GetTokuteikenshinEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd)
        {
            // Same pattern as GetYakuzaiEtsuran, reading the tokuteikenshin properties of the
            // entry.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            plTeikyoFlag = oliArr[nIndex].TokuteiKenshinConsFlag;
            pbstrStart = oliArr[nIndex].TokuteiKenshinConsTime;
            pbstrEnd = oliArr[nIndex].TokuteiKenshinAvailTime;
        }

        /// <summary>
        /// 指定された日付以前のフォルダのファイルを消去する。
        /// 消失した場合はあきらめる。
        /// ディレクトリのひとつやふたつ残ってても許す。
        /// </summary>
        /// <param name="strLimitTime"></param>
        /// <returns></returns>
        public int ClearFaceFolder(string strLimitTime)
        {
            DateTime dt;
            dt = new DateTime();
            // The limit is parsed in start mode, so "20240301" means 2024-03-01 00:00:00; an
            // unparsable limit returns 0 before anything is deleted.
            if (!ParseFaceTaishoKikan(strLimitTime, ref dt, true))
            {
                return 0;
            }
            // Cleans the folder from GetFaceXmlFolder2 in normal mode, deleting non-.txt files
            // only.
            return ClearFaceResCore(dt, xm.GetFaceXmlFolder2(), false);
        }


        public int ClearResFolder(string strLimitTime)
        {
            DateTime dt;
            dt = new DateTime();
            if (!ParseFaceTaishoKikan(strLimitTime, ref dt, true))
            {
                return 0;
            }
            // Same parsing, applied to the result XML folder in normal mode; .txt files there are
            // kept.
            return ClearFaceResCore(dt, xm.GetResultXmlFolder(), false);
        }

        public int ClearDelFile(string strLimitTime)
        {
            DateTime dt;
            dt = new DateTime();
            if (!ParseFaceTaishoKikan(strLimitTime, ref dt, true))
            {
                return 0;
            }
            // Same folder as ClearResFolder, but in DelFile mode, where only DelFile_*.txt files
            // are candidates; running both clears complementary sets of files.
            return ClearFaceResCore(dt, xm.GetResultXmlFolder(), true);
        }


        /// <summary>
        /// Returns 0 for a missing folder or when any delete throws, and 1 after a full pass. Files
        /// deleted before a failure stay deleted.
        /// </summary>
        public int ClearFaceResCore(DateTime limit, String folder, bool bDelFile)
        {
            if (!System.IO.Directory.Exists(folder))
            {
                return 0;
            }


            System.IO.DirectoryInfo DINFO = new System.IO.DirectoryInfo(folder);
            // GetFiles with no arguments lists only the top directory, so subfolders and their
            // files are never touched.
            System.IO.FileInfo[] fs = DINFO.GetFiles();

            foreach (System.IO.FileInfo f in fs)
            {
                if (bDelFile)
                {   //  DelFはtxt中心、それ以外は消してはならない。
                    // In DelFile mode a file must start with "DelFile_" and have the extension
                    // ".txt". The ordinal comparison means only the exact case matches.
                    if (!f.Name.StartsWith("DelFile_"))
                    {
                        continue;
                    }
                    else
                    {   //  Delfileは_pidnumで判断しない。
                        if (f.Extension != ".txt")
                        {   //  .txt以外は消してはならない。
                            continue;
                        }
                    }
                }
                else
                {   //  DelFile以外無条件でdelete
                    // In normal mode every file whose extension is exactly ".txt" is skipped, so
                    // these two modes never delete the same file.
                    if (f.Extension == ".txt")
                    {   //  .txtは消してはならない。
                        continue;
                    }
                }

                // The limit is inclusive: a file last written exactly at the limit is deleted.
                if (f.LastWriteTime <= limit)
                {
                    try
                    {
                        f.Delete();
                    }
                    catch
                    {
                        // The first failed delete ends the scan with 0, so later files are not
                        // examined.
                        return 0;
                    }
                }
            }

            return 1;
        }

        /// <summary>
        /// ソートの順序を設定する
        /// 引数 1:レセコンの番号（世帯単位）順　2:黄色；既入国同意送信未了　青；高額認定未了　3:お客様検索キー順
        /// </summary>
        /// <param name="lKind">上記参照</param>
        /// <returns></returns>
        public int SetSortOrder(int lKind)
        {
            // Returns XmlManager's result unchanged; the kind codes are listed in the summary
            // above.
            return xm.SetSortOrder(lKind);
        }

        public int DifferenceMode
        {
            get { return this.differenceMode; }
        }

        public void SetDifferenceMode(int lKind)
        {
            // Only stores the value; nothing in this class reacts to it at once.
            this.differenceMode = lKind;
        }

        /// <summary>
        /// Pdfファイルの情報を取得する。
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrUpdate"></param>
        public void GetShinryoPdfInfo(int lPidnum, ref string pstrUpdate)
        {
            // Passes false as the third argument, like the other PDF info calls.
            xm.GetShinryoPdfInfo(lPidnum, ref pstrUpdate, false);
        }


        /// <summary>
        /// ShinryoPdfを開く。
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <returns></returns>
        public int OpenShinryoPdf(int lPidnum)
        {
            // Returns XmlManager's result unchanged.
            return xm.OpenShinryoPdf(lPidnum);
        }


        /// <summary>
        /// 閲覧情報を取得する。
        /// </summary>
        /// <param name="nIndex"></param>
        /// <param name="plTeikyoFlag"></param>
        /// <param name="pbstrStart"></param>
        /// <param name="pbstrEnd"></param>
        public void GetShinryoEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd)
        {
            // Out-of-range indexes leave the three outputs unchanged.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            plTeikyoFlag = oliArr[nIndex].DiagnosisInfoConsFlg;
            pbstrStart = oliArr[nIndex].DiagnosisInfoConsTime;
            pbstrEnd = oliArr[nIndex].DiagnosisInfoAvailableTime;
        }

        /// <summary>
        /// 診療情報Xmlの取得
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrStart"></param>
        /// <param name="pstrEnd"></param>
        public void GetLastShinryoXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd)
        {
            xm.GetLastShinryoXmlInfo(lPidnum, ref pstrStart, ref pstrEnd);
        }


        /// <summary>
        /// 手術情報の閲覧情報を取得する。
        /// </summary>
        /// <param name="nIndex">インデックスです。－１の場合はすべて調査します。</param>
        /// <param name="plTeikyoFlag">提供フラグです。</param>
        /// <param name="pbstrStart">閲覧開始時刻です。</param>
        /// <param name="pbstrEnd">閲覧終了時刻です。</param>
        public void GetShujutsuEtsuran(int nIndex, ref int plTeikyoFlag, ref string pbstrStart, ref string pbstrEnd)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // Reads the operation-info flag and times from the entry; out-of-range indexes leave
            // the outputs unchanged.
            plTeikyoFlag = oliArr[nIndex].OperationInfoConsFlg;
            pbstrStart = oliArr[nIndex].OperationInfoConsTime;
            pbstrEnd = oliArr[nIndex].OperationInfoAvailableTime;
        }

        /// <summary>
        /// ResultListThreadが記録した処理実行日時を返します。
        /// </summary>
        /// <param name="nIndex"></param>
        /// <returns></returns>
        public string GetProcessExecutionTime(int nIndex)
        {
            // Returns "" for an index at or past Count.
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";

            return oliArr[nIndex].ExecutionTime;
        }


        /// <summary>
        /// 比較モードを返す。
        /// </summary>
        public int CompareMode
        {
            get { return this.compareMode; }
        }

        /// <summary>
        /// 比較モードを設定する。
        /// </summary>
        /// <param name="CompareMode"></param>
        public void SetCompareMode(int CompareMode)
        {
            this.compareMode = CompareMode;
            // Pushed into Util right away, so code using Util sees the new mode without going
            // through this instance.
            Util.SetComparMode(this.compareMode);
        }


        /// <summary>
        /// 照会結果XMLを文字列で返す。
        /// </summary>
        /// <param name="nIndex">最終位置の場合、新規作成</param>
        /// <param name="ShikakuResultXml">文字列で表した照会結果XML</param>
        /// <returns></returns>
        public int SetShikakuResultXml(int nIndex, string ShikakuResultXml)
        {
            // Unlike the other accessors, nIndex may equal Count, which appends a new entry.
            // Returns 0 for an index past Count or for any exception during parsing, and 1
            // otherwise.
            if ((nIndex < -1) || (nIndex > oliArr.Count))
                return 0;

            try
            {
                OnLineInfo[] aDepend = null;

                // nIndex equal to Count is allowed here, unlike the other accessors, and means
                // append. The new entry is added first and then any dependents after it, each
                // taking the new entry's OrgLoc.
                if (nIndex == oliArr.Count)
                {   //  末端の場合、新規ノードを作成する
                    OnLineInfo oli = new OnLineInfo(this);

                    // The entry parses the XML string using the face and result folders, and fills
                    // aDepend with any extra entries it produced.
                    oli.SetXMLFromStr(ShikakuResultXml, xm.GetFaceXmlFolder(), xm.GetResultXmlFolder(), ref aDepend);
                    oliArr.Add(oli);
                    // Set after the Add so it equals the new index. For example, with Count 3 the
                    // new entry sits at 3, and two dependents land at 4 and 5, both with OrgLoc 3.
                    oli.OrgLoc = oliArr.Count - 1;

                    if (aDepend != null)
                    {
                        foreach (OnLineInfo o in aDepend)
                        {
                            oliArr.Add(o);
                            o.OrgLoc = oli.OrgLoc;
                        }
                    }
                }
                else
                {
                    // Worked case: in a list of three, nIndex 1 with two dependents puts them at 2
                    // and 3 and pushes the old entry 2 to index 4, while it keeps its OrgLoc.
                    oliArr[nIndex].SetXMLFromStr(ShikakuResultXml, xm.GetFaceXmlFolder(), xm.GetResultXmlFolder(), ref aDepend);

                    if (aDepend != null)
                    {
                        foreach (OnLineInfo o in aDepend)
                        {
                            // Dependent entries returned by the parse are inserted directly after
                            // the entry just updated, in order. Each one takes that entry's
                            // OrgLoc. Entries that sat after nIndex shift right by the
                            // number inserted, but their stored OrgLoc values are not renumbered.
                            o.OrgLoc = oliArr[nIndex].OrgLoc;
                            oliArr.Insert(++nIndex, o);
                        }
                    }
                }
            }
            catch (Exception)
            {
                return 0;
            }

            return 1;
        }


        /// <summary>
        /// 限度額適用認定証提供区分の値を取得する。
        /// </summary>
        /// <param name="nIndex">インデックスです。ー1の場合はすべてのインデックスが対象です。</param>
        public int GetGendogakutekiyoNinteishoTeikyo(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;

            // Reads GendogakutekiyoNinteishoTeikyo2, and returns 0 for an index at or past Count.
            return oliArr[nIndex].GendogakutekiyoNinteishoTeikyo2;
        }


        /// <summary>
        /// 特定疾病療養費受給証提供
        /// OCRの特定疾病療養受療証を除いた提供区分
        /// </summary>
        /// <param name="nIndex">照会対象者配列のindex</param>
        /// <returns>提供状況[0:提供(緑色)、1:提供なし(黄色)、2:カード裏面収録(青色)、3:バッチ保留中]</returns>
        public int GetTokuteishippeiRyoyoJuryoshoTeikyo(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;

            // Returns 0 for an index at or past Count, which the summary lists as the green code;
            // out of range cannot be told apart from that value.
            return oliArr[nIndex].TokuteishippeiRyoyoJuryoshoTeikyo;
        }

        
        /// <summary>
        /// 照会対象者配列中の家族の インデックス番号を返す.(返り値は個数)  OCR対応用
        /// １.照会対象者が'本人'なら現在の世帯にいる家族のインデックス番号をpIndexListに入れて返す。
        /// ２.照会対象者が'家族'なら世帯にいる'本人'のインデックス番号をpIndexListに入れて返す、世帯によっては家族もいる。
        /// </summary>
        /// <param name="nIndex">照会対象者の配列のインデックス番号</param>
        /// <param name="pIndexList">同じ照会要求送付元出力先内にあるインデックス一覧 本人：家族 or 家族:本人 </param>
        /// <returns></returns>
        public int GetSamePatientList(int nIndex, ref int[] pIndexList)
        {
            // The caller must pass an array large enough for every match; the result always
            // includes nIndex itself. For example, with OrgLoc values [0, 1, 1, 1] and nIndex 2,
            // pIndexList receives 1, 2 and 3, and 3 is returned.
            if (nIndex < -1 || nIndex >= oliArr.Count)
                return 0;

            int nOrgLoc = oliArr[nIndex].OrgLoc;
            int j = 0;
            for (int i = 0; i < oliArr.Count; i++)
            {
                if (oliArr[i].OrgLoc == nOrgLoc)
                {
                    pIndexList[j++] = i;
                }
            }
            return j;
        }


        /// <summary>
        /// 照会結果トレイラ応答情報区分の値を取得します。
        /// </summary>
        /// <param name="nIndex"></param>
        /// <returns></returns>
        public int GetReferenceClassification(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;

            // Returns 0 for an index at or past Count.
            return oliArr[nIndex].ReferenceClassification;
        }


        /// <summary>
        /// 被保険者証等提供状況区分の値を取得する。
        /// </summary>
        /// <param name="nIndex"></param>
        /// <returns>文字列</returns>
        public string GetInsuredCardClassification(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";

            // Returns "" for an index at or past Count.
            return oliArr[nIndex].InsuredCardClassification;
        }


        #endregion ---今度はCom貫通対応で急遽追加した関数---

        #region 臨時ＯＣＲにより追加の関数

        /// <summary>
        /// 資格確認OCR結果取込
        ///   照会結果インポートの機能を改良(機能追加)　SetXMLFromStrのみ
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public void ImportOCRShikakuResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportOCRShikakuResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // OCR mode is set before the thread starts. The mode stays on for later imports that
            // do not set it themselves, until ImportShikakuResultXml or its CS form resets it.
            xm.SetOCRMode(true);
            xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        /// <summary>
        /// CS用 資格確認OCR結果取込
        ///   照会結果インポートの機能を改良(機能追加)　SetXMLFromStrのみ
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        /// <param name="handler">処理終了を通知するイベントハンドラ</param>
        public void ImportOCRShikakuResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportOCRShikakuResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // CS form: same OCR mode switch, with the handler in place of the window handle.
            xm.SetOCRMode(true);
            xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }


        /// <summary>
        /// OCR用フォルダをリビジョンはみ出し指定日付で削除する。
        /// </summary>
        /// <param name="strLimitTime">YYYYMMDD</param>
        /// <returns></returns>
        public int ClearOCRFolder(string strLimitTime)
        {
            DateTime dt;
            dt = new DateTime();
            // Parses a yyyyMMdd limit in start mode; an unparsable limit returns 0.
            if (!ParseFaceTaishoKikan(strLimitTime, ref dt, true))
            {
                return 0;
            }
            // Normal mode on the OCR folder: non-.txt files written at or before the limit are
            // deleted.
            return ClearFaceResCore(dt, xm.GetOCRXmlFolder(), false);
        }

        /// <summary>
        /// OCR用フォルダを設定する
        /// </summary>
        /// <param name="strResultFolder">OCR用フォルダの文字列</param>
        public void SetOCRXmlFolder(String strResultFolder)
        {
            // Passed on as given, without trimming trailing backslashes.
            xm.SetOCRXmlFolder(strResultFolder);
        }

        /// <summary>
        /// OCR用日付指定。対象はShikakuResultUpdateのみ。
        /// </summary>
        /// <param name="strStart"></param>
        /// <param name="strEnd"></param>
        /// <returns></returns>
        public void SetOCRTaishoKikan(string strStart, string strEnd)
        {
            // Parses like SetFaceTaishoKikan, but every failure, parse or exception, returns
            // silently, so XmlManager keeps the range it had before.
            DateTime dtStart = new DateTime(1900, 1, 1);
            DateTime dtEnd = new DateTime(2100, 12, 31);
            try
            {
                if (!String.IsNullOrEmpty(strStart) && !ParseFaceTaishoKikan(strStart, ref dtStart, true))
                {
                    return;
                }
                if (!String.IsNullOrEmpty(strEnd) && !ParseFaceTaishoKikan(strEnd, ref dtEnd, false))
                {
                    return;
                }
                xm.SetStartKikan(dtStart, dtEnd, strStart, strEnd);

            }
            catch (Exception)
            {
            }

            return;
        }

        #endregion 臨時ＯＣＲにより追加の関数

        #region 一括返戻対応により追加の関数

        /// <summary>
        /// 医療券の存在数
        /// </summary>
        /// <param name="nIndex">照会対象者のインデックス番号</param>
        /// <returns>個数(0-30)</returns>
        public int GetIryokenCount(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;
            // Counts the entries in seihoList on the entry's HobufUpdate; 0 also stands for an
            // index at or past Count.
            return oliArr[nIndex].HobufUpdate.seihoList.Count;
        }

        /// <summary>
        /// 現在の医療券のインデックス番号
        /// </summary>
        /// <param name="nIndex">照会対象者のインデックス番号</param>
        /// <returns>現在の医療券のインデックス番号</returns>
        public int GetCurrentIryokenPos(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return 0;
            // Returns seihoIdx, or 0 for an index at or past Count, which is also a valid
            // position.
            return oliArr[nIndex].HobufUpdate.seihoIdx;
        }

        /// <summary>
        /// 現在の医療券のインデックス番号を設定(整備)
        /// </summary>
        /// <param name="nIndex">照会対象者のインデックス番号</param>
        /// <param name="nPos">現在の医療券のインデックス番号</param>
        /// <returns></returns>
        public bool SetCurrentIryokenPos(int nIndex, int nPos)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return false;
            // nPos must be from 0 to seihoList.Count - 1; anything else returns false and keeps
            // the old position.
            if ((nPos <= -1) || (nPos >= oliArr[nIndex].HobufUpdate.seihoList.Count))
                return false;
            oliArr[nIndex].HobufUpdate.seihoIdx = nPos;
            return true;
        }

        /// <summary>
        /// 医療券を表す文字列を返す。
        /// </summary>
        /// <param name="nIndex">照会対象者のインデックス番号</param>
        /// <param name="nPos">医療券のインデックス番号</param>
        /// <returns>医療券を表す文字列</returns>
        public string GetIryokenText(int nIndex, int nPos)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return "";
            // MakeKakuninResultText reads the current seihoIdx, so the index is swapped to nPos
            // for mode 6 and then restored. The stored position is the same after the call as
            // before it.
            int curPos = oliArr[nIndex].HobufUpdate.seihoIdx;
            oliArr[nIndex].HobufUpdate.seihoIdx = nPos;
            string str = oliArr[nIndex].MakeKakuninResultText(6);
            oliArr[nIndex].HobufUpdate.seihoIdx = curPos;

            return str;
        }


        public void SetMultiXmlHozonFolder(string strMultiFolder)
        {
            // Passed on as given, without trimming trailing backslashes.
            xm.SetMultiXmlHozonFolder(strMultiFolder);
        }


        /// <summary>
        /// 一括請求連絡票xml出力
        /// </summary>
        /// <param name="year">対象年データ作成年</param>
        /// <param name="month">対象月データさくせいつき</param>
        /// <returns></returns>
        public int ExportItakusakiRequestXml(int year, int month)
        {
            // The request is built for day 1 of the given month and the method returns 1; a month
            // outside 1-12 throws from DateTime before anything is exported.
            xm.ExportAndReadyXmlIkkatsuUpload(new DateTime(year, month, 1));
            return 1;
        }



        /// <summary>
        /// 一括請求登録結果確認
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public void ImportItakusakiResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportItakusakiResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // Window-message form; this method leaves OCR mode as it was.
            xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        /// <summary>
        /// 一括請求登録結果確認CS用
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        /// <param name="handler">処理終了を通知するイベントハンドラ</param>
        public void ImportItakusakiResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportItakusakiResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // CS form with the handler; OCR mode is also left unchanged here.
            xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        /// <summary>
        /// 一括請求状態データ取得要求作成
        /// </summary>
        /// <param name="strFile">要求に使うファイル名</param>
        public int ExportMultiDownloadRequestXml(string strFile)
        {
            // The named file must already exist in the Multi folder; the path is joined with one
            // backslash, so strFile must be a bare name.
            if (!System.IO.File.Exists(xm.GetMultiXmlFolder() + @"\" + strFile))
            {
                return 0;
            }
            xm.ExportAndReadyXmlIkkatsuDownload(strFile);
            return 1;
        }


        /// <summary>
        /// 一括請求状態データ取得
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public void ImportMultiDownloadResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportMultiDownloadResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // Window-message form of the download result import; OCR mode is not changed.
            xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }


        /// <summary>
        /// 一括請求状態データ取得CS用
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        /// <param name="handler">処理終了を通知するイベントハンドラ</param>
        public void ImportMultiDownloadResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportMultiDownloadResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // CS form, passing the handler and no window handle.
            xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        /// <summary>
        /// 処理結果一覧リストから一括請求登録結果確認の結果一覧を読み取る
        /// </summary>
        /// <param name="nKind">取得する結果の種類</param>
        /// <returns></returns>
        public int ReadMultiUploadResult(int nKind)
        {
            // nKind is a bit set: 1 reads Itaku, 4 Houmon and 8 Online, and other bits are
            // ignored. For example, 5 reads Itaku then Houmon. Returns the combined count, or -1
            // when the Multi folder is missing, in which case the old list is kept.
            Logger.LogOut("ReadMultiUploadResult In");
            // XML出力フォルダが存在しない場合は終了する
            if (!System.IO.Directory.Exists(xm.GetMultiXmlFolder()))
            {
                return -1;
            }
            // 既にあるデータを削除
            this.aIkkatsuUploadResult.Clear();
            // 種類ごとに結果ファイルの内容を読み取る
            if ((nKind & 1) != 0)
            {
                this.aIkkatsuUploadResult.AddRange(xm.ReadMultiUploadResult_Itaku());
            }
            if ((nKind & 4) != 0)
            {
                this.aIkkatsuUploadResult.AddRange(xm.ReadMultiUploadResult_Houmon());
            }
            if ((nKind & 8) != 0)
            {
                this.aIkkatsuUploadResult.AddRange(xm.ReadMultiUploadResult_Online());
            }
            Logger.LogOut("ReadMultiUploadResult Out");
            return this.aIkkatsuUploadResult.Count;
        }

        /// <summary>
        /// 一括請求登録結果一覧の指定インデックスのファイル名を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <returns>ファイル名</returns>
        public String GetMultiUploadResultFile(int nIndex)
        {
            Logger.LogOut("GetMultiUploadResultFile In");
            // Unlike the OnLineInfo accessors, this accepts only 0 to Count - 1; out of range
            // returns "".
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuUploadResult.Count))
            {
                return "";
            }
            Logger.LogOut("GetMultiUploadResultFile Out");
            // Strips the directory so only the file name is returned.
            return System.IO.Path.GetFileName(this.aIkkatsuUploadResult[nIndex].FileName);
        }

        /// <summary>
        /// 一括請求登録結果一覧の指定インデックスの結果種別を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <returns>結果種別</returns>
        public int GetMultiUploadResultKind(int nIndex)
        {
            Logger.LogOut("GetMultiUploadResultKind In");
            // Returns 0 for an index outside 0 to Count - 1.
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuUploadResult.Count))
            {
                return 0;
            }
            Logger.LogOut("GetMultiUploadResultKind Out");
            return this.aIkkatsuUploadResult[nIndex].ResultKind;
        }

        /// <summary>
        /// 一括請求登録結果一覧の指定インデックスの情報を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <param name="pstrNumber">結果番号の格納先</param>
        /// <param name="pstrReception">受付日時の格納先</param>
        public void GetMultiUploadResultInfo(int nIndex, ref string pstrNumber, ref string pstrReception)
        {
            Logger.LogOut("GetMultiUploadResultInfo In");
            // Out-of-range indexes leave both ref strings unchanged.
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuUploadResult.Count))
            {
                return;
            }
            pstrNumber = this.aIkkatsuUploadResult[nIndex].ReceptionNumber;
            pstrReception = this.aIkkatsuUploadResult[nIndex].ReceptionDateTime;
            Logger.LogOut("GetMultiUploadResultInfo Out");
        }

        /// <summary>
        /// 一括請求状態データ取得要求に付加する抽出対象条件の開始日、終了日を設定する
        /// </summary>
        /// <param name="strStart"></param>
        /// <param name="strEnd"></param>
        public int SetMultiStartKikan(string strStart, string strEnd)
        {
            // Same empty-means-open rule and parsing as SetFaceTaishoKikan; 0 on any failure, 1
            // after the dates are handed over. Only the DateTime values reach XmlManager, not the
            // raw strings.
            DateTime dtStart = new DateTime(1900, 1, 1);
            DateTime dtEnd = new DateTime(2100, 12, 31);
            try
            {
                if (!String.IsNullOrEmpty(strStart) && !ParseFaceTaishoKikan(strStart, ref dtStart, true))
                {
                    return 0;
                }
                if (!String.IsNullOrEmpty(strEnd) && !ParseFaceTaishoKikan(strEnd, ref dtEnd, false))
                {
                    return 0;
                }
                xm.SetMultiStartKikan(dtStart, dtEnd);
            }
            catch (Exception)
            {
                return 0;
            }

            return 1;
        }

        /// <summary>
        /// 処理結果一覧リストから一括請求状態取得結果の結果一覧を読み取る
        /// </summary>
        /// <param name="nKind">取得する結果の種類</param>
        /// <returns></returns>
        public int ReadMultiDownloadResult(int nKind)
        {
            // Uses the same bits as ReadMultiUploadResult (1 Itaku, 4 Houmon, 8 Online); returns
            // -1 with the old list kept when the folder is missing, otherwise the new count.
            Logger.LogOut("ReadMultiDownloadResult In");
            // XML出力フォルダが存在しない場合は終了する
            if (!System.IO.Directory.Exists(xm.GetMultiXmlFolder()))
            {
                return -1;
            }
            // 既にあるデータを削除
            this.aIkkatsuDownloadResult.Clear();
            // 種類ごとに結果ファイルの内容を読み取る
            if ((nKind & 1) != 0)
            {
                this.aIkkatsuDownloadResult.AddRange(xm.ReadMultiDownloadResult_Itaku());
            }
            if ((nKind & 4) != 0)
            {
                this.aIkkatsuDownloadResult.AddRange(xm.ReadMultiDownloadResult_Houmon());
            }
            if ((nKind & 8) != 0)
            {
                this.aIkkatsuDownloadResult.AddRange(xm.ReadMultiDownloadResult_Online());
            }
            Logger.LogOut("ReadMultiDownloadResult Out");
            return this.aIkkatsuDownloadResult.Count;
        }

        /// <summary>
        /// 一括請求状態取得結果一覧の指定インデックスのファイル名を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <returns>ファイル名</returns>
        public String GetMultiDownloadResultFile(int nIndex)
        {
            Logger.LogOut("GetMultiDownloadResultFile In");
            // Returns "" for an index outside 0 to Count - 1, and otherwise only the file name.
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuDownloadResult.Count))
            {
                return "";
            }
            Logger.LogOut("GetMultiDownloadResultFile Out");
            return System.IO.Path.GetFileName(this.aIkkatsuDownloadResult[nIndex].FileName);
        }

        /// <summary>
        /// 一括請求状態取得結果一覧の指定インデックスの結果種別を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <returns>結果種別</returns>
        public int GetMultiDownloadResultKind(int nIndex)
        {
            Logger.LogOut("GetMultiDownloadResultKind In");
            // Returns 0 for an index outside 0 to Count - 1.
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuDownloadResult.Count))
            {
                return 0;
            }
            Logger.LogOut("GetMultiDownloadResultKind Out");
            return this.aIkkatsuDownloadResult[nIndex].ResultKind;
        }

        /// <summary>
        /// 一括請求状態取得結果一覧の指定インデックスの情報を取得する
        /// </summary>
        /// <param name="nIndex">インデックス</param>
        /// <param name="pstrNumber">結果番号の格納先</param>
        /// <param name="pstrExcution">処理実行日時の格納先</param>
        /// <param name="pstrDate">診療年月の格納先</param>
        public void GetMultiDownloadResultInfo(int nIndex, ref string pstrNumber, ref string pstrExcution, ref string pstrDate)
        {
            Logger.LogOut("GetMultiDownloadResultInfo In");
            // Out-of-range indexes leave all three ref strings unchanged.
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuDownloadResult.Count))
            {
                return;
            }
            pstrNumber = this.aIkkatsuDownloadResult[nIndex].ReceptionNumber;
            pstrExcution = this.aIkkatsuDownloadResult[nIndex].ProcessExecutionTime;
            pstrDate = this.aIkkatsuDownloadResult[nIndex].MedicalTreatmentMonth;
            Logger.LogOut("GetMultiDownloadResultInfo Out");
        }

        /// <summary>
        /// 資格確認（多件取得）結果の取込
        /// </summary>
        /// <param name="strFile">取り込む結果ファイル名</param>
        /// <returns></returns>
        public int ImportMultiResultXml(string strFile)
        {
            Logger.LogOut("ImportMultiResultXml In");
            // Lists only *.xml files directly in the Multi folder; a missing folder makes GetFiles
            // throw, and nothing here catches it.
            System.IO.DirectoryInfo DINFO = new System.IO.DirectoryInfo(xm.GetMultiXmlFolder());
            System.IO.FileInfo[] fs = DINFO.GetFiles("*.xml");

            // エラー情報プールをクリア
            this.errorPool.Clear();

            foreach (System.IO.FileInfo f in fs)
            {
                // ファイル名が一致するものを解析する
                if (f.Name == strFile)
                {
                    OSKXmlReader016 reader;

                    // The reader class is chosen by file-name prefix. Assigning OSKXmlReader020
                    // and OSKXmlReader024 to an OSKXmlReader016 variable requires both to derive
                    // from it.
                    if (strFile.StartsWith("OQSmuhvq02res_"))
                    {
                        reader = new OSKXmlReader020(f.FullName);
                    }
                    else if(strFile.StartsWith("OQSmuonq02res_"))
                    {
                        reader = new OSKXmlReader024(f.FullName);
                    }
                    else
                    {
                        reader = new OSKXmlReader016(f.FullName);
                    }

                    // The reader loads its data here, before MakeOnlineInfoArray reads it.
                    reader.Update();

                    // The current first entry, or a new blank one when the list is empty, is
                    // handed to MakeOnlineInfoArray alongside this instance.
                    OnLineInfo olCopy = new OnLineInfo(this);
                    if (this.oliArr.Count > 0)
                    {
                        olCopy = this.oliArr[0];
                    }

                    // Clear plus AddRange replace the contents while keeping the same list object,
                    // so all previous indexes are gone after this call.
                    this.oliArr.Clear();
                    this.oliArr.AddRange(reader.MakeOnlineInfoArray(this, olCopy));

                    // No entries means failure: the reader records its error and is stored in slot
                    // 0 as the IError. Otherwise slot 0 gets null, so GetErrorMsg(0) returns 1.
                    if (this.oliArr.Count == 0)
                    {
                        reader.ReadError();
                        this.errorPool.Add(reader);
                    }
                    else
                    {
                        this.errorPool.Add(null);
                    }
                    Logger.LogOut("ImportMultiResultXml Out 1");
                    // Returns 1 even when the reader produced no entries; the error slot shows
                    // that case. 0 means no file of that name was found.
                    return 1;
                }
            }
            Logger.LogOut("ImportMultiResultXml Out 0");
            return 0;
        }

        /// <summary>
        /// 一括請求結果ファイル用フォルダをリビジョンはみ出し指定日付で削除する。
        /// </summary>
        /// <param name="strLimitTime">YYYYMMDD</param>
        /// <returns></returns>
        public int ClearMultiFolder(string strLimitTime)
        {
            DateTime dt;
            dt = new DateTime();
            if (!ParseFaceTaishoKikan(strLimitTime, ref dt, true))
            {
                return 0;
            }
            // Normal mode on the Multi folder, deleting non-.txt files at or before the limit.
            return ClearFaceResCore(dt, xm.GetMultiXmlFolder(), false);
        }

        /// <summary>
        /// 結果ファイル一覧の指定ファイル名を削除する。
        /// </summary>
        /// <param name="strFile">削除するファイル名</param>
        /// <returns></returns>
        public int DeleteMultiResultXmlFile(string strFile)
        {
            try
            {
                // File.Delete does not throw when the file is absent, so a missing file still
                // returns 1; an invalid name or a denied delete returns 0.
                System.IO.File.Delete(xm.GetMultiXmlFolder() + @"\" + strFile);
                return 1;
            }
            catch
            {
                return 0;
            }
        }
        /// <summary>
        /// 引数で指定された番目にエラー情報を格納する
        /// </summary>
        /// <param name="nIndex">格納するインデックス</param>
        /// <param name="e">IErrorインスタンス</param>
        public void SetError(int nIndex, IError e)
        {
            // Pads with null so the pool reaches nIndex. For example, with two slots, SetError(4,
            // e) adds nulls at 2, 3 and 4 and then stores e at 4.
            while (this.errorPool.Count <= nIndex)
            {   // 格納前に不足する番号を追加して要素をふやす。
                // 0,1,3に１をいれたい場合、２もいれないときちんと位置が合わない。
                this.errorPool.Add(null);
            }
            this.errorPool[nIndex] = e;
        }

        /// <summary>
        /// 格納したエラー情報をクリアする
        /// </summary>
        public void ClearError()
        {
            // Leaves the pool empty, so GetErrorMsgCount returns 0 and GetErrorMsg returns -1 for
            // every index.
            this.errorPool.Clear();
        }

        /// <summary>
        /// 一括請求状態データ取得処理の結果ファイルのZIPを解凍する
        /// </summary>
        /// <param name="plSuccess">解凍・削除に成功したファイルの個数が返却される</param>
        /// <param name="plFailure">解凍・削除に失敗したファイルの個数が返却される</param>
        /// <returns>結果ファイルの個数</returns>
        public int UnzipMultiDownload(ref int plSuccess, ref int plFailure)
        {
            Logger.LogOut("UnzipMultiDownload In");
            // エラー情報プールをクリアしておく
            this.ClearError();
            
            // The pool is cleared before unzipping, and the file count plus both ref counters come
            // straight from XmlManager.
            int iResult = xm.UnzipMultiDownload(ref plSuccess, ref plFailure);
            Logger.LogOut("UnzipMultiDownload Out");
            return iResult;
        }

        public int GetErrorMsgCount()
        {
            // Counts null slots too, so this is the number of slots, not the number of real
            // errors.
            return this.errorPool.Count;
        }

        #endregion 一括返戻対応により追加の関数

        #region 外来・訪問看護対応により追加の関数

        #region 短期滞在外国人対応用(資格確認要求：訪問看護の提供元)

        /// <summary>
        /// 資格確認(訪問看護の提供元)
        /// </summary>
        /// <param name="nIndex">照会対象者の番号</param>
        public void ExportShikakuHomonRequestXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // Only a single explicit entry is exported; indexes at or past Count return silently.
            xm.ExportShikakuHomonRequestXml(oliArr[nIndex]);
        }

        /// <summary>
        /// 資格確認(訪問看護の提供元)結果受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public int ImportShikakuHomonResultXml(int msec, int nDelete)
        {
            // Returns the value MakeImportThread gives; OCR mode is left as it was.
            Logger.LogOut("ImportShikakuHomonResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        // 臨時対応のため、本番に引っ張るのはあとの人が判断する。
        public int ImportShikakuHomonResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            // CS form: the handler replaces the window handle, and MakeImportThread's result is
            // returned.
            Logger.LogOut("ImportShikakuHomonResultXmlCS msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        #endregion 短期滞在外国人対応用(資格確認要求：訪問看護の提供元)

        #region 短期滞在外国人対応用(資格確認要求：オンライン請求の請求元)

        /// <summary>
        /// 資格確認(外来(or外来・訪問看護)の請求元(再公費関連))
        /// </summary>
        /// <param name="nIndex">照会対象者の番号</param>
        public void ExportShikakuOnlineRequestXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // Same guard as the Homon export; the single entry is handed to XmlManager.
            xm.ExportShikakuOnlineRequestXml(oliArr[nIndex]);
        }

        /// <summary>
        /// 資格確認(外来(or外来・訪問看護)の請求元(再公費関連))結果受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public int ImportShikakuOnlineResultXml(int msec, int nDelete)
        {
            // Window-message form, returning MakeImportThread's result.
            Logger.LogOut("ImportShikakuOnlineResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        // 臨時対応のため、本番に引っ張るのはあとの人が判断する。
        public int ImportShikakuOnlineResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            // CS form, returning MakeImportThread's result.
            Logger.LogOut("ImportShikakuOnlineResultXmlCS msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        /// <summary>
        /// 閲覧取消（外来(or外来・訪問看護)）要求
        /// </summary>
        /// <param name="nIndex">照会対象者の番号</param>
        public void ExportEtsuranTorikeshiRequestXml(int nIndex)
        {
            if ((nIndex < -1) || (nIndex >= oliArr.Count))
                return;
            // The entry is passed with a fixed second argument of 2; indexes at or past Count
            // return silently.
            xm.ExportEtsuranTorikeshiRequestXml(oliArr[nIndex], 2);
        }

        /// <summary>
        /// 閲覧取消（外来(or外来・訪問看護)）結果受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public int ImportEtsuranTorikeshiResultXml(int msec, int nDelete)
        {
            // Window-message form, returning MakeImportThread's result.
            Logger.LogOut("ImportEtsuranTorikeshiResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        // 臨時対応のため、本番に引っ張るのはあとの人が判断する。
        public int ImportEtsuranTorikeshiRequestXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            // CS form, returning MakeImportThread's result.
            Logger.LogOut("ImportEtsuranTorikeshiRequestXmlCS msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());

            // イベント指定できないのでこう書く
            return xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        #endregion ----

        #region 外来(or外来・訪問看護)診療情報照会

        /// <summary>
        /// 診療情報要求のフラグを設定する
        /// </summary>
        /// <param name="nFlag"></param>
        public void SetReqMedicalTreatment(int nFlag)
        {
            // Stored only; used by later calls to ExportYakuzaiRequestXml and
            // ExportTokuteikenshinRequestXml.
            this.ReqMedicalTreatmentFlag = nFlag;
        }

        /// <summary>
        /// 訪問看護(or指定看護)主の診療情報照会
        /// </summary>
        /// <param name="DouiStartY">同意開始年(年が０のとき指定しない)</param>
        /// <param name="DouiStartM">同意開始月</param>
        /// <param name="DouiStartD">同意開始日</param>
        /// <param name="DouiEndY">同意終了年(年が０のとき指定しない)</param>
        /// <param name="DouiEndM">同意終了月</param>
        /// <param name="DouiEndD">同意終了日</param>
        /// <returns></returns>
        public int ExportHomonShinryoRequestXml(int DouiStartY, int DouiStartM, int DouiStartD,
                                                int DouiEndY, int DouiEndM, int DouiEndD)
        {
            // A year of 0 keeps these defaults: 2000-04-01 for the start and 2100-03-31 for the
            // end.
            DateTime DouiStart = new DateTime(2000, 4, 1);
            DateTime DouiEnd = new DateTime(2100, 3, 31);

            try
            {
                if (DouiStartY != 0)
                {
                    DouiStart = new DateTime(DouiStartY, DouiStartM, DouiStartD);
                }
                if (DouiEndY != 0)
                {
                    DouiEnd = new DateTime(DouiEndY, DouiEndM, DouiEndD);
                }
            }
            catch
            {
                // An impossible date returns 0 before any export takes place.
                return 0;
            }
            // Reached only when both dates were built; the method then returns 1.
            xm.ExportHomonShinryoRequestXml(DouiStart, DouiEnd);

            return 1;
        }

        /// <summary>
        /// 訪問看護(or指定看護)主の診療情報の受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public void ImportHomonShinryoResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportHomonShinryoResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // Window-message form; it returns nothing to the caller.
            xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }


        /// <summary>
        /// 訪問看護(or指定看護)主の診療情報の受取 CS用
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        /// <param name="handler">CS用のイベントハンドラ</param>
        public void ImportHomonShinryoResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportHomonShinryoResultXmll msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // CS form with the handler; it returns nothing to the caller.
            xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }


        /// <summary>
        /// 外来(外来・訪問看護)最新閲覧情報の照会
        /// 外来(or外来・訪問看護)主の診療情報照会
        /// </summary>
        /// <param name="DouiStartY">同意開始年(年が０のとき指定しない)</param>
        /// <param name="DouiStartM">同意開始月</param>
        /// <param name="DouiStartD">同意開始日</param>
        /// <param name="DouiEndY">同意終了年(年が０のとき指定しない)</param>
        /// <param name="DouiEndM">同意終了月</param>
        /// <param name="DouiEndD">同意終了日</param>
        /// <param name="JushinStartY">受診開始年(年が０のとき指定しない)</param>
        /// <param name="JushinStartM">受診開始月</param>
        /// <param name="JushinStartD">受診開始日</param>
        /// <param name="JushinEndY">受診終了年(年が０のとき指定しない)</param>
        /// <param name="JushinEndM">受診終了月</param>
        /// <param name="JushinEndD">受診終了日</param>
        /// <returns></returns>
        public int ExportOnlineShinryoRequestXml(int DouiStartY, int DouiStartM, int DouiStartD,
                                                int DouiEndY, int DouiEndM, int DouiEndD,
                                                int JushinStartY, int JushinStartM, int JushinStartD,
                                                int JushinEndY, int JushinEndM, int JushinEndD)
        {
            // A year of 0 keeps these defaults. Note that the Jushin end default is 2100-03-01,
            // while the Doui end default is 2100-03-31.
            DateTime DouiStart = new DateTime(2000, 4, 1);
            DateTime DouiEnd = new DateTime(2100, 3, 31);
            DateTime JushinStart = new DateTime(2000, 4, 1);
            DateTime JushinEnd = new DateTime(2100, 3, 1);

            try
            {
                if (DouiStartY != 0)
                {
                    DouiStart = new DateTime(DouiStartY, DouiStartM, DouiStartD);
                }
                if (DouiEndY != 0)
                {
                    DouiEnd = new DateTime(DouiEndY, DouiEndM, DouiEndD);
                }
                if (JushinStartY != 0)
                {
                    JushinStart = new DateTime(JushinStartY, JushinStartM, JushinStartD);
                }
                if (JushinEndY != 0)
                {
                    JushinEnd = new DateTime(JushinEndY, JushinEndM, JushinEndD);
                }
            }
            catch
            {
                // Any impossible date among the four returns 0 and nothing is exported.
                return 0;
            }

            // Reached only when all four dates were built; the method then returns 1.
            xm.ExportOnlineShinryoRequestXml(DouiStart, DouiEnd, JushinStart, JushinEnd);

            return 1;
        }

        /// <summary>
        /// 外来(or外来・訪問看護)主の診療情報の受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        public void ImportOnlineShinryoResultXml(int msec, int nDelete)
        {
            Logger.LogOut("ImportOnlineShinryoResultXml msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // Window-message form of the online result import.
            xm.MakeImportThread(msec, nDelete, null, SChWnd);
        }

        /// <summary>
        /// 外来(or外来・訪問看護)主の診療情報の受取
        /// </summary>
        /// <param name="msec">処理の最低時間(0で終了しない)</param>
        /// <param name="nDelete">処理結果ファイルを削除するかどうか(0しない;1する)</param>
        /// <param name="handler">CS用のイベントハンドラ</param>
        public void ImportOnlineShinryoResultXmlCS(int msec, int nDelete, OnLineSKEventHandler handler)
        {
            Logger.LogOut("ImportOnlineShinryoResultXmll msec=" + msec.ToString() + " nDelete=" + nDelete.ToString());
            // CS form with the handler.
            xm.MakeImportThread(msec, nDelete, handler, IntPtr.Zero);
        }

        /// <summary>
        /// Reads the same download results as GetMultiDownloadResultInfo, but fills the consent and
        /// examination date ranges instead of the treatment month; out-of-range indexes leave all
        /// outputs unchanged.
        /// </summary>
        public void GetMultiDownloadResultInfo2(int nIndex, ref string pstrNumber, ref string pstrExcution, ref string pstrDouiStart, ref string pstrDouiEnd, ref string pstrJushinStart, ref string pstrJushinEnd)
        {
            if ((nIndex < 0) || (nIndex >= this.aIkkatsuDownloadResult.Count))
            {
                return;
            }
            pstrNumber = this.aIkkatsuDownloadResult[nIndex].ReceptionNumber;
            pstrExcution = this.aIkkatsuDownloadResult[nIndex].ProcessExecutionTime;
            pstrDouiStart = this.aIkkatsuDownloadResult[nIndex].ConsentDateFrom;
            pstrDouiEnd = this.aIkkatsuDownloadResult[nIndex].ConsentDateTo;
            pstrJushinStart = this.aIkkatsuDownloadResult[nIndex].ExaminationDateFrom;
            pstrJushinEnd = this.aIkkatsuDownloadResult[nIndex].ExaminationDateTo;
        }

        #endregion ----
        #region 未使用のため応答がない関数

        /// <summary>
        /// Returns 0 and leaves aIkkatsuUploadResult untouched; ReadMultiUploadResult already
        /// clears that list itself.
        /// </summary>
        public int ClearMultiUploadResult()
        {
            // 未使用のため応答がない
            return 0;
        }

        /// <summary>
        /// Returns 0 and leaves aIkkatsuDownloadResult untouched; ReadMultiDownloadResult clears it
        /// on each read.
        /// </summary>
        public int ClearMultiDownloadResult()
        {
            // 未使用のため応答がない
            return 0;
        }

        #endregion 未使用のため応答がない関数

        #endregion ---外来・訪問看護対応により追加の関数---

    }
}
