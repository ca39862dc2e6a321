/*
 * Upgrades the layout of the tables mdeal.dbf, comeh.dbf and person.dbf through the PantbLib
 * control. Each table that still lacks CNTNTUPT, or for mdeal lacks MDATAFMT or the configured
 * MDCONT size, is copied record by record into a new t_-prefixed table with the new layout,
 * indexes are built on the copies, and the originals are renamed to dated backups before the
 * copies take their names. Process runs NeedUpdate, CheckCapacity, the per-table conversions,
 * MakeIndex and RenameFiles in that order, stops at the first failure, and reverses the renames
 * recorded in the list RenameFiles returns when renaming fails. Everything runs on the UI thread:
 * UpdateStatus calls Application.DoEvents, which lets the one-second timer refresh progress and
 * lets a second click on the start button set bCancel for the loops to poll. Settings come from
 * drs.ini through cdrs_ini.dll; in ODBC mode tables are renamed with SQL, and a short trial run on
 * t_SCTest.dbf comes first.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;

namespace SCSchemaUpdate
{
    using System.Data.Odbc;

    /// <summary>
    /// SCTBLフィールド追加プログラムメインフォーム
    /// </summary>
    public partial class MainForm : Form
    {
        /// <summary>
        /// mdealから変更先dbfへ変換する際の書き込みバッファサイズ
        /// </summary>
        private const int writeBufferSize = 75;

        /// <summary>
        /// 画面上の進捗状況の開始時刻
        /// </summary>
        private DateTime dtMdealStart = DateTime.MinValue;

        /// <summary>
        /// 画面上の進捗状況の開始時刻
        /// </summary>
        private DateTime dtComehStart = DateTime.MinValue;

        /// <summary>
        /// 画面上の進捗状況の開始時刻
        /// </summary>
        private DateTime dtPersonStart = DateTime.MinValue;

        /// <summary>
        /// INIファイルのセクション[scschemaupdate] キー[ExecExmdcont]の値
        /// 0の場合はMDCONTのサイズを変更しない。
        /// 0以外の場合はMDCONTのサイズを変更する。
        /// </summary>
        private int ExecExmdcont  = 1;

        /// <summary>
        /// ODBCデータベース種別(INIファイルのセクション[scschemaupdate] キー[odbcKbn])
        /// </summary>
        private int odbcKbn = 1;

        /// <summary>
        /// SQL文の実行時間を測定するストップウォッチ
        /// </summary>
        private Stopwatch stw = new System.Diagnostics.Stopwatch();

        /// <summary>
        /// 変更前のMDCONTのサイズ
        /// </summary>
        private int mdcontSizeBefore = -1;

        /// <summary>
        /// INIファイルのセクション[scschemaupdate] キー[ExmdcontSize]の値
        /// </summary>
        private int MDCONTSIZE_AFTER = 255;      // 変更後のMDCONTのサイズ

        /// <summary>
        /// 変更先のMDCONTのフィールドの数
        /// </summary>
        private int mdcontNum = -1;

        /// <summary>
        /// mdealテーブルのレコード数
        /// </summary>
        private int recordNumMdeal;

        /// <summary>
        /// comehテーブルのレコード数
        /// </summary>
        private int recordNumComeh;

        /// <summary>
        /// personテーブルのレコード数
        /// </summary>
        private int recordNumPerson;

        /// <summary>
        /// 現在のmdealの変換済みレコード数
        /// </summary>
        private int currentNumMdeal;

        /// <summary>
        /// 現在のcomehの変換済みレコード数
        /// </summary>
        private int currentNumComeh;

        /// <summary>
        /// 現在のpersonの変換済みレコード数
        /// </summary>
        private int currentNumPerson;

        /// <summary>
        /// mdealは変換済みかどうか
        /// </summary>
        private bool bUpdatedMdeal;

        /// <summary>
        /// mdealはサイズ変更済みかどうか
        /// </summary>
        private bool bUpdatedMdealSize;

        /// <summary>
        /// comehは変換済みかどうか
        /// </summary>
        private bool bUpdatedComeh;

        /// <summary>
        /// personは変換済みかどうか
        /// </summary>
        private bool bUpdatedPerson;

        // Indexは作成済みかどうか
        private bool bCreateIndexMdeal;
        /// <summary>
        /// Set by MakeIndex as each table's index stage passes, even when that table needed no new
        /// index; UpdateRestTime adds 3 percent to the bar for each of the three flags, so all
        /// three must end true to reach 100.
        /// </summary>
        private bool bCreateIndexComeh;
        private bool bCreateIndexPerson;

        /// <summary>
        /// リネームまで完了したかどうかのフラグ
        /// </summary>
        private bool bFileCopyComplete;

        // 画面の進捗状況の文字列
        private string strProgressMdeal;
        /// <summary>
        /// Each per-table string is rebuilt by UpdateRestTime on every tick while its table
        /// converts, then frozen with an end time; tbProgress shows them concatenated in mdeal,
        /// comeh, person, speed order.
        /// </summary>
        private string strProgressComeh;
        private string strProgressPerson;
        /// <summary>
        /// Holds the overall and recent records-per-second text, recomputed on every timer tick,
        /// including after all records are converted.
        /// </summary>
        private string strProgressSpeed;
        /// <summary>
        /// Each end flag turns true on the first tick where that table's converted counter equals
        /// its total; after that its progress string no longer changes.
        /// </summary>
        private bool bMdealEnd;   // mdealの変換が終了したかどうかのフラグ
        private bool bComehEnd;   // comehの変換が終了したかどうかのフラグ
        private bool bPersonEnd;  // personの変換が終了したかどうかのフラグ

        /// <summary>
        /// Set by UpdateMdeal and never cleared; when true the source is read through mdeal2.ndx
        /// and MDATAFMT takes part in the group detection in UpdateMdealSize.
        /// </summary>
        private bool bExistMDATAFMT;  // mdealにMDATAFMTフィールドが存在するときtrue、存在しないときfalse

        /// <summary>
        /// Tells btnStart_Click whether a click means start or a request to cancel the running
        /// Process.
        /// </summary>
        private bool bProcessing;     // 変換実行中のときtrue
        /// <summary>
        /// Polled by the conversion, index and rename loops; set only from btnStart_Click while
        /// Process is pumping messages, and cleared at each start.
        /// </summary>
        private bool bCancel;         // 中止ボタンが押下されたときtrue

        /// <summary>
        /// When set, MainForm_Shown runs Process without a click and then closes the form, and
        /// ShowErrMsgAndLogout writes errors to the log only, with no message box.
        /// </summary>
        private bool bAuto;           // /autoオプションが付加されたときtrue
        /// <summary>
        /// The constructor makes /nodisplay imply bAuto and also sets the form fully transparent.
        /// </summary>
        private bool bHide;           // /nodisplayオプションが付加されたときtrue

        /// <summary>
        /// Only set in ODBC mode; MainForm_Shown closes the form when it is true.
        /// </summary>
        private bool bIniError;       // INIファイルに不正、不足があるときtrue

        /// <summary>
        /// Read from [dbman] UseODBC; switches backup renaming and its undo from File.Move to SQL
        /// statements, and enables the trial run on t_SCTest.dbf.
        /// </summary>
        private bool bIsODBC;         // ODBCデータベースのときtrue

        /// <summary>
        /// 「MDATAFMT」及び「CNTNTUPT」フィールドの合計サイズ
        /// </summary>
        private int otherFieldsSize;  // 「MDATAFMT」及び「CNTNTUPT」フィールドの合計サイズ

        /// <summary>
        /// mdeal読込み用バッファ
        /// </summary>
        private byte[] readBuffer;    // mdeal読込み用バッファ

        /// <summary>
        /// MIDNUMの変更前ファイルのフィールドのオフセット値
        /// </summary>
        private int midnumOffset;

        /// <summary>
        /// MVISITの変更前ファイルのフィールドのオフセット値
        /// </summary>
        private int mvisitOffset;

        /// <summary>
        /// MSEQの変更前ファイルのフィールドのオフセット値
        /// </summary>
        private int mseqOffset;

        /// <summary>
        /// MDATAFMTの変更前ファイルのフィールドのオフセット値
        /// </summary>
        private int mdatafmtOffset;

        /// <summary>
        /// 変更前ファイルのOBJSEQ値
        /// </summary>
        private UInt16 beforeObjSeq;

        /// <summary>
        /// 変更後ファイルの現在のMDCONT
        /// </summary>
        private int currentMdcontNum;

        /// <summary>
        /// 変更後ファイルの現在のOBJSEQ値
        /// </summary>
        private UInt16 currentObjSeq;

        /// <summary>
        /// 変更後ファイルの現在のMSEQ値
        /// </summary>
        private UInt16 currentMseq;

        /// <summary>
        /// 変更前mdeal.dbfのその他のフィールドの値
        /// </summary>
        private byte[] otherFieldsBuffer; // 変更前mdeal.dbfのその他のフィールドの値

        /// <summary>
        /// 読み込んだmdealのレコードのMIDNUM
        /// </summary>
        private int beforeMidnum = -1;    // 読み込んだmdealのレコードのMIDNUM

        /// <summary>
        /// 読み込んだmdealのレコードのMVISIT
        /// </summary>
        private int beforeMvisit = -1;    // 読み込んだmdealのレコードのMVISIT

        /// <summary>
        /// 読み込んだmdealのレコードのMSEQ
        /// </summary>
        private int beforeMseq = -1;      // 読み込んだmdealのレコードのMSEQ

        /// <summary>
        /// 読み込んだmdealのレコードのMDATAFMT
        /// </summary>
        private int beforeMdatafmt = -1;  // 読み込んだmdealのレコードのMDATAFMT

        /// <summary>
        /// 残り時間を表示するタイマー
        /// </summary>
        private System.Windows.Forms.Timer timer;

        /// <summary>
        /// ボタンを押下した時点の時刻
        /// </summary>
        private DateTime dtStart;

        // PantbAtlCtrlClassクラスのインスタンスを使って変換を行う
        private PantbLib.PantbAtlCtrlClass pantb;
        /// <summary>
        /// pantb is the reading side and pantbDst the writing side of every table copy; both are
        /// created near the start of Process, and pantb is also reused by NeedUpdate and MakeIndex.
        /// </summary>
        private PantbLib.PantbAtlCtrlClass pantbDst;

        // odbcKbn、MDCONTSIZE_AFTERは上のほうに記載
        private int currentMdcontCursor = 3;
        /// <summary>
        /// aDtPast and aRecsPast are parallel lists, one timestamp and one converted-record total
        /// per timer tick; UpdateRestTime trims them so the oldest kept pair lies within 10000
        /// records of the current total, which yields the recent speed.
        /// </summary>
        private List<DateTime> aDtPast = new List<DateTime>();
        private List<int>      aRecsPast = new List<int>();
        /// <summary>
        /// First tick at which every record was converted, MinValue until then; both speeds are
        /// measured up to this moment afterwards, so they stay fixed while indexing and renaming
        /// continue.
        /// </summary>
        private DateTime dtEnd = DateTime.MinValue;
        /// <summary>
        /// ODBCの接続文字列に使用するDSN、ユーザーID、パスワード
        /// </summary>
        private System.Text.StringBuilder OdbcDsn = new System.Text.StringBuilder(256);
        /// <summary>
        /// OdbcDsn is filled from [dbman] OdbcDrv, OdbcUid from OdbcUID and OdbcPwd from OdbcPass;
        /// all three go into the DSN, Uid and Pwd parts of every ODBC connection string built here,
        /// each read with a 256-character buffer.
        /// </summary>
        private System.Text.StringBuilder OdbcUid = new System.Text.StringBuilder(256);
        private System.Text.StringBuilder OdbcPwd = new System.Text.StringBuilder(256);

        /// <summary>
        /// Four bytes so BitConverter.ToInt32 can read a 3-byte field with a zero high byte; shared
        /// by every Get3ByteVal call.
        /// </summary>
        private byte[] bbuf3 = new byte[4]; // Buffer array for Get3ByteVal method

        #region DRSINI API
        /// <summary>
        /// Reads an integer key from the named INI file; the constructor passes -1 as the default
        /// for ODBC settings and treats a -1 result as a missing key.
        /// </summary>
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_GetProfileInt")]
        static extern int GetProfileInt(
          string lpFileName,
          string lpAppName,
          string Key,
          int defaultval);
        /// <summary>
        /// Copies a string value into lpReturnedString with a buffer size of nSize; the constructor
        /// passes an empty default and treats an empty result as a missing key.
        /// </summary>
        [DllImport("cdrs_ini.dll", EntryPoint = "DRS_GetProfileString")]
        static extern int GetProfileString(
          string lpFileName,
          string lpAppName,
          string lpKeyName,
          string lpDefault,
          StringBuilder lpReturnedString,
          int nSize);
        #endregion

        ////////////////////////////////////////////////////////////////////////////////
        // Constructor
        ////////////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <remarks>
        /// iniファイルの設定値を取得する
        /// </remarks>
        public MainForm()
        {
            InitializeComponent();

            // Both labels start empty; Process, UpdateStatus and UpdateRestTime fill them during a
            // run.
            labelRest.Text = "";
            labelStatus.Text = "";

            // Each missing or out-of-range ODBC key appends its section and key on a new line, so
            // a single message lists every problem found.
            string msg = "DRS.INIファイルの次の設定が不正、又は不足しています：";
            // Any nonzero UseODBC selects ODBC mode; an absent key gives 0, the file-based mode.
            this.bIsODBC = GetProfileInt("drs.ini", "dbman", "UseODBC", 0) != 0;
            if (bIsODBC)
            {
                // Only 0 to 3 are accepted; each value picks the SQL dialect used for listing,
                // dropping and renaming tables in RenameFiles and in the undo inside Process.
                this.odbcKbn = GetProfileInt("drs.ini", "scschemaupdate", "odbcKbn", -1);
                if (this.odbcKbn < 0 || this.odbcKbn > 3)
                {
                    msg += "\r\nセクション[scschemaupdate] ⇒ キー[odbcKbn]";
                    this.bIniError = true;
                }

                //INIファイルから設定値を取得する
                this.ExecExmdcont = GetProfileInt("drs.ini", "scschemaupdate", "ExecExmdcont", -1);
                // -1 marks the key as absent; a value of 0 later tells Process to keep the current
                // MDCONT size.
                if (this.ExecExmdcont == -1)
                {
                    msg += "\r\nセクション[scschemaupdate] ⇒ キー[ExecExmdcont]";
                    this.bIniError = true;
                }

                //INIファイルから設定値を取得する
                this.MDCONTSIZE_AFTER = GetProfileInt("drs.ini", "scschemaupdate", "ExmdcontSize", -1);
                // Width in bytes of every MDCONT field in the new mdeal table, also compared
                // against the current field info by NeedUpdate. Example: 255 gives slots of a
                // 3-byte header plus 252 payload bytes.
                if (this.MDCONTSIZE_AFTER == -1)
                {
                    msg += "\r\nセクション[scschemaupdate] ⇒ キー[ExmdcontSize]";
                    this.bIniError = true;
                }

                // The DSN part of the connection string comes from the key named OdbcDrv.
                GetProfileString("drs.ini", "dbman", "OdbcDrv", "", this.OdbcDsn, 256);
                if (this.OdbcDsn.ToString().Equals(""))
                {
                    msg += "\r\nセクション[dbman] ⇒ キー[OdbcDrv]";
                    this.bIniError = true;
                }

                GetProfileString("drs.ini", "dbman", "OdbcUID", "", this.OdbcUid, 256);
                if (this.OdbcUid.ToString().Equals(""))
                {
                    msg += "\r\nセクション[dbman] ⇒ キー[OdbcUID]";
                    this.bIniError = true;
                }

                GetProfileString("drs.ini", "dbman", "OdbcPass", "", this.OdbcPwd, 256);
                if (this.OdbcPwd.ToString().Equals(""))
                {
                    msg += "\r\nセクション[dbman] ⇒ キー[OdbcPass]";
                    this.bIniError = true;
                }

                // The command line is parsed only further down, so bAuto is still false at this
                // point and the message box is shown even when /auto is given; the log line is
                // written as well.
                if (this.bIniError)
                {
                    this.ShowErrMsgAndLogout(msg, false);
                }
            }
            else
            {
                //INIファイルから設定値を取得する
                this.ExecExmdcont = GetProfileInt("drs.ini", "scschemaupdate", "ExecExmdcont", 1);

                //INIファイルから設定値を取得する
                this.MDCONTSIZE_AFTER = GetProfileInt("drs.ini", "scschemaupdate", "ExmdcontSize", 255);
            }

            //コマンドラインパラメータの確認
            string[] args = Environment.GetCommandLineArgs();
            // Exact, case-sensitive matches only; every other argument, including the executable
            // path at index 0, is ignored.
            foreach (string arg in args)
            {
                if (arg.CompareTo("/auto") == 0)
                {
                    this.bAuto = true;
                }
                if (arg.CompareTo("/nodisplay") == 0)
                {
                    this.bHide = true;
                }
            }

            // Opacity 0 keeps the window invisible while it still raises the Shown event that
            // starts the automatic run.
            if (this.bHide)
            {
                Opacity = 0;
                this.bAuto = true;
            }
        }

        ////////////////////////////////////////////////////////////////////////////////
        // Event handler
        ////////////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// 画面が表示されたときのイベントハンドラ
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void MainForm_Shown(object sender, EventArgs e)
        {
            //自動で実行する場合
            if (this.bAuto)
            {
                // Same start sequence as btnStart_Click; DoEvents repaints the button label before
                // the long, blocking Process call.
                bProcessing = true;
                bCancel = false;
                btnStart.Text = "中止";
                Application.DoEvents();

                Process();

                btnStart.Text = "開始";
                btnStart.Enabled = true;
                bProcessing = false;

                //終了
                Close();
            }

            // In ODBC mode an incomplete drs.ini ends the program right after the form appears.
            if (this.bIniError)
            {
                Close();
            }
        }

        /// <summary>
        /// メッセージ表示して処理を中断するメソッド
        /// </summary>
        /// <param name="msg">表示メッセージ</param>
        /// <param name="bOutStatus">画面上の進捗状況に表示フラグ trueの時表示</param>
        private void ShowErrMsgAndLogout(string msg, bool bOutStatus)
        {
            //自動で実行しない場合は、エラー情報を表示
            if (!this.bAuto)
            {
                // Under /auto or /nodisplay nothing may block, so the message box is skipped and
                // only the log keeps the text.
                System.Windows.Forms.MessageBox.Show(msg);
            }

            //エラーログにエラーメッセージを出力
            LogOut(msg, bOutStatus);
        }

        /// <summary>
        /// 変換処理メソッド
        /// </summary>
        private void Process()
        {
            #region フィールドの追加が必要かどうか判定する
            // サーバー環境かチェック
            if (!IsServer())
            {
                // IsServer looks at the resolved path of person.dbf; this early exit happens
                // before any PantbLib object is created.
                string errmsg = "クライアント環境ではフィールド追加処理しません。サーバー環境で実行してください。";
                ShowErrMsgAndLogout(errmsg, false);
                LogOut("終了", true);
                return;
            }

            // Both controls are kept in fields for the whole run and are used by every later
            // stage.
            pantb = new PantbLib.PantbAtlCtrlClass();
            pantbDst = new PantbLib.PantbAtlCtrlClass();

            // 変換処理開始
            LogOut("処理開始", true);

            // フィールドの追加が必要かどうか判定する
            if (!NeedUpdate())
            {
                // By now NeedUpdate has also filled the record totals of the tables that still
                // need work, which drive the progress bar.
                ShowErrMsgAndLogout("すでにフィールドが追加されています。フィールド追加処理しません。", false);
                LogOut("終了", true);
                return;
            }

            // データベースで使用するハードディスクの容量をチェックする
            if (!CheckCapacity(bUpdatedMdeal & bUpdatedMdealSize, bUpdatedComeh, bUpdatedPerson))
            {
                // mdeal counts as finished for the capacity check only when both its fields and
                // its MDCONT size are current; CheckCapacity has already shown and logged the
                // shortfall.
                LogOut("終了", true);
                return;
            }

            // ExecExmdcont = 0 marks the size change as done, so UpdateMdeal copies records
            // unchanged and keeps the old MDCONT width; if that leaves no table to convert, the
            // run ends here.
            if (!bUpdatedMdealSize)
            {
                // MDCONTのサイズを変更しないかどうかにより、INIファイルを書き換えて再度フィールドの追加が必要か判定する
                if (this.ExecExmdcont == 0)
                {
                    bUpdatedMdealSize = true;

                    LogOut("MDCONTのサイズを変更しません。", false);

                    // MDCONTサイズの変更が不要になったため再度フィールドの追加が必要かどうか判定する
                    if (bUpdatedMdeal && bUpdatedMdealSize && bUpdatedComeh && bUpdatedPerson)
                    {
                        ShowErrMsgAndLogout("すでにフィールドが追加されています。フィールド追加処理しません。", false);

                        LogOut("終了", true);
                        return;
                    }
                }
                else
                {
                    LogOut("MDCONTのサイズを" + this.MDCONTSIZE_AFTER + "バイトに変更します。", false);
                }
            }
            #endregion

            // These flags and counters feed UpdateRestTime and are zeroed before the timer starts
            // so the bar begins from the converted-record share of this run.
            bCreateIndexComeh = bCreateIndexPerson = bCreateIndexMdeal = false;
            this.currentNumMdeal = this.currentNumComeh = this.currentNumPerson = 0;
            this.bFileCopyComplete = false;

            // 時間表示ラベルの更新
            this.dtStart = DateTime.Now;
            // Seeds the speed history with a zero-record sample at the start time, so
            // UpdateRestTime always has a baseline pair.
            aRecsPast.Add(0);
            aDtPast.Add(DateTime.Now);
            // A Forms timer ticks on the UI thread, so UpdateRestTime only runs when Process lets
            // messages through via DoEvents in UpdateStatus.
            this.timer = new Timer();
            this.timer.Tick += new EventHandler(this.UpdateRestTime);
            this.timer.Interval = 1000;
            this.timer.Start();

            List<RenameUnit> aRenameList;

            // ODBCのときは事前チェックを行う
            if (this.bIsODBC)
            {
                // The trial converts up to ten mdeal rows into t_SCTest.dbf, indexes it and
                // renames it through the same SQL path, surfacing database errors before any real
                // table is touched; it runs only when mdeal needs work.
                if (!bUpdatedMdeal || !bUpdatedMdealSize)
                {
                    // 事前チェック
                    if ((!this.UpdateMdeal(true)) || (!this.MakeIndex(true)) || (!this.RenameFiles(true, out aRenameList)))
                    {
                        this.timer.Stop();

                        if (this.bCancel)
                        {
                            var msg = "中止しました。";
                            ShowErrMsgAndLogout(msg, true);
                        }
                        else
                        {
                            var msg = "事前チェック処理中にエラーが発生しました。処理を中止します。";
                            ShowErrMsgAndLogout(msg, true);
                        }

                        return;
                    }
                }
            }

            // Each conversion stage is skipped when NeedUpdate found that table already current;
            // any failure stops the timer and reports either cancellation or an error, depending
            // on bCancel.
            if (!bUpdatedMdeal || !bUpdatedMdealSize)
            {
                // mdeal.dbfの変換
                if (!this.UpdateMdeal(false))
                {
                    this.timer.Stop();

                    if (this.bCancel)
                    {
                        var msg = "中止しました。";
                        ShowErrMsgAndLogout(msg, true);
                    }
                    else
                    {
                        var msg = "mdeal.dbfの変換中にエラーが発生しました。変換を中止します。";
                        ShowErrMsgAndLogout(msg, true);
                    }

                    return;
                }
            }

            // comeh.dbfの変換
            if (!bUpdatedComeh && !this.UpdatePerson_Comeh("comeh.dbf"))
            {
                // The && short-circuit skips the conversion when comeh is already current, so this
                // branch runs only when it was tried and failed.
                this.timer.Stop();

                if (this.bCancel)
                {
                    var msg = "中止しました。";
                    ShowErrMsgAndLogout(msg, true);
                }
                else
                {

                    var msg = "comeh.dbfの変換中にエラーが発生しました。変換を中止します。";
                    ShowErrMsgAndLogout(msg, true);
                }

                return;
            }

            // person.dbfの変換
            if (!bUpdatedPerson && !this.UpdatePerson_Comeh("person.dbf"))
            {
                this.timer.Stop();

                if (this.bCancel)
                {
                    var msg = "中止しました。";
                    ShowErrMsgAndLogout(msg, true);
                }
                else
                {
                    var msg = "person.dbfの変換中にエラーが発生しました。変換を中止します。";
                    ShowErrMsgAndLogout(msg, true);
                }

                return;
            }

            // インデックスの作成
            if (!this.MakeIndex(false))
            {
                // MakeIndex works only on the t_ tables, so a failure here leaves the original
                // tables and indexes untouched.
                this.timer.Stop();

                if (this.bCancel)
                {
                    var msg = "中止しました。";
                    ShowErrMsgAndLogout(msg, true);
                }
                else
                {
                    var msg = "インデックス作成中にエラーが発生しました。変換を中止します。";
                    ShowErrMsgAndLogout(msg, true);
                }

                return;
            }

            // ファイル名の変更
            aRenameList = new List<RenameUnit>();
            // aRenameList receives every backup rename completed before the failure; walking it
            // from the end undoes the latest one first.
            if (!this.RenameFiles(false, out aRenameList))
            {
                var msg = "";
                LogOut("リネームしたファイルを復元", true);

                // リネームしたファイルを復元
                for (int i = aRenameList.Count - 1; i >= 0; i--)
                {
                    // Entries hold table or index names in ODBC mode and full file paths in file
                    // mode, so the two branches use the same fields differently.
                    var renameUnit = aRenameList[i];

                    if (this.bIsODBC)
                    {
                        // A fresh connection is opened for each entry; failures while opening or
                        // executing are only logged, and the loop continues with the next entry.
                        string odbcConnStrM16MDBIn = string.Empty;
                        odbcConnStrM16MDBIn = string.Format("DSN={0};Uid={1};Pwd={2}", OdbcDsn, OdbcUid, OdbcPwd);
                        using (OdbcConnection con = new OdbcConnection(odbcConnStrM16MDBIn))
                        {
                            try
                            {
                                con.Open();
                            }
                            catch (Exception e)
                            {
                                var msg2 = "データベースのオープンに失敗しました。\r\n" + e.ToString();
                                LogOut(msg2, true);
                            }

                            // ODBCのテーブル名を元に戻す
                            var sql = string.Empty;
                            // The SQL mirrors the forward rename in RenameFiles with the two names
                            // swapped: sp_rename for odbcKbn 1, ALTER TABLE ... RENAME TO for the
                            // others; index names are renamed back and rebuilt only for odbcKbn 3.
                            if (renameUnit.fileName.EndsWith("dbf"))
                            {
                                if (this.odbcKbn == 0)
                                {
                                    sql = "ALTER TABLE " + renameUnit.renameFileName + " RENAME TO " + renameUnit.fileName;
                                }
                                else if (this.odbcKbn == 1)
                                {
                                    sql = "sp_rename " + renameUnit.renameFileName + ", " + renameUnit.fileName;
                                }
                                else if (this.odbcKbn == 2)
                                {
                                    sql = "ALTER TABLE " + renameUnit.renameFileName + " RENAME TO " + renameUnit.fileName;
                                }
                                else if (this.odbcKbn == 3)
                                {
                                    sql = "ALTER TABLE " + renameUnit.renameFileName + " RENAME TO " + renameUnit.fileName;
                                }
                            }
                            else if (this.odbcKbn == 3 && renameUnit.fileName.EndsWith("ndx"))
                            {
                                sql = "ALTER INDEX " + renameUnit.renameFileName + " RENAME TO " + renameUnit.fileName + "; ALTER INDEX " + renameUnit.fileName + " REBUILD;";
                            }

                            using (var cmd = new OdbcCommand(sql, con))
                            {
                                try
                                {
                                    LogOut("SQL文を実行：" + sql, false);
                                    cmd.ExecuteReader();
                                }
                                catch (Exception e)
                                {
                                    var msg2 = renameUnit.renameFileName + "を" + renameUnit.fileName + "にリネームするのに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg2, true);
                                }
                            }
                        }
                    }
                    else
                    {
                        System.IO.File.Move(renameUnit.renameFileName, renameUnit.fileName);

                        LogOut(renameUnit.renameFileName + "を" + renameUnit.fileName + "にリネームしました。", true);
                    }
                }

                this.timer.Stop();

                if (this.bCancel)
                {
                    msg = "中止しました。";
                    this.ShowErrMsgAndLogout(msg, true);
                }
                else
                {
                    msg = "リネーム中にエラーが発生しました。変換を中止します。";
                    this.ShowErrMsgAndLogout(msg, true);
                }

                return;
            }

            // The timer is stopped, so UpdateRestTime is called once by hand to show the final
            // times and speeds; that call also sets pbProcess and labelRest again from its own
            // calculation.
            this.pbProcess.Value = 100;
            this.labelRest.Text = "";
            this.timer.Stop();
            UpdateRestTime(this, null);

            // Sent through ShowErrMsgAndLogout so the completion message follows the same
            // show-or-log rule as errors.
            this.ShowErrMsgAndLogout("変換が終了しました。\r\nDBManを再起動してください。", true);
            // 変換処理終了
            LogOut("処理終了", true);
        }

        /// <summary>
        /// フィールドの追加が必要かどうかを判定する
        /// </summary>
        /// <returns>trueのときフィールドの追加処理が必要、falseのとき不要</returns>
        private bool NeedUpdate()
        {
            // All four flags start false and are set only by substring matches on each table's
            // field info, which lists fields as "NAME TYPE SIZE" items separated by commas.
            bUpdatedMdeal = bUpdatedMdealSize = bUpdatedComeh = bUpdatedPerson = false;

            // mdealのフィールドが変換済みかどうかのチェック
            pantb.OpenDB("mdeal.dbf", null);
            string strFldInfs = pantb.GetFieldInfo();
            // mdeal counts as updated only when both new fields are present with exactly these
            // types and sizes.
            if (strFldInfs.Contains("MDATAFMT B 1") && strFldInfs.Contains("CNTNTUPT B 5"))
            {
                bUpdatedMdeal = true;
            }
            // Only the first MDCONT field is matched, since "MDCONT1 B ..." does not contain
            // "MDCONT B "; changing ExmdcontSize in the INI makes an already converted table need
            // work again.
            if (strFldInfs.Contains("MDCONT B " + MDCONTSIZE_AFTER))
            {
                bUpdatedMdealSize = true;
            }

            if (!bUpdatedMdeal || !bUpdatedMdealSize)
            {
                // Record totals are read only for tables that will be converted; the others stay 0
                // and add nothing to the progress totals.
                this.recordNumMdeal = pantb.GetRecordNumInTable();
            }

            pantb.CloseDB();

            // personのフィールドが変換済みかどうかのチェック
            pantb.OpenDB("person.dbf", null);
            strFldInfs = pantb.GetFieldInfo();
            // person and comeh need only the CNTNTUPT field; their record layout is otherwise
            // kept.
            if (strFldInfs.Contains("CNTNTUPT B 5"))
            {
                bUpdatedPerson = true;
            }

            if (!bUpdatedPerson)
            {
                this.recordNumPerson = pantb.GetRecordNumInTable();
            }

            pantb.CloseDB();

            // comehのフィールドが変換済みかどうかのチェック
            pantb.OpenDB("comeh.dbf", null);
            strFldInfs = pantb.GetFieldInfo();
            if (strFldInfs.Contains("CNTNTUPT B 5"))
            {
                bUpdatedComeh = true;
            }

            if (!bUpdatedComeh)
            {
                this.recordNumComeh = pantb.GetRecordNumInTable();
            }

            pantb.CloseDB();

            //全てのフィールドが変換済みならfalseを返す。
            return (!bUpdatedMdeal || !bUpdatedMdealSize || !bUpdatedPerson || !bUpdatedComeh);
        }

        /// <summary>
        /// サーバー環境かチェック
        /// DBフォルダパスの先頭が\\\なら、クライアント端末。\\なら、サーバー。
        /// </summary>
        /// <returns></returns>
        private bool IsServer()
        {
            // A path beginning with three backslashes counts as a client; anything else, including
            // a drive path or a path beginning with two backslashes, counts as a server.
            string tablePath = FileTable.GetInstance().GetPath("person.dbf");
            if (tablePath.StartsWith(@"\\\"))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// データベースで使用するハードディスクの容量をチェックする
        /// </summary>
        /// <param name="bUpdatedMdeal">mdeal.dbfはサイズ変更まで完了しているかどうか</param>
        /// <param name="bUpdatedComeh">comehは変換済みかどうか</param>
        /// <param name="bUpdatedPerson">personは変換済みかどうか</param>
        /// <returns>ファイル容量チェック結果 空き容量が足りない時falseを返す。</returns>
        private bool CheckCapacity(bool bUpdatedMdeal, bool bUpdatedComeh, bool bUpdatedPerson)
        {
            // Gathers the table and index files of every table still to convert; FileTable turns
            // each bare name into a full path.
            List<string> pathList = new List<string>();

            if (!bUpdatedMdeal)
            {
                pathList.Add("mdeal.dbf");
                pathList.Add("mdeal.ndx");
                pathList.Add("mdeal2.ndx");
            }
            if (!bUpdatedComeh)
            {
                pathList.Add("comeh.dbf");
                pathList.Add("cnum.ndx");
                pathList.Add("cvisitp.ndx");
            }
            if (!bUpdatedPerson)
            {
                pathList.Add("person.dbf");
                pathList.Add("pidnum.ndx");
                pathList.Add("pini.ndx");
                pathList.Add("pbirth.ndx");
                pathList.Add("pkana.ndx");
                pathList.Add("ptoa.ndx");
            }

            long dbSize = 0;
            foreach (var path in pathList)
            {
                // フルパス作る
                string fullpath = FileTable.GetInstance().GetPath(path);
                FileInfo fi = new FileInfo(fullpath);
                // Files that do not exist add nothing to the total.
                if (fi.Exists)
                {
                    dbSize += fi.Length;
                }
            }

            // ハードディスクの空き容量を確認
            System.IO.DriveInfo dInfo = new System.IO.DriveInfo(System.IO.Directory.GetCurrentDirectory().Substring(0, 1));
            // Free space must be at least twice the combined size, read from the drive whose
            // letter is the first character of the current directory. Example: files totalling
            // 3,000,000,000 bytes need 6,000,000,000 bytes free.
            if (dInfo.TotalFreeSpace < dbSize * 2)
            {
                // メッセージは「ハードディスクの空き容量が足りません。現在の空き容量はxxxxxxxバイトです。」
                var msg = string.Format("ハードディスクの空き容量が足りません。現在の空き容量は{0}バイトです。必要な容量は{1}バイトです。"
                                        , dInfo.TotalFreeSpace
                                        , dbSize * 2);

                ShowErrMsgAndLogout(msg, true);
                return false;
            }

            return true;
        }

        /// <summary>
        /// フィールド情報テキストからバイト数を算出
        /// 「MIDNUM B 3,MVISIT B 3」を分解して、バイト数の合計を返す
        /// </summary>
        /// <param name="fldInfos"></param>
        /// <returns></returns>
        private int CalcRecordSize(string fldInfos)
        {
            // Sums the SIZE part of "NAME TYPE SIZE" items separated by commas. Example "MIDNUM B
            // 3,MVISIT B 3": the first pass finds spaces at 6 and 8 and a comma at 10, adding 3;
            // the second pass starts at 10, finds the size space at 19 and no comma, adding the
            // final 3 for a total of 6.
            int total = 0;
            int nextOpenPos = 0;

            while (nextOpenPos != -1)
            {
                // スペースを探してバイト数の位置を求める
                int typeSpacePos = fldInfos.IndexOf(' ', nextOpenPos);
                int sizeSpacePos = fldInfos.IndexOf(' ', typeSpacePos + 1);
                // Searching from the type space rather than the start keeps a comma found on an
                // earlier pass from being found again.
                nextOpenPos = fldInfos.IndexOf(',', typeSpacePos);

                // A result of -1 also ends the while loop after this last item is added.
                if (nextOpenPos != -1)
                {
                    // 次のコンマが見つかった場合
                    total += int.Parse(fldInfos.Substring(sizeSpacePos + 1, nextOpenPos - sizeSpacePos - 1));
                }
                else
                {
                    // コンマがみつからない　＝＞　文末が来た
                    total += int.Parse(fldInfos.Substring(sizeSpacePos + 1));
                }
            }

            return total;
        }

        /// <summary>
        /// ポインタが指す領域から指定バイト数をバッファにコピーする
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="pantb_ptr">現在参照しているポインタ（トップを指しているのを想定）</param>
        /// <param name="size">バッファサイズ</param>
        private unsafe void ReadBufferFromPtr(ref byte[] buffer, System.Int32 pantb_ptr, int size)
        {
            // The library hands out the record address as a 32-bit integer; it is turned into a
            // pointer and copied byte by byte, so size must not exceed either buffer.Length or the
            // length of the record behind the pointer.
            IntPtr bytePtr = (IntPtr)pantb_ptr;
            // fixed pins the managed array so the garbage collector cannot move it during the raw
            // copy.
            fixed (byte* p = buffer)
            {
                byte* p_imported = (byte*)bytePtr.ToPointer();
                for (int i = 0; i < size; i++)
                {
                    p[i] = p_imported[i];
                }
            }

            return;
        }

        /// <summary>
        /// 指定されたmdeal.dbfのMDCONTサイズを変更する
        /// </summary>
        /// <param name="isTest">事前チェックで実行するかどうかのフラグ</param>
        /// <returns>変換処理結果 変換が正常に終了したときtrueを返す。異常終了したときはfalseを返す。</returns>
        private bool UpdateMdeal(bool isTest)
        {
            // Called twice in ODBC mode, first with isTest writing into t_SCTest.dbf and stopping
            // after ten records, then for real into t_mdeal.dbf; in file mode only the real call
            // is made.
            if (isTest)
            {
                LogOut("【事前チェック】DB変換処理開始", true);
            }
            else
            {
                LogOut("mdeal.dbfの変換開始", true);
            }

            // Setting the start time is what makes UpdateRestTime begin showing the mdeal progress
            // line.
            this.dtMdealStart = DateTime.Now;
            this.stw.Reset();

            // Opened with mdeal.ndx first; reopened with mdeal2.ndx below when the source already
            // has MDATAFMT.
            if (this.pantb.OpenDB("mdeal.dbf", "mdeal.ndx") != 0)
            {
                LogOut("mdeal.dbfのオープンに失敗しました。", true);
                return false;
            }

            // recordSize is the source record length and is used only by the plain copy path,
            // where MDCONT keeps its width.
            string strFldInfs = this.pantb.GetFieldInfo();
            var recordSize = CalcRecordSize(strFldInfs);
            this.otherFieldsSize = 0;

            // MDATAFMTも含まれていない場合はotherFieldsSizeから1減算
            // 含まれてたらbExistMDATAFMTにtrueをセットし、mdeal2.ndxでオープン
            if (!strFldInfs.Contains("MDATAFMT B 1"))
            {
                // The missing fields are appended to the target layout but are not in the source
                // record. The negative starting value of otherFieldsSize cancels their sizes when
                // the field loop below adds them back, so otherFieldsSize matches the
                // source record length.
                strFldInfs += ",MDATAFMT B 1";
                otherFieldsSize--;
            }
            else
            {
                // Set here and never reset, so the trial and the real run, and any later run in
                // the same session, keep the mdeal2.ndx path.
                this.bExistMDATAFMT = true;
                pantb.CloseDB();
                if (this.pantb.OpenDB("mdeal.dbf", "mdeal2.ndx") != 0)
                {
                    LogOut("mdeal.dbf(mdeal2.ndx)のオープンに失敗しました。", true);
                    return false;
                }
            }

            // CNTNTUPTも含まれていない場合はotherFieldsSizeから5減算
            if (!strFldInfs.Contains("CNTNTUPT B 5"))
            {
                // Appending puts CNTNTUPT at the end of the new table's layout, after every source
                // field.
                strFldInfs += ",CNTNTUPT B 5";
                otherFieldsSize -= 5;
            }

            int cursor = 0;
            // mdcontNum ends as the number of MDCONT fields, because the loop stops at the first
            // name it cannot find. Example: with MDCONT, MDCONT1 and MDCONT2 it tries MDCONT3,
            // fails, and leaves mdcontNum at 3.
            this.mdcontNum = -1;

            // The layout analysis, buffer sizing and index setup run only when MDCONT is being
            // resized; otherwise rows are copied byte for byte.
            if (!bUpdatedMdealSize)
            {
                while (cursor != -1)
                {
                    ++this.mdcontNum;
                    string findStr = "MDCONT";
                    // Field names run MDCONT, MDCONT1, MDCONT2 and so on; the trailing space keeps
                    // "MDCONT" from matching "MDCONT1".
                    if (this.mdcontNum != 0)
                    {
                        findStr += this.mdcontNum;
                    }

                    findStr += " ";

                    cursor = strFldInfs.IndexOf(findStr);

                    if (cursor != -1)
                    {
                        // space1Index is the space before the size and commaIndex ends it, so
                        // every MDCONT field must be followed by another field for the comma to
                        // exist.
                        int space1Index = strFldInfs.IndexOf(" ", cursor + findStr.Length);
                        int commaIndex = strFldInfs.IndexOf(",", space1Index);
                        // Only the first MDCONT field's size is taken; readBuffer and every slot
                        // offset use this one width for all MDCONT fields.
                        if (this.mdcontSizeBefore == -1)
                        {
                            // 変更前のMDCONTのサイズを取得する
                            this.mdcontSizeBefore = int.Parse(strFldInfs.Substring(space1Index + 1, commaIndex - space1Index - 1));
                        }

                        // MDCONTSIZE_AFTERのサイズに入れ替える
                        strFldInfs = strFldInfs.Substring(0, space1Index + 1) + MDCONTSIZE_AFTER + strFldInfs.Substring(commaIndex);
                    }
                }

                // Offsets are summed over non-MDCONT fields only, so each is relative to the end
                // of the MDCONT block, where the reads start at mdcontSizeBefore*mdcontNum; the
                // MDCONT fields must therefore come first in the record.
                var items = strFldInfs.Split(',');

                // 読み込んだフィールドから読み取りオフセットを計算する
                bool isSetedFieldMIDNUM = false;
                bool isSetedFieldMVISIT = false;
                bool isSetedFieldMSEQ = false;
                bool isSetedFieldMDATAFMT = false;
                this.midnumOffset = this.mvisitOffset = this.mseqOffset = this.mdatafmtOffset = 0;
                for (int i = 0; i < items.Length; i++)
                {
                    var item = items[i];

                    if (!item.StartsWith("MDCONT"))
                    {
                        // MDCONT以外のフィールドのバイト数を数える
                        int spaceIndex = item.LastIndexOf(' ');
                        var fieldByteSize = int.Parse(item.Substring(spaceIndex + 1));
                        otherFieldsSize += fieldByteSize;
                        // Each offset grows by the size of every non-MDCONT field before its own,
                        // and its flag stops it once the field is seen. Example: fields MIDNUM B
                        // 3, MVISIT B 3, MSEQ B 2 in that order give offsets 0, 3 and 6.
                        if (!isSetedFieldMIDNUM)
                        {
                            if (item.StartsWith("MIDNUM"))
                            {
                                isSetedFieldMIDNUM = true;
                            }
                            else
                            {
                                this.midnumOffset += fieldByteSize;
                            }
                        }
                        if (!isSetedFieldMVISIT)
                        {
                            if (item.StartsWith("MVISIT"))
                            {
                                isSetedFieldMVISIT = true;
                            }
                            else
                            {
                                this.mvisitOffset += fieldByteSize;
                            }
                        }
                        if (!isSetedFieldMSEQ)
                        {
                            if (item.StartsWith("MSEQ"))
                            {
                                isSetedFieldMSEQ = true;
                            }
                            else
                            {
                                this.mseqOffset += fieldByteSize;
                            }
                        }
                        // mdatafmtOffset is computed only when the source has MDATAFMT; otherwise
                        // MDATAFMT is an appended field with no source bytes to read.
                        if (this.bExistMDATAFMT && !isSetedFieldMDATAFMT)
                        {
                            if (item.StartsWith("MDATAFMT"))
                            {
                                isSetedFieldMDATAFMT = true;
                            }
                            else
                            {
                                this.mdatafmtOffset += fieldByteSize;
                            }
                        }
                    }
                }

                // readBuffer holds exactly one source record. Example: 4 MDCONT fields of 80 bytes
                // plus 20 bytes of other fields give 340 bytes.
                this.readBuffer = new byte[mdcontSizeBefore * mdcontNum + otherFieldsSize];
                this.otherFieldsBuffer = new byte[otherFieldsSize];

                // The source is walked through mdeal2.ndx when MDATAFMT exists and mdeal.ndx
                // otherwise, with a key length of 9 and 8 respectively; UpdateMdealSize compares
                // each row with the previous one, so rows of one group must arrive together.
                if (bExistMDATAFMT)
                {
                    if (pantb.AttachIndex("mdeal2.ndx") != 0)
                    {
                        LogOut("mdeal2.ndxのアタッチに失敗しました。mdeal2.ndxが存在するかどうか確認してください。", true);
                        return false;
                    }

                    // mdeal.dbfを読み込む
                    if (pantb.SetKeyValueAndKeyLength("0x000000000000000000-0xFFFFFFFFFFFFFFFFFF", 9) != 0)
                    {
                        LogOut("mdeal.dbfの読み込みに失敗しました。", true);
                        return false;
                    }
                }
                else
                {
                    if (pantb.AttachIndex("mdeal.ndx") != 0)
                    {
                        LogOut("mdeal.ndxのアタッチに失敗しました。mdeal.ndxが存在するかどうか確認してください。", true);
                        return false;
                    }

                    // mdeal.dbfを読み込む
                    if (pantb.SetKeyValueAndKeyLength("0x0000000000000000-0xFFFFFFFFFFFFFFFF", 8) != 0)
                    {
                        LogOut("mdeal.dbfの読み込みに失敗しました。", true);
                        return false;
                    }
                }
            }

            // A separate trial name keeps the pre-check from overwriting t_mdeal.dbf.
            string newDbfName = "";
            if (isTest)
            {
                newDbfName = "t_SCTest.dbf";
            }
            else
            {
                newDbfName = "t_mdeal.dbf";
            }

            // 新しいフィールド情報で新しいテーブルを作る
            if (pantbDst.CreateTable2(newDbfName, strFldInfs) != 0)
            {
                LogOut(newDbfName + "の作成に失敗しました。", true);
                pantb.CloseDB();
                return false;
            }
            LogOut(newDbfName + "を作成しました。", false);

            if (this.pantbDst.OpenDB(newDbfName, null) != 0)
            {
                LogOut(newDbfName + "のオープンに失敗しました。", true);
                this.pantb.CloseDB();

                return false;
            }

            // The loop treats the return value as the number of rows in the current batch: MoveTop
            // and MoveNext step through them, Select(2) fetches the next batch, and a value of
            // zero or less ends the scan.
            int selectMode = this.pantb.Select(1);

            int writeRecordNum = 0;
            // Up to 75 destination records are staged before WriteDbfFromWriteBuffer appends them
            // to the new table.
            byte[][] writeBuffer = new byte[MainForm.writeBufferSize][];
            int writeBufferCursor = 0;
            byte[] buf = null;
            // beforeMidnum -1 makes the first row always start a new group; the other resets put
            // the destination at slot 0, just after its 3-byte header, with object counter 0.
            this.beforeMidnum = this.beforeMvisit = this.beforeMseq = this.beforeMdatafmt = -1;
            this.currentMdcontNum = 0;
            this.currentMdcontCursor = 3;
            this.currentObjSeq = 0;

            while (selectMode > 0)
            {
                this.pantb.MoveTop();

                for (int i = 0; i < selectMode; i++)
                {
                    // キャンセル処理
                    if (this.bCancel)
                    {
                        LogOut("mdeal.dbfの変換中に中止しました。", true);

                        this.pantb.CloseDB();
                        this.pantbDst.CloseDB();
                        return false;
                    }

                    // Checked at the top of the next iteration, so the trial returns once ten rows
                    // were written and a further row exists; a table with ten or fewer live rows
                    // finishes the normal way.
                    if (isTest && writeRecordNum == 10)
                    {
                        LogOut("【事前チェック】DB変換処理終了", true);

                        this.pantb.CloseDB();
                        this.pantbDst.CloseDB();
                        return true;
                    }

                    int ptr;

                    // メッセージ表示
                    if (writeRecordNum % 10 == 0)            // レコード変換10個で更新処理
                    {
                        // Status is refreshed every 10 written records and logged every 1000;
                        // deleted rows do not advance writeRecordNum, so the same count can be
                        // shown more than once.
                        string statusMessage = string.Format("{0}の変換中... ({1}/{2}レコード)", "mdeal.dbf", writeRecordNum, this.recordNumMdeal);
                        if (isTest)
                        {
                            statusMessage = "【事前チェック】DB変換処理中";
                        }
                        this.UpdateStatus(statusMessage);
                        if (writeRecordNum % 1000 == 0)    // ログは同じ内容を1000個ずつ吐く
                        {
                            this.LogOut(statusMessage, false);
                        }
                    }

                    ////////////////////
                    if (pantb.GetDeleteMark() == 0)
                    {
                        // Rows with a nonzero delete mark are neither copied nor counted.
                        ptr = pantb.GetM16ReadBuf();

                        // 配列が初回初期化されてなかったら新規で作る。
                        if (writeBuffer[0] == null)
                        {
                            // The staging slots are created on the first live row, 10000 bytes
                            // each, so a destination record must fit in 10000 bytes; bytes never
                            // written in these fresh arrays stay zero.
                            for (int j = 0; j < MainForm.writeBufferSize; j++)
                            {
                                writeBuffer[j] = new byte[10000];
                            }
                        }
                        // In resize mode one source row can complete several destination records
                        // or none, and UpdateMdealSize advances writeBufferCursor and flushes by
                        // itself; in plain mode each row fills exactly one slot.
                        if (!bUpdatedMdealSize)
                        {
                            //1レコードずつ書き込み
                            if (!UpdateMdealSize(ptr, ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                            {
                                return false;
                            }
                        }
                        else
                        {
                            buf = writeBuffer[writeBufferCursor];
                            // Copies recordSize source bytes; the appended MDATAFMT and CNTNTUPT
                            // bytes after them are never written and stay zero.
                            ReadBufferFromPtr(ref buf, ptr, recordSize);

                            writeBufferCursor++;
                        }

                        // 書き込み充填したら書き込み
                        if ((writeBufferCursor == MainForm.writeBufferSize) && (!this.WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName, ref writeBufferCursor)))
                        {
                            return false;
                        }

                        writeRecordNum++;
                        this.currentNumMdeal++;
                    }

                    this.pantb.MoveNext();
                }

                // stw accumulates only the time spent fetching batches and is reset at the start
                // of each UpdateMdeal call.
                stw.Start();
                selectMode = this.pantb.Select(2);
                stw.Stop();
            }

            // Flushes the last, partly filled batch of staged records.
            if (writeBufferCursor > 0 && !this.WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName, ref writeBufferCursor))
            {
                return false;
            }

            // This is forced to the total so that the progress bar and UpdateRestTime's end
            // detection complete even though deleted rows were skipped.
            this.currentNumMdeal = this.recordNumMdeal;
            this.pantb.CloseDB();
            this.pantbDst.CloseDB();

            if (isTest)
            {
                LogOut("【事前チェック】DB変換処理終了", true);
            }
            else
            {
                LogOut("mdeal.dbfの変換終了", true);
            }

            return true;
        }
        
        /// <summary>
        /// 書き込みバッファのレコードを変更先dbfに追加する
        /// </summary>
        /// <param name="writeBuffer">変更先dbfに書き込むバッファ</param>
        /// <param name="dbf">変更先dbfファイル名(pantbDstで開いているテーブル)</param>
        /// <param name="writeBufferCursor">書き込むレコード数。書き込み後は0に戻す</param>
        /// <returns>書き込み結果 異常終了したときはfalseを返す。</returns>
        private bool WriteDbfFromWriteBuffer(ref byte[][] writeBuffer, string dbf, ref int writeBufferCursor)
        {
            // Record size is taken from the open destination table on every flush, so only that
            // many bytes of each staged slot are copied, whatever the slot's length.
            int recordSize = CalcRecordSize(this.pantbDst.GetFieldInfo());
            for (int i = 0; i < writeBufferCursor; i++)
            {
                // Each record is appended, its library buffer filled by Marshal.Copy and then
                // stored; any nonzero status aborts with writeBufferCursor unchanged, and records
                // earlier in the batch stay stored.
                if (this.pantbDst.Add() != 0)
                {
                    LogOut(dbf + "へのレコード追加に失敗しました。", true);
                    return false;
                }
                int ptr = this.pantbDst.GetM16ReadBuf();
                Marshal.Copy(writeBuffer[i], 0, (IntPtr)ptr, recordSize);
                if (this.pantbDst.SetM16ReadBuf(ptr) != 0 || this.pantbDst.StoreToDB(0) != 0)
                {
                    LogOut(dbf + "へのレコード書き込みに失敗しました。", true);
                    return false;
                }
            }
            // Reset only after the whole batch succeeds, so the caller can refill the slots from
            // the start.
            writeBufferCursor = 0;
            return true;
        }

        /// <summary>
        /// comeh.dbf又はperson.dbfにCNTNTUPTフィールドを追加した「t_」付きのテーブルを作成する
        /// </summary>
        /// <param name="dbf">変換するテーブル名(comeh.dbf又はperson.dbf)</param>
        /// <returns>変換処理結果 変換が正常に終了したときtrueを返す。異常終了したときはfalseを返す。</returns>
        private bool UpdatePerson_Comeh(string dbf)
        {
            // One routine serves both comeh and person; isComeh picks which start time, total and
            // converted counter it drives.
            bool isComeh = dbf == "comeh.dbf";
            LogOut(dbf + "の変換開始", true);
            if (isComeh)
            {
                this.dtComehStart = DateTime.Now;
            }
            else
            {
                this.dtPersonStart = DateTime.Now;
            }

            if (this.pantb.OpenDB(dbf, "") != 0)
            {
                LogOut(dbf + "のオープンに失敗しました。", true);
                return false;
            }

            string strFldInfs = this.pantb.GetFieldInfo();
            int recordSize = CalcRecordSize(strFldInfs);
            // The copy uses the source layout with CNTNTUPT B 5 appended, so each record's source
            // bytes are copied unchanged in front of it.
            string newDbfName = "t_" + dbf;

            // 新しいフィールド情報で新しいテーブルを作る
            if (this.pantbDst.CreateTable2(newDbfName, strFldInfs + ",CNTNTUPT B 5") != 0)
            {
                LogOut(newDbfName + "の作成に失敗しました。", true);
                this.pantb.CloseDB();
                return false;
            }
            LogOut(newDbfName + "を作成しました。", false);

            if (this.pantbDst.OpenDB(newDbfName, null) != 0)
            {
                LogOut(newDbfName + "のオープンに失敗しました。", true);
                this.pantb.CloseDB();
                return false;
            }

            // The total from NeedUpdate is used for the status text and for the final forced
            // counter.
            int recordNum = isComeh ? this.recordNumComeh : this.recordNumPerson;
            int writeRecordNum = 0;
            int writeBufferCursor = 0;
            // 追加するCNTNTUPTの5バイトは0のまま
            byte[][] writeBuffer = new byte[MainForm.writeBufferSize][];
            // Each slot is exactly recordSize + 5 bytes; copies fill the front and the last five
            // bytes are never written.
            for (int j = 0; j < MainForm.writeBufferSize; j++)
            {
                writeBuffer[j] = new byte[recordSize + 5];
            }

            int selectMode = this.pantb.Select(1);
            while (selectMode > 0)
            {
                this.pantb.MoveTop();

                for (int i = 0; i < selectMode; i++)
                {
                    // キャンセル処理
                    if (this.bCancel)
                    {
                        LogOut(dbf + "の変換中に中止しました。", true);

                        this.pantb.CloseDB();
                        this.pantbDst.CloseDB();
                        return false;
                    }

                    // メッセージ表示
                    if (writeRecordNum % 10 == 0)
                    {
                        string statusMessage = string.Format("{0}の変換中... ({1}/{2}レコード)", dbf, writeRecordNum, recordNum);
                        this.UpdateStatus(statusMessage);
                        if (writeRecordNum % 1000 == 0)
                        {
                            this.LogOut(statusMessage, false);
                        }
                    }

                    if (this.pantb.GetDeleteMark() == 0)
                    {
                        byte[] buf = writeBuffer[writeBufferCursor];
                        ReadBufferFromPtr(ref buf, this.pantb.GetM16ReadBuf(), recordSize);
                        writeBufferCursor++;

                        // 書き込み充填したら書き込み
                        if ((writeBufferCursor == MainForm.writeBufferSize) && (!this.WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName, ref writeBufferCursor)))
                        {
                            this.pantb.CloseDB();
                            this.pantbDst.CloseDB();
                            return false;
                        }

                        writeRecordNum++;
                        if (isComeh)
                        {
                            this.currentNumComeh++;
                        }
                        else
                        {
                            this.currentNumPerson++;
                        }
                    }

                    this.pantb.MoveNext();
                }

                selectMode = this.pantb.Select(2);
            }

            if (writeBufferCursor > 0 && !this.WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName, ref writeBufferCursor))
            {
                this.pantb.CloseDB();
                this.pantbDst.CloseDB();
                return false;
            }

            // 削除済みレコードを飛ばしても進捗が終了するように総数に合わせる
            if (isComeh)
            {
                this.currentNumComeh = recordNum;
            }
            else
            {
                this.currentNumPerson = recordNum;
            }
            this.pantb.CloseDB();
            this.pantbDst.CloseDB();

            LogOut(dbf + "の変換終了", true);
            return true;
        }

        /// <summary>
        /// バッファの指定位置から3バイトを読み取り、Intに変換する
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="offset">読み取り位置のオフセット</param>
        /// <returns></returns>
        private int Get3ByteVal(ref byte[] buffer, int offset)
        {
            // Copies three bytes into bbuf3 with a zero fourth byte and reads them as an Int32 in
            // machine byte order, little-endian on x86 and x64. Example: bytes 01 02 00 give
            // 0x000201 = 513.
            for (int i = 0; i < 3; i++)
            {
                bbuf3[i] = buffer[offset + i];
            }
            bbuf3[3] = 0;

            return BitConverter.ToInt32(bbuf3, 0);
        }

        /// <summary>
        /// 書き込みバッファを次のレコードに進める
        /// </summary>
        /// <param name="writeBuffer">変更後mdeal.dbfに書き込むバッファ</param>
        /// <param name="writeBufferCursor">変更後mdeal.dbfに書き込むバッファカーソル</param>
        /// <param name="newDbfName">変更後mdeal.dbfファイル名</param>
        /// <returns>変換処理結果 変換が異常終了したときはfalseを返す。</returns>
        private bool NextWriteBuffer(ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
        {
            // Finalizes the current destination record: the group's other fields, carrying the
            // current MSEQ, go after the MDCONT block, then the next record of the same group gets
            // MSEQ plus one. Example: a group starting at 50000 that fills three records writes
            // 50000, 50001 and 50002.
            SetOtherFields(ref writeBuffer, ref writeBufferCursor);
            ++writeBufferCursor;
            // The next record starts at slot 0, just past that slot's 3-byte header.
            currentMdcontNum = 0;
            currentMdcontCursor = 3;
            ++currentMseq;
            SetBufMseq(currentMseq);

            // Flushes when all 75 slots are full, which also returns the cursor to 0.
            if (writeBufferCursor == writeBufferSize)
            {
                if (!WriteDbfFromWriteBuffer(ref writeBuffer, newDbfName, ref writeBufferCursor))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// 次のMDCONTに進める
        /// </summary>
        /// <param name="writeBuffer">変更後mdeal.dbfに書き込むバッファ</param>
        /// <param name="writeBufferCursor">変更後mdeal.dbfに書き込むバッファカーソル</param>
        /// <param name="newDbfName">変更後mdeal.dbfファイル名</param>
        /// <returns>変換処理結果 変換が異常終了したときはfalseを返す。</returns>
        private bool NextMdcont(ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
        {
            // Zero-fills the unused tail of the current slot, since staging buffers are reused and
            // would otherwise keep bytes from an earlier record.
            for (int i = currentMdcontCursor; i < MDCONTSIZE_AFTER; i++)
            {
                writeBuffer[writeBufferCursor][(MDCONTSIZE_AFTER * currentMdcontNum) + i] = 0;
            }

            ++currentMdcontNum;
            currentMdcontCursor = 3;
            // After the record's last slot, the record itself is finalized and a new one begun at
            // slot 0.
            if (currentMdcontNum == mdcontNum)
            {
                if (!NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                {
                    return false;
                }
                currentMdcontNum = 0;
            }
            return true;
        }

        /// <summary>
        /// ヘッダを作成する
        /// </summary>
        /// <param name="writeBuffer">変更後mdeal.dbfに書き込むバッファ</param>
        /// <param name="writeBufferCursor">変更後mdeal.dbfに書き込むバッファカーソル</param>
        private void SetHeader(ref byte[][] writeBuffer, ref int writeBufferCursor)
        {
            // The slot header is the marker 253 followed by OBJSEQ as a little-endian UInt16, the
            // same layout UpdateMdealSize checks for when it reads a source slot.
            writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + 0] = 253;
            writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + 1] = (byte)(currentObjSeq & 0x00ff);
            writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * currentMdcontNum + 2] = (byte)(currentObjSeq >> 8);
        }

        /// <summary>
        /// 変更後mdeal.dbfにその他のフィールドをセットする
        /// </summary>
        /// <param name="writeBuffer">変更後mdeal.dbfに書き込むバッファ</param>
        /// <param name="writeBufferCursor">変更後mdeal.dbfに書き込むバッファカーソル</param>
        private void SetOtherFields(ref byte[][] writeBuffer, ref int writeBufferCursor)
        {
            // The destination layout places the other fields right after mdcontNum slots of
            // MDCONTSIZE_AFTER bytes; only otherFieldsSize bytes, the source's share, are written,
            // leaving appended fields untouched.
            for (int i = 0; i < this.otherFieldsSize; i++)
            {
                writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * mdcontNum + i] = otherFieldsBuffer[i];
            }
        }

        /// <summary>
        /// 変更前mdeal.dbfからその他のフィールドを取得する
        /// </summary>
        /// <param name="readBuffer">変更前mdeal.dbfから１レコード読み込むバッファ</param>
        private void SetBufOtherFields(ref byte[] readBuffer)
        {
             // Captured once per group, from the row that starts it; later rows of the same group
             // contribute only MDCONT payload.
             for (int i = 0; i < this.otherFieldsSize; i++)
            {
                // This reads from offset mdcontSizeBefore*mdcontNum, which is the source layout.
                // The offsets computed in UpdateMdeal's field loop are relative to this start.
                otherFieldsBuffer[i] = readBuffer[(mdcontSizeBefore * mdcontNum) + i];
            }
        }

        /// <summary>
        /// mseqの値をセットする
        /// </summary>
        /// <param name="mseq">セットする値</param>
        private void SetBufMseq(UInt16 mseq)
        {
            // Writes MSEQ low byte first into the staged other fields at mseqOffset, so every
            // finalized record carries its own sequence number.
            otherFieldsBuffer[mseqOffset + 0] = (byte)(mseq & 255);
            otherFieldsBuffer[mseqOffset + 1] = (byte)(mseq >> 8);
        }


        /// <summary>
        /// 変更前mdeal.dbfからMDCONTを変更した場合に対応するための１レコードの処理
        /// </summary>
        /// <param name="ptr">読み込んだmdealのレコードのポインタ</param>
        /// <param name="writeBuffer">変更後mdeal.dbfに書き込むバッファ</param>
        /// <param name="writeBufferCursor">変更後mdeal.dbfに書き込むバッファカーソル</param>
        /// <param name="newDbfName">変更後mdeal.dbfファイル名</param>
        /// <returns>変換処理結果 変換が異常終了したときはfalseを返す。</returns>
        private bool UpdateMdealSize(int ptr, ref byte[][] writeBuffer, ref int writeBufferCursor, ref string newDbfName)
        {
            // Reads the whole source record, then decodes the key fields that sit after the MDCONT
            // block.
            this.ReadBufferFromPtr(ref this.readBuffer, ptr, this.readBuffer.Length);

            var midnum = Get3ByteVal(ref readBuffer, mdcontSizeBefore * mdcontNum + midnumOffset);
            var mvisit = Get3ByteVal(ref readBuffer, mdcontSizeBefore * mdcontNum + mvisitOffset);
            var mseq = BitConverter.ToUInt16(readBuffer, mdcontSizeBefore * mdcontNum + mseqOffset);
            var mdatafmt = (byte)0;
            if (bExistMDATAFMT)
            {
                mdatafmt = readBuffer[mdcontSizeBefore * mdcontNum + mdatafmtOffset];
            }

            // A row whose key equals the previous row's is skipped entirely, payload included.
            if (this.beforeMidnum == midnum && this.beforeMvisit == mvisit
                 && this.beforeMseq == mseq && (!bExistMDATAFMT || beforeMdatafmt == mdatafmt))
            {
                return true;
            }

            // A new group begins on a new MIDNUM or MVISIT, a different MDATAFMT, or when MSEQ
            // crosses 50000; a row whose MSEQ differs while staying on the same side of 50000
            // continues the current group and its payload is appended.
            if (this.beforeMidnum != midnum || this.beforeMvisit != mvisit || ((mseq < 50000) != (this.beforeMseq < 50000)) || (bExistMDATAFMT && this.beforeMdatafmt != mdatafmt))
            {
                // beforeMidnum is -1 on the first row, so this test passes; the pending record is
                // finalized only if it already holds payload, meaning the position is past slot
                // 0's header.
                if (this.beforeMidnum != 0)
                {
                    if (this.currentMdcontNum != 0 || this.currentMdcontCursor != 3)
                    {
                        if (!this.NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                        {
                            return false;
                        }
                    }
                }

                this.currentObjSeq = 0;
                // Destination MSEQ restarts at 0 or 50000 so the group stays on its side of the
                // 50000 split.
                this.currentMseq = (mseq < 50000) ? (UInt16)0 : (UInt16)50000;

                this.SetBufOtherFields(ref this.readBuffer);
                this.SetBufMseq(this.currentMseq);
            }

            this.beforeMvisit = mvisit;
            this.beforeMidnum = midnum;
            this.beforeMseq = mseq;
            this.beforeMdatafmt = mdatafmt;

            for (int readMdcontNum = 0; readMdcontNum < this.mdcontNum; readMdcontNum++)
            {
                // A source slot in use begins with 253 and its OBJSEQ; its payload is bytes 3
                // onward.
                var isOld = readBuffer[mdcontSizeBefore * readMdcontNum] == 253;

                if (isOld)
                {
                    var newObjSeq = BitConverter.ToUInt16(readBuffer, mdcontSizeBefore * readMdcontNum + 1);
                    // OBJSEQ 0 starts a new object, which is moved to a fresh destination slot
                    // when the current one is partly filled; a 0 directly after 0xffff does not
                    // start a new object and the payload continues in place.
                    if (newObjSeq == 0 && this.beforeObjSeq != 0xffff)
                    {
                        if (this.currentMdcontCursor != 3)
                        {
                            if (!this.NextMdcont(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                            {
                                return false;
                            }
                        }
                        this.currentObjSeq = 0;
                    }

                    this.beforeObjSeq = newObjSeq;

                    // A fresh slot gets its header before any payload lands in it.
                    if (this.currentMdcontCursor == 3)
                    {
                        this.SetHeader(ref writeBuffer, ref writeBufferCursor);
                    }

                    // Payload is poured into destination slots; when one fills, the next slot gets
                    // OBJSEQ plus one. Example: with 80-byte source and 255-byte destination
                    // slots, three source slots of 77 payload bytes fill 231 of 252, and the
                    // fourth puts 21 bytes there and spills 56 into the next slot with OBJSEQ 1.
                    for (int readBufferCursor = 3; readBufferCursor < mdcontSizeBefore; readBufferCursor++)
                    {
                        writeBuffer[writeBufferCursor][MDCONTSIZE_AFTER * this.currentMdcontNum + this.currentMdcontCursor] = readBuffer[mdcontSizeBefore * readMdcontNum + readBufferCursor];
                        this.currentMdcontCursor++;
                        if (this.currentMdcontCursor == MDCONTSIZE_AFTER)
                        {
                            if (!this.NextMdcont(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                            {
                                return false;
                            }
                            this.currentObjSeq++;
                            this.SetHeader(ref writeBuffer, ref writeBufferCursor);
                        }
                    }
                }
                else
                {
                    // The first slot without the 253 marker ends this source row: the rest of the
                    // destination MDCONT area is zeroed, the record is finalized, and later slots
                    // of the row are not read.
                    for (int bufferIndex = (MDCONTSIZE_AFTER * this.currentMdcontNum) + this.currentMdcontCursor; bufferIndex < (MDCONTSIZE_AFTER * this.mdcontNum); bufferIndex++)
                    {
                        writeBuffer[writeBufferCursor][bufferIndex] = 0;
                    }

                    if (!this.NextWriteBuffer(ref writeBuffer, ref writeBufferCursor, ref newDbfName))
                    {
                        return false;
                    }

                    break;
                }
            }

            return true;
        }

        /// <summary>
        /// インデックスを作成する
        /// </summary>
        /// <param name="isTest">テストのフラグ</param>
        /// <returns>インデックス作成結果 正常終了した時はtrueを返す。異常終了した時はfalseを返す。</returns>
        private bool MakeIndex(bool isTest)
        {
            // 事前チェック
            if (isTest)
            {
                // The trial indexes are built on t_SCTest.dbf with the same key fields as the real
                // mdeal indexes.
                LogOut("【事前チェック】t_SCTest.dbfのインデックス作成開始", true);

                if (this.pantb.OpenDB("t_SCTest.dbf", "") != 0)
                {
                    LogOut("【事前チェック】t_SCTest.dbfのオープンに失敗しました。", true);
                    return false;
                }

                // ODBCはインデックス作成
                LogOut("【事前チェック】test.ndx作成中...", true);
                if (pantb.CreateIndexEx("test.ndx", "MIDNUM MVISIT MSEQ", "") != 0)
                {
                    LogOut("【事前チェック】test.ndxの作成に失敗しました。", true);
                    return false;
                }

                LogOut("【事前チェック】test2.ndx作成中...", true);
                if (pantb.CreateIndexEx("test2.ndx", "MIDNUM MVISIT MDATAFMT MSEQ", "") != 0)
                {
                    LogOut("【事前チェック】test2.ndxの作成に失敗しました。", true);
                    return false;
                }
                this.pantb.CloseDB();

                LogOut("【事前チェック】t_SCTest.dbfのインデックス作成完了", true);
                //処理成功    
                return true;
            }
            
            // With odbcKbn 1 the new index names carry no t_ prefix; in every other setup they are
            // t_-prefixed and RenameFiles later moves them to the original names.
            string tablePrefix = (bIsODBC && this.odbcKbn == 1) ? "" : "t_";

            // mdealのインデックス変更
            if (!bUpdatedMdeal || !bUpdatedMdealSize)
            {
                // mdeal.ndx is keyed MIDNUM MVISIT MSEQ and mdeal2.ndx MIDNUM MVISIT MDATAFMT
                // MSEQ, the two orders UpdateMdeal reads the source by.
                LogOut("t_mdeal.dbfのインデックス作成開始", true);
                if (this.pantb.OpenDB("t_mdeal.dbf", "") != 0)
                {
                    LogOut("t_mdeal.dbfのオープンに失敗しました。", true);
                    return false;
                }

                //インデックスを作成
                LogOut(tablePrefix + "mdeal.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "mdeal.ndx", "MIDNUM MVISIT MSEQ", "") != 0)
                {
                    LogOut(tablePrefix + "mdeal.ndxの作成に失敗しました。", true);
                    return false;
                }

                LogOut(tablePrefix + "mdeal2.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "mdeal2.ndx", "MIDNUM MVISIT MDATAFMT MSEQ", "") != 0)
                {
                    LogOut(tablePrefix + "mdeal2.ndxの作成に失敗しました。", true);
                    return false;
                }
                this.pantb.CloseDB();
                LogOut("t_mdeal.dbfのインデックス作成完了", true);
            }

            // Index作成完了
            this.bCreateIndexMdeal = true;
            // 強制終了 
            if (bCancel)
            {
                // Cancel is checked only between tables, so an index build that has started runs
                // to completion first.
                return false;
            }

            // comehのインデックス変更
            if (!bUpdatedComeh)
            {
                LogOut("t_comeh.dbfのインデックス作成開始", true);
                if (this.pantb.OpenDB("t_comeh.dbf", "") != 0)
                {
                    LogOut("t_comeh.dbfのオープンに失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "cnum.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "cnum.ndx", "CIDNUM CVISIT", "") != 0)
                {
                    LogOut(tablePrefix + "cnum.ndxの作成に失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "cvisitp.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "cvisitp.ndx", "CVISIT CIDNUM", "") != 0)
                {
                    LogOut(tablePrefix + "cvisitp.ndxの作成に失敗しました。", true);
                    return false;
                }
                this.pantb.CloseDB();
                LogOut("t_comeh.dbfのインデックス作成完了", true);
            }

            // Index作成完了
            this.bCreateIndexComeh = true;
            // 強制終了 
            if (bCancel)
            {
                return false;
            }

            // personのインデックス変更
            if (!bUpdatedPerson)
            {
                LogOut("t_person.dbfのインデックス作成開始", true);
                if (this.pantb.OpenDB("t_person.dbf", "") != 0)
                {
                    LogOut("t_person.dbfのオープンに失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "pidnum.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "pidnum.ndx", "PIDNUM", "") != 0)
                {
                    LogOut(tablePrefix + "pidnum.ndxの作成に失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "pini.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "pini.ndx", "PINI PIDNUM", "") != 0)
                {
                    LogOut(tablePrefix + "pini.ndxの作成に失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "pbirth.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "pbirth.ndx", "PBIRTH", "") != 0)
                {
                    LogOut(tablePrefix + "pbirth.ndxの作成に失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "pkana.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "pkana.ndx", "PKANA", "") != 0)
                {
                    LogOut(tablePrefix + "pkana.ndxの作成に失敗しました。", true);
                    return false;
                }
                LogOut(tablePrefix + "ptoa.ndx作成中...", true);
                if (pantb.CreateIndexEx(tablePrefix + "ptoa.ndx", "PTOA", "") != 0)
                {
                    LogOut(tablePrefix + "ptoa.ndxの作成に失敗しました。", true);
                    return false;
                }
                this.pantb.CloseDB();
                LogOut("t_pidnum.dbfのインデックス作成完了", true);
            }

            // Index作成完了
            this.bCreateIndexPerson = true;
            // 強制終了 
            if (bCancel)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// リネーム用構造体
        /// </summary>
        private class RenameUnit
        {
            /// <summary>
            /// ファイル名
            /// </summary>
            public string fileName;

            /// <summary>
            /// リネーム後のファイル名
            /// </summary>
            public string renameFileName;

            /// <summary>
            /// コンストラクタ
            /// </summary>
            /// <param name="fileName">ファイル名</param>
            /// <param name="renameFileName">リネーム後のファイル名</param>
            public RenameUnit(string fileName, string renameFileName)
            {
                // For file renames fileName is the original full path and renameFileName the
                // backup path; for SQL renames both hold table or index names.
                this.fileName = fileName;
                this.renameFileName = renameFileName;
            }
        }

        /// <summary>
        /// ファイル名の変更
        /// </summary>
        /// <param name="isTest">事前チェックで実行するかどうかのフラグ</param>
        /// <param name="aRenameList">リネーム用リスト</param>
        /// <returns>ファイル名変更結果 正常終了した時はtrueを返す。異常終了した時はfalseを返す。</returns>
        private bool RenameFiles(bool isTest, out List<RenameUnit> aRenameList)
        {
            // Assigned first so the list is non-null on every return, letting Process walk it
            // after a failure.
            aRenameList = new List<RenameUnit>();

            List<string> dbfPathList = new List<string>();

            // 事前チェック
            if (isTest)
            {
                // Trial mode handles only SCTest.dbf and its two trial indexes.
                dbfPathList.Add("SCTest.dbf");
                dbfPathList.Add("test.ndx");
                dbfPathList.Add("test2.ndx");
                LogOut("【事前チェック】DBリネーム開始", true);
            }
            else
            {
                // リネーム対象テーブルのパスリスト作成

                // mdealをリネームする名前のリストを設定
                if (!bUpdatedMdeal || !bUpdatedMdealSize)
                {
                    dbfPathList.Add("mdeal.dbf");
                    dbfPathList.Add("mdeal.ndx");
                    dbfPathList.Add("mdeal2.ndx");
                }
                // comehをリネームする名前のリストを設定
                if (!bUpdatedComeh)
                {
                    dbfPathList.Add("comeh.dbf");
                    dbfPathList.Add("cnum.ndx");
                    dbfPathList.Add("cvisitp.ndx");
                }
                // personをリネームする名前のリストを設定
                if (!bUpdatedPerson)
                {
                    dbfPathList.Add("person.dbf");
                    dbfPathList.Add("pidnum.ndx");
                    dbfPathList.Add("pini.ndx");
                    dbfPathList.Add("pbirth.ndx");
                    dbfPathList.Add("pkana.ndx");
                    dbfPathList.Add("ptoa.ndx");
                }
                LogOut("ファイルのリネーム開始", true);
            }


            // 元のファイルを日付付きの名前にリネーム（バックアップ）する
            DateTime dtToday = DateTime.Now;
            // Backups insert the date as yyyyMMdd before the first dot of the name, so a second
            // run on the same day replaces the earlier backup, whose table or file is dropped or
            // deleted first.
            string date = string.Format("{0:D4}{1:D2}{2:D2}", dtToday.Year, dtToday.Month, dtToday.Day);
            for (int i = 0; i < dbfPathList.Count; i++)
            {
                // キャンセル処理
                if (this.bCancel)
                {
                    return false;
                }

                string dbfPath = FileTable.GetInstance().GetPath(dbfPathList[i]);

                // The name is split at its first dot before FileTable resolves the path, so the
                // date lands before the extension.
                int delimiter = dbfPathList[i].IndexOf(".");
                string renameDbfPath = dbfPathList[i].Substring(0, delimiter) + date + dbfPathList[i].Substring(delimiter);
                renameDbfPath = FileTable.GetInstance().GetPath(renameDbfPath);

                LogOut(dbfPath + "を" + renameDbfPath + "にリネーム（バックアップ）", true);

                if (this.bIsODBC)
                {
                    LogOut("ODBCサーバーでのリネーム", true);

                    // パスの「odbc\」以降をテーブル名とし、'.'を'_'に変換しておく
                    var tableName = dbfPath.Substring(dbfPath.IndexOf("odbc\\") + 5).Replace('.', '_');
                    // Table names are the part of the resolved path after "odbc\" with dots turned
                    // into underscores, so mdeal.dbf becomes mdeal_dbf; the path must contain
                    // "odbc\".
                    var renameTableName = renameDbfPath.Substring(renameDbfPath.IndexOf("odbc\\") + 5).Replace('.', '_');

                    string odbcConnStrM16MDBIn = string.Empty;
                    odbcConnStrM16MDBIn = string.Format("DSN={0};Uid={1};Pwd={2}", OdbcDsn, OdbcUid, OdbcPwd);
                    using (OdbcConnection con = new OdbcConnection(odbcConnStrM16MDBIn))
                    {
                        try
                        {
                            con.Open();
                        }
                        catch (Exception e)
                        {
                            var msg = "データベースのオープンに失敗しました。\r\n" + e.ToString();
                            LogOut(msg, true);
                            return false;
                        }

                        // Only names ending in dbf are treated as tables; index names are renamed
                        // below for odbcKbn 3 and otherwise left alone.
                        if (tableName.EndsWith("dbf"))
                        {
                            // 既存のテーブル一覧を取得する
                            var existsTables = new System.Collections.ArrayList();
                            var sqlGet = string.Empty;
                            var columnIndex = 0;
                            // Each odbcKbn lists tables with its own catalog query, and the table
                            // name is read from a different column of the result.
                            if (odbcKbn == 0)
                            {
                                sqlGet = "select * from pg_tables where schemaname='public'";
                                columnIndex = 1;
                            }
                            else if (odbcKbn == 1)
                            {
                                sqlGet = "SELECT * FROM information_schema.tables";
                                columnIndex = 2;
                            }
                            else if (odbcKbn == 2)
                            {
                                sqlGet = "SHOW TABLES";
                                columnIndex = 0;
                            }
                            else if (odbcKbn == 3)
                            {
                                sqlGet = "SELECT TNAME FROM TAB";
                                columnIndex = 0;
                            }
                            using (var cmd = new OdbcCommand(sqlGet, con))
                            {
                                try
                                {
                                    OdbcDataReader reader = cmd.ExecuteReader();
                                    while (reader.Read())
                                    {
                                        // Names are stored and compared lowercased, so case
                                        // differences between the catalog and the derived names do
                                        // not matter.
                                        existsTables.Add(reader[columnIndex].ToString().ToLower());
                                    }
                                }
                                catch (Exception e)
                                {
                                    var msg = "テーブルのアクセスに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }

                            // A table that does not exist is skipped and gets no entry in
                            // aRenameList.
                            if (!existsTables.Contains(tableName.ToLower()))
                            {
                                continue;
                            }

                            // リネーム先と同じ名前のテーブルが存在するときはRenameに失敗するので、削除しておく
                            if (existsTables.Contains(renameTableName.ToLower()))
                            {
                                var sqlDrop = "DROP TABLE " + renameTableName;
                                using (var cmd = new OdbcCommand(sqlDrop, con))
                                {
                                    try
                                    {
                                        LogOut("SQL文を実行：" + sqlDrop, false);
                                        cmd.ExecuteReader();
                                    }
                                    catch (Exception e)
                                    {
                                        var msg = renameDbfPath + "の削除に失敗しました。\r\n" + e.ToString();
                                        LogOut(msg, true);
                                        return false;
                                    }
                                }
                            }

                            var sql = string.Empty;
                            // odbcKbn 1 renames through the sp_rename procedure; the other values
                            // use ALTER TABLE ... RENAME TO.
                            if (this.odbcKbn == 0)
                            {
                                sql = "ALTER TABLE " + tableName + " RENAME TO " + renameTableName;
                            }
                            else if (this.odbcKbn == 1)
                            {
                                sql = "sp_rename " + tableName + ", " + renameTableName;
                            }
                            else if (this.odbcKbn == 2)
                            {
                                sql = "ALTER TABLE " + tableName + " RENAME TO " + renameTableName;
                            }
                            else if (this.odbcKbn == 3)
                            {
                                sql = "ALTER TABLE " + tableName + " RENAME TO " + renameTableName;
                            }

                            using (var cmd = new OdbcCommand(sql, con))
                            {
                                try
                                {
                                    LogOut("SQL文を実行：" + sql, false);
                                    cmd.ExecuteReader();
                                }
                                catch (Exception e)
                                {
                                    var msg = tableName + "を" + renameTableName + "にリネームするのに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }

                            // 復元用に記録
                            aRenameList.Add(new RenameUnit(tableName, renameTableName));
                        }

                        // odbcKbnが3のときはインデックスもリネームする
                        if (this.odbcKbn == 3 && tableName.EndsWith("ndx"))
                        {
                            // 既存のインデックス一覧を取得する
                            var existsIndex = new System.Collections.ArrayList();
                            // USER_IND_COLUMNS returns one row per indexed column, so a name can
                            // appear several times in the list; only membership is checked.
                            var sqlGet = "SELECT INDEX_NAME FROM USER_IND_COLUMNS";
                            using (var cmd = new OdbcCommand(sqlGet, con))
                            {
                                try
                                {
                                    OdbcDataReader reader = cmd.ExecuteReader();
                                    while (reader.Read())
                                    {
                                        existsIndex.Add(reader[0].ToString().ToLower());
                                    }
                                }
                                catch (Exception e)
                                {
                                    var msg = "インデックスリスト取得に失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }

                            if (!existsIndex.Contains(tableName.ToLower()))
                            {
                                continue;
                            }

                            // リネーム先と同じ名前のインデックスが存在するときはRenameに失敗するので、削除しておく
                            if (existsIndex.Contains(renameTableName.ToLower()))
                            {
                                var sqlDrop = "DROP INDEX " + renameTableName;
                                using (var cmd = new OdbcCommand(sqlDrop, con))
                                {
                                    try
                                    {
                                        LogOut("SQL文を実行：" + sqlDrop, false);
                                        cmd.ExecuteReader();
                                    }
                                    catch (Exception e)
                                    {
                                        var msg = renameTableName + "の削除に失敗しました。\r\n" + e.ToString();
                                        LogOut(msg, true);
                                        return false;
                                    }
                                }
                            }

                            var sql = "ALTER INDEX " + tableName + " RENAME TO " + renameTableName;
                            using (var cmd = new OdbcCommand(sql, con))
                            {
                                try
                                {
                                    LogOut("SQL文を実行：" + sql, false);
                                    cmd.ExecuteReader();
                                }
                                catch (Exception e)
                                {
                                    var msg = tableName + "を" + renameTableName + "にリネームするのに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }

                            // 復元用に記録
                            aRenameList.Add(new RenameUnit(tableName, renameTableName));
                        }
                    }
                }
                else
                {
                    LogOut("M16データベースでのリネーム", true);
                    // In file mode a missing original is skipped and not recorded, so the undo in
                    // Process has nothing to restore for it.
                    if (System.IO.File.Exists(dbfPath))
                    {
                        try
                        {
                            // An older backup with the same name is deleted first, since File.Move
                            // will not overwrite an existing file.
                            if (System.IO.File.Exists(renameDbfPath))
                            {
                                System.IO.File.Delete(renameDbfPath);
                            }
                            System.IO.File.Move(dbfPath, renameDbfPath);

                            LogOut(dbfPath + "を" + renameDbfPath + "にリネームしました。", false);
                        }
                        catch (Exception e)
                        {
                            var msg = string.Format("{0}を{1}にリネームするのに失敗しました。\r\n{2}", dbfPath, renameDbfPath, e);
                            LogOut(msg, true);
                            return false;
                        }

                        // 復元用に記録
                        aRenameList.Add(new RenameUnit(dbfPath, renameDbfPath));
                    }
                }
            }

            // 変換後の「t_」付きファイルを元の名前にリネームする
            for (int i = 0; i < dbfPathList.Count; i++)
            {
                // キャンセル処理
                if (this.bCancel)
                {
                    return false;
                }

                // This second pass moves each t_ copy onto the original name and runs only after
                // every backup rename succeeded.
                string dbfPath = FileTable.GetInstance().GetPath(dbfPathList[i]);

                string replaceDbfPath = "t_" + dbfPathList[i];
                replaceDbfPath = FileTable.GetInstance().GetPath(replaceDbfPath);

                LogOut(replaceDbfPath + "を" + dbfPath + "にリネーム", true);

                if (this.bIsODBC)
                {
                    var tableName = dbfPath.Substring(dbfPath.IndexOf("odbc\\") + 5).Replace('.', '_');
                    var replaceTableName = replaceDbfPath.Substring(replaceDbfPath.IndexOf("odbc\\") + 5).Replace('.', '_');

                    string odbcConnStrM16MDBIn = string.Empty;
                    odbcConnStrM16MDBIn = string.Format("DSN={0};Uid={1};Pwd={2}", OdbcDsn, OdbcUid, OdbcPwd);
                    using (OdbcConnection con = new OdbcConnection(odbcConnStrM16MDBIn))
                    {
                        try
                        {
                            con.Open();
                        }
                        catch (Exception e)
                        {
                            var msg = "データベースのオープンに失敗しました。\r\n" + e.ToString();
                            LogOut(msg, true);
                            return false;
                        }

                        // The table rename mirrors the backup rename, with the t_ table as the
                        // source.
                        if (tableName.EndsWith("dbf"))
                        {
                            var sql = string.Empty;
                            if (this.odbcKbn == 0)
                            {
                                sql = "ALTER TABLE " + replaceTableName + " RENAME TO " + tableName;
                            }
                            else if (this.odbcKbn == 1)
                            {
                                sql = "sp_rename " + replaceTableName + ", " + tableName;
                            }
                            else if (this.odbcKbn == 2)
                            {
                                sql = "ALTER TABLE " + replaceTableName + " RENAME TO " + tableName;
                            }
                            else if (this.odbcKbn == 3)
                            {
                                sql = "ALTER TABLE " + replaceTableName + " RENAME TO " + tableName;
                            }

                            using (var cmd = new OdbcCommand(sql, con))
                            {
                                try
                                {
                                    LogOut("SQL文を実行：" + sql, false);
                                    cmd.ExecuteReader();
                                }
                                catch (Exception e)
                                {
                                    var msg = replaceTableName + "を" + tableName + "にリネームするのに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }

                            // 事前チェック
                            if (isTest)
                            {
                                // The trial table is dropped right after its rename, and the
                                // method returns after the first table, so the trial never reaches
                                // the index renames.
                                var sqlDrop = "DROP TABLE " + tableName;
                                using (var cmd = new OdbcCommand(sqlDrop, con))
                                {
                                    try
                                    {
                                        LogOut("【事前チェック】SQL文を実行：" + sqlDrop, false);
                                        cmd.ExecuteReader();
                                    }
                                    catch (Exception e)
                                    {
                                        var msg = "【事前チェック】" + tableName + "の削除に失敗しました。\r\n" + e.ToString();
                                        LogOut(msg, true);
                                        return false;
                                    }
                                }
                            }

                            // 事前チェック
                            if (isTest)
                            {
                                LogOut("【事前チェック】DBリネーム終了", true);
                                return true;
                            }
                        }

                        // odbcKbnが3のときはインデックスもリネームする
                        if (this.odbcKbn == 3 && tableName.EndsWith("ndx"))
                        {
                            // For odbcKbn 3 the t_-prefixed indexes built by MakeIndex are moved
                            // onto the original index names.
                            var sql = "ALTER INDEX " + replaceTableName + " RENAME TO " + tableName;
                            using (var cmd = new OdbcCommand(sql, con))
                            {
                                try
                                {
                                    LogOut("SQL文を実行：" + sql, false);
                                    cmd.ExecuteReader();
                                }
                                catch (Exception e)
                                {
                                    var msg = replaceTableName + "を" + tableName + "にリネームするのに失敗しました。\r\n" + e.ToString();
                                    LogOut(msg, true);
                                    return false;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // In file mode the copy is moved onto the name freed by the backup pass; a
                    // move that throws ends the method with false.
                    try
                    {
                        System.IO.File.Move(replaceDbfPath, dbfPath);
                    }
                    catch (Exception e)
                    {
                        var msg = replaceDbfPath + "を" + dbfPath + "にリネームするのに失敗しました。\r\n" + e.ToString();

                        LogOut(msg, true);
                        return false;
                    }
                }
            }

            LogOut("ファイルのリネーム終了", true);

            // This flag adds the final 1 percent in UpdateRestTime.
            this.bFileCopyComplete = true;
            return true;
        }

        /// <summary>
        /// ファイルにログを書き込む
        /// </summary>
        /// <param name="line">出力する文字列</param>
        /// <param name="bOutStatus">出力場所が処理状況欄であるかどうかのフラグ</param>
        private void LogOut(string line, bool bOutStatus)
        {
            // Each call opens the log in the current directory, appends one timestamped line in
            // the system default encoding, and closes it again.
            using (StreamWriter sw = new StreamWriter("SCSchemaUpdate.log", true, System.Text.Encoding.Default))
            {
                var strLogLine = string.Format("{0} {1}", DateTime.Now.ToString(), line);
                sw.WriteLine(strLogLine);
            }

            // Status lines also go to labelStatus, whose DoEvents lets pending events, including
            // timer ticks and clicks, run inside this call.
            if (bOutStatus)
            {
                this.UpdateStatus(line);
            }
        }

        /// <summary>
        /// 処理速度をCSVファイルに書き込む
        /// </summary>
        /// <param name="rec">処理済みレコード数</param>
        /// <param name="vel">処理速度</param>
        private void LogOut2(int rec, int vel)
        {
            // Appends one "records,speed" line to a CSV file in the current directory.
            using (StreamWriter sw = new StreamWriter("SCSchemaUpdateVel.csv", true, System.Text.Encoding.Default))
            {
                var strLogLine = string.Format("{0},{1}", rec, vel);
                sw.WriteLine(strLogLine);
            }
        }

        /// <summary>
        /// 画面上の進捗状況の更新
        /// </summary>
        /// <param name="str">表示する文字列</param>
        private void UpdateStatus(string str)
        {
            labelStatus.Text = str;
            // DoEvents is what keeps the window alive during Process: it repaints, runs timer
            // ticks and delivers a cancel click on btnStart.
            Application.DoEvents();
        }

        /// <summary>
        /// TimeSpanの値を文字列に変換して返す
        /// </summary>
        /// <param name="ts">変換数値（処理時間）</param>
        /// <returns>処理時間の文字列値</returns>
        private String ToStringProcess(TimeSpan ts)
        {
            // Uses the minute and second components, adding the hour component when it is nonzero.
            // Example: 1 hour 5 minutes 7 seconds gives 1時間5分7秒.
            string str = String.Format("{0}分{1}秒", ts.Minutes, ts.Seconds % 60);

            if (ts.Hours > 0)
            {
                str = String.Format("{0}時間{1}分{2}秒", ts.Hours, ts.Minutes % 60, ts.Seconds % 60);
            }

            return str;
        }

        /// <summary>
        /// 画面上の進捗状況の更新 
        /// 予測残り時間やmdeal、comeh、personの変換開始時刻や経過時間の計算。表示。
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UpdateRestTime(object sender, EventArgs e)
        {
            // プログレスバーの進捗状況
            int recordNumAll = recordNumMdeal + recordNumPerson + recordNumComeh;
            // Totals cover only the tables NeedUpdate found still in need of work.
            int currentNumAll = currentNumMdeal + currentNumComeh + currentNumPerson;

            double perTemp;

            // Converted records make up 90 percent, each finished index stage 3 and the rename 1;
            // with no records to convert the record share counts as complete. Example: 5000 of
            // 10000 records gives 45, and all stages done gives 100.
            if (recordNumAll == 0)
            {
                // レコード数が0件だった時用の回避策
                perTemp = 90;
            }
            else
            {
                // レコードの変換が90%
                perTemp = (double)currentNumAll / (double)recordNumAll * 90;
            }

            // 残りの10%はIndexの作製
            if (bCreateIndexMdeal)
            {
                perTemp += 3;
            }
            if (bCreateIndexComeh)
            {
                perTemp += 3;
            }
            if (bCreateIndexPerson)
            {
                perTemp += 3;
            }
            // 最後の1%はファイルのリネーム
            if (bFileCopyComplete)
            {
                perTemp += 1;
            }

            // Truncated to a whole number for the bar.
            int per = (int)perTemp;

            this.pbProcess.Value = per;

            // 予測残り時間の表示
            DateTime dtNow = DateTime.Now;
            TimeSpan tsPast = dtNow - dtStart;
            // Remaining time is elapsed time divided by the completed fraction, minus the elapsed
            // time. Example: 60 seconds at 45 percent gives about 133 seconds in total and 73
            // remaining.
            long restTicks = (long)(tsPast.Ticks / (perTemp / 100d)) - tsPast.Ticks;
            if (restTicks < 0)
            {
                restTicks = 0;
            }
            TimeSpan rest = new TimeSpan(restTicks);
            this.labelRest.Text = String.Format("予想残り時間：{0}", ToStringProcess(rest));

            // 処理状況の更新
            // mdeal.dbf変換の経過時間
            if (dtMdealStart != DateTime.MinValue && !bMdealEnd)
            {
                // Each table's line appears once its start time is set and is rebuilt until its
                // counter reaches its total, then gets an end time and stays fixed.
                TimeSpan tsMdeal = dtNow - this.dtMdealStart;
                this.strProgressMdeal = String.Format("mdeal.dbf変換\r\n開始時刻：{0} 経過時間：{1}", this.dtMdealStart.ToString(), ToStringProcess(tsMdeal));
                if (recordNumMdeal == currentNumMdeal)
                {
                    bMdealEnd = true;
                    this.strProgressMdeal += " 終了時刻：" + dtNow;
                }
            }
            // comeh.dbf変換の経過時間
            if (dtComehStart != DateTime.MinValue && !bComehEnd)
            {
                TimeSpan tsComeh = dtNow - dtComehStart;
                this.strProgressComeh = String.Format("\r\ncomeh.dbf変換\r\n開始時刻：{0} 経過時間：{1}", this.dtComehStart.ToString(), ToStringProcess(tsComeh));
                if (recordNumComeh == currentNumComeh)
                {
                    bComehEnd = true;
                    this.strProgressComeh += " 終了時刻：" + dtNow;
                }
            }
            // person.dbf変換の経過時間
            if (dtPersonStart != DateTime.MinValue && !bPersonEnd)
            {
                TimeSpan tsPerson = dtNow - dtPersonStart;
                this.strProgressPerson = String.Format("\r\nperson.dbf変換\r\n開始時刻：{0} 経過時間：{1}", this.dtPersonStart.ToString(), ToStringProcess(tsPerson));
                if (recordNumPerson == currentNumPerson)
                {
                    bPersonEnd = true;
                    this.strProgressPerson += " 終了時刻：" + dtNow;
                }
            }
            // 処理速度
            TimeSpan tsStart = dtNow - dtStart;            
            // Overall speed divides by whole seconds, at least 1, so the first second does not
            // divide by zero.
            int procSpd = currentNumAll / Math.Max((int)tsStart.TotalSeconds, 1);

            // Once every record is converted, dtEnd is captured a single time and both speeds are
            // measured up to it; no further samples are added.
            if (currentNumAll == recordNumAll)
            {
                if (this.dtEnd == DateTime.MinValue)
                {
                    this.dtEnd = dtNow;
                }

                tsStart = this.dtEnd - dtStart;
                procSpd = currentNumAll / Math.Max((int)tsStart.TotalSeconds, 1);
            }
            else
            {
                aDtPast.Add(dtNow);
                aRecsPast.Add(currentNumAll);
            }

            int ind;
            // Finds the oldest sample within 10000 records of the current total, or the newest
            // sample when none is. Example: samples at 0, 4000, 9000 and 15000 with 16000 now pick
            // 9000, giving 7000 records over the time since that sample, and the two older samples
            // are removed.
            for (ind = 0; ind < aDtPast.Count; ind++)
            {
                if (currentNumAll - aRecsPast[ind] <= 10000)
                {
                    break;
                }
            }
            if (ind == aDtPast.Count)
            {
                --ind;
            }

            TimeSpan tsRecent = dtNow - aDtPast[ind];
            if (currentNumAll == recordNumAll)
            {
                tsRecent = this.dtEnd - aDtPast[ind];
            }

            int recRecent = currentNumAll - aRecsPast[ind];

            for (int n = 0; n < ind; n++)
            {
                aDtPast.RemoveAt(0);
                aRecsPast.RemoveAt(0);
            }

            int speedRecent = recRecent / Math.Max((int)tsRecent.TotalSeconds, 1);

            this.strProgressSpeed = String.Format("\r\n通算処理速度：{0}rec/s 直近1万レコードの処理速度：{1}rec/s", procSpd, speedRecent);

            // 処理状況を更新
            this.tbProgress.Text = this.strProgressMdeal + this.strProgressComeh + this.strProgressPerson + this.strProgressSpeed;
            Application.DoEvents();
        }

        /// <summary>
        ///　開始ボタンclickメソッド
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnStart_Click(object sender, EventArgs e)
        {
            // Process pumps messages, so this handler can run again while a run is active;
            // bProcessing turns that second click into a cancel request.
            if (bProcessing)
            {
                var ret = System.Windows.Forms.MessageBox.Show("中止してよろしいですか？\n「はい」をクリックすると、処理を中止します。処理済みのテーブルは破棄されます。フィールド追加の処理を行う場合には、再度はじめから行います。\n「いいえ」をクリックすると、処理を再開します。", 
                                            "確認",
                                            System.Windows.Forms.MessageBoxButtons.YesNo,
                                            System.Windows.Forms.MessageBoxIcon.Question);

                //「はい」が選択された時はキャンセルフラグを有効化す。
                if (ret == System.Windows.Forms.DialogResult.No)
                {
                    return;
                }
                // bCancel is only a request; each loop sees it at its next check and Process then
                // reports the cancellation.
                bCancel = true;

                // ボタンを使用不可状態にする。OFFにするだけ。
                btnStart.Enabled = false;

                return;
            }

            // Runs Process synchronously on the UI thread; the button reads 中止 during the run and
            // returns to 開始 afterwards.
            bProcessing = true;
            this.bCancel = false;
            btnStart.Text = "中止";
            Application.DoEvents();

            Process();

            btnStart.Text = "開始";
            btnStart.Enabled = true;
            bProcessing = false;
        }

        /// <summary>
        /// フィールド追加プログラム修復メソッド
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void 修復ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Shows FormRepair modally, blocking this form until it closes.
            var form = new FormRepair();
            form.ShowDialog();
        }

        /// <summary>
        /// メニューストリップの項目クリック
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {

        }
    }
}
