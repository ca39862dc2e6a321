' Defines record layouts used by the form and runs two routines that refresh master data.
' ExecuteRecednMasterInstall launches an external VBScript under WScript when the script exists
' and logs the launch time. ExecuteRecednMasterInstallNew works in two passes. First it reads
' twelve known CSV files from the startup folder into memory, keyed by base file name. Then it
' writes each file's lines into a matching dBase table through a late-bound COM object, cutting
' every line into chunks packed into records of up to eight string fields plus a sequence number.
' Option Strict Off is what permits those late-bound calls.
Option Strict Off
Option Explicit On

Imports PELSANIA.PELSANIAMAIN
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Runtime.InteropServices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '2014/03/19 m_csvマスタの更新処理追加--->>>>
    '2014/03/19 m_csvマスタの更新処理追加--->>>>

    '更新エージェントのログファイル名

    Structure MEMORYSTATUS
        Dim dwLength As Long 'size of structure, be sure to set first. 
        Dim dwMemoryLoad As Long 'percent of memory in use 
        Dim dwTotalPhys As Long 'bytes of physical memory 
        Dim dwAvailPhys As Long 'free physical memory bytes 
        Dim dwTotalPageFile As Long 'bytes of paging file 
        Dim dwAvailPageFile As Long 'free bytes of paging file 
        Dim dwTotalVirtual As Long 'user bytes of address space 
        Dim dwAvailVirtual As Long 'free user bytes 
    End Structure

    ''' <summary>
    ''' Holds two parallel file descriptions, the By set and the Ku set, each with name, path,
    ''' description text and last-modified time; each read-only property formats one set.
    ''' </summary>
    Structure ExcelFileDetails
        Dim ByExcelFileName As String
        Dim KuExcelFileName As String
        Dim ByExcelFilePath As String
        Dim KuExcelFilePath As String
        Dim ByContents As String
        Dim KuContents As String
        Dim KuExcelFileLastModified As DateTime
        Dim ByExcelFileLastModified As DateTime

        ''' <summary>
        ''' Builds three labelled lines: file name, update time as yyyy/MM/dd HH:mm:ss in 24-hour
        ''' form, and description. Each line ends with Environment.NewLine, so the result already
        ''' ends in a line break; the path field is not included.
        ''' </summary>
        ReadOnly Property ByDetail() As String
            Get
                Return "ファイル名：" & ByExcelFileName & Environment.NewLine & "更新日時：" & ByExcelFileLastModified.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine & "説明：" & ByContents & Environment.NewLine
            End Get
        End Property
        ''' <summary>
        ''' Same three-line layout as ByDetail, taken from the Ku fields.
        ''' </summary>
        ReadOnly Property KuDetail() As String
            Get
                Return "ファイル名：" & KuExcelFileName & Environment.NewLine & "更新日時：" & KuExcelFileLastModified.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine & "説明：" & KuContents & Environment.NewLine
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' In the trailing comments the last number is the cumulative end position, each field's width
    ''' added to the previous end: KU_NCODE ends at 1 + 12 = 13, KU_NAME at 13 + 144 = 157, and so
    ''' on up to KU_ZORO at 470.
    ''' </summary>
    Structure Fields
        Dim Record As String
        Dim Opt As Integer
        Dim ku_id As String '//  管理番号         char(1)              1
        Dim KU_NCODE As String '//  個別コード       char(12)            13
        Dim KU_NAME As String '//  医薬品名等       char(144)          157
        Dim KU_YOMI As String '//  よみがな         char(144)          301
        Dim KU_KCODE As String '//  薬価コード       char(12)           313
        Dim ku_tanni As String '//  単位中国語番号   char(12)           325
        Dim KU_TEN As String '//  点数算定用薬価   char(9)            334
        Dim KU_DAYS As String '//  調剤報酬算定包装 char(9)            343
        Dim KU_VOL As String '//  容量             char(24)           367
        Dim KU_CC As String '//  単位コード       char(4)            371
        Dim KU_TIMES As String '//  投与量           char(5)            376
        Dim KU_GENKA As String '//  薬価算定単位数量 char(12)           388
        Dim KU_LOGIC As String '//  計算式番号       char(2)            390
        Dim ku_flag As String '//  フラグ           char(1)            391
        Dim KU_FLAG2 As String '//  後発届出フラグ   char(1)            392
        Dim KU_LOGIC2 As String '//  包装薬価計算式   char(1)            393
        Dim KU_MAKER As String '//  会社番号         char(4)            397
        Dim KU_DCODE As String '//  代表コード       char(12)           409
        Dim KU_KIGEN As String '//  有効期間         char(8)            417
        Dim KU_SEQ As String '//  連番             char(8)            425
        Dim KU_CDAYS As String '//  調剤日数         char(4)            429
        Dim KU_JNVOL As String '//  事務レセ数量     char(12)           441
        Dim KU_JTVOL As String '//  事務レセ投与量   char(5)            446
        Dim KU_KMAS As String '//  麻薬フラグ       char(1)            447
        Dim KU_GCODE As String '//  一般名コード     char(12)           459
        Dim KU_MKUBUN As String '//  漠然名汎用名区分 char(1)            460
        Dim KU_DENCD As String '//  電算処理コード   char(9)            469
        Dim KU_ZORO As String '//  薬価混在         char(1)            470

        ''' <summary>
        ''' Not part of the fixed-width layout; unlike the fields above it has no position or width.
        ''' </summary>
        Dim KU_FLAG_FORCE As Boolean

        ' //-----------
        Dim TABANELC As String
        Dim logic As String
        Dim KU_SEIBUN As String
        Dim KU_STANNI As String
        Dim KU_GROSS As String
        Dim KU_GTANNI As String
        Dim KU_KIKAKUS As String
        Dim KU_KIKAKUC As String
        Dim KU_NCODEP As String
        Dim KU_NCODEN As String
        Dim KU_FULLNAM As String
        Dim KU_FULLNA2 As String

    End Structure

    ''' <summary>
    ''' ku_kigen is kept both as a string and as the two Long values ku_kigen_s and ku_kigen_e, next
    ''' to a Boolean deletion flag.
    ''' </summary>
    Private Structure YAKUINFO
        Dim ku_id As String
        Dim KU_NCODE As String
        Dim ku_seq As String

        Dim ku_kigen As String
        Dim ku_kigen_s As Long
        Dim ku_kigen_e As Long
        Dim ku_kmas As String
        Dim deleteFlag As Boolean
    End Structure

    Private Structure ndx
        '検索に使うインデックスファイル、TAG名とキー名などを格納するよう
        Public DBName As String 'DBの名前(拡張子なし)
        Public NDXNAME As String ' インデックスファイルの名前(拡張子なし)
        Public KeyName As String '' KeyName・・・key文字列でKey名には関係ない...
    End Structure

    Private Structure HENMEIINFO
        Dim ku_seq As Long
        Dim kikanTo As Long
        Dim ku_cc As String
        Dim ku_tanni As String
        Dim bNeedUpdate As Boolean
    End Structure

    ''' <summary>
    ''' テーブル比較用構造体
    ''' </summary>
    ''' <remarks></remarks>
    Structure tSHEETINFO
        Dim LOGREC_DBFNAME As String    ''//LOGRECのDBF名(....dbf)
        Dim TARGET_DBFNAME As String    ''//相手のDBF名
        Dim SHEETNAME As String         ''//SHEET名(.xlsは含まない)
        Dim fExistInLogRec As Boolean   ''//LOGREXに存在しているならTRUE
        Dim fExistInBook As Boolean     ''//TARGETに存在しているならTRUE
    End Structure

    ''' <summary>
    ''' ISAM CSVマスタ一括更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ExecuteRecednMasterInstall()
        WriteLog("ExecuteRecednMasterInstall start")
        ' Takes only the drive letter of the running executable, so an executable on drive C gives
        ' "C" and the script path below becomes C:\drs\win3\RecednMasterInstall.vbs on that same
        ' drive.
        Dim strStartDrive As String = Application.ExecutablePath.Substring(0, 1)

        Dim strRecednMasterInstallFile As String = strStartDrive & ":\drs\win3\RecednMasterInstall.vbs"
        Dim url As String = "http://www.iryohoken.go.jp/shinryohoshu/downloadMenu/"
        If System.IO.File.Exists(strRecednMasterInstallFile) Then
            '2014/03/19 m_csvマスタの更新処理追加--->>>>
            sw_reset_start(sw_part)
            ' Process.Start returns once WScript has been launched and does not wait for the
            ' script, so the time logged next covers starting the process rather than the script's
            ' run.
            Process.Start("WScript.exe", strRecednMasterInstallFile)
            '2014/03/19 m_csvマスタの更新処理追加<<<<---
            '2014/03/19 m_csvマスタの更新処理追加--->>>>
            sw_stop_log(Form1.LOG_FILENAME, "RecednMasterInstall.vbs", sw_part)
            '2014/03/19 m_csvマスタの更新処理追加<<<<---
            WriteLog("executed")
        End If
        WriteLog("ExecuteRecednMasterInstall end")
    End Sub

    ''' <summary>
    ''' Errors anywhere in the body are caught once at the end; the closing message box and log line
    ''' follow in both the normal and the error case.
    ''' </summary>
    Public Sub ExecuteRecednMasterInstallNew()
        WriteLog("ExecuteRecednMasterInstallNew start")
        Dim webc As New System.Net.WebClient
        Dim hp As String = "http://vendor.example/MasterUpdate/RecednMaster/"
        Dim sCSVMasters() As String
        ' Slots 0 to 100 are allocated but only 0 to 11 are filled. An unfilled slot is Nothing,
        ' which VB compares equal to "", so every loop below stops there; the three arrays must
        ' stay index-aligned.
        ReDim sCSVMasters(100)
        Dim sTablenames() As String
        ReDim sTablenames(100)
        Dim iHomeJyusyoCol() As Integer
        ReDim iHomeJyusyoCol(100)


        Try
            sCSVMasters(0) = "s.csv"
            sCSVMasters(1) = "m.csv"
            sCSVMasters(2) = "b.csv"
            sCSVMasters(3) = "y.csv"
            sCSVMasters(4) = "t.csv"
            sCSVMasters(5) = "z.csv"
            sCSVMasters(6) = "c.csv"
            sCSVMasters(7) = "h.csv"
            sCSVMasters(8) = "i.csv"
            sCSVMasters(9) = "r.csv"
            sCSVMasters(10) = "rt.csv"
            sCSVMasters(11) = "sc.csv"

            sTablenames(0) = "rdnmaste_s"
            sTablenames(1) = "rdnmaste_m"
            sTablenames(2) = "rdnmaste_b"
            sTablenames(3) = "rdnmaste_y"
            sTablenames(4) = "rdnmaste_t"
            sTablenames(5) = "rdnmaste_z"
            sTablenames(6) = "rdnmaste_c"
            sTablenames(7) = "rdnmaste_h"
            sTablenames(8) = "rdnmaste_i"
            sTablenames(9) = "rdnmaste_r"
            sTablenames(10) = "rdnmaste_rt"
            sTablenames(11) = "rdnmaste_sc"

            ' One-based column number, per CSV, of the field used as the DENCD key for every
            ' record written from that file; c.csv uses column 23, so its key is index 22 after
            ' splitting.
            iHomeJyusyoCol(0) = 3
            iHomeJyusyoCol(1) = 3
            iHomeJyusyoCol(2) = 3
            iHomeJyusyoCol(3) = 3
            iHomeJyusyoCol(4) = 3
            iHomeJyusyoCol(5) = 3
            iHomeJyusyoCol(6) = 23
            iHomeJyusyoCol(7) = 6
            iHomeJyusyoCol(8) = 6
            iHomeJyusyoCol(9) = 1
            iHomeJyusyoCol(10) = 1
            iHomeJyusyoCol(11) = 9

            Dim enum_count As Integer
            Dim sCsv As String
            ' This pass only finds the list length: it leaves enum_count at the first empty slot,
            ' 12 here.
            For enum_count = LBound(sCSVMasters) To UBound(sCSVMasters)
                sCsv = sCSVMasters(enum_count)
                If sCsv = "" Then
                    Exit For
                End If
            Next
            webc.Dispose()

            '指定位に行数が足りない場合UBoundでエラーなので','+1する.
            Dim iCheckLastLine() As Integer
            ' With enum_count at 12 this gives 13 slots, one per CSV plus a spare; each slot
            ' receives that file's count of kept lines.
            ReDim iCheckLastLine(enum_count)


            ' Maps a CSV base name such as s, m or sc to the array of its non-blank lines; the
            ' write pass reads lines only from here.
            Dim hCo_CheckLastLine As New Hashtable

            Dim sRead() As String
            ReDim sRead(1000)

            Dim sLoadLine As String
            For enum_count = LBound(sCSVMasters) To UBound(sCSVMasters)
                sCsv = sCSVMasters(enum_count)
                If sCsv = "" Then
                    Exit For
                End If

                ' A missing CSV is skipped here, and with no hashtable entry it is skipped again
                ' in the write pass.
                If File.Exists(Application.StartupPath & "\" & sCsv) Then
                    Dim i As Integer = 0
                    ReDim sRead(0)
                    ReDim sRead(1000)

                    Dim sSt As String
                    sSt = System.IO.Path.GetFileNameWithoutExtension(sCsv)


                    Dim fs As New System.IO.StreamReader(Application.StartupPath & "\" & sCsv, System.Text.Encoding.Default)
                    Dim count As Integer = 0
                    Dim sIn As String
                    While fs.Peek() <> -1
                        sIn = fs.ReadLine()
                        Try
                            If sIn IsNot Nothing Then
                                ' Empty or whitespace-only lines are dropped, so i counts kept
                                ' lines and is always the next free index in sRead.
                                If Len(Trim(sIn)) > 0 Then
                                    sRead(i) = sIn
                                    count += 1
                                    i += 1
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        If count = 1000 Then
                            count = 0
                            ReDim Preserve sRead(i + 1000)
                        End If
                    End While
                    iCheckLastLine(enum_count) = i

                    fs.Close()
                    ' Trims to exactly i lines; a file with no kept lines gives ReDim to -1, an
                    ' empty array, so the write loop runs zero times for it and writes not even
                    ' the marker record.
                    ReDim Preserve sRead(i - 1)

                    ' Only the first file with a given base name is stored; Clone puts a separate
                    ' array in the table, independent of the sRead variable reused for the next
                    ' file.
                    If hCo_CheckLastLine.ContainsKey(sSt) = False Then
                        hCo_CheckLastLine.Add(sSt, sRead.Clone)
                        ReDim sRead(1000)
                    End If
                End If

            Next

            ''//CSVマスタ〜データベースへ吸出し
            Dim sDoubleQuote As Object

            ' &H22 is the double-quote character, used both to wrap values in the field strings
            ' and to strip quotes from CSV text.
            sDoubleQuote = Chr(&H22)
            Dim register As String = ""

            Dim fHikakuCounterOnly As Object
            'FSTR13がNGだったために16進数に変換して設定している。
            fHikakuCounterOnly = "37E1ACE0"
            fHikakuCounterOnly = "372137DF"
            '危機管理(ver3)連携 2013/09/19 複数単位項目に対応 (START)
            fHikakuCounterOnly = "3661373F"
            '危機管理(ver3)連携 2013/09/19 複数単位項目に対応 (END)
            fHikakuCounterOnly = "3421365F"
            fHikakuCounterOnly = "31E1341E"
            fHikakuCounterOnly = "2EE131DF"
            fHikakuCounterOnly = "2BE12EDF"
            fHikakuCounterOnly = "28E12BDF"
            ' Each assignment replaces the previous one, so the marker record written below
            ' carries the value set last.
            fHikakuCounterOnly = "000028DF"
            Dim insCount As Integer
            Dim sDBfname As String
            Dim sNdxfname As String

            '' Constオブジェクトに予約された外部参照 ''
            Dim myConst As Object
            ' Created late-bound by ProgID; every call on it in the With block below is resolved
            ' at run time.
            myConst = CreateObject("pantb32.CPantbCtrl")


            For enum_count = LBound(sCSVMasters) To UBound(sCSVMasters)
                sCsv = sCSVMasters(enum_count)
                If sCsv = "" Then
                    Exit For
                End If

                Dim sSt As String
                sSt = System.IO.Path.GetFileNameWithoutExtension(sCsv)
                ' Table and index share the base name at the same index of sTablenames, e.g. s.csv
                ' goes to rdnmaste_s.dbf with rdnmaste_s.ndx.
                sDBfname = sTablenames(enum_count) & ".dbf"
                sNdxfname = sTablenames(enum_count) & ".ndx"
                If hCo_CheckLastLine.ContainsKey(sSt) = True Then
                    sRead = hCo_CheckLastLine.Item(sSt)

                    With myConst
                        'Constオブジェクトwith文
                        .OpenDB(sDBfname, sNdxfname)
                        .AttachIndex(sNdxfname)

                        For i As Integer = 0 To UBound(sRead)
                            ' Before the first data line, one marker record is stored with the
                            ' fixed key 999999999 in DENCD and the value above in FSTR1.
                            If i = 0 Then
                                register = "DENCD " & sDoubleQuote _
                                    & "999999999" & sDoubleQuote _
                                    & ",FSTR1" & " " _
                                    & sDoubleQuote _
                                    & fHikakuCounterOnly _
                                    & sDoubleQuote

                                ' Every record in this method is written with the same call order:
                                ' Add, then setFields with the built "NAME \"value\",NAME
                                ' \"value\"" string, then StoreToDB(0).
                                insCount = .Add()
                                insCount = .setFields(register) ''//レコード設定
                                insCount = .StoreToDB(0)  ''//レコード格納()
                                register = ""
                                insCount = 0
                            End If

                            sLoadLine = sRead(i)

                            Dim sDestination As String
                            Try
                                ' Splits on every comma without regard to quotes and takes the
                                ' configured column, trimming double quotes. If the line has too
                                ' few fields the exception is swallowed and sDestination keeps the
                                ' previous line's value, because a Dim without an initializer
                                ' inside a loop is not reset on each pass.
                                sDestination = sLoadLine.Split(",")(iHomeJyusyoCol(enum_count) - 1).Trim(sDoubleQuote)
                            Catch ex As Exception

                            End Try

                            Dim columnCount As Integer = 0
                            Dim count As Integer = 1
                            Dim Size As Integer = Len(sLoadLine)
                            Dim sItemString As String = ""
                            Dim sItemChar As String = ""
                            Dim idx As Integer = 0

                            ' A record holds at most eight fields, FSTR1 to FSTR8; count is the
                            ' field now being filled and idx the record sequence within this line,
                            ' both starting afresh for each line.
                            columnCount = 8
                            register = ""
                            For j As Integer = 1 To Size
                                sItemChar = Mid(sLoadLine, j, 1)
                                ' Double quotes are dropped and commas become backslashes, so the
                                ' whole line, separators included, is stored as one continuous
                                ' text spread across fields.
                                If sItemChar = sDoubleQuote Then
                                    Continue For
                                Else
                                    If sItemChar = "," Then
                                        sItemChar = "\"
                                    End If

                                    ' A chunk is closed when adding the next character would take
                                    ' its LenB above 255; the character that did not fit starts
                                    ' the next chunk.
                                    If LenB(sItemString) + LenB(sItemChar) > 255 Then
                                        ' Eighth field full: the record gets the key, fields 1 to
                                        ' 7 gathered in register, this chunk as FSTR8, and FSEQ as
                                        ' idx in two lowercase hex digits, e.g. idx 10 gives FSEQ
                                        ' 0x0a.
                                        If count = columnCount Then
                                            '2014/2/20 ソースの詳細コメントを残すこと--->>>>
                                            register = "DENCD " _
                                                & sDoubleQuote _
                                                & sDestination _
                                                & sDoubleQuote _
                                                & register _
                                                & "," & "FSTR" & count.ToString() _
                                                & " " _
                                                & sDoubleQuote _
                                                & sItemString _
                                                & sDoubleQuote _
                                                & "," & "FSEQ 0x" & Convert.ToString(idx, 16).PadLeft(2, "0"c)
                                            '2014/2/20 ソースの詳細コメントを残すこと---<<<<

                                            'FSEQと連番項目を追加

                                            sItemString = ""

                                            insCount = .Add()
                                            insCount = .setFields(register) ''//レコード設定
                                            insCount = .StoreToDB(0)  ''//レコード格納()
                                            register = ""
                                            sItemString = sItemChar
                                            idx += 1
                                            count = 1
                                        Else
                                            ' Fields 1 to 7 are only appended to register and wait
                                            ' until the eighth fills or the line ends.
                                            register = register & "," & "FSTR" & count.ToString() _
                                                & " " _
                                                & sDoubleQuote _
                                                & sItemString _
                                                & sDoubleQuote
                                            count += 1
                                            sItemString = sItemChar
                                        End If
                                    Else
                                        sItemString += sItemChar
                                    End If
                                End If
                            Next

                            ' Stores the tail of the line as one more record with the same key and
                            ' current idx. Taking LenB as one per character, a 600-character line
                            ' gives chunks of 255, 255 and 90, so one record FSTR1 to FSTR3 with
                            ' FSEQ 0x00. A 2100-character line fills FSTR1 to FSTR8 (2040) in
                            ' record 0x00 and puts the last 60 in FSTR1 of record 0x01.
                            If Len(register) > 0 Or Len(sItemString) > 0 Then
                                If count > columnCount Then
                                    idx += 1
                                    count = 1
                                End If
                                'FSTR1だけのデータ
                                '2014/2/20 記載を元に戻すこと--->>>>
                                register = "DENCD " _
                                        & sDoubleQuote _
                                        & sDestination _
                                        & sDoubleQuote _
                                        & register _
                                        & "," & "FSTR" & count.ToString() _
                                        & " " _
                                        & sDoubleQuote _
                                        & sItemString _
                                        & sDoubleQuote _
                                        & "," & "FSEQ 0x" & Convert.ToString(idx, 16).PadLeft(2, "0"c)
                                '2014/2/20 記載を元に戻すこと---<<<<
                                insCount = .Add()
                                insCount = .setFields(register) ''//レコード設定
                                insCount = .StoreToDB(0)    ''//レコード格納()
                            End If

                        Next

                        ' Runs only after every line of this file is stored; an exception earlier
                        ' jumps to the Catch and does not reach this call.
                        insCount = .CloseDB 'DBファイルを閉じる
                    End With

                End If
            Next

        Catch ex As Exception
            ' Any exception ends the whole run, including CSVs not yet written; message and stack
            ' trace go to both a message box and the log.
            MsgBox("[Err] ExecuteRecednMasterInstallNew:" & ex.Message & vbNewLine & ex.StackTrace)
            WriteLog("[Err] ExecuteRecednMasterInstallNew:" & ex.Message & vbNewLine & ex.StackTrace)
        End Try

        ' Shown after normal completion and after a caught error alike.
        MsgBox("ExecuteRecednMasterInstallNew end")
        WriteLog("ExecuteRecednMasterInstallNew end")
    End Sub

End Class
