' Declares the shared state of Form1: its designer controls, a set of detached download-detail
' controls, working fields for sheet and master processing, and many numeric codes for the rest of
' the class. The codes fall into independent groups: master kinds, operation kinds, return values,
' debug levels, and two record field numberings, KU_ and BY_. Numbers repeat across groups, so a
' value only has meaning together with the group it came from. Three native entry points are
' declared for memory status and profile reads. Dispose releases the designer's component
' container before the base form.
Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary

Imports DAO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of this class attach handlers to these controls through Handles
    ''' clauses, and assigning a new instance to one of these fields moves those handlers to the new
    ''' control automatically.
    ''' </summary>
    Friend WithEvents IsSkipSheetBy As System.Windows.Forms.CheckBox
    Friend WithEvents lblUPDAGENT_BYMAS_FILEPATH As System.Windows.Forms.Label
    Friend WithEvents BybtnFileSelect As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxNODRS As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents NotifyUpdateLabel As System.Windows.Forms.Label
    Friend WithEvents UpdateExcelFileButton As System.Windows.Forms.Button
    Friend WithEvents KuSearchButton As System.Windows.Forms.Button
    Friend WithEvents BySearchButton As System.Windows.Forms.Button
    Friend WithEvents PrintDownloadDetailButton As System.Windows.Forms.Button
    Friend WithEvents ByPrintContentsLogList As System.Windows.Forms.Button
    Friend WithEvents KuPrintContentsLogList As System.Windows.Forms.Button
    ' Download addresses and details that DownloadProgressForm reads; filled from the remote list
    ' before each download (UpdateExcelFileButton_Click).
    Friend UpdateMasXMLFileDAComboBox As New System.Windows.Forms.ComboBox
    ''' <summary>
    ''' These are created by field initializers rather than declared WithEvents, so they exist as
    ''' soon as the form is constructed, but no Handles clause can bind to their events.
    ''' </summary>
    Friend UpdateKuMasterDAComboBox As New System.Windows.Forms.ComboBox
    Friend UpdateByMasterDAComboBox As New System.Windows.Forms.ComboBox
    Friend UpdateKuMasterDADetailTextBox As New System.Windows.Forms.TextBox
    Friend UpdateByMasterDADetailTextBox As New System.Windows.Forms.TextBox

#Region "lockvst"
    Private execmode As String
    Private UPDAGENTKUMAS As ExcelData
    Private UPDAGENTBYMAS As ExcelData
    '始動時オートリンクとアップデートを実行
    Private reqenv()() As String
    Private dispmsg1 As String
    Private dispmsg2 As String
#End Region
#Region "KigenVersion等の管理用概念"
    Private _remoteExcelFileDetails As ExcelFileDetails
    Private _localExcelFileDetails As ExcelFileDetails
#End Region
#Region "デバッグ用変数"
    Private DebugOut As Integer
#End Region
#Region "マクロに関連した制御用グローバル"
    Private bButton1Org As Boolean
    Private bButton3Org As Boolean

#End Region
    Private SheetName As String
    Private NDXTAIOU_e_row As Integer
    Private DebugFileLevel As Integer
    Private LastUPDSheet As String
    Private ver_No As Integer
    '２種類のテーブルで流用を考慮してint型管理
    Public ErrStr As String
    ''' <summary>
    ''' This field is declared without As, so it is Object, as are du, KumasPool, KusuriPool,
    ''' dbmain, the MasVer fields, LogicPool and rsIkouKeika. Their members are resolved late-bound
    ''' at run time, which only compiles with Option Strict Off.
    ''' </summary>
    Private NDXTAIOU
    Private UsingNDX() As ndx
    Private UsingNDXlen As Integer
    Public strA() As String

    Private toMakeNdx() As ndx
    Public Const ZENKENMASTER As Integer = 1
    Public Const SYOUMASTER As Integer = 2
    Public Const LOGICDBF As Integer = 3
    Public Const EXYAZENKENMASTER As Integer = 4
    Public Const EXYASYOUMASTER As Integer = 5
    Public Const EXZENKENMASTER As Integer = 6
    ''' <summary>
    ''' The value is kept as an eight-digit year-month-day Integer, so ordering comparisons give a
    ''' meaningful result only against values in the same layout.
    ''' </summary>
    Public Const LATEST_MASGEN_FROMDATE As Integer = 20250401 ' ＜重要＞新マス生成手法になって初の施行日
    Private LATEST_MASGEN_FROMVST As Long ' ＜重要＞新マス生成手法になって初の施行日
    Public du 'dateutilクラス

    Public Const DRSIKA As Integer = 0
    Public Const DRSTYOUZAI As Integer = 1

    ''' <summary>
    ''' These are operation codes 1 to 7. The return codes further down reuse the first three:
    ''' APPEND_RET_OK, UPDATE_RET_OK and DELETE_RET_OK equal APPENDON, UPDATEON and DELETEON, and
    ''' the matching _NG code is the negated value.
    ''' </summary>
    Public Const APPENDON As Integer = 1
    Public Const UPDATEON As Integer = 2
    Public Const DELETEON As Integer = 3
    Public Const UPDATEKIGENON As Integer = 4
    Public Const UPDATEYAKUZAILOGIC As Integer = 5
    Public Const RECOVERHENMEI As Integer = 6
    Public Const REGDKMYRECTOKUSURIDBF_BATCH As Integer = 7

    Public Const SYUUKEI_JISSI As Integer = 1
    Public Const SYUUKEI_SHINAI As Integer = 0

    Public Const EXCEL97 As Integer = 8

    ''' <summary>
    ''' Together with MADOKU_NUM, HIGHRISK_NUM, GENERIC_NUM and the unprefixed entries down to
    ''' KU_FULLNA2_NUM, these assign every number from 1 to 56 exactly once, although not in
    ''' declaration order; for example KU_SEQ_NUM is 3 and MADOKU_NUM is 14. A new entry therefore
    ''' needs 57 or above to keep each name on its own number.
    ''' </summary>
    Public Const KU_ID_NUM As Integer = 1
    Public Const KU_NCODE_NUM As Integer = 2
    Public Const KU_NAME_NUM As Integer = 4
    Public Const KU_YOMI_NUM As Integer = 5
    Public Const KU_KCODE_NUM As Integer = 6
    Public Const KU_TANNI_NUM As Integer = 7
    Public Const MADOKU_NUM As Integer = 14
    Public Const KU_TEN_NUM As Integer = 8
    Public Const KU_DAYS_NUM As Integer = 17
    Public Const KU_VOL_NUM As Integer = 18
    Public Const KU_CC_NUM As Integer = 19
    Public Const KU_TIMES_NUM As Integer = 20
    Public Const KU_GENKA_NUM As Integer = 21
    Public Const KU_LOGIC_NUM As Integer = 9
    Public Const KU_FLAG_NUM As Integer = 10
    Public Const KU_FLAG2_NUM As Integer = 11
    Public Const KU_LOGIC2_NUM As Integer = 12
    Public Const KU_MAKER_NUM As Integer = 22
    Public Const KU_DCODE_NUM As Integer = 13
    Public Const KU_KIGEN_NUM As Integer = 15
    Public Const KU_SEQ_NUM As Integer = 3
    Public Const KU_CDAYS_NUM As Integer = 23
    Public Const KU_JNVOL_NUM As Integer = 24
    Public Const KU_JTVOL_NUM As Integer = 25
    Public Const KU_KMAS_NUM As Integer = 26
    Public Const KU_GCODE_NUM As Integer = 27
    Public Const KU_MKUBUN_NUM As Integer = 28
    Public Const KU_DENCD_NUM As Integer = 29
    Public Const KU_ZORO_NUM As Integer = 16
    Public Const KU_KIGEN_FROM_NUM As Integer = 30
    Public Const KU_KIGEN_TO_NUM As Integer = 31
    Public Const KU_LOGIC_GLC_NUM As Integer = 32
    Public Const KU_LOGIC2_GLC_NUM As Integer = 33
    Public Const HIGHRISK_NUM As Integer = 34
    Public Const GENERIC_NUM As Integer = 35
    Public Const KU_KMAS_P_NUM As Integer = 36
    Public Const KU_KMAS_N_NUM As Integer = 37

    'MAX INDEX
    Public Const KOUHATUJOGAI_NUM As Integer = 38
    Public Const UCHIZEI_NUM As Integer = 39
    Public Const KU_FLAG_FORCE_NUM As Integer = 40
    Public Const NOSENPATSU_NUM As Integer = 41
    Public Const IPPANMEIKASAN_NUM As Integer = 42
    ''' <summary>
    ''' This has the same value as IPPANMEIKASAN_NUM (42). The entries from TABANELC_NUM (43)
    ''' through KU_FULLNA2_NUM (56) are numbered above it.
    ''' </summary>
    Public Const MAX_TAG_NUM As Integer = 42
    Public Const TABANELC_NUM As Integer = 43
    Public Const LOGIC_NUM As Integer = 44
    Public Const TABANELC_GLC_NUM As Integer = 45
    Public Const LOGIC_GLC_NUM As Integer = 46
    Public Const LOGIC_TAG_NUM As Integer = 4

    Public Const KU_SEIBUN_NUM As Integer = 47  '成分コード
    Public Const KU_STANNI_NUM As Integer = 48  '規格単位
    Public Const KU_GROSS_NUM As Integer = 49   '該当する薬品レコード数
    Public Const KU_GTANNI_NUM As Integer = 50  '規格値
    Public Const KU_KIKAKUS_NUM As Integer = 51 '規格S
    Public Const KU_KIKAKUC_NUM As Integer = 52
    Public Const KU_NCODEP_NUM As Integer = 53  '    KANSEN_KANA  extralogic4   薬品の感染症関連の有無
    Public Const KU_NCODEN_NUM As Integer = 54  '    カルテ用名称
    Public Const KU_FULLNAM_NUM As Integer = 55  '    extralogic4   薬品の感染症関連の有無
    Public Const KU_FULLNA2_NUM As Integer = 56  '    extralogic4   薬品の感染症関連の有無
    ''' <summary>
    ''' The value is 10, the highest category in the 0-to-10 list that follows.
    ''' </summary>
    Public Const EXYA_TAG_NUM As Integer = 10 '０：指定なし(デフォルト）
    '１：感染症　　　　２：風邪　　　　３：オペ薬　　　　４：痛風　　　　５：喘息　　　　　６：ＮＳＡＩＤ
    '７：脱毛　　　　８：痔　　　　　　９：湿疹（かゆみ止め）　　１０；歯科麻酔
    Private TARGET_YJ9_STRING As String
    Private TARGET_YJ9_STRING_YAKKA As String
    Private TARGET_IDNCODE_STRING As String
    Private TARGET_IDNCODE_STRING_YAKKA As String
    Private TARGET_YJ9_CVISIT As String
    Private TARGET_YJ9_CVISIT_YAKKA As String
    Private TARGET_IDNCODE_CVISIT As String
    Private TARGET_IDNCODE_CVISIT_YAKKA As String
    Public Const OBBENIA_NAMEUPD_MODE As Integer = 1
    Public Const OBBENIA_YAKKAUPD_MODE As Integer = 2
    Public Const EXIST_IN_LOG As Integer = 1
    Public Const APPEND_RET_OK As Integer = 1
    Public Const APPEND_RET_NG As Integer = -1
    Public Const UPDATE_RET_OK As Integer = 2
    ''' <summary>
    ''' UPDATE_RET_NG (-2) has the same value as PANTB_RET_TIMEOUT and therefore as MODULE_ERROR, so
    ''' a result of -2 alone does not tell which of them occurred.
    ''' </summary>
    Public Const UPDATE_RET_NG As Integer = -2
    Public Const DELETE_RET_OK As Integer = 3
    Public Const DELETE_RET_NG As Integer = -3
    Public Const RECOVER_RET_OK As Integer = 4
    Public Const SONOTA_RET_ERROR As Integer = 0
    Public Const FUNC_RET_TIMEOUT As Integer = -5
    Public Const PANTB_RET_TIMEOUT As Integer = -2
    Public Const LOG_FILENAME As String = "YAKUZAI_APPEND_AND_UPDATE.LOG"
    Public Const SAVESHEETNAMEINDB As String = "SaveSheetNameInDB"
    ''' <summary>
    ''' Visual Basic string literals have no backslash escapes, so this is a one-character string
    ''' holding a single backslash.
    ''' </summary>
    Public Const UDLOGDELIM As String = "\"

    Public Const DBG_INFO_ALL As Integer = 0
    Public Const DBG_INFO_ENV As Integer = 1
    Public Const DBG_INFO_DBSET As Integer = 2
    Public Const DBG_INFO_DBGET As Integer = 3
    Public Const NOT_EXIST_IN_LOG As Integer = 0
    Public Const ERRORNUM As Integer = 2
    Private bUPDATE_FORCE As Boolean
    ' ＜重要＞シート名を統制するのはここと決めよう
    Private SHEETINFOTBL() As tSHEETINFO
    Private NotUseNODRSUPD As Boolean
    Private IsNewDLL As Boolean
    Private fOldUDLogExistZEN As Boolean
    Private fOldUDLogExistSYOU As Boolean
    Private Name_Col As Integer
    Private pre_master As String
    '設定済みのシート名を格納、1問題のシート知っている(0)、2ソースに情報あり（まだセットしてない)...
    Private sh_hit_in_db() As Integer
    Private sh_hit_in_db_kumas() As Integer
    Private SaveInf() As Fields

    '取得、設定を言語外差異吸収メソッドで呼び出す際にに使用する
    Private logic_index_str As String
    Private logic_AI As String

    Private CurTanniStr As String

    '負荷対策ルーチンのため
    Private MACRORESULT As String
    Private curSHEETNAME As String
    Private DRSDriveLetter As String
    Private HideMessage As Boolean
    Private drstype As Integer
    Private usekaigo As Integer
    Private curODBC As Integer
    Private logic_name As String
    'マスター軽量化によってデータはプールを経由する場合がある？
    Public KumasPool
    Public KusuriPool
    Public dbmain
    Public masverkusuri
    Public MasVerKumas
    Public MasVerLogic
    Public LogicPool
    'ロジックテーブルの配列（ロジックテーブルの情報の読み取り、及び書き出し用）

    ' ＜重要＞同一シートに複数のテーブル所在あり。　同時実行（ ）、実行（）、未処理（）ごと。
    Private sh_hit() As Integer
    Private sh() As String            'アップデートマクロ用（シートに対応する識別子）
    Private sh_temp() As String        '「
    Private SkipSheet As Boolean
    Private FoundUnexecSheet As Boolean
    Private logic As Long
    Public Const NOCHANGE As String = "<NOCHANGE/>"

    Private currentUpdObbeniaRecCvisit As Long '更新中のCv番号を表す数値. 

    Public Const DebugIDNCODE As String = "0x000000"
    Public bNewEXYA As Boolean
    Public gInvalidKUVOL As Boolean

    ''開いているDBFファイルの一覧を保存. 記載順がシート順であり、これを元に更新衝突、解決に繋げる
    'シート内で開いているDBFファイル

#Region "BYUMEIフォームのために必要な定数"

    ''' <summary>
    ''' These master codes 3 to 7 overlap the earlier set: 3 is also LOGICDBF, 4 is
    ''' EXYAZENKENMASTER, 5 is EXYASYOUMASTER and 6 is EXZENKENMASTER.
    ''' </summary>
    Public Const ZOKUSHOUMASTER As Integer = 3
    Public Const RINSHOUMASTER As Integer = 4
    Public Const ICDMASTER As Integer = 5
    Public Const RINTITLEMASTER As Integer = 6
    Public Const ICDTITLEMASTER As Integer = 7
    ''' <summary>
    ''' The BY_ and IKOU_ numbering covers 1 to 20, then 23, 24, 25 and 27, then 29 to 41. No
    ''' constant in this class takes 21, 22, 26 or 28. The IKOU_ entries are interleaved, for
    ''' example IKOU_OLD_NAME_NUM is 36 while IKOU_OLD_NCODE_NUM is 30.
    ''' </summary>
    Public Const BY_ID_NUM As Integer = 1
    Public Const BY_NCODE_NUM As Integer = 2
    Public Const BY_NAME_NUM As Integer = 3
    Public Const BY_YOMI_NUM As Integer = 4
    Public Const BY_SHU_NUM As Integer = 5
    Public Const BY_CODE_NUM As Integer = 6
    Public Const BY_LOGIC_NUM As Integer = 7
    Public Const BY_ID1_NUM As Integer = 8     ' ↓代表品目
    Public Const BY_NCODE1_NUM As Integer = 9
    Public Const BY_ID2_NUM As Integer = 10
    Public Const BY_NCODE2_NUM As Integer = 11
    Public Const BY_ID3_NUM As Integer = 12
    Public Const BY_NCODE3_NUM As Integer = 13
    Public Const BY_ID4_NUM As Integer = 14
    Public Const BY_NCODE4_NUM As Integer = 15
    Public Const BY_ICD_NUM As Integer = 16
    Public Const BY_DENCD_NUM As Integer = 17
    Public Const BY_KANRINO_NUM As Integer = 18
    Public Const BY_GROUP_NUM As Integer = 19
    Public Const BY_FLAG_NUM As Integer = 20
    Public Const BY_KUBUN_NUM As Integer = 23
    Public Const BY_EDIT_NUM As Integer = 24
    Public Const BY_LEVEL_NUM As Integer = 25
    Public Const BY_ZTYPE_NUM As Integer = 27
    Public Const IKOU_OLD_ID_NUM As Integer = 29
    Public Const IKOU_OLD_NCODE_NUM As Integer = 30
    Public Const IKOU_OLD_NAME_NUM As Integer = 36
    Public Const IKOU_OLD_DENCD_NUM As Integer = 37
    Public Const IKOU_IKOU_KUBUN_NUM As Integer = 31
    Public Const IKOU_BY_ID_NUM As Integer = 32
    Public Const IKOU_BY_NCODE_NUM As Integer = 33
    Public Const IKOU_BY_NAME_NUM As Integer = 34
    Public Const IKOU_BY_DENCD_NUM As Integer = 35
    Public Const IKOU_KAKIKAEMOTO_HAISHI_DATE_NUM As Integer = 38
    Public Const BY_KIGEN_NUM As Integer = 39
    Public Const BY_KIGEN_FROM_NUM As Integer = 40 '新マス生成のための有効期限前倒し残り日計算のための日付
    Public Const BY_KIGEN_TO_NUM As Integer = 41 '新マス生成のための有効期限前倒し残り日計算のための日付

    ''' <summary>
    ''' This equals BY_KIGEN_TO_NUM, the highest number in the BY_ and IKOU_ numbering.
    ''' </summary>
    Public Const BMAX_TAG_NUM As Integer = 41
    ''' <summary>
    ''' This starts a separate 0-to-3 numbering, independent of both the BY_ field numbers and the
    ''' master codes.
    ''' </summary>
    Public Const zen_syou As Integer = 0   '全件、症状のどちらにいるか？
    Public Const ZOKU As Integer = 1
    Public Const RIN_ICD As Integer = 2
    Public Const RIN_ICDTITLE As Integer = 3
    Public Const IKOU_NOTOUCH As Integer = 0 '移行元は更新対象ではない。
    Public Const IKOU_DELETE As Integer = 1 '移行元は直接的にはDBからは消されていないが、一区切りではロボチェックで今後のマスターからは消えてしまう。
    Public Const IKOU_UPDATE As Integer = 2 '移行元（移行済み）
    Public Const IKOU_APPEND As Integer = 3 '移行先は元々DBには存在するが、移行した行を全く新規に作る
    Public Const IKOU_UPDATE_IKOU_ONLY As Integer = 4
    ''' <summary>
    ''' The value 9 matches none of the other return codes declared here (-5 to 4), so it can be
    ''' checked apart from a plain UPDATE_RET_OK.
    ''' </summary>
    Public Const UPDATE_RET_OK_BUT_SKIP_BY_LOGIC As Integer = 9
    Public Const ODBC As Integer = 1
    Public Const NotODBC As Integer = 0

    Public Const BLOG_FILENAME As String = "BYOUMEI_APPEND_AND_UPDATE_AND_DELETE.LOG"
    ' Write_Record/BReadWrite_NewUDLog: the table engine's error code, the helpers' timeout code,
    ' the StoreToDB mode of a rewrite, and m_i of BY_MASTE (1, hits in sh_hit_in_db_bymas) and byoumei (2).
    Public Const MODULE_ERROR As Integer = PANTB_RET_TIMEOUT
    Public Const MODULE_SYSTEM_ERROR As Integer = FUNC_RET_TIMEOUT
    Public Const Pro_ADD_and_UPD As Integer = APPENDON
    Public Const IMPORT_OPTION_MASTER_PATU_SEARCH As Integer = 1
    Public Const IMPORT_OPTION_MASTER_PATU_KIGEN As Integer = 2

    Private FNum As Integer

    Private sh_hit_in_db_bymas() As Integer '薬品用の sh_hit_in_db_kumas() と同様

    Public g_KAKIKAEMOTO_HAISHI_DATE_IKOU As Integer
    Public g_KAKIKAEMOTO_HAISHI_DATE_UserShitei As Integer '自動設定された廃止日でなく、ユーザー指定日で更新されているかの判断結果
    Public rsIkouKeika As Object

    Private BSkipSheet As Boolean
    Private BFoundUnexecSheet As Boolean
    Private fExistKigen As Boolean
    Private KIGEN_VERSION As Integer
    Private KIGEN_VERSION_ZEN As Integer
    Private KIGEN_VERSION_SYOU As Integer
    Private KIGEN_DIVISOR As Long
    Private NoSheetExecuted As Boolean
#End Region

    ''' <summary>
    ''' Declare statements are implicitly Shared. This one fills the MEMORYSTATUS structure passed
    ''' ByRef with the current physical, page-file and virtual memory figures.
    ''' </summary>
    Public Declare Function GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS) As Integer

    ''' <summary>
    ''' Alias binds the name DRSGetProfileInt to the DRS_GetProfileInt export of cdrs_ini.dll.
    ''' Strings are marshalled as ANSI, the default for a Declare without an Ansi, Unicode or Auto
    ''' modifier.
    ''' </summary>
    Private Declare Function DRSGetProfileInt Lib "cdrs_ini.dll" Alias "DRS_GetProfileInt" (ByVal FileName As String, ByVal AppName As String, ByVal KeyName As String, ByVal DefaultValue As Integer) As Integer

    ''' <summary>
    ''' EntryPoint is looked up in cdrs_ini.dll, not kernel32, even though it matches a Windows API
    ''' name. The StringBuilder is marshalled as a writable buffer, and the empty Shared body is the
    ''' form DllImport requires.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("cdrs_ini.dll", EntryPoint:="GetProfileString")> _
    Private Shared Function GetProfileString(ByVal lpFileName As String, ByVal lpAppName As String, ByVal Key As String, ByVal defStr As String, ByVal retStr As System.Text.StringBuilder, ByVal lpSize As System.UInt16) As Integer
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when the call comes from the finalizer, where other managed objects
        ' may already be finalized, so components is released only on an explicit Dispose. The
        ' Finally block makes the base form dispose even if releasing components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
