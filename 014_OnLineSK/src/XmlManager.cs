/*
 * Runs the exchange of request and result XML files between this process and the
 * qualification-check side. Each Export method has a writer build a request file in the request
 * folder, then queues the writer in waitingList and records the job kind in currentWparam.
 * MakeImportThread clears the caches and does one of two things. With nothing queued, it reads
 * my-number replies from the face folder and answers at once. Otherwise it scans the result folder
 * through ReadResultXML, and when some reply is still missing it starts a one-shot timeout timer
 * and a FileSystemWatcher whose events rescan under a lock. When every queued writer is answered,
 * its reader applies the reply, files are moved, copied or deleted according to nDelete, and any
 * follow-up request is queued. The outcome then goes out through PostMessage to a window and
 * through the event delegate, with bThreadEnd and bTimeOut deciding whether a new import may
 * start.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Timers;
using System.Xml;
using System.Runtime.InteropServices;

namespace OnLineSK
{
    public class XmlManager : Form
    {
        /// <summary>
        /// XML_* values are the lParam codes carried by every notice: timeout, success, failure,
        /// still waiting (sent while a scan is pending or a poll is being retried), and no
        /// my-number file found in the chosen period.
        /// </summary>
        public const int XML_TIMEOUT = 0;
        public const int XML_RESULTOK = 1;
        public const int XML_RESULTNG = 2;
        public const int XML_PROSESSING = 3;
        public const int XML_NOTEXIST_MYNUMBER = 4;

        /// <summary>
        /// WPARAM_* values name the kind of job running; MakeWParam puts the one held in
        /// currentWparam into the high bits of every notice's wParam so the receiver can tell which
        /// request a result belongs to.
        /// </summary>
        public const int WPARAM_HOKENKAKUNIN = 1;
        public const int WPARAM_SHOUKAITOUROKU = 2;
        public const int WPARAM_IKKATSUHOKENKAKUNIN = 3;
        public const int WPARAM_IKKATSUSHOUKAITOUROKU = 4;

        public const int WPARAM_YAKUZAIINFO_PDF = 5;
        public const int WPARAM_TOKUTEIKENSHININFO_PDF = 6;
        public const int WPARAM_YAKUZAIINFO_XML = 7;
        public const int WPARAM_TOKUTEIKENSHININFO_XML = 8;

        public const int WPARAM_IKKATSU_UPLOAD = 9;
        public const int WPARAM_IKKATSU_DOWNLOAD = 10;

        public const int WPARAM_HOUMON_KAKUNIN = 11;
        public const int WPARAM_ONLINE_KAKUNIN = 12;

        public const int WPARAM_ETSURAN_TORIKESHI = 13;

        public const int WPARAM_IKKATSU_HOUMON_UPLOAD = 14;
        public const int WPARAM_IKKATSU_ONLINE_UPLOAD = 15;

        /// <summary>
        /// Win32 PostMessage queues the notice for the client window and returns without waiting
        /// for it to be handled; the window and message id come from SetMessageInfo or
        /// MakeImportThread.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "PostMessage", SetLastError = true)]
        private static extern bool PostMessage(IntPtr hWnd, int Msg, int wParam, int lParam);

        /// <summary>
        /// Taken by fsw_Created and fsw_Changed so only one ReadResultXML scan at a time works on
        /// the shared caches and on waitingList.
        /// </summary>
        readonly object lockObj = new object();

        //メッセージ
        private uint message;
        /// <summary>
        /// Client id from SetMessageInfo; MakeWParam places it in the low 16 bits of wParam.
        /// </summary>
        private ushort nClientID;

        public int PROCESS_WAITSEC = 2;

        /// <summary>
        /// Every Export method and the my-number paths of MakeImportThread set this before any
        /// notice is built, because MakeWParam reads it at the moment each notice is sent.
        /// </summary>
        private int currentWparam;

        /// <summary>
        /// True while no wait is running. Starts true so the first MakeImportThread call is not
        /// refused; MakeImportThread sets it false just before XmlWait, and ProcessXML, EndThread
        /// and the immediate-result paths set it back.
        /// </summary>
        private bool bThreadEnd = true;
        /// <summary>
        /// Set by TimeOut when the wait expires. While true, ProcessXML ignores watcher events, and
        /// MakeImportThread lets a new import start even though bThreadEnd is still false.
        /// </summary>
        private bool bTimeOut = false;
        
        //イベント通知関数ポインタ
        private OnLineSKEventHandler CSEvent;

        //ウィンドウハンドル
        private IntPtr SChWnd = System.IntPtr.Zero;

        //フォルダ監視用ファイルシステムウォッチャオブジェクト
        private FileSystemWatcher fsw = null;

        //XML検査結果取得時のタイマー
        private System.Timers.Timer timer = null;

        /// <summary>
        /// Shared with the caller through the constructor: the my-number paths fill oliArr[0] and
        /// append entries to it, and OKOrNG reads the Error of every entry.
        /// </summary>
        private OnLineInfoArray oliArr;

        //リクエストXML保存先
        private string requestXmlFolder;
        //結果XML保存先
        private string resultXmlFolder;
        //（本人確認時）結果XML保存先
        private string faceXmlFolder;

        // 【OCR対応】
        private string ocrXmlFolder;
        /// <summary>
        /// When true, GetFaceXmlFolder returns ocrXmlFolder and ReadMyNumberList loads every XML in
        /// the period instead of only files with the result prefix.
        /// </summary>
        private bool bOCRMode = false;


        /// <summary>
        /// Inclusive range of write times that ReadMyNumberList accepts; the string forms appear
        /// only in the log and in the not-found message.
        /// </summary>
        private System.DateTime myNumStartTime;
        private System.DateTime myNumEndTime;
        private string myNumStartStr;
        private string myNumEndStr;

        /// <summary>
        /// Requests whose replies are still awaited, in export order; an empty list is what
        /// IsMyNumberMode calls the my-number case. ReadResultXML clears it once every entry is
        /// answered and refills it with any follow-up requests.
        /// </summary>
        private List<IWaitingXML> waitingList = new List<IWaitingXML>();

        /// <summary>
        /// Files found by MakeXMLCache in the current scan, keyed by full path. The readers hold
        /// only a path and are parsed later, when a writer's name matches. The PDF and ZIP
        /// dictionaries record presence only.
        /// </summary>
        private Dictionary<string, OSKXmlReader> cacheXML = new Dictionary<string, OSKXmlReader>();
        private Dictionary<string, bool> cachePDF = new Dictionary<string, bool>();

        /// <summary>
        /// Cleared by ExportAndReadyXml when the patient's insurance kind is 0, so that with
        /// nothing queued MakeImportThread reads a single my-number reply instead of the whole
        /// list; ClearCache sets it back to true.
        /// </summary>
        private bool isMyNumberIkkatsu = true;

        /// <summary>
        /// usedPDF, usedZIP and usedXML keep replies consumed earlier in this import, so a rescan
        /// after a follow-up request cannot match them again; InitThread empties them, ClearCache
        /// does not.
        /// </summary>
        private Dictionary<string, bool> usedPDF = new Dictionary<string, bool>();

        private Dictionary<string, bool> cacheZIP = new Dictionary<string, bool>();

        private Dictionary<string, bool> usedZIP = new Dictionary<string, bool>();

        private Dictionary<string, OSKXmlReader> usedXML = new Dictionary<string, OSKXmlReader>();

        // 特定健診時のパラメータ
        private string yakuzaiFolder;
        /// <summary>
        /// The XML save folders (yakuzaiFolder and kenshinFolder) and the PDF save folders receive
        /// the moved or copied replies in ReadResultXML; an empty value makes the reply fall
        /// through to the next branch there.
        /// </summary>
        private string kenshinFolder;
        private string yakuzaiPDFFolder;
        private string kenshinPDFFolder;
        /// <summary>
        /// Batch replies are filed here, the batch request writers take their start time from it,
        /// and the batch list, count and unzip methods all scan it.
        /// </summary>
        private string multiXmlFolder;
        /// <summary>
        /// Bounds for ReadMultiDownloadResultCore; a bound whose year is not above 1900, such as
        /// the default DateTime, switches that side of the filter off.
        /// </summary>
        private DateTime multiStartTime;
        private DateTime multiEndTime;

        private DateTime shikakukakuninbi;

        private OnLineSKBase skbase;

        /// <summary>
        /// Copied from MakeImportThread. The value 1 means consumed replies are moved to save
        /// folders or deleted; any other value means they are copied and left in place.
        /// </summary>
        private int nDelete;
        /// <summary>
        /// 0 keeps directory order in ReadMyNumberList, 1 sorts oldest first and 2 newest first;
        /// ReadMyNumberResultXML sorts ascending for any value other than 2.
        /// </summary>
        private int sortOrder = 0;

        /// <summary>
        /// CheckLockFile tries to open a file up to LOCK_WAIT_CT times, LOCK_WAIT_TIME ms apart. A
        /// file still held by its writer is therefore waited on for about one second (10 × 100 ms)
        /// before this scan leaves it out.
        /// </summary>
        private readonly int LOCK_WAIT_TIME = 100;
        private readonly int LOCK_WAIT_CT = 10;

        /// <summary>
        /// Only the shared array and base object are stored here. SetXmlFolder and SetMessageInfo
        /// (or MakeImportThread) must run before an import, since the folders and window start
        /// empty.
        /// </summary>
        public XmlManager( OnLineInfoArray oliArr, OnLineSKBase skbase )
            : base()
        {
            this.oliArr = oliArr;
            this.skbase = skbase;
        }

        //メッセージ情報設定
        public void SetMessageInfo(IntPtr SChWnd, uint message, ushort nClientID)
        {
            // A zero window handle turns off the PostMessage notices in most paths, leaving only
            // the event delegate.
            this.SChWnd = SChWnd;
            this.message = message;
            this.nClientID = nClientID;
        }

        //リクエストXMLを作成
        public void ExportAndReadyXml(OnLineInfo oli)
        {
            // The entry is stamped with a start time taken from the result folder. MakeXMLCache
            // later skips replies written no later than the oldest such time, so leftovers from
            // earlier runs are not matched.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            // For insurance kind 0 nothing is queued. Clearing isMyNumberIkkatsu makes
            // MakeImportThread take the single my-number path (SetMyNumberStartTime, then
            // ReadMyNumberResultXML) instead of the list path.
            if (oli.HobufCurrent.ho_shurui.getHobetu() == 0)
            {
                this.isMyNumberIkkatsu = false;
                return;
            }
            // The writer writes its request file and is then queued; its ResXmlName and start time
            // are what MakeXMLCache and ReadResultXML match replies against.
            OSKXmlWriter wr = new OSKXmlWriter001(oli, oliArr);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportAndReadyXml(001) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_HOKENKAKUNIN;
        }
        //一括照会リクエストXMLを作成
        public void ExportAndReadyXml(OnLineInfoArray aOli)
        {
            aOli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter005(aOli);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportAndReadyXml(005) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_IKKATSUHOKENKAKUNIN;
        }

        //照会リクエストXMLを作成
        public bool ExportAndReadyXmlReference( OnLineInfo oli, OnLineSKEventHandler handler)
        {
            // Set before the early exits below, because MakeWParam in their notices reads it.
            this.currentWparam = WPARAM_SHOUKAITOUROKU;
            if (handler != null)
            {
                CSEvent = handler;
            }
            // A reference already registered and not being changed (no update value, or the same
            // value) needs no request. The client is told at once, and false tells the caller that
            // nothing was queued.
            if (!string.IsNullOrEmpty(oli.ReferenceCurrent))
            {
                if (string.IsNullOrEmpty(oli.ReferenceUpdate)
                    || oli.ReferenceCurrent == oli.ReferenceUpdate)
                {
                    if (this.SChWnd != System.IntPtr.Zero)
                    {
                        // Both notices carry the reference-registration wParam and the OK/NG
                        // result of the errors recorded so far.
                        PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), this.OKOrNG());
                    }
                    if (CSEvent != null)
                    {
                        CSEvent.BeginInvoke(this.MakeWParam(),
                                            this.OKOrNG(),
                                            null, null, "参照番号登録済み");
                    }
                    return false;
                }
            }
            // An entry already judged to have no valid qualification is skipped the same way, with
            // a notice and false.
            if (oli.Result == (int)OnLineConstants.QualificationValidity.INVALID)
            {
                if (this.SChWnd != System.IntPtr.Zero)
                {
                    PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), this.OKOrNG());
                }
                if (CSEvent != null)
                {
                    CSEvent.BeginInvoke(this.MakeWParam(),
                                        this.OKOrNG(),
                                        null, null, "該当資格なしのためスキップ");
                }
                return false;
            }


            // Only an entry that passes both checks is stamped and queued; true tells the caller
            // that a reply must be waited for.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter003(oli);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportAndReadyXmlReference(003) waitingList.Count=" + this.waitingList.Count.ToString());
            return true;
        }

        //一括照会リクエストXMLを作成
        public bool ExportAndReadyXmlReference( OnLineInfoArray oliArr, OnLineSKEventHandler handler)
        {
            // Set first so the empty-array notice below carries the batch reference job kind.
            currentWparam = WPARAM_IKKATSUSHOUKAITOUROKU;
            if (handler != null)
            {
                CSEvent = handler;
            }

            // An empty array has nothing to register, so the client is told at once and false is
            // returned without queuing a writer.
            if (oliArr.Count == 0)
            {
                if (this.SChWnd != System.IntPtr.Zero)
                {
                    PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), this.OKOrNG());
                }
                if (CSEvent != null)
                {
                    CSEvent.BeginInvoke(this.MakeWParam(),
                                        this.OKOrNG(),
                                        null, null, "照会登録する保険なし");
                }
                return false;
            }
            // Only the first entry is stamped; the writer is built over the whole array.
            oliArr[0].StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter009(oliArr);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportAndReadyXmlReference(009) waitingList.Count=" + this.waitingList.Count.ToString());
            return true;
        }

        //薬剤情報提供戻りXMLを作成
        // nKind：1（PDFのみ）2（XMLのみ）3（PDFとXML）
        public void ExportAndReadyXmlYakuzai(OnLineInfo oli, int nKind, int MedicalTreatmentFlag)
        {
            // The stamp comes before the insurance check, so an entry of kind 0 is stamped but
            // nothing is queued, and currentWparam keeps its previous value.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            if (oli.HobufCurrent.ho_shurui.getHobetu() == 0)
            {
                return;
            }
            // nKind is stored on the entry as its file category and also picks the job kind below:
            // 1 or 3 report as the PDF job, and 2 (or any other value) as the XML job.
            oli.FileCategory = nKind;
            OSKXmlWriter wr = new YZKXmlWriter001(oli, resultXmlFolder, MedicalTreatmentFlag);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);

            Logger.LogOut("ExportAndReadyXmlYakuzai waitingList.Count=" + this.waitingList.Count.ToString());

            // For example, nKind 3 (PDF and XML) gives WPARAM_YAKUZAIINFO_PDF, so the notice's
            // high word is 5.
            if (nKind == 1 || nKind == 3)
            {
                this.currentWparam = WPARAM_YAKUZAIINFO_PDF;
            }
            else
            {
                currentWparam = WPARAM_YAKUZAIINFO_XML;
            }
        }

        //特定健診情報取得結果XMLを作成
        // nKind：1（PDFのみ）2（XMLのみ）3（PDFとXML）
        public void ExportAndReadyXmlTokuteikenshin(OnLineInfo oli, int nKind, int MedicalTreatmentFlag)
        {
            // Same sequence as ExportAndReadyXmlYakuzai, with the health-check writer and job
            // kinds 6 (PDF) or 8 (XML).
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            if (oli.HobufCurrent.ho_shurui.getHobetu() == 0)
            {
                return;
            }
            oli.FileCategory = nKind;
            OSKXmlWriter wr = new TKKXmlWriter001(oli, resultXmlFolder, MedicalTreatmentFlag);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);

            Logger.LogOut("ExportAndReadyXmlTokuteiKenshin waitingList.Count=" + this.waitingList.Count.ToString());

            if (nKind == 1 || nKind == 3)
            {
                this.currentWparam = WPARAM_TOKUTEIKENSHININFO_PDF;
            }
            else
            {
                this.currentWparam = WPARAM_TOKUTEIKENSHININFO_XML;
            }
        }

		// 一括取得XMLを作成
        public void ExportAndReadyXmlIkkatsuUpload(System.DateTime month)
        {
            // The batch upload request is tied to no patient entry, so the start time is set on
            // the writer itself. It is taken from the batch folder rather than the result folder,
            // after the request file is written.
            OSKXmlWriter wr = new OSKXmlWriter013(month);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            this.waitingList.Add(wr);
            wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            Logger.LogOut("ExportAndReadyXml(013) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_IKKATSU_UPLOAD;
        }

		// 一括取得結果XMLを作成
        public void ExportAndReadyXmlIkkatsuDownload(string fileName)
        {
            // 訪問診療票／一括取得応答情報（訪問）取得
            if (fileName.StartsWith("OQSmuhvq"))
            {
                // The file-name prefix picks the writer: each of the two named prefixes has its
                // own, and any other name gets the default batch download writer. Each writer is
                // given the full path, joined with a backslash.
                OSKXmlWriter wr = new OSKXmlWriter019(multiXmlFolder + "\\" + fileName);
                wr.MakeXML(requestXmlFolder, resultXmlFolder);
                this.waitingList.Add(wr);
                wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            }
            // オンライン資格請求診療票／一括取得応答情報（オンライン）取得
            else if (fileName.StartsWith("OQSmuonq"))
            {
                OSKXmlWriter wr = new OSKXmlWriter023(multiXmlFolder + "\\" + fileName);
                wr.MakeXML(requestXmlFolder, resultXmlFolder);
                this.waitingList.Add(wr);
                wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            }
            else
            {
                OSKXmlWriter wr = new OSKXmlWriter015(multiXmlFolder + "\\" + fileName);
                wr.MakeXML(requestXmlFolder, resultXmlFolder);
                this.waitingList.Add(wr);
                wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            }
            // All three branches report the one batch download job kind.
            Logger.LogOut("ExportAndReadyXml(015) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_IKKATSU_DOWNLOAD;
        }

        //資格確認时訪問診療資格確認リクエストXMLを作成
        public void ExportShikakuHomonRequestXml(OnLineInfo oli)
        {
            // Same stamping and queuing as the other single-patient requests, with the shared
            // array also passed to the writer.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter025(oli, oliArr);
            wr.MakeXML(this.requestXmlFolder, this.resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportShikakuHomonRequestXml(025) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_HOUMON_KAKUNIN;
        }

        //資格確認时オンライン資格確認資格確認リクエストXMLを作成
        public void ExportShikakuOnlineRequestXml(OnLineInfo oli)
        {
            // Same pattern as ExportShikakuHomonRequestXml with its own writer and job kind.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter027(oli, oliArr);
            wr.MakeXML(this.requestXmlFolder, this.resultXmlFolder);
            this.waitingList.Add(wr);
            Logger.LogOut("ExportShikakuHomonRequestXml(027) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_ONLINE_KAKUNIN;
        }

        //閲覧取消リクエストXMLを作成
        public void ExportEtsuranTorikeshiRequestXml(OnLineInfo oli, int MedicalTreamtmentFlag)
        {
            // The flag is passed through to the writer; the entry is stamped from the result
            // folder like the other single-patient requests.
            oli.StartTime = Util.GetStartDate(this.resultXmlFolder);
            OSKXmlWriter wr = new OSKXmlWriter037(oli, oliArr, MedicalTreamtmentFlag);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            waitingList.Add(wr);
            Logger.LogOut("ExportEtsuranTorikeshiRequestXml(037) waitingList.Count=" + this.waitingList.Count.ToString());
            currentWparam = XmlManager.WPARAM_ETSURAN_TORIKESHI;
        }

        // 訪問診療請求XMLを作成
        public void ExportHomonShinryoRequestXml(System.DateTime from, System.DateTime to)
        {
            // The period is passed to the writer, and as with the batch upload, the start time
            // comes from the batch folder after the file is written.
            OSKXmlWriter wr = new OSKXmlWriter017(from, to);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            waitingList.Add(wr);
            wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            Logger.LogOut("ExportAndReadyXml(017) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_IKKATSU_HOUMON_UPLOAD;
        }

        // オンライン資格確認請求XMLを作成
        public void ExportOnlineShinryoRequestXml(System.DateTime consentFrom, System.DateTime consentTo,
            System.DateTime exFrom, System.DateTime exTo)
        {
            // Both periods go to the writer; start time and job kind are handled as for the
            // visiting-care request.
            OSKXmlWriter wr = new OSKXmlWriter021(consentFrom, consentTo, exFrom, exTo);
            wr.MakeXML(requestXmlFolder, resultXmlFolder);
            waitingList.Add(wr);
            wr.SetStartTime(Util.GetStartDate(this.multiXmlFolder));
            Logger.LogOut("ExportAndReadyXml(021) waitingList.Count=" + this.waitingList.Count.ToString());
            this.currentWparam = WPARAM_IKKATSU_ONLINE_UPLOAD;
        }



        //マイナンバー読込時の開始時刻を保存する
        public void SetMyNumberStartTime()
        {
            // Makes sure oliArr[0] exists, adding a new entry when the array is empty, because the
            // my-number paths and GetOldestStartTime read oliArr[0].
            OnLineInfo oli;
            if (oliArr.Count == 0)
            {
                oli = new OnLineInfo(skbase);
                oliArr.Add(oli);
                oli.OrgLoc = oliArr.Count - 1;
            }
            else
            {
                oli = oliArr[0];
            }
            // The stamp comes from the face folder (the OCR folder in OCR mode) because that is
            // where the my-number reply is looked for; MakeXMLCache then skips files there written
            // no later than this time.
            oli.StartTime = Util.GetStartDate(this.GetFaceXmlFolder());
        }


        //スレッドの立ち上げ
        public int MakeImportThread(int msec, int nDelete, OnLineSKEventHandler handler, IntPtr hWnd)
        {
            //動いてるスレッドがあったら終了
            if (!this.bTimeOut && !this.bThreadEnd)
            {
                // A wait counts as running only if it has neither ended nor timed out; a second
                // import then gets -1 and no state changes.
                return -1;
            }
            // An error recorded since the last reset is reported as NG at once and cleared, and no
            // import is started.
            if (Logger.ErrorOccured)
            {
                PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), this.OKOrNG());
                Logger.ResetError();
                return -1;
            }

            // These replace the values of any previous import. The handler and window given here
            // receive every later notice, including those from ExportAndReadyXmlReference.
            this.nDelete = nDelete;
            CSEvent = handler;
            SChWnd = hWnd;
            // Empties the scan caches and the used-file records, so replies consumed by the
            // previous import can be matched again if they are still present.
            InitThread();
            // With nothing queued and the list flag still set, every my-number reply in the period
            // is read in one pass and answered synchronously, with no watcher or timer.
            if (IsMyNumberListMode())
            {
                currentWparam = WPARAM_HOKENKAKUNIN;
                int ret = ReadMyNumberList();
                // ret is the number of files loaded, so 0 means no reply fell in the period; a
                // single passed-in entry is then marked as not found.
                if (ret == 0)
                {
                    Logger.ErrOut("指定した期間にマイナンバーカードのデータが見つかりませんでした\n期間：" + myNumStartStr + "～" + myNumEndStr, true);
                    if (oliArr.Count == 1)
                    {
                        oliArr[0].NotHitFlag = true;
                    }
                }
                // Marked ended before the notices, so a client reacting to them can start the next
                // import.
                bThreadEnd = true;

                // For example, ret 3 gives XML_RESULTOK (1) and ret 0 gives XML_NOTEXIST_MYNUMBER
                // (4).
                int lParam = XML_RESULTOK;
                if (ret == 0)
                {
                    lParam = XML_NOTEXIST_MYNUMBER;
                }
                if (CSEvent != null)
                {
                    CSEvent.BeginInvoke(this.MakeWParam(), lParam, null, null, "XML返送あり");
                }
                if (SChWnd != System.IntPtr.Zero)
                {
                    PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), lParam);
                }
                Logger.ResetError();
                return 0;
            }
            else if (IsMyNumberMode())
            {
                // Single my-number read: only the start time is set here. ReadResultXML then goes
                // to ReadMyNumberResultXML because the queue is empty.
                currentWparam = WPARAM_HOKENKAKUNIN;
                SetMyNumberStartTime();
            }

            if (CSEvent != null)
            {
                // Invoke runs the handler before the first scan and waits for it, so the client
                // sees the waiting notice first; the other notices use BeginInvoke and do not wait
                // for the handler.
                CSEvent.Invoke(this.MakeWParam(), XML_PROSESSING, string.Format("XML待機中"));
            }

            // A reply may already be in place; if the first scan completes, the result is sent at
            // once and no wait starts.
            if (ReadResultXML())
            {
                bThreadEnd = true;
                // OKOrNG clears the error it reports, so it is asked once for both notices.
                int lParam = this.OKOrNG();
                if (CSEvent != null)
                {
                    CSEvent.BeginInvoke(this.MakeWParam(),
                                        lParam,
                                        null, null, "XML返送あり");
                }
                if (SChWnd != System.IntPtr.Zero)
                {
                    PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), lParam);
                }
                return 0;
            }

            // Otherwise the wait is marked running and XmlWait starts the timer and the folder
            // watcher. The method returns without waiting, and ProcessXML or TimeOut sends the
            // final notice later.
            bTimeOut = false;
            bThreadEnd = false;
            XmlWait(msec);
            return 0;
        }

        /// <summary>
        /// Sends any lParam and text, with the current job's wParam, to the delegate and, if one is
        /// set, to the window.
        /// </summary>
        public void SendMsgToClient(int lParam, String msg)
        {
            if (CSEvent != null)
            {
                CSEvent.BeginInvoke(this.MakeWParam(),
                                    lParam,
                                    null, null, msg);
            }

            if (this.SChWnd != System.IntPtr.Zero)
            {
                PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), lParam);
            }

        }

        /// <summary>
        /// Returns NG when any entry has Error 2. Otherwise it returns NG when the logger recorded
        /// an error since its last reset, clearing that error. Otherwise it returns OK. For
        /// example, entries with Error 0, 2, 0 give XML_RESULTNG and leave the logger flag
        /// untouched.
        /// </summary>
        public int OKOrNG()
        {
            foreach (OnLineInfo oli in oliArr)
            {
                if (oli.Error == 2)
                {
                    return XML_RESULTNG;
                }
            }
            if (Logger.ErrorOccured)
            {
                Logger.ResetError();
                return XML_RESULTNG;
            }
            return XML_RESULTOK;
        }

        #region スレッド生成、待ち受け

        /// <summary>
        /// Called at the start of every import, so each import begins with no cached and no
        /// consumed files.
        /// </summary>
        public void InitThread()
        {
            cacheXML.Clear();
            usedXML.Clear();

            cachePDF.Clear();
            usedPDF.Clear();

            cacheZIP.Clear();
            usedZIP.Clear();
        }

        /// <summary>
        /// XMLのロックを確認する
        /// XMLをZIPに書き込んでいる間のファイルアクセスロックの間でないか調べる
        /// </summary>
        bool CheckLockFile(string path)
        {
            // Each attempt opens the file for reading only to test access, and the stream is
            // closed at once. Success breaks before the sleep, so an unlocked file costs no delay.
            int i = 0;
            while (i < LOCK_WAIT_CT )
            {
                try
                {
                    FileStream fs = File.Open(path, FileMode.Open, FileAccess.Read);
                    fs.Close();
                    fs.Dispose();
                    break;
                }
                catch (Exception)
                {
                    Logger.LogOut(path + " is locked(" + (i + 1) + " times), try again");
                }
                ++i;
                System.Threading.Thread.Sleep(LOCK_WAIT_TIME);
            }

            // i reaches LOCK_WAIT_CT only if every attempt threw.
            if (i == LOCK_WAIT_CT)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// 結果XML用フォルダのファイルを検索し、キャッシュを作成する。
        /// </summary>
        void MakeXMLCache(bool isMyNumber)
        {
            Logger.LogOut("MakeXMLCache Start");
            // Replies to queued requests are sought in the result folder, and my-number replies in
            // the face folder.
            string destFolder = this.resultXmlFolder;
            if (isMyNumber)
            {
                destFolder = GetFaceXmlFolder();
            }
            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            // A missing folder is reported in a message box and the cache is left as it was, so
            // this scan matches nothing new.
            if (!diXML.Exists)
            {
                System.Windows.Forms.MessageBox.Show("結果XML用フォルダ" + destFolder + "にアクセスできません。");
                return;
            }
            Logger.LogOut("GetOldestStartTime() -> " + GetOldestStartTime().ToString());

            FileInfo[] aFi;
            if (isMyNumber)
            {
                // In my-number mode every XML in the folder is a candidate. Otherwise only files
                // named as some writer's expected reply are, with ResXmlName used as the search
                // pattern.
                aFi = diXML.GetFiles("*.xml");
            }
            else
            {
                List<FileInfo> fi1 = new List<FileInfo>();
                for (int i = 0; i < waitingList.Count; i++)
                {
                    // A failing lookup for one writer is logged, and the other writers are still
                    // searched.
                    try
                    {
                        fi1.AddRange(diXML.GetFiles(waitingList[i].ResXmlName));
                    }
                    catch (Exception e)
                    {
                        Logger.LogOut("GetFiles() Failed: " + e.Message);
                    }
                }
                aFi = fi1.ToArray();
            }
            Logger.LogOut("XML " + aFi.Length + " Files");

            foreach (FileInfo fi in aFi)
            {
                // A file that stays locked is skipped this time; the next watcher event scans
                // again.
                if (!CheckLockFile(fi.FullName))
                {
                    Logger.LogOut("Failed to read" + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                // XMLの変更日が作成開始日時より前の場合は読み込み対象外
                if (GetOldestStartTime() >= fi.LastWriteTime)
                {
                    // Equal times count as old: with an oldest start of 10:00:00, a file written
                    // at 10:00:00 is skipped and one written at 10:00:01 is cached.
                    Logger.LogOut("Skip " + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                Logger.LogOut("Load " + fi.FullName
                            + " date=" + fi.LastWriteTime.ToString());
                // Only the path is set here. The XML is parsed in ReadResultXML when a writer's
                // name matches, or in ReadMyNumberResultXML for the chosen file.
                OSKXmlReader xr = new OSKXmlReader();
                xr.XmlPath = fi.FullName;
                cacheXML[fi.FullName] = xr;
            }

            List<FileInfo> fi2 = new List<FileInfo>();
            for (int i = 0; i < waitingList.Count; i++)
            {
                // A writer without a PDF has an empty name, which matches nothing (and throws on Mono).
                if (waitingList[i].PDFName == "")
                {
                    continue;
                }
                // PDF names are reduced to the bare file name for the search, so a PDF is looked
                // for only in the same folder as the XML replies.
                fi2.AddRange(diXML.GetFiles(Path.GetFileName(waitingList[i].PDFName)));
            }
            aFi = fi2.ToArray();

            Logger.LogOut("PDF " + aFi.Length + " Files");
            foreach (FileInfo fi in aFi)
            {
                if (!CheckLockFile(fi.FullName))
                {
                    Logger.LogOut("Failed to read" + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                // 変更日が作成開始日時より前の場合は読み込み対象外
                if (GetOldestStartTime() >= fi.LastWriteTime)
                {
                    continue;
                }

                Logger.LogOut("Load " + fi.FullName
                            + " date=" + fi.LastWriteTime.ToString());
                // Only presence is recorded; the stored true is later passed as the last argument
                // of the save-folder calls.
                cachePDF[fi.FullName] = true;
            }

            List<FileInfo> fi3 = new List<FileInfo>();
            for (int i = 0; i < waitingList.Count; i++)
            {
                // The ZIP reply shares the XML reply's name with .zip in place of .xml; for
                // example, a writer expecting R_1.xml is matched by R_1.zip.
                fi3.AddRange(diXML.GetFiles(Path.GetFileName(waitingList[i].ResXmlName.Replace(".xml", ".zip"))));
            }
            aFi = fi3.ToArray();

            Logger.LogOut("ZIP " + aFi.Length + " Files");
            foreach (FileInfo fi in aFi)
            {
                if (!CheckLockFile(fi.FullName))
                {
                    Logger.LogOut("Failed to read" + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                // 変更日が作成開始日時より前の場合は読み込み対象外
                if (GetOldestStartTime() >= fi.LastWriteTime)
                {
                    continue;
                }

                Logger.LogOut("Load " + fi.FullName
                            + " date=" + fi.LastWriteTime.ToString());
                cacheZIP[fi.FullName] = true;
            }

        }

        //ファイルキャッシュをクリアする
        public void ClearCache()
        {
            // Unlike InitThread, this keeps the used-file records but resets the my-number list
            // flag and the logger error.
            this.cacheXML.Clear();
            this.cachePDF.Clear();
            this.cacheZIP.Clear();
            isMyNumberIkkatsu = true;
            Logger.ResetError();
        }

        /// <summary>
        /// An empty queue is the only test for my-number mode, so any Export method that queues a
        /// writer takes the next import out of it.
        /// </summary>
        public bool IsMyNumberMode()
        {
            return (waitingList.Count == 0);
        }

        public bool IsMyNumberListMode()
        {
            // List mode also requires that ExportAndReadyXml has not skipped a single-patient
            // request for insurance kind 0 since the last ClearCache.
            return (IsMyNumberMode() && this.isMyNumberIkkatsu);
        }

        public DateTime GetOldestStartTime()
        {
            // new DateTime() has year 1, below the 1900 test, so the first writer's time is always
            // taken, and after that only earlier times replace it. For example, writers stamped
            // 10:05 and 10:02 give 10:02.
            DateTime date = new System.DateTime();
            if (IsMyNumberMode())
            {
                // Requires oliArr to be non-empty; SetMyNumberStartTime makes sure of that before
                // a my-number scan.
                return oliArr[0].StartTime;
            }
            foreach (IWaitingXML iw in waitingList)
            {
                if (iw.StartTime < date || date.Year < 1900)
                {
                    date = iw.StartTime;
                }
            }
            return date;
        }

        public bool ReadResultXML()
        {
            // Reset first so that only an error found by this scan decides the early true return
            // below and the later OKOrNG result.
            Logger.ResetError();
            Logger.LogOut("ReadResultXML Start waitingList.Count=" + waitingList.Count);
            if (IsMyNumberMode())
            {
                return ReadMyNumberResultXML();
            }
            MakeXMLCache(false);
            // If building the cache recorded an error, true ends the wait, and the caller's OKOrNG
            // then reports NG.
            if (Logger.ErrorOccured)
            {
                return true;
            }
            // bFind[i] becomes true once any reply (XML, PDF or ZIP) for waitingList[i] is seen.
            // The per-scan dictionaries collect the matches, and they are acted on and marked used
            // only if every entry is found.
            bool[] bFind = new bool[waitingList.Count];
            Dictionary<string, OSKXmlReader> mxrXML = new Dictionary<string, OSKXmlReader>();
            Dictionary<string, bool> mbPDF = new Dictionary<string, bool>();
            Dictionary<string, bool> mbZIP = new Dictionary<string, bool>();
            Dictionary<string, TKKXmlReader002> mtkrTkk = new Dictionary<string, TKKXmlReader002>();
            Dictionary<string, YZKXmlReader002> myzrYzk = new Dictionary<string, YZKXmlReader002>();
            Dictionary<string, IIkkatsuReader> miiIikkatsu = new Dictionary<string, IIkkatsuReader>();
            foreach (string key in cacheXML.Keys)
            {
                // A reply consumed earlier in this import is never matched again.
                if (usedXML.ContainsKey(key))
                {
                    continue;
                }
                OSKXmlReader reader = cacheXML[key];
                for (int i = 0; i < waitingList.Count; i++)
                {
                    Logger.LogOut("waitingList[i].StartTime="+waitingList[i].StartTime+" reader.Date="+reader.Date);

                    // The reader's XmlName must equal the writer's ResXmlName exactly, and only
                    // then is the XML parsed.
                    if (waitingList[i].ResXmlName
                        == reader.XmlName)
                    {
                        reader.LoadXML(reader.XmlPath);
                        // Classification 0 matches any writer and 2 matches only an
                        // OSKXmlWriter001; any other value leaves the file unmatched for this
                        // writer.
                        if ((reader.Classification == 2 && waitingList[i] is OSKXmlWriter001)
                            || reader.Classification == 0)
                        {
                            // 入院/入院外を別々に確認している場合、別の結果を取り込まないよう識別子を照合する
                            if (waitingList[i] is OSKXmlWriter001 && !(waitingList[i] is OSKXmlWriter037))
                            {
                                OSKXmlWriter001 wr = (OSKXmlWriter001)waitingList[i];
                                // A differing identifier moves on to the next writer, which also
                                // skips the polling check below for this one.
                                if (wr.Info.ArbitraryFileIdentifier != reader.ArbitraryIdentifer)
                                {
                                    continue;
                                }
                            }

                            // The writer counts as answered even if the reply carries one of the
                            // errors below; the error flag that ErrOut sets then turns the final
                            // result NG.
                            bFind[i] = true;
                            mxrXML[key] = reader;

                            // エラーコード、エラーメッセージチェック
                            XmlNode xnErrID = reader.GetXML().SelectSingleNode(@"XmlMsg/MessageHeader/MessageId");
                            XmlNode xnErrText = reader.GetXML().SelectSingleNode("XmlMsg/MessageHeader/MessageContents");
                            XmlNode xnRecCode = reader.GetXML().SelectSingleNode(@"XmlMsg/MessageBody/ProcessingResultCode");
                            XmlNode xnRecText = reader.GetXML().SelectSingleNode("XmlMsg/MessageBody/ProcessingResultMessage");
                            // A header error takes precedence over a body result message. Either
                            // one is logged as an error and ends the search for this file.
                            if (xnErrID != null && xnErrText != null)
                            {
                                string msg = "次のエラーが発生しました。" + xnErrText.InnerText;
                                Logger.ErrOut(msg, true);
                                break;
                            }
                            else if (xnRecCode != null && xnRecText != null)
                            {
                                string msg = "次のエラーが発生しました。" + xnRecText.InnerText;
                                Logger.ErrOut(msg, true);
                                break;
                            }

                            Logger.LogOut("Matched");

                            if (waitingList[i] is TKKXmlWriter001)
                            {
                                // The writer's own reader receives the whole cache so it can find
                                // its reply files. It is stored under this file's key so that the
                                // save step below knows which reader files it.
                                TKKXmlReader002 reader2 = (TKKXmlReader002)waitingList[i].GetReader();
                                reader2.SetXML(cacheXML);
                                mtkrTkk[key] = reader2;
                            }
                            if (waitingList[i] is YZKXmlWriter001)
                            {
                                YZKXmlReader002 reader2 = (YZKXmlReader002)waitingList[i].GetReader();
                                reader2.SetXML(cacheXML);
                                myzrYzk[key] = reader2;
                            }
                            if (waitingList[i].IsIkkatsu)
                            {
                                miiIikkatsu[key] = (IIkkatsuReader)waitingList[i].GetReader();
                            }
                            // One file answers at most one writer.
                            break;
                        }
                    }
                    // For a polling writer, a reply that has one of the two listed codes and this
                    // request's reception number is an interim reply. The request is retried and
                    // this scan ends without consuming anything.
                    if (waitingList[i] is OSKXmlWriter007
                        || waitingList[i] is OSKXmlWriter011)
                    {
                        OSKXmlWriter wr = (OSKXmlWriter)waitingList[i];

                        // 返信XMLのエラー情報を取得
                        // 返送XMLのリクエスト受付番号を取得
                        XmlNode xnErrID = reader.GetXML().SelectSingleNode(@"XmlMsg/MessageHeader/ErrorCode");
                        XmlNode xnReceptionNumber = reader.GetXML().SelectSingleNode(@"XmlMsg/MessageHeader/ReceptionNumber");
                        if (xnErrID != null && xnReceptionNumber != null)
                        {
                            // 接続処理中と一括取得処理中の場合
                            if (xnErrID.InnerText == "OQSB1017I" || xnErrID.InnerText == "OQSO1042I")
                            {
                                // リクエスト受付番号が一致した場合
                                if (xnReceptionNumber.InnerText == wr.ReceptionNumber)
                                {
                                    // The sleep below blocks whichever thread runs this scan: the
                                    // watcher's event thread (holding lockObj), or the caller of
                                    // MakeImportThread. With WaitingTime 2 the successive waits
                                    // are 2, 4 and 8 seconds.
                                    if (this.CSEvent != null)
                                    {
                                        CSEvent.Invoke(this.MakeWParam(), XML_PROSESSING, string.Format("オンライン資格確認中 -　現在{0}秒間隔で結果を問い合わせています", wr.WaitingTime));
                                    }
                                    Logger.LogOut(string.Format("オンライン資格確認中 -　現在{0}秒間隔で結果を問い合わせています", wr.WaitingTime));

                                    // 待機
                                    System.Threading.Thread.Sleep(wr.WaitingTime * 1000);

                                    // 問い合わせ間隔を倍にする
                                    wr.WaitingTime *= 2;

                                    // 返送XMLのファイル削除
                                    if (nDelete == 1)
                                    {
                                        try
                                        {
                                            Logger.LogOut("before delete");
                                            File.Delete(key);
                                            Logger.LogOut("after delete");
                                        }
                                        catch (Exception ex)
                                        {
                                            Logger.ErrOut(key + "の削除に失敗しました message=" + ex.Message);
                                        }
                                    }

                                    // キャッシュクリアしないと、XML_PROSESSING と判定されたXMLを再度読んでしまう
                                    this.cacheXML.Clear();

                                    // 再処理とみなしてStartTimeを更新
                                    if (wr is OSKXmlWriter007)
                                    {
                                        OSKXmlWriter007 wr2 = (OSKXmlWriter007)wr;
                                        Logger.LogOut("StartTime Changed"
                                                      + " " + wr2.Info.StartTime.ToString()
                                                      + " -> " + reader.Date);
                                        // Only the 007 writer's entry moves to the interim reply's
                                        // date; the 011 writer keeps its start time.
                                        wr2.Info.StartTime = reader.Date;
                                    }

                                    // リクエスト再送信
                                    wr.MakeXML(requestXmlFolder, resultXmlFolder);
                                    // Returning false leaves this scan's matches unconsumed and
                                    // keeps the wait going for the resent request.
                                    return false;   // while繰り返す
                                }
                            }
                        }
                    }
                }
            }

            // PDF keys are full paths, so a PDF matches only when PDFName holds that same full
            // path. A matched PDF marks its writer answered even with no XML reply.
            foreach (string key in cachePDF.Keys)
            {
                Logger.LogOut("Checking " + key);
                if (mbPDF.ContainsKey(key))
                {
                    Logger.LogOut(key + " has already used");
                    continue;
                }

                for (int i = 0; i < waitingList.Count; i++)
                {
                    if (waitingList[i].IsPDF)
                    {
                        Logger.LogOut("waitingList[i].PDFName =" + waitingList[i].PDFName);
                        if (key == waitingList[i].PDFName)
                        {
                            Logger.LogOut("Matched");
                            bFind[i] = true;
                            mbPDF[key] = true;

                            if (waitingList[i] is TKKXmlWriter001)
                            {
                                TKKXmlReader002 reader2 = (TKKXmlReader002)waitingList[i].GetReader();
                                mtkrTkk[key] = reader2;
                            }
                            if (waitingList[i] is YZKXmlWriter001)
                            {
                                YZKXmlReader002 reader2 = (YZKXmlReader002)waitingList[i].GetReader();
                                myzrYzk[key] = reader2;
                            }
                        }
                    }
                }
            }

            foreach (string key in cacheZIP.Keys)
            {
                Logger.LogOut("Checking " + key);
                if (mbZIP.ContainsKey(key))
                {
                    Logger.LogOut(key + " has already used");
                    continue;
                }

                for (int i = 0; i < waitingList.Count; i++)
                {
                    if (waitingList[i].IsZIP)
                    {
                        // The ZIP is matched by file name only, using the name derived from
                        // ResXmlName as in MakeXMLCache; ZIPName is only logged here.
                        string zipName = Path.GetFileName(waitingList[i].ResXmlName.Replace(".xml", ".zip"));
                        Logger.LogOut("waitingList[i].ZIPName =" + waitingList[i].ZIPName);
                        if (Path.GetFileName(key) == zipName)
                        {
                            Logger.LogOut("Matched");
                            bFind[i] = true;
                            mbZIP[key] = true;
                            // A 025 writer's ZIP only marks the writer as answered and is not
                            // handed to the batch readers for filing.
                            if (!(waitingList[i] is OSKXmlWriter025))
                            {
                                miiIikkatsu[key] = (IIkkatsuReader)waitingList[i].GetReader();
                            }
                        }
                    }
                }
            }

            // すべてのリクエストに対する結果ファイルが見つかったかをこれでチェック。
            for (int i = 0; i < waitingList.Count; i++)
            {
                // A single unanswered writer is enough to keep waiting. Nothing has been moved,
                // deleted or marked used, so the next scan starts the matching over.
                if (bFind[i] == false)
                {
                    Logger.LogOut("No Match");
                    return false;
                }
            }

			// ここから先は、本当にファイルが存在した場合のみ
            if (nDelete == 1)
            {
                // With nDelete 1, each matched XML goes to the first configured save folder that
                // applies (health check, drug information, batch); otherwise it is deleted. A
                // failure is logged and the loop goes on.
                foreach (string key in mxrXML.Keys)
                {
                    try
                    {
                        // 特定健診
                        if (mtkrTkk.ContainsKey(key) && !String.IsNullOrEmpty(this.kenshinFolder))
                        {
                            Logger.LogOut("before moveTokutei");
                            mtkrTkk[key].MoveToHozonFolder(key, this.kenshinFolder, false);
                            Logger.LogOut("after moveTokutei");
                        }
                        // 薬情
                        else if (myzrYzk.ContainsKey(key) && !String.IsNullOrEmpty(this.yakuzaiFolder))
                        {
                            Logger.LogOut("before moveYakuzai");
                            myzrYzk[key].MoveToHozonFolder(key, this.yakuzaiFolder, false);
                            Logger.LogOut("after moveYakuzai");
                        }
                        // 一括取得
                        else if (miiIikkatsu.ContainsKey(key) && !string.IsNullOrEmpty(this.multiXmlFolder))
                        {
                            Logger.LogOut("before moveMulti");
                            miiIikkatsu[key].MoveToHozonFolder(key, this.multiXmlFolder);
                            Logger.LogOut("after moveMulti");
                        }
                        else
                        {
                            Logger.LogOut("before delete");
                            File.Delete(key);
                            Logger.LogOut("after delete");
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut(key + "の削除に失敗しました message=" + ex.Message);
                    }
                }

                // PDFの移動、または表示
                foreach (string key in mbPDF.Keys)
                {
                    // A PDF with no configured save folder is opened instead, each on its own
                    // thread, so the scan does not wait for the viewer to start.
                    if (mtkrTkk.ContainsKey(key) && !String.IsNullOrEmpty(this.kenshinPDFFolder))
                    {
                        Logger.LogOut("before moveTokutei");
                        mtkrTkk[key].MoveToHozonFolder(key, this.kenshinPDFFolder, mbPDF[key]);
                        Logger.LogOut("after moveTokutei");
                    }
                    else if (myzrYzk.ContainsKey(key) && !String.IsNullOrEmpty(this.yakuzaiPDFFolder))
                    {
                        Logger.LogOut("before moveYakuzai");
                        myzrYzk[key].MoveToHozonFolder(key, this.yakuzaiPDFFolder, mbPDF[key]);
                        Logger.LogOut("after moveYakuzai");
                    }
                    else
                    {
                        // 別スレッドでPDFを開く
                        System.Threading.ParameterizedThreadStart pts = null;
                        System.Threading.Thread thread = null;
                        pts = new System.Threading.ParameterizedThreadStart((target) =>
                        {
                            // Mono 6 no longer hands a file on to xdg-open itself, so it is named there.
                            System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + key + "\"") : new System.Diagnostics.ProcessStartInfo(key));
                        });
                        // The lambda captures the foreach variable key; since C# 5 each iteration
                        // has its own copy, so each thread opens its own file.
                        thread = new System.Threading.Thread(pts);
                        thread.Start(thread);
                    }
                }

                // 一括取得
                foreach (string key in mbZIP.Keys)
                {
                    if (miiIikkatsu.ContainsKey(key) && !string.IsNullOrEmpty(this.multiXmlFolder))
                    {
                        Logger.LogOut("before moveTokutei");
                        miiIikkatsu[key].MoveToHozonFolder(key, this.multiXmlFolder);
                        Logger.LogOut("after moveTokutei");
                    }
                }
            }
            else
            {
                // With nDelete other than 1, files are copied to the save folders and left in
                // place. Plain XML replies and PDFs with no save folder get no action.
                foreach (string key in mxrXML.Keys)
                {
                    try
                    {
                        // 特定健診
                        if (mtkrTkk.ContainsKey(key) && !String.IsNullOrEmpty(this.kenshinFolder))
                        {
                            Logger.LogOut("before copyTokutei");
                            mtkrTkk[key].CopyToHozonFolder(key, this.kenshinFolder, false);
                            Logger.LogOut("after copyTokutei");
                        }
                        // 薬情
                        else if (myzrYzk.ContainsKey(key) && !String.IsNullOrEmpty(this.yakuzaiFolder))
                        {
                            Logger.LogOut("before copyYakuzai");
                            myzrYzk[key].CopyToHozonFolder(key, this.yakuzaiFolder, false);
                            Logger.LogOut("after copyYakuzai");
                        }
                        // 一括取得
                        else if (miiIikkatsu.ContainsKey(key) && !string.IsNullOrEmpty(this.multiXmlFolder))
                        {
                            Logger.LogOut("before moveMulti");
                            miiIikkatsu[key].CopyToHozonFolder(key, this.multiXmlFolder);
                            Logger.LogOut("after moveMulti");
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut(key + "のコピーに失敗しました message=" + ex.Message);
                    }
                }
                // PDFのコピー
                foreach (string key in mbPDF.Keys)
                {
                    if (mtkrTkk.ContainsKey(key) && !String.IsNullOrEmpty(this.kenshinPDFFolder))
                    {
                        Logger.LogOut("before moveTokutei");
                        mtkrTkk[key].CopyToHozonFolder(key, this.kenshinPDFFolder, mbPDF[key]);
                        Logger.LogOut("after moveTokutei");
                    }
                    else if (myzrYzk.ContainsKey(key) && !String.IsNullOrEmpty(this.yakuzaiPDFFolder))
                    {
                        Logger.LogOut("before moveYakuzai");
                        myzrYzk[key].CopyToHozonFolder(key, this.yakuzaiPDFFolder, mbPDF[key]);
                        Logger.LogOut("after moveYakuzai");
                    }
                }
                // 一括取得
                foreach (string key in mbZIP.Keys)
                {
                    if (miiIikkatsu.ContainsKey(key) && !string.IsNullOrEmpty(this.multiXmlFolder))
                    {
                        Logger.LogOut("before moveTokutei");
                        miiIikkatsu[key].CopyToHozonFolder(key, this.multiXmlFolder);
                        Logger.LogOut("after moveTokutei");
                    }
                }
            }

            // Second stage: each writer's reader applies its reply and may return a follow-up
            // writer. Those are collected here and become the new queue.
            List<IWaitingXML> nowWaiting = new List<IWaitingXML>();

            for (int i = 0; i < waitingList.Count; ++i)
            {
                OSKXmlReader reader = waitingList[i].GetReader();
                if (reader is OSKXmlReader026)
                {
                    OSKXmlReader026 zaitakuReader = (OSKXmlReader026)reader;
                    // ZIPName is taken as a name in the result folder. UnzipZaitakuDownload loads
                    // the extracted XML into the reader before Update runs.
                    UnzipZaitakuDownload(waitingList[i].ZIPName, i, nDelete, ref zaitakuReader);
                }
                else if (reader is OSKXmlReader002)
                {
                    OSKXmlReader002 reader2 = (OSKXmlReader002)reader;
                    reader2.SetFaceFolder(faceXmlFolder);
                    reader2.SetResultFolder(resultXmlFolder);
                    reader.SetXML(cacheXML);
                }
                else
                {
                    reader.SetXML(cacheXML);
                }
                // A failing Update is logged with its stack trace, and the loop goes on with the
                // next reader.
                try
                {
                    reader.Update();
                }
                catch (Exception ex)
                {
                    string msg = "XML読み込み時に次のエラーが発生しました。\n\n" + ex.Message + "\n"
                               + "場所：" + ex.StackTrace;
                    Logger.ErrOut(msg, false);
                }
                // Errors are stored by queue position i, so the caller's error slots follow the
                // order in which the requests were exported.
                if (reader is IError)
                {
                    skbase.SetError(i, (IError)reader);
                }
                Logger.LogOut("Update i=" + i);
                // A follow-up writer has its request file written at once and waits for its own
                // reply.
                OSKXmlWriter wr = reader.GetNextWriter();
                if (wr != null)
                {
                    wr.MakeXML(requestXmlFolder, resultXmlFolder);
                    nowWaiting.Add(wr);
                }
            }
            // The queue is replaced only after every reader has run, so the position i used for
            // errors does not shift during the loop.
            waitingList.Clear();
            Logger.LogOut("waitingList.Clear");
            foreach (string key in mxrXML.Keys)
            {
                usedXML[key] = mxrXML[key];
            }
            foreach (string key in mbPDF.Keys)
            {
                usedPDF[key] = mbPDF[key];
            }
            foreach (string key in mbZIP.Keys)
            {
                usedZIP[key] = mbZIP[key];
            }
            // A follow-up keeps the wait alive: false leaves the watcher running in ProcessXML, or
            // makes MakeImportThread start XmlWait, and the follow-up's reply is matched in a
            // later scan.
            if (nowWaiting.Count > 0)
            {
                waitingList.AddRange(nowWaiting);
                return false;
            }
            Logger.LogOut("ReadResultXML end");


            return true;
        }   // ReadResultXML

        /// <summary>
        /// マイナンバーのキャッシュを作成して、対象ファイルを検索し、
        /// 一番新しいファイルを読み込んで情報取得し、oliArrに格納する
        /// </summary>
        /// <returns>対象となるファイルを読み込んだ場合true</returns>
        public bool ReadMyNumberResultXML()
        {
            MakeXMLCache(true);
            if (Logger.ErrorOccured)
            {
                return true;
            }

            //取得日時が一番新しいindexを保持する
            OSKXmlReader reader = null;
            DateTime date = new DateTime();
            string fileName = "";

            // Keys are sorted by write time, ascending (descending when sortOrder is 2), and the
            // loop below takes the first. So the oldest cached file is read, or the newest with
            // sortOrder 2; for example, files written at 10:01 and 10:03 give 10:01 by default.
            List<String> cacheXMLKeys = new List<string>();
            cacheXMLKeys.AddRange(cacheXML.Keys);
            cacheXMLKeys.Sort((key1, key2) =>
            {
                FileInfo fi1 = new FileInfo(key1);
                FileInfo fi2 = new FileInfo(key2);
                int cmp = fi1.LastWriteTime.CompareTo(fi2.LastWriteTime);

                if (this.sortOrder == 2)
                {
                    return -1 * cmp;
                }
                else
                {
                    return 1 * cmp;
                }
            });

            foreach (string key in cacheXMLKeys)
            {
                OSKXmlReader xr = cacheXML[key];
                FileInfo fi = new FileInfo(key);
                // The first key always passes because date starts at year 1, so the loop loads
                // that file and stops.
                if (date.Year < 1900 || (date.Year >= 1900 && date < fi.LastWriteTime))
                {
                    date = fi.LastWriteTime;
                    reader = xr;
                    fileName = key;
                    xr.LoadXML(fileName);
                    break;
                }
            }
            // No cached file, that is none newer than the start time, returns false and the wait
            // goes on.
            if (reader == null)
            {
                return false;
            }
            // The file is deleted before its content is applied; the parsed XML is already held by
            // the reader.
            if (nDelete == 1)
            {
                try
                {
                    Logger.LogOut("before delete");
                    File.Delete(fileName);
                    Logger.LogOut("after delete");
                }
                catch (Exception ex)
                {
                    Logger.ErrOut(fileName + "の削除に失敗しました message=" + ex.Message);
                }
            }
            // The reply is applied to oliArr[0], with the whole array passed in as well.
            OSKXmlReader002 reader2 = new OSKXmlReader002(reader, oliArr[0], oliArr);

            reader2.SetFaceFolder(faceXmlFolder);
            reader2.SetResultFolder(resultXmlFolder);
            reader2.Update();
            return true;
        }

        /// <summary>
        /// 結果XML用フォルダを検索し、有効なXMLを取得して構造体配列に変換する
        /// </summary>
        /// <returns>検索した総数</returns>
        public int ReadMyNumberList()
        {
            Logger.LogOut("ReadMyNumberList Start");
            string destFolder = GetFaceXmlFolder();

            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            // A missing folder is shown in a message box and gives 0, which MakeImportThread
            // reports as no my-number data.
            if (!diXML.Exists)
            {
                System.Windows.Forms.MessageBox.Show("結果XML用フォルダ" + destFolder + "にアクセスできません。");
                return 0;
            }

            FileInfo[] aFi = diXML.GetFiles("*.xml");
            Logger.LogOut("StartTime=" + myNumStartTime.ToString() + "(" + myNumStartStr + ") EndTime=" + myNumEndTime.ToString() + "(" + myNumEndStr + ")");

            List<FileInfo> fi1 = new List<FileInfo>();
            fi1.AddRange(aFi);
            // With sortOrder 0, the files stay in the order GetFiles returned them.
            if (this.sortOrder == 1 || this.sortOrder == 2)
            {
                fi1.Sort(delegate(FileInfo f1, FileInfo f2)
                {
                    int cmp = f1.LastWriteTime.CompareTo(f2.LastWriteTime);
                    if (this.sortOrder == 2)
                    {
                        return -1 * cmp;
                    }
                    else
                    {
                        return 1 * cmp;
                    }
                });
            }
            aFi = fi1.ToArray();

            List<OSKXmlReader> rd = new List<OSKXmlReader>();

            foreach (FileInfo fi in aFi)
            {
                //期間外のファイルはロードしない
                if (myNumStartTime > fi.LastWriteTime || myNumEndTime < fi.LastWriteTime)
                {
                    // Both bounds are inclusive: a file written exactly at the start or the end
                    // time is kept.
                    Logger.LogOut("Skip " + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                // Outside OCR mode only files with this result prefix count. Every loaded file
                // adds to the returned count, even if it later fails to parse.
                if (bOCRMode || fi.Name.StartsWith("OQSsiquc01res_"))
                {
                    OSKXmlReader xr = new OSKXmlReader();
                    xr.LoadXML(fi.FullName);
                    Logger.LogOut("Load " + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    rd.Add(xr);
                }
            }
            // While bFirst is false, oliArr[0] is still free to take a reply. Once it is used,
            // each further file fills a new entry, cloned from the saved first one when the caller
            // passed a single entry.
            bool bFirst = false;
            OnLineInfo oli0 = new OnLineInfo(skbase);
            bool bOne = false;
            // The template is saved only when exactly one entry was passed in; otherwise new
            // entries start empty.
            if (this.oliArr.Count == 1)
            {
                // 最初のoliをとっておく
                oliArr[0].Clone(ref oli0);
                bOne = true;
            }
            int i;
            for (i = 0; i < rd.Count; ++i)
            {
                OSKXmlReader xr = rd[i];
                OnLineInfo oli;
                // When the caller passed more than one entry, every file gets a new entry.
                if (bFirst == false && this.oliArr.Count == 1)
                {
                    oli = oliArr[0];
                }
                else
                {
                    bFirst = true;
                    oli = new OnLineInfo(skbase);
                    if (bOne)
                    {
                        oli0.Clone(ref oli);
                    }
                }
                OSKXmlReader002 reader;
                try
                {
                    // Each reader gets its own empty array, so the persons it finds come back
                    // through GetOliArr and are added below instead of being written into oliArr
                    // directly.
                    reader = new OSKXmlReader002(xr, oli, new OnLineInfoArray());
                }
                catch
                {
                    // A file that cannot be read is skipped without using up oliArr[0], which
                    // stays free for the next file.
                    continue;
                }

                reader.SetFaceFolder(faceXmlFolder);
                reader.SetResultFolder(resultXmlFolder);

                try
                {
                    reader.Update();
                }
                catch
                {
                    continue;
                }

                // count is the number of persons that the reply produced.
                int count = reader.GetOliArr().Length;
                // Once the first entry has been taken, all persons of each further reply are
                // appended.
                if (bFirst == true)
                {
                    OnLineInfo[] newArr = reader.GetOliArr();
                    this.oliArr.AddRange(newArr);
                    foreach (OnLineInfo oli1 in newArr)
                    {
                        oli1.OrgLoc = this.oliArr.Count - 1;
                    }
                    count = newArr.Length;
                }
                // An invalid result with no persons keeps the entry with its update buffers
                // cleared, so the caller sees the file with no insurance data. The existing
                // entry, already in the list, is kept once and later replies get new entries.
                if (oli.Result == (int)OnLineConstants.QualificationValidity.INVALID
                    && count == 0)
                {
                    oli.HobufUpdate.Clear();
                    oli.PebufUpdate.Clear();
                    Logger.LogOut("QualificationValidity=4 file=" + oli.ResultXmlFile);
                    if (bFirst == true)
                    {
                        this.oliArr.Add(oli);
                    }
                    bFirst = true;
                    continue;
                }
                // 複数対象者
                if (count > 0)
                {
                    Logger.LogOut("Add to result idx=" + (oliArr.Count-1)
                                +" file=" + oliArr[oliArr.Count - 1].ResultXmlFile);
                    // 配列にコピーして追加
                    if (bFirst == false && count > 1)
                    {
                        // 2人以上の場合は2人目以上を格納する
                        OnLineInfo[] newArr = reader.GetOliArr();
                        // For the reply that filled oliArr[0], its first person stands for that
                        // entry, so only the second and later persons are appended; 3 persons give
                        // 2 new entries.
                        for (int j = 1; j < newArr.Length; ++j)
                        {
                            OnLineInfo oli1 = newArr[j];
                            this.oliArr.Add(oli1);
                            oli1.OrgLoc = this.oliArr.Count - 1;
                        }
                    }
                    bFirst = true;
                }
            }
            // The count is of files loaded in the period, not of entries made, so 0 means no file
            // matched.
            return rd.Count;
        }


        //XMLファイルが出来次第、タイマー通知関数で呼ばれる。
        public void ProcessXML(object sender, EventArgs e)
        {
            Logger.LogOut("ProcessXML");
            // Events that arrive after a timeout or after the wait ended do nothing; the watcher
            // is disabled then, but events already raised can still come in.
            if (bTimeOut)
            {
                return;
            }
            if (bThreadEnd)
            {
                return;
            }
            // An incomplete scan leaves the watcher and timer running, and the next created or
            // changed file triggers another scan.
            if (!ReadResultXML())
            {
                Logger.LogOut("ReadResultXML() -> false in ProcessXML");
                return;
            }
            Logger.LogOut("ReadResultXML() -> true in ProcessXML");
            // The watcher and timer stop before the notice is sent, so no further scan or timeout
            // follows a result already reported.
            if (fsw != null)
            {
                fsw.EnableRaisingEvents = false;
            }
            if (timer != null)
            {
                timer.Stop();
            }
            // Ended before the client is told, so a next import that the notice starts is not refused.
            bThreadEnd = true;

            // The same lParam goes to the window and to the delegate.
            int lParam = this.OKOrNG();
            if (SChWnd != System.IntPtr.Zero)
            {
                PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), lParam);
            }
            if (CSEvent != null)
            {
                CSEvent.BeginInvoke(this.MakeWParam(),
                                    lParam,
                                    null, null, "XML返送あり");
            }
        }

        //ファイル監視スレッドでのデータ返送処理のタイムアウトイベント
        public void TimeOut(object sender, EventArgs e)
        {
            Logger.LogOut("TimeOut");
            // A wait that already ended is not reported a second time.
            if (bThreadEnd)
            {
                return;
            }
            // bTimeOut lets MakeImportThread start a new import and makes late watcher events a
            // no-op.
            bTimeOut = true;
            if (fsw != null)
            {
                fsw.EnableRaisingEvents = false;
            }
            if (timer != null)
            {
                timer.Stop();
            }
            // The queue is dropped, so unanswered requests are forgotten and the next import
            // starts with nothing queued.
            waitingList.Clear();
            Logger.LogOut("waitingList.Clear in TimeOut");

            // キャッシュ内容をログ出力
            Logger.LogOutInCache();

            if (SChWnd != System.IntPtr.Zero)
            {
                PostMessage(this.SChWnd, (int)this.message, this.MakeWParam(), XML_TIMEOUT);
            }
            if (CSEvent != null)
            {
                CSEvent.BeginInvoke(this.MakeWParam(),
                                    XML_TIMEOUT,
                                    null, null, "タイムアウト");
            }
        }

        /// <summary>
        /// wParam holds the client id in the low 16 bits and the job kind times 65536 above them.
        /// For example, nClientID 5 with WPARAM_SHOUKAITOUROKU (2) gives 5 | 131072 = 131077.
        /// </summary>
        public int MakeWParam()
        {
            int n = 0;
            n = this.nClientID;
            n |= 65536 * this.currentWparam;
            return n;
        }

        //XMLの生成完了のファイル監視開始
        public void XmlWait(int msec)
        {
            Logger.LogOut("XmlWait");
            // A one-shot timer (AutoReset false) of msec milliseconds. With SynchronizingObject
            // set to this form, Elapsed is marshalled through the form onto its UI thread.
            timer = new System.Timers.Timer(msec);
            timer.AutoReset = false;

            timer.Elapsed += new System.Timers.ElapsedEventHandler(timer_Timeout);
            timer.SynchronizingObject = this;
            timer.Start();   // 監視継続時間(ミリ秒）経過時に実行するメソッドを設定

            // Same folder choice as MakeXMLCache: the result folder when requests are queued, the
            // face folder in my-number mode.
            string destFolder = this.resultXmlFolder;
            if (IsMyNumberMode())
            {
                destFolder = GetFaceXmlFolder();
            }

            try
            {
                // Every file name is watched; ReadResultXML decides which files matter, so
                // unrelated files only cause extra scans.
                fsw = new FileSystemWatcher(destFolder, "*.*");
            }
            catch (Exception e)
            {
                // If the folder cannot be watched, the error is logged and shown, but the timer
                // started above still runs and ends the wait with a timeout.
                Logger.ErrOut("結果XML用フォルダ" + destFolder + "にアクセスできません。message=" + e.Message);
                System.Windows.Forms.MessageBox.Show("結果XML用フォルダ" + destFolder + "にアクセスできません。");
                return;
            }


            // Both the creation of a file and each later write to it trigger a full scan under
            // lockObj.
            fsw.Created += new FileSystemEventHandler(fsw_Created);
            fsw.Changed += new FileSystemEventHandler(fsw_Changed);
            fsw.EnableRaisingEvents = true;
        }
        //結果XMLファイルが生成されたイベント
        public void fsw_Created(object sender, EventArgs e)
        {
            Logger.LogOut("fsw_Created");
            // The watcher may raise events on several threads at once: one scan at a time.
            lock (lockObj) ProcessXML(sender, e);
        }
        //結果XMLファイルに追記されたイベント
        public void fsw_Changed(object sender, EventArgs e)
        {
            Logger.LogOut("fsw_Changed");
            // The watcher may raise events on several threads at once: one scan at a time.
            lock (lockObj) ProcessXML(sender, e);
        }
        //結果XML取得待ちタイムアウトイベント
        public void timer_Timeout(object sender, EventArgs e)
        {
            Logger.LogOut("timer_Timeout");
            // A timer firing after the result was already sent does nothing.
            if (bThreadEnd)
            {
                return;
            }
            TimeOut(sender, e);
        }
        //メッセージループ終了
        public void EndThread()
        {
            Logger.LogOut("EndThread");
            try
            {
                // Both event sources stop first, so no scan or timeout starts afterwards. Marking
                // the wait ended and clearing the queue then let the next import begin fresh.
                if (timer != null)
                {
                    timer.Stop();
                    Logger.LogOut("timer.Stop in EndThread");
                }
                if (fsw != null)
                {
                    fsw.EnableRaisingEvents = false;
                    Logger.LogOut("fsw.EnableRaisingEvents = false in EndThread");
                }
                bThreadEnd = true;
                this.waitingList.Clear();
                Logger.LogOut("waitingList.Clear in EndThread");
            }
            catch (Exception ex)
            {
                Logger.ErrOut("EndThread error msg=" + ex.Message, false);
            }
        }

        #endregion

        #region 引数の受け渡し

        /// <summary>
        /// リクエストXML、結果XMLの保存先を設定する
        /// </summary>
        /// <param name="strRequestFolder">リクエストXMLの保存先</param>
        /// <param name="strResultFolder">結果XMLの保存先</param>
        public void SetXmlFolder(string strRequestFolder, string strResultFolder)
        {
            this.requestXmlFolder = strRequestFolder;
            this.resultXmlFolder = strResultFolder;
            // The face folder falls back to the result folder only when it has not been set, so
            // SetFaceXmlFolder may be called before or after this.
            if (string.IsNullOrEmpty(this.faceXmlFolder))
            {
                this.faceXmlFolder = strResultFolder;
            }
        }

        /// <summary>
        /// 照会結果ファイルの保存先
        /// </summary>
        public void SetFaceXmlFolder(string strResultFolder)
        {
            faceXmlFolder = strResultFolder;      

        }
        /// <summary>
        /// 照会結果ファイルの保存先（OCR用）
        /// </summary>
        /// <param name="strOCRFolder"></param>
        public void SetOCRXmlFolder(string strOCRFolder)
        {
            this.ocrXmlFolder = strOCRFolder;
        }

        public string GetFaceXmlFolder()
        {
            // Precedence: the OCR folder in OCR mode, then the face folder, then the result folder
            // when the face folder is empty.
            if (this.bOCRMode)
            {
                return this.ocrXmlFolder;
            }
            else if (String.IsNullOrEmpty(this.faceXmlFolder))
            {
                return this.resultXmlFolder;
            }
            return this.faceXmlFolder;
        }

        public string GetFaceXmlFolder2()
        {
            // Returns the face folder as stored, with no OCR or result-folder fallback.
            return faceXmlFolder;
        }

        public string GetResultXmlFolder()
        {
            return resultXmlFolder;
        }

        // 【OCR対応】
        public string GetOCRXmlFolder()
        {
            return ocrXmlFolder;
        }

        public string GetMultiXmlFolder()
        {
            return multiXmlFolder;
        }

        /// <summary>
        /// The DateTime bounds filter ReadMyNumberList; the strings are shown in its not-found
        /// message.
        /// </summary>
        public void SetStartKikan(System.DateTime start, System.DateTime end, string startStr, string endStr)
        {
            this.myNumStartTime = start;
            this.myNumEndTime = end;
            this.myNumStartStr = startStr;
            this.myNumEndStr = endStr;
        }

        public int SetYakuzaiXmlHozonFolder(string strYakuzaiFolder)
        {
            // The folder is stored even when it is missing; 1 means it exists now and 0 that it
            // does not.
            this.yakuzaiFolder = strYakuzaiFolder;
            if (System.IO.Directory.Exists(yakuzaiFolder))
            {
                return 1;
            }
            return 0;
        }

        public int SetTokuteikenshinXmlHozonFolder(string strkenshinFolder)
        {
            this.kenshinFolder = strkenshinFolder;
            if (System.IO.Directory.Exists(kenshinFolder))
            {
                return 1;
            }
            return 0;
        }

        public int SetYakuzaiPdfHozonFolder(string strYakuzaiFolder)
        {
            // PDF folders are stored without any check and always report 1.
            this.yakuzaiPDFFolder = strYakuzaiFolder;
            return 1;
        }

        public int SetTokuteikenshinPdfHozonFolder(string strkenshinFolder)
        {
            this.kenshinPDFFolder = strkenshinFolder;
            return 1;
        }

        public void SetShikakuKakuninbi(System.DateTime dt)
        {
            this.shikakukakuninbi = dt;
        }
        #endregion

        #region 情報取得
        /// <summary>
        /// 薬剤給付履歴情報XMLの更新日取得（薬情）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pbstrFileName"></param>
        /// <param name="pbstrUpdateTime"></param>
        /// <param name="plSize"></param>
        public void GetYakuzaiXml(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize)
        {
            GetKenshinYakuzaiXmlCore(lPidnum, ref pbstrFileName, ref pbstrUpdateTime, ref plSize, yakuzaiFolder, "YAKUZAI");
        }

        /// <summary>
        /// 特定健康診査情報取得結果XMLの更新日取得（特健）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pbstrFileName"></param>
        /// <param name="pbstrUpdateTime"></param>
        /// <param name="plSize"></param>
        public void GetKenshinXml(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize)
        {
            GetKenshinYakuzaiXmlCore(lPidnum, ref pbstrFileName, ref pbstrUpdateTime, ref plSize, kenshinFolder, "KENSHIN");
        }

        /// <summary>
        /// 特定健康診査情報取得結果XMLの更新日取得（特健、薬情）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pbstrFileName"></param>
        /// <param name="pbstrUpdateTime"></param>
        /// <param name="plSize"></param>
        public void GetKenshinYakuzaiXmlCore(int lPidnum, ref string pbstrFileName, ref string pbstrUpdateTime, ref int plSize, string folder, string fnameBase)
        {
            // The outputs start empty or zero, so a missing folder or no matching file leaves them
            // that way.
            pbstrFileName = "";
            pbstrUpdateTime = "";
            plSize = 0;

            // Util.MakeHozonFolder gives the per-patient folder under the base; an empty result or
            // a missing directory ends the search.
            string destFolder = Util.MakeHozonFolder(folder, lPidnum);
            if (String.IsNullOrEmpty(destFolder) || !System.IO.Directory.Exists(destFolder))
            {
                return;
            }

            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            // The search pattern is prefix, underscore, patient number, then anything ending in
            // .xml; patient 12 with KENSHIN gives KENSHIN_12*.xml.
            FileInfo[] aFi = diXML.GetFiles(fnameBase + "_" + lPidnum.ToString() + "*.xml");
            int ts_max = 0;
            foreach (FileInfo fi in aFi)
            {
                // The stamp is the text between the last underscore and the last dot; for example,
                // YAKUZAI_12_345.xml gives 345. A name lacking either mark, or with the dot before
                // the underscore, is skipped.
                int idxStart = fi.Name.LastIndexOf("_");
                int idxExt = fi.Name.LastIndexOf(".");
                if (idxStart == -1 || idxExt == -1 || idxStart >= idxExt)
                {
                    continue;
                }

                string strTimeStamp;
                int ts;
                strTimeStamp = fi.Name.Substring(idxStart + 1, idxExt - idxStart - 1);
                // A stamp that does not parse as an int leaves ts at 0, which never beats ts_max,
                // also starting at 0.
                int.TryParse(strTimeStamp, out ts);
                // The largest stamp wins, and on a tie the first file found is kept.
                if (ts > ts_max)
                {
                    ts_max = ts;
                    pbstrFileName = fi.Name;
                    pbstrUpdateTime = fi.LastWriteTime.ToString("yyyyMMddHHmmss");
                    plSize = (int)fi.Length;
                }
            }
        }

        /// <summary>
        /// 薬剤給付履歴情報取得結果提供開始日終了日の取得（薬情）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrStart"></param>
        /// <param name="pstrEnd"></param>
        public void GetLastYakuzaiXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd)
        {
            GetLastYakuzaiXmlInfoCore(lPidnum, ref pstrStart, ref pstrEnd, "YAKUZAI");
        }

        public void GetLastYakuzaiXmlInfoCore(int lPidnum, ref string pstrStart, ref string pstrEnd, string prefix)
        {
            pstrStart = "";
            pstrEnd = "";

            // Both the YAKUZAI and the SHINRYO prefix are looked up under yakuzaiFolder.
            string destFolder = Util.MakeHozonFolder(this.yakuzaiFolder, lPidnum);
            if (String.IsNullOrEmpty(destFolder) || !System.IO.Directory.Exists(destFolder))
            {
                return;
            }

            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            FileInfo[] aFi = diXML.GetFiles(prefix + "_" + lPidnum.ToString() + "*.xml");
            int ts_max = 0;
            int idxStart;
            int idxExt;
            string strTimeStamp;
            int ts2 = 0;
            int sPos;
            string strTimeStamp2;
            foreach (FileInfo fi in aFi)
            {

                idxStart = fi.Name.LastIndexOf("_");
                idxExt = fi.Name.LastIndexOf(".");
                if (idxStart == -1 || idxExt == -1 || idxStart >= idxExt)
                {
                    continue;
                }

                // The last two underscore-separated fields are read as start and end, and the file
                // with the largest end wins; for example, YAKUZAI_12_100_200.xml gives start "100"
                // and end "200".
                strTimeStamp = fi.Name.Substring(idxStart + 1, idxExt - idxStart - 1);
                int.TryParse(strTimeStamp, out ts2);
                // With no earlier underscore, sPos is -1 and the start field runs from the
                // beginning of the name; for X_200.xml it is "X", which parses to 0.
                sPos = fi.Name.Substring(0, idxStart).LastIndexOf("_");
                strTimeStamp2 = fi.Name.Substring(sPos + 1, idxStart - sPos - 1);
                int ts1 = 0;
                int.TryParse(strTimeStamp2, out ts1);
                if (ts2 > ts_max)
                {
                    ts_max = ts2;
                    pstrStart = ts1.ToString();
                    pstrEnd = ts_max.ToString();
                }
            }
        }

        /// <summary>
        /// 診療内容情報取得結果提供開始日終了日の取得
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrStart"></param>
        /// <param name="pstrEnd"></param>
        public void GetLastShinryoXmlInfo(int lPidnum, ref string pstrStart, ref string pstrEnd)
        {
            GetLastYakuzaiXmlInfoCore(lPidnum, ref pstrStart, ref pstrEnd, "SHINRYO");
        }

        /// <summary>
        /// 薬剤給付履歴情報PDFの更新日取得（薬情）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrUpdate"></param>
        /// <param name="fullName"></param>
        public void GetYakuzaiPdfInfo(int lPidnum, ref string pstrUpdate, bool fullName)
        {
            GetYakuzaiPdfInfoCore(lPidnum, ref pstrUpdate, fullName, "YAKUZAI");
        }

        public void GetYakuzaiPdfInfoCore(int lPidnum, ref string pstrUpdate, bool fullName, string prefix)
        {
            pstrUpdate = "";

            string destFolder = Util.MakeHozonFolder(this.yakuzaiPDFFolder, lPidnum);
            if (String.IsNullOrEmpty(destFolder) || !System.IO.Directory.Exists(destFolder))
            {
                return;
            }

            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            FileInfo[] aFi = diXML.GetFiles(prefix + "_" + lPidnum.ToString() + "*.pdf");
            // Stamps here are parsed as long, so values beyond the int range still compare.
            // fullName picks between returning the winning file's full path and its stamp.
            long ts_max = 0;
            foreach (FileInfo fi in aFi)
            {
                int idxStart = fi.Name.LastIndexOf("_");
                int idxExt = fi.Name.LastIndexOf(".");
                if (idxStart == -1 || idxExt == -1 || idxStart >= idxExt)
                {
                    continue;
                }

                string strTimeStamp;
                long ts;
                strTimeStamp = fi.Name.Substring(idxStart + 1, idxExt - idxStart - 1);
                long.TryParse(strTimeStamp, out ts);
                if (ts > ts_max)
                {
                    ts_max = ts;
                    if (fullName)
                    {
                        pstrUpdate = fi.FullName;
                    }
                    else
                    {
                        // The returned text is the parsed number, so leading zeros in the name are
                        // dropped; a stamp of 0042 gives "42".
                        pstrUpdate = ts_max.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// 診療内容情報PDFの更新日取得
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrUpdate"></param>
        /// <param name="fullName"></param>
        public void GetShinryoPdfInfo(int lPidnum, ref string pstrUpdate, bool fullName)
        {
            GetYakuzaiPdfInfoCore(lPidnum, ref pstrUpdate, fullName, "SHINRYO");
        }

        /// <summary>
        /// 特定健康診査情報取得結果PDFの更新日取得（特健）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <param name="pstrUpdate"></param>
        /// <param name="fullName"></param>
        public void GetTokuteikenshinPdfInfo(int lPidnum, ref string pstrUpdate, bool fullName)
        {
            // Same search as GetYakuzaiPdfInfoCore, with the KENSHIN prefix under
            // kenshinPDFFolder.
            pstrUpdate = "";

            string destFolder = Util.MakeHozonFolder(this.kenshinPDFFolder, lPidnum);
            if (String.IsNullOrEmpty(destFolder) || !System.IO.Directory.Exists(destFolder))
            {
                return;
            }

            DirectoryInfo diXML = new DirectoryInfo(destFolder);
            FileInfo[] aFi = diXML.GetFiles("KENSHIN_" + lPidnum.ToString() + "*.pdf");
            long ts_max = 0;
            foreach (FileInfo fi in aFi)
            {
                int idxStart = fi.Name.LastIndexOf("_");
                int idxExt = fi.Name.LastIndexOf(".");
                if (idxStart == -1 || idxExt == -1 || idxStart >= idxExt)
                {
                    continue;
                }

                string strTimeStamp;
                long ts;
                strTimeStamp = fi.Name.Substring(idxStart + 1, idxExt - idxStart - 1);
                long.TryParse(strTimeStamp, out ts);
                if (ts > ts_max)
                {
                    ts_max = ts;
                    if (fullName)
                    {
                        pstrUpdate = fi.FullName;
                    }
                    else
                    {
                        pstrUpdate = ts_max.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// 薬剤給付履歴情報PDFを開く（薬情）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <returns></returns>
        public int OpenYakuzaiPdf(int lPidnum)
        {
            string path = "";
            GetYakuzaiPdfInfo(lPidnum, ref path, true);
            // An empty path means no PDF was found, so 0 is returned and no viewer is started.
            if (path == "")
            {
                return 0;
            }
            // Mono 6 no longer hands a file on to xdg-open itself, so it is named there.
            System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + path + "\"") : new System.Diagnostics.ProcessStartInfo(path));
            return 1;
        }

        /// <summary>
        /// 診療内容情報PDFを開く
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <returns></returns>
        public int OpenShinryoPdf(int lPidnum)
        {
            string path = "";
            GetShinryoPdfInfo(lPidnum, ref path, true);
            if (path == "")
            {
                return 0;
            }
            // Mono 6 no longer hands a file on to xdg-open itself, so it is named there.
            System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + path + "\"") : new System.Diagnostics.ProcessStartInfo(path));
            return 1;
        }

        /// <summary>
        /// 特定健康診査情報取得結果PDFを開く（特健）
        /// </summary>
        /// <param name="lPidnum"></param>
        /// <returns></returns>
        public int OpenTokuteikenshinPdf(int lPidnum)
        {
            string path = "";
            GetTokuteikenshinPdfInfo(lPidnum, ref path, true);
            if (path == "")
            {
                return 0;
            }
            // Mono 6 no longer hands a file on to xdg-open itself, so it is named there.
            System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new System.Diagnostics.ProcessStartInfo("xdg-open", "\"" + path + "\"") : new System.Diagnostics.ProcessStartInfo(path));
            return 1;
        }
        #endregion

        /// <summary>
        /// Returns the previous order so the caller can put it back later.
        /// </summary>
        public int SetSortOrder(int lKind)
        {
            int oldOrder = this.sortOrder;
            this.sortOrder = lKind;
            return oldOrder;
        }

        // 【OCR対応】
        /// <summary>
        /// OCRモードを設定する
        /// OCRの場合はXMLの収集内容が異なるため、モードの設定により収集内容を変更する
        /// </summary>
        /// <param name="b">OCRの場合はtrue</param>
        public void SetOCRMode(bool b)
        {
            this.bOCRMode = b;
        }

        public void SetMultiXmlHozonFolder(string multiXmlFolder)
        {
            this.multiXmlFolder = multiXmlFolder;
        }


        public int GetMultiCount()
        {
            // Counts batch upload replies in the batch folder; GetFiles throws if the folder does
            // not exist.
            DirectoryInfo diMulti = new DirectoryInfo(multiXmlFolder);
            FileInfo[] aFi = diMulti.GetFiles("OQSmutic01res_*.xml");
            return aFi.Length;
        }

        // 一括取得対象ファイルのダウンロードが終了しているか返す
        public int IsMultiNotDownloaded(int loc)
        {
            DirectoryInfo diMulti = new DirectoryInfo(multiXmlFolder);
            FileInfo[] aFi = diMulti.GetFiles("OQSmutic01res_*.xml");
            // loc indexes the same listing that GetMultiCount counts, and an index out of range
            // gives -1.
            if (loc < 0 || loc >= aFi.Length)
            {
                return -1;
            }
            // The download reply has the same name with 02 in place of 01; OQSmutic01res_00007.xml
            // pairs with OQSmutic02res_00007.xml. The result is 0 when that file exists and 1 when
            // it does not.
            FileInfo fi = new FileInfo(aFi[loc].FullName.Replace("OQSmutic01res_", "OQSmutic02res_"));
            if (fi.Exists)
            {
                return 0;
            }
            return 1;
        }

        // 一括アップ対象ファイル取得
        public List<IkkatsuUploadResult> ReadMultiUploadResult_Itaku()
        {
            return ReadMultiUploadResultCore("OQSmutic01res_*.xml", IkkatsuUploadResult.IkkatsuType.Itaku);
        }

        // 訪問診療／オンライン資格の一括取得応答情報取得にも対応
        public List<IkkatsuUploadResult> ReadMultiUploadResultCore(string wildCard, IkkatsuUploadResult.IkkatsuType type)
        {
            // Every matching file becomes one result, oldest first, with no date filter applied.
            List<IkkatsuUploadResult> resList = new List<IkkatsuUploadResult>();
            DirectoryInfo diMulti = new DirectoryInfo(multiXmlFolder);
            FileInfo[] aFi = diMulti.GetFiles(wildCard);
            List<FileInfo> fi1 = new List<FileInfo>();
            fi1.AddRange(aFi);
            fi1.Sort(delegate(FileInfo f1, FileInfo f2)
            {
                return f1.LastWriteTime.CompareTo(f2.LastWriteTime);
            });
            aFi = fi1.ToArray();
            foreach (FileInfo fi in aFi)
            {
                IkkatsuUploadResult iur = new IkkatsuUploadResult(fi.FullName, type);
                resList.Add(iur);
                Logger.LogOut("ReadMultiUploadResultCore result added file=" + fi.FullName);
            }
            return resList;
        }

        // 訪問診療取得
        public List<IkkatsuUploadResult> ReadMultiUploadResult_Houmon()
        {
            return ReadMultiUploadResultCore("OQSmuhvq01res_*.xml", IkkatsuUploadResult.IkkatsuType.Houmon);
        }
        // オンライン請求取得
        public List<IkkatsuUploadResult> ReadMultiUploadResult_Online()
        {
            return ReadMultiUploadResultCore("OQSmuonq01res_*.xml", IkkatsuUploadResult.IkkatsuType.Online);
        }

        public void SetMultiStartKikan(System.DateTime start, System.DateTime end)
        {
            multiStartTime = start;
            multiEndTime = end;
        }

        // 一括ダウンロード対象ファイル取得
        public List<IkkatsuDownloadResult> ReadMultiDownloadResult_Itaku()
        {
            return ReadMultiDownloadResultCore("OQSmutic02res_*.xml", IkkatsuDownloadResult.IkkatsuType.Itaku);
        }
        public List<IkkatsuDownloadResult> ReadMultiDownloadResultCore(string wildCard, IkkatsuDownloadResult.IkkatsuType type)
        {
            List<IkkatsuDownloadResult> resList = new List<IkkatsuDownloadResult>();
            DirectoryInfo diMulti = new DirectoryInfo(multiXmlFolder);
            FileInfo[] aFi4 = diMulti.GetFiles(wildCard);
            List<FileInfo> fi14 = new List<FileInfo>();
            fi14.AddRange(aFi4);
            // Newest first, so the most recent download result heads the list.
            fi14.Sort(delegate(FileInfo fi1, FileInfo fi2)
            {
                return -1 * fi1.LastWriteTime.CompareTo(fi2.LastWriteTime);
            });
            FileInfo[] aFi = fi14.ToArray();
            foreach (FileInfo fi in aFi)
            {
                // 一括ダウンロード時の基準期間から外れていたら対象外
                if ((multiStartTime.Year > 1900 && multiStartTime > fi.LastWriteTime)
                 || (multiEndTime.Year > 1900 && multiEndTime < fi.LastWriteTime))
                {
                    // Each bound applies only when its year is above 1900, so unset bounds (year
                    // 1) accept every file. With only the start set, files written at or after it
                    // are kept.
                    Logger.LogOut("Skip " + fi.FullName
                                + " date=" + fi.LastWriteTime.ToString());
                    continue;
                }

                IkkatsuDownloadResult iur = new IkkatsuDownloadResult(fi.FullName, type);
                resList.Add(iur);
                Logger.LogOut("ReadMultiDownloadResultCore result added file=" + fi.FullName);
            }
            return resList;
        }

        public List<IkkatsuDownloadResult> ReadMultiDownloadResult_Houmon()
        {
            return ReadMultiDownloadResultCore("OQSmuhvq02res_*.xml", IkkatsuDownloadResult.IkkatsuType.Houmon);
        }
        public List<IkkatsuDownloadResult> ReadMultiDownloadResult_Online()
        {
            return ReadMultiDownloadResultCore("OQSmuonq02res_*.xml", IkkatsuDownloadResult.IkkatsuType.Online);
        }

        // 処理対象のZIPファイル総数を返す
        public int UnzipMultiDownload(ref int plSuccess, ref int plFailure)
        {

            Logger.LogOut("UnzipMultiDownload Start");

            plSuccess = 0;
            Logger.LogOut("plSuccess = " + plSuccess);

            plFailure = 0;
            Logger.LogOut("plFailure = " + plFailure);

            // The three batch kinds share the cleanup and rename steps below.
            string[] kinds = new string[] { "mutic", "muhvq", "muonq" };

            //不要な結果ファイルを削除
            foreach (string kind in kinds)
            {
                // A reply numbered 00000 in each kind is removed first; a failure is logged and
                // the work goes on.
                FileInfo fi00000 = new FileInfo(multiXmlFolder + "\\OQS" + kind + "02res_00000.xml");
                Logger.LogOut("fi00000.Exists = " + fi00000.Exists);
                if (fi00000.Exists)
                {
                    try
                    {
                        fi00000.Delete();
                        Logger.LogOut("UnzipMultiDownload delete FileName = " + fi00000.FullName);
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut("UnzipMultiDownload Falied FileName = " + fi00000.FullName + " Err=" + ex.Message);
                    }
                }
            }
                     

            Logger.LogOut("UnzipMultiDownload 1");
            DirectoryInfo diMulti = new DirectoryInfo(multiXmlFolder);
            // Every ZIP in the batch folder is processed, and loc counts them in order, so skbase
            // errors line up with each ZIP's position.
            FileInfo[] aFi = diMulti.GetFiles("*.zip");
            Logger.LogOut("aFi.Length = " + aFi.Length);

            int loc = 0;
            foreach (FileInfo fi in aFi)
            {
                Logger.LogOut("UnzipMultiDownload FileInfo=" + fi.FullName);
                string currentFolder = Directory.GetCurrentDirectory();
                Logger.LogOut("UnzipMultiDownload currentFolder=" + currentFolder);
                // The extraction folder lies under the current working directory and is emptied
                // before each ZIP, so it holds only the current archive's files.
                string extractFolder = currentFolder + "\\OnlineSKZipTmp";
                Logger.LogOut("extractFolder=" + extractFolder);
                Logger.LogOut("Directory.Exists(extractFolder) ==" + Directory.Exists(extractFolder));
                if (!Directory.Exists(extractFolder))
                {
                    try
                    {
                        Directory.CreateDirectory(extractFolder);
                        Logger.LogOut("UnzipMultiDownload CreateDirectory " + extractFolder);
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut("UnzipMultiDownload CreateDirectory Falied Err=" + ex.Message);
                    }
                }
                Logger.LogOut("UnzipMultiDownload 2");
                try
                {
                    // 一時フォルダ削除
                    DirectoryInfo diTmp = new DirectoryInfo(extractFolder);
                    Logger.LogOut("diTmp.GetFiles().Length ==" + diTmp.GetFiles().Length);
                    foreach (FileInfo fi2 in diTmp.GetFiles())
                    {
                        fi2.Delete();
                        Logger.LogOut("UnzipMultiDownload delete FileName = " + fi2.FullName);
                    }
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipMultiDownload Falied FileName = " + fi.FullName + " Err=" + ex.Message);
                }

                Logger.LogOut("UnzipMultiDownload 3");
                string xmlName = "";
                try
                {
                    Logger.LogOut("UnzipMultiDownload ExtractZipFile FileName = " + fi.FullName);
                    // A failed extraction records UZERR at this position and moves on without
                    // counting the ZIP in plSuccess or plFailure.
                    Util.ExtractZipFile(fi.FullName, extractFolder, out xmlName);
                    Logger.LogOut("out xmlName = " + xmlName);
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipMultiDownload ExtractZipFile Falied FileName = " + fi.FullName + " Err=" + ex.Message);
                    Logger.LogOut("UnzipMultiDownload plFailure++ FileName=" + fi.FullName);
                    skbase.SetError(loc, new SimpleError("UZERR", "Zipファイルの展開に失敗しました"));
                    loc++;
                    continue;
                }
                Logger.LogOut("UnzipMultiDownload 4");
                xmlName = extractFolder + "\\" + xmlName;
                Logger.LogOut("xmlName = " + xmlName);
                OSKXmlReader016 reader = new OSKXmlReader016(xmlName);
                Logger.LogOut("UnzipMultiDownload 4-2");
                reader.Update();
                Logger.LogOut("UnzipMultiDownload 5");
                // The reader's error, if any, is stored at this position before loc moves on.
                reader.SetError(loc, skbase);
                loc++;
                Logger.LogOut("UnzipMultiDownload 6");
                try
                {
                    // The ZIP is deleted after reading, whether or not the reply reports an error.
                    fi.Delete();
                    Logger.LogOut("UnzipMultiDownload delete FileName = " + fi.FullName);
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipMultiDownload Falied FileName = " + fi.FullName + " Err=" + ex.Message);
                }

                Logger.LogOut("UnzipMultiDownload 7");
                // A non-empty error code counts as a failure, and the extracted XML stays in the
                // temporary folder until the next ZIP empties it.
                if (!String.IsNullOrEmpty(reader.ErrorCode))
                {
                    Logger.LogOut("reader.ErrorCode=" + reader.ErrorCode);
                    plFailure++;
                    Logger.LogOut("UnzipMultiDownload plFailure++ FileName=" + fi.FullName);
                    continue;
                }
                plSuccess++;
                Logger.LogOut("UnzipMultiDownload plSuccess++ FileName=" + fi.FullName);
                // For example, OQSmutic02res_00012.zip becomes OQSmutic02res_00012.xml, and the
                // matching upload reply OQSmutic01res_00012.xml is deleted. For the other two
                // kinds the replace changes nothing, so the path is the destination itself, which
                // is removed before the move.
                string destName = fi.Name.Replace(".zip", ".xml");
                foreach (string kind in kinds)
                {
                    string path = multiXmlFolder + "\\" + destName.Replace(kind + "02", kind + "01");
                    try
                    {
                        FileInfo fiBefore = new FileInfo(path);
                        if (fiBefore.Exists)
                        {
                            File.Delete(path);
                            Logger.LogOut("UnzipMultiDownload delete FileName = " + path);
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut("UnzipMultiDownload Falied FileName = " + path + " Err=" + ex.Message);
                    }
                }


                Logger.LogOut("UnzipMultiDownload 8");
                string destFile = multiXmlFolder + "\\" + destName;
                Logger.LogOut("destFile = " + destFile);

                // If the destination still exists, it is deleted and replaced; a failure there is
                // logged and the XML stays in the temporary folder.
                if (!File.Exists(destFile))
                {
                    Logger.LogOut("UnzipMultiDownload 8-1");
                    File.Move(xmlName, destFile);
                    Logger.LogOut("UnzipMultiDownload move xmlname = " + xmlName + " destFile=" + destFile);
                }
                else
                {
                    try
                    {
                        Logger.LogOut("UnzipMultiDownload 8-2");
                        File.Delete(destFile);
                        Logger.LogOut("UnzipMultiDownload delete destFile=" + destFile);
                        File.Move(xmlName, destFile);
                        Logger.LogOut("UnzipMultiDownload move xmlname = " + xmlName + " destFile=" + destFile);
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut("UnzipMultiDownload Falied FileName = " + destFile + " Err=" + ex.Message);
                    }
                }
                Logger.LogOut("UnzipMultiDownload 9");
            }

            Logger.LogOut("aFi.Length=" + aFi.Length);
            Logger.LogOut("UnzipMultiDownload End");
            // Returns the number of ZIPs found, failed ones included, so plSuccess + plFailure is
            // smaller whenever an extraction failed.
            return aFi.Length;
        }


        /// <summary>
        /// 訪問診療資格確認結果ファイルのZIPを解凍し、XMLを読み込む
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="loc"></param>
        /// <param name="nDelete"></param>
        /// <param name="reader"></param>
        /// <returns></returns>
        private int UnzipZaitakuDownload(string fileName, int loc, int nDelete, ref OSKXmlReader026 reader)
        {
            Logger.LogOut("UnzipZaitakuDownload Start");
            // Same steps as UnzipMultiDownload for a single ZIP in the result folder. Returns -1
            // on an extraction failure or a reply error code, and 0 after moving the XML into the
            // result folder.
            FileInfo fi00000 = new FileInfo(resultXmlFolder + "\\OQSsihvq01res_00000.xml");
            if (fi00000.Exists)
            {
                try
                {
                    fi00000.Delete();
                    Logger.LogOut("UnzipZaitakuDownload delete FileName = " + fi00000.FullName);
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipZaitakuDownload Falied FileName = " + fi00000.FullName + " Err=" + ex.Message);
                }
            }
            Logger.LogOut("UnzipZaitakuDownload 1");

            // fileName is taken as a name inside the result folder.
            FileInfo fiZip = new FileInfo(resultXmlFolder + "\\" + fileName);
            Logger.LogOut("UnzipZaitakuDownload FileInfo=" + fiZip.FullName);
            string currentFolder = Directory.GetCurrentDirectory();
            Logger.LogOut("UnzipZaitakuDownload currentFolder=" + currentFolder);
            string extractFolder = currentFolder + "\\OnlineSKZipTmp";
            if (!Directory.Exists(extractFolder))
            {
                try
                {
                    Directory.CreateDirectory(extractFolder);
                    Logger.LogOut("UnzipZaitakuDownload CreateDirectory " + extractFolder);
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipZaitakuDownload CreateDirectory Falied Err=" + ex.Message);
                }
            }
            Logger.LogOut("UnzipZaitakuDownload 2");
            try
            {
                // 一時フォルダ削除
                DirectoryInfo diTmp = new DirectoryInfo(extractFolder);
                foreach (FileInfo fi2 in diTmp.GetFiles())
                {
                    fi2.Delete();
                    Logger.LogOut("UnzipZaitakuDownload delete FileName = " + fi2.FullName);
                }
            }
            catch (Exception ex)
            {
                Logger.ErrOut("UnzipZaitakuDownload Falied FileName = " + fiZip.FullName + " Err=" + ex.Message);
            }

            Logger.LogOut("UnzipZaitakuDownload 3");
            string xmlName = "";
            {
                try
                {
                    // If extraction fails, the error is set at this entry and nothing is loaded.
                    Util.ExtractZipFile(fiZip.FullName, extractFolder, out xmlName);
                    Logger.LogOut("UnzipZaitakuDownload ExtractZipFile FileName = " + fiZip.FullName);
                }
                catch (Exception ex)
                {
                    Logger.ErrOut("UnzipZaitakuDownload ExtractZipFile Falied FileName = " + fiZip.FullName + " Err=" + ex.Message);
                    Logger.LogOut("UnzipZaitakuDownload plFailure++ FileName=" + fiZip.FullName);
                    skbase.SetError(loc, new SimpleError("UZERR", "Zipファイルの展開に失敗しました"));
                    return -1;
                }
                Logger.LogOut("UnzipZaitakuDownload 4");
                xmlName = extractFolder + "\\" + xmlName;
                // The reader is loaded from the temporary copy before the move, so Update has the
                // reply even if the move below fails.
                reader.LoadXML(xmlName);

                // The ZIP is removed only when nDelete is 1; otherwise it stays in the result
                // folder.
                if (nDelete == 1)
                {         
                     try
                     {
                         fiZip.Delete();
                         Logger.LogOut("UnzipZaitakuDownload delete FileName = " + fiZip.FullName);
                     }
                     catch (Exception ex)
                     {
                         Logger.ErrOut("UnzipZaitakuDownload Falied FileName = " + fiZip.FullName + " Err=" + ex.Message);
                     }
                }

                Logger.LogOut("UnzipZaitakuDownload 7");
                // An error code ends the method here, with the extracted XML left in the temporary
                // folder.
                if (!String.IsNullOrEmpty(reader.ErrorCode))
                {
                    Logger.LogOut("UnzipZaitakuDownload plFailure++ FileName=" + fiZip.FullName);
                    return -1;
                }
                Logger.LogOut("UnzipZaitakuDownload plSuccess++ FileName=" + fiZip.FullName);
                // For example, R_1.zip leaves R_1.xml in the result folder, replacing any file of
                // that name.
                string destName = fiZip.Name.Replace(".zip", ".xml");
                Logger.LogOut("UnzipZaitakuDownload 8");
                string destFile = resultXmlFolder + "\\" + destName;
                if (!File.Exists(destFile))
                {
                    File.Move(xmlName, destFile);
                    Logger.LogOut("UnzipZaitakuDownload move xmlname = " + xmlName + " destFile=" + destFile);
                }
                else
                {
                    try
                    {
                        File.Delete(destFile);
                        Logger.LogOut("UnzipZaitakuDownload delete destFile=" + destFile);
                        File.Move(xmlName, destFile);

                        Logger.LogOut("UnzipZaitakuDownload move xmlname = " + xmlName + " destFile=" + destFile);
                    }
                    catch (Exception ex)
                    {
                        Logger.ErrOut("UnzipZaitakuDownload Falied FileName = " + destFile + " Err=" + ex.Message);
                    }
                }
                Logger.LogOut("UnzipZaitakuDownload 9");
                Logger.LogOut("UnzipZaitakuDownload End");
                return 0;
            }
        }
    }
}
