' Builds the field lists and log output used when writing master records through a record-store
' object and a text log. SearchUDLogInDB walks every record in the store, prunes some of them,
' collects backslash-joined names and chooses the NCODE for the next insert. Shokika blanks a
' Fields record before it is refilled. Make_dbSet, Make_Exya_dbSet and Make_logic_dbSet each turn
' a Fields record plus an array of per-field Boolean flags into a "NAME value,NAME value" string.
' The MakeLogFile, DebugoutLogFile and MakeDebugFile overloads append lines either to a file
' opened under number 2 or to a TextWriterTraceListener, and EndProc logs a closing entry before
' ending the process.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Diagnostics
Imports System
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '***********************************************************************************2011.10.08 added start for e-toku
    '***********************************************************************************2011.10.08 added   end for e-toku
    '***********************************************************************************2011.11.18 各分類の下位1・2項目の有無をチェック
    Private Function SearchUDLogInDB(ByVal pantbObj As Object, ByRef strRetBuf() As String, ByVal strTargetSheetName As String, ByRef lInsNcode As Long, ByVal nKUNAMEFLDLEN As Integer) As Integer
        Dim nRetVal As Integer
        Dim l_data As Long
        Dim nCnt As Integer
        Dim lMaxRecNo As Long
        Dim strSearchFieldVal As String
        Dim strSearchKUName As String
        Dim strKUNName As String = ""
        Dim strCheckName As String
        Dim nPos As Integer = 0
        Dim bFullFlag As Boolean
        Dim nRet As Integer
        Dim lInsNcodeMax As Long
        Dim bExist As Boolean = False

        ' Records the current routine's name in the shared ErrStr field.
        ErrStr = "SearchUDLogInDB"
        ' lInsNcodeMax starts at 1, so if no record qualifies the chosen insert NCODE becomes 2.
        lInsNcodeMax = 1
        strSearchFieldVal = "0x00"
        ' Positions the search with a one-character key. Any result other than 0 or
        ' PANTB_RET_TIMEOUT skips the scan and returns False.
        nRet = pantbObj.SetKeyValueAndKeyLength(strSearchFieldVal, 1)
        nRetVal = nRet
        If nRet <> PANTB_RET_TIMEOUT Then
            ' nCnt is 1 for the first Select. It is switched to 2 once the buffer has filled, so
            ' later passes fetch the next batch instead of starting over.
            nCnt = 1
            If nRet = 0 Then
                Do
                    nRet = pantbObj.Select(nCnt)
                    l_data = nRet
                    ' The Select result is kept in l_data because nRet is reused for MoveTop. A
                    ' zero from Select ends the loop after MoveTop, before any rows in this pass
                    ' are read.
                    If l_data = PANTB_RET_TIMEOUT Then
                        GoTo TimedOut
                    End If
                    nRet = pantbObj.MoveTop
                    If nRet = PANTB_RET_TIMEOUT Then
                        GoTo TimedOut
                    End If

                    If l_data = 0 Then
                        Exit Do
                    End If
                    If nRet <> 1 Then
                        SearchUDLogInDB = bExist
                        Exit Function
                    End If
                    ' Visits each record held in the current buffer. MoveNext at the end of the
                    ' body advances to the next one.
                    For lMaxRecNo = 1 To pantbObj.getrecordnuminbuf
                        '2012.09.26 追加
                        Dim buf As String
                        buf = pantbObj.getFields()
                        ' KU_NCODE comes back as text. A blank value skips the record, and a
                        ' record whose buffer starts with "*" or whose NCODE is below 1 is also
                        ' ignored.
                        strSearchFieldVal = Trim(GetMasterTagData("getstr", buf, "KU_NCODE", 0))
                        '2012.09.26 追加
                        If strSearchFieldVal = "" Then
                        ElseIf Mid(buf, 1, 1) <> "*" And CLng(strSearchFieldVal) >= 1 Then
                            '2012.09.26
                            '2011.12.26
                            'UDを登録するとksrmst2.tblにKU_NAMEがブランクのNCODEが登録されていた事例が発生した。
                            'KU_NAMEがブランクのデータは直近頭1桁が１のデータのみ、つまり、NCODE=10000以外はブランクを次期登録データとする
                            strSearchKUName = Trim(GetMasterTagData("getstr", buf, "KU_NAME", 0))
                            ' A name that does not start with "2" is deleted from the store. The
                            ' exception is NCODE 10000 named "(no name)" or
                            ' "MaxRecno(Re-Assigned)", which is kept.
                            If InStr(1, strSearchKUName, "2") <> 1 Then
                                If (CLng(strSearchFieldVal) = 10000 And (Trim(strSearchKUName) = "(no name)" Or Trim(strSearchKUName) = "MaxRecno(Re-Assigned)")) Then
                                    '2011.12.07 maxのレコードKU_NAMEがブランクであったので、(no name)追加
                                Else
                                    nRet = pantbObj.RemoveFromDB
                                    If nRet <> PANTB_RET_TIMEOUT Then
                                    Else
                                        GoTo TimedOut
                                    End If
                                End If
                            Else
                                'ここで分類別の登録した各分類の下位２項目のうち１４文字までもUDバッファに戻り値としてセットする
                                nPos = 0
                                ' Wrapping both names in backslashes matches whole segments only.
                                ' With KU_NAME "2A\SheetX", target "SheetX" matches "\2A\SheetX\",
                                ' but target "Sheet" does not.
                                strCheckName = "\" & strSearchKUName & "\"
                                nPos = InStr(1, strCheckName, "\" & strTargetSheetName & "\")
                                If nPos > 0 Then
                                    bExist = True
                                End If
                                ' Joins every name that starts with "2" into one
                                ' backslash-separated string, which is split into strRetBuf after
                                ' the scan.
                                If strKUNName = "" Then
                                    strKUNName = strSearchKUName
                                Else
                                    strKUNName = strKUNName & "\" & strSearchKUName
                                End If
                                ' Only the first record with NCODE above 1 whose name plus "\"
                                ' plus the sheet name fits within nKUNAMEFLDLEN (measured by
                                ' LenMbcs) is taken as the insert slot. bFullFlag then stops any
                                ' later record from replacing it.
                                If bFullFlag = False Then
                                    If CLng(strSearchFieldVal) > 1 Then
                                        If LenMbcs(strSearchKUName & "\" & strTargetSheetName) <= nKUNAMEFLDLEN Then
                                            lInsNcode = CLng(strSearchFieldVal)
                                            bFullFlag = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The running maximum also counts records that were just deleted,
                            ' because this check follows both branches.
                            If CLng(strSearchFieldVal) > lInsNcodeMax Then
                                lInsNcodeMax = CLng(strSearchFieldVal)
                            End If
                        End If
                        nRet = pantbObj.MoveNext
                        If nRet = PANTB_RET_TIMEOUT Then
                            GoTo TimedOut
                        End If
                    Next
                    ' A full buffer means more records remain, so the loop repeats with nCnt 2 and
                    ' exits once a pass leaves the buffer not full.
                    If pantbObj.isBufferFull = True Then
                        nCnt = 2
                    End If
                Loop Until pantbObj.isBufferFull = False
                If Len(Trim(strKUNName)) > 0 Then
                    Call SplitString(strRetBuf, strKUNName, "\")
                End If
                ' When no existing record had room, a new NCODE past the highest one seen is used.
                ' For example, a maximum of 10003 gives 10004.
                If bFullFlag = False Then
                    lInsNcode = lInsNcodeMax + 1
                End If
            Else
                'アップデートバッファがあった場合はNCODERANGE戻り先からの検索を打ち切り,-8の戻り値によってアップデートを掛ける
                SearchUDLogInDB = bExist
                Exit Function
            End If
        Else
            GoTo TimedOut
        End If
        ' The function is declared Integer, so with Option Strict Off a True result is returned as
        ' -1 and False as 0. FUNC_RET_TIMEOUT is returned instead whenever any store call times
        ' out.
        SearchUDLogInDB = bExist
        Exit Function
TimedOut:
        SearchUDLogInDB = FUNC_RET_TIMEOUT
    End Function

    ''' <summary>
    ''' Resets the listed text fields to "" and the numeric ones to 0, so a reused Fields value
    ''' carries nothing over from the previous row. Fields not listed here, such as KU_SEIBUN or
    ''' KU_FULLNAM, are left unchanged.
    ''' </summary>
    Private Function Shokika(ByRef Inf As Fields)
        Inf.Record = ""                 'レコード名
        Inf.Opt = 0                     'Opt
        Inf.ku_id = ""                   'ku_id
        Inf.KU_NCODE = ""              'NCODE
        Inf.KU_NAME = ""               '名称
        Inf.KU_YOMI = ""               '読み
        Inf.KU_KCODE = ""              'KCODE
        Inf.ku_tanni = ""                '単位
        Inf.KU_TEN = ""                '点数
        Inf.KU_DAYS = ""               '期間
        Inf.KU_VOL = ""                '物
        Inf.KU_CC = ""                 'CC
        Inf.KU_TIMES = ""              '回数
        Inf.KU_GENKA = ""              '原価
        Inf.KU_LOGIC = 0               '不明1
        Inf.ku_flag = ""               'フラグ
        Inf.KU_FLAG2 = ""              '後発品のフラグ2
        Inf.KU_LOGIC2 = 0              '不明2
        Inf.KU_MAKER = ""              'メーカー展開
        Inf.KU_DCODE = ""              '代表NCODE
        Inf.KU_KIGEN = 0               '期限
        Inf.KU_SEQ = ""                '通番
        Inf.KU_CDAYS = ""              'CDAYS
        Inf.KU_JNVOL = ""              'JNVOL
        Inf.KU_JTVOL = ""              'JTVOL
        Inf.KU_KMAS = ""               'KMAS
        Inf.KU_GCODE = ""              'GCODE
        Inf.KU_MKUBUN = ""             'MKUBUN
        Inf.KU_DENCD = ""                   'DENCD
        Inf.KU_ZORO = ""
        Inf.TABANELC = 0
        Inf.logic = 0
    End Function

    ''' <summary>
    ''' Writes a closing marker, the current time and KuExcelName to the log. The End statement then
    ''' stops the application at once, so code after a call to EndProc never runs.
    ''' </summary>
    Private Sub EndProc(ByVal obj)
        obj = Nothing
        MakeLogFile(LOG_FILENAME, "終了")       '2012.08.02追加
        MakeLogFile(LOG_FILENAME, Now)             '2012.08.02追加
        MakeLogFile(LOG_FILENAME, KuExcelName)    '2012.08.02追加
        End '20110610
    End Sub

    ''' <summary>
    ''' Opens, appends one line to and closes file number 2 on every call, so each line is on disk
    ''' before the next step. Callers must not hold file number 2 open elsewhere when calling this.
    ''' </summary>
    Private Overloads Function MakeLogFile(ByVal logFileName As String, ByVal LineString As String) As Long
        FileOpen(2, logFileName, OpenMode.Append)
        PrintLine(2, LineString)
        FileClose(2)
    End Function

    Private Function DebugoutLogFile(ByVal logFileName As String, ByVal LineString As String) As Long
        ' Writes only when DebugOut equals 1, using the same file number 2 pattern as MakeLogFile.
        If DebugOut = 1 Then
            FileOpen(2, logFileName, OpenMode.Append)
            PrintLine(2, LineString)
            FileClose(2)
        End If
    End Function

    '2018.03.07 追加
    Public Overloads Shared Sub MakeLogFile(ByVal logFileName As String, ByVal LineString As TextWriterTraceListener)

        '処理の始め
        LineString.WriteLine(logFileName)

        ' The text written is the logFileName argument. Flush pushes it out of the listener
        ' immediately.
        LineString.Flush()  'ログファイルの書き込みが行われる
    End Sub

    Private Overloads Function MakeDebugFile(ByVal logFileName As String, ByVal LineString As String, ByVal InfoLevel As Integer) As Long

    End Function
    ''' <summary>
    ''' Only the first listener is written to: it receives the current time, a space and the
    ''' logFileName text, and is then flushed.
    ''' </summary>
    Public Overloads Shared Sub MakeDebugFile(ByVal logFileName As String, ByVal LineString As TextWriterTraceListener, ByVal InfoLevel As TextWriterTraceListener)
        LineString.WriteLine(Now & " " & logFileName)
        LineString.Flush()  'ログファイルの書き込みが行われる
    End Sub

    ''' <summary>
    ''' Builds the field list for the EXYA-style fields. Key fields KU_ID, KU_NCODE and KU_SEQ are
    ''' included only when APP_or_UPD is 1. Text values KU_KIKAKUS, KU_FULLNAM and KU_FULLNA2 are
    ''' wrapped in double quotes.
    ''' </summary>
    Private Function Make_Exya_dbSet(ByVal Inf As Fields, ByVal APP_or_UPD As Integer, ByVal FieldFlag() As Boolean, ByVal bExyaUpdateFlag As Integer) As String
        Dim wk As String = ""
        If APP_or_UPD = 1 Then
            If FieldFlag(1) = True Then
                wk = "KU_ID " & Inf.ku_id & ","
            End If
            If FieldFlag(2) = True Then
                wk = wk & "KU_NCODE " & Inf.KU_NCODE & ","
            End If
            If FieldFlag(3) = True Then
                ' KU_SEQ is written as hex padded to at least two digits. For example, 5 gives
                ' "0x05" and 26 gives "0x1A".
                If Inf.KU_SEQ < 16 Then
                    wk = wk & "KU_SEQ 0x0" & Hex(Inf.KU_SEQ) & ","
                Else
                    wk = wk & "KU_SEQ 0x" & Hex(Inf.KU_SEQ) & ","
                End If
            End If
        End If
        If FieldFlag(KU_SEIBUN_NUM) = True Then
            wk = wk & "KU_SEIBUN " & Inf.KU_SEIBUN & ","
        End If
        If FieldFlag(KU_STANNI_NUM) = True Then
            wk = wk & "KU_STANNI " & Inf.KU_STANNI & ","
        End If
        '2019.05.31 追加
        If FieldFlag(KU_GROSS_NUM) = True Then
            wk = wk & "KU_GROSS " & Inf.KU_GROSS & ","
        End If

        If FieldFlag(KU_GTANNI_NUM) = True Then
            wk = wk & "KU_GTANNI " & Inf.KU_GTANNI & ","
        End If
        If FieldFlag(KU_KIKAKUS_NUM) = True Then
            wk = wk & "KU_KIKAKUS """ & Inf.KU_KIKAKUS & ""","  '2014.05.28
        End If
        If FieldFlag(KU_KIKAKUC_NUM) = True Then
            wk = wk & "KU_KIKAKUC " & Inf.KU_KIKAKUC & ","  '2014.05.28
        End If
        '2016.03.13 仮適用の変更処理を追加するため処理分岐
        If bNewEXYA = True Then
            ' With the Integer update flag, the And is non-zero only when both the flag and the
            ' field are non-zero. A field is then emitted when its own flag is set, or when it has
            ' a value during an update.
            If FieldFlag(KU_NCODEP_NUM) = True Or (bExyaUpdateFlag And (Inf.KU_NCODEP <> 0)) Then
                wk = wk & "KU_NCODEP " & Inf.KU_NCODEP & "," '2016.02.08
            End If
            If FieldFlag(KU_NCODEN_NUM) = True Or (bExyaUpdateFlag And (Inf.KU_NCODEN <> 0)) Then
                wk = wk & "KU_NCODEN " & Inf.KU_NCODEN & "," '2016.02.08
            End If
            ' KU_KIGEN is emitted at most once. The first branch covers flag 15 or an update with
            ' a non-zero value, and the ElseIf covers flags 30 or 31, provided the value is not
            ' NOCHANGE.
            If (FieldFlag(15) And Inf.KU_KIGEN <> NOCHANGE) Or (bExyaUpdateFlag And Inf.KU_KIGEN <> 0) Then '2016.02.08
                wk = wk & "KU_KIGEN " & Inf.KU_KIGEN & ","
            ElseIf (FieldFlag(30) Or FieldFlag(31)) And Inf.KU_KIGEN <> NOCHANGE Then
                wk = wk & "KU_KIGEN " & Inf.KU_KIGEN & ","
            End If
        End If
        'ADD START 2019.04.10
        If FieldFlag(KU_FULLNAM_NUM) = True Then
            wk = wk & "KU_FULLNAM """ & Inf.KU_FULLNAM & ""","
        End If
        If FieldFlag(KU_FULLNA2_NUM) = True Then
            wk = wk & "KU_FULLNA2 """ & Inf.KU_FULLNA2 & ""","
        End If
        'ADD END 2019.04.10

        If wk <> "" Then wk = wk.Substring(0, Len(wk) - 1)
        Make_Exya_dbSet = wk
    End Function

    ''' <summary>
    ''' Each field is emitted only when its flag index is set and its value differs from the
    ''' NOCHANGE sentinel. For example, with flags 4 and 8 set, a name of ABC and KU_TEN 100, the
    ''' result is "KU_NAME "ABC",KU_TEN 100".
    ''' </summary>
    Private Function Make_dbSet(ByVal Inf As Fields, ByVal APP_or_UPD As Integer, ByVal FieldFlag() As Boolean) As String
        Dim wk As String = ""
        If APP_or_UPD = 1 Then
            If FieldFlag(1) = True Then
                wk = "KU_ID " & Inf.ku_id & ","
            End If
            If FieldFlag(2) = True Then
                wk = wk & "KU_NCODE " & Inf.KU_NCODE & ","
            End If
            If FieldFlag(3) = True Then
                If Inf.KU_SEQ < 16 Then
                    wk = wk & "KU_SEQ 0x0" & Hex(Inf.KU_SEQ) & ","
                Else
                    wk = wk & "KU_SEQ 0x" & Hex(Inf.KU_SEQ) & ","
                End If
            End If
        End If
        If FieldFlag(4) = True And Inf.KU_NAME <> NOCHANGE Then
            wk = wk & "KU_NAME """ & Inf.KU_NAME & ""","
        End If
        If FieldFlag(5) = True And Inf.KU_YOMI <> NOCHANGE Then
            wk = wk & "KU_YOMI """ & Inf.KU_YOMI & ""","
        End If
        If FieldFlag(6) = True And Inf.KU_KCODE <> NOCHANGE Then
            wk = wk & "KU_KCODE """ & Inf.KU_KCODE & ""","
        End If
        If FieldFlag(7) = True And Inf.ku_tanni <> NOCHANGE Then
            wk = wk & "KU_TANNI " & Inf.ku_tanni & ","
        End If

        '2016.02.17 仮適用対応
        If FieldFlag(7) = False And FieldFlag(14) = True And Inf.ku_tanni <> NOCHANGE Then
            wk = wk & "KU_TANNI " & Inf.ku_tanni & ","
        End If
        If FieldFlag(8) = True And Inf.KU_TEN <> NOCHANGE Then
            wk = wk & "KU_TEN " & Inf.KU_TEN & ","
        End If
        If FieldFlag(17) = True And Inf.KU_DAYS <> NOCHANGE Then
            wk = wk & "KU_DAYS " & Inf.KU_DAYS & ","
        End If
        If FieldFlag(18) = True And Inf.KU_VOL <> NOCHANGE Then
            ' KU_VOL, KU_CC, KU_CDAYS and KU_JNVOL are also skipped when blank.
            If Inf.KU_VOL <> "" Then wk = wk & "KU_VOL " & Inf.KU_VOL & ","
        End If
        If FieldFlag(19) = True And Inf.KU_CC <> NOCHANGE Then
            If Inf.KU_CC <> "" Then wk = wk & "KU_CC " & Inf.KU_CC & ","
        End If
        If FieldFlag(20) = True And Inf.KU_TIMES <> NOCHANGE Then
            wk = wk & "KU_TIMES " & Inf.KU_TIMES & ","
        End If
        If FieldFlag(KU_GENKA_NUM) = True And Inf.KU_GENKA <> NOCHANGE Then
            wk = wk & "KU_GENKA " & Inf.KU_GENKA & ","
        End If
        ' The ElseIf chains for KU_FLAG, KU_FLAG2, KU_KMAS, KU_KIGEN and KU_ZORO accept any of
        ' several flag indices but add the field only once.
        If FieldFlag(10) = True And Inf.ku_flag <> NOCHANGE Then
            wk = wk & "KU_FLAG " & Inf.ku_flag & ","
        ElseIf FieldFlag(34) = True And Inf.ku_flag <> NOCHANGE Then '2012/12/08　追加
            wk = wk & "KU_FLAG " & Inf.ku_flag & ","
        ElseIf FieldFlag(38) = True And Inf.ku_flag <> NOCHANGE Then
            wk = wk & "KU_FLAG " & Inf.ku_flag & ","
        End If

        '2016.08.04 分割のため処理分岐
        If APP_or_UPD = 1 Then

            ' When APP_or_UPD is 1, KU_LOGIC2 and KU_LOGIC are added whenever they are set and not
            ' NOCHANGE, regardless of flags 9 and 12.
            If Inf.KU_LOGIC2 IsNot Nothing Then
                If Inf.KU_LOGIC2 <> NOCHANGE Then
                    wk = wk & "KU_LOGIC2 " & Inf.KU_LOGIC2 & ","
                End If
            End If
            If Inf.KU_LOGIC IsNot Nothing Then
                If Inf.KU_LOGIC <> NOCHANGE Then
                    wk = wk & "KU_LOGIC " & Inf.KU_LOGIC & ","
                End If
            End If
        Else

            ' For the ku_id values in this decimal list, neither KU_LOGIC2 nor KU_LOGIC is written
            ' outside the APP_or_UPD 1 case.
            If Inf.ku_id = "150" Or Inf.ku_id = "151" Or Inf.ku_id = "153" Or Inf.ku_id = "160" Or Inf.ku_id = "161" Or Inf.ku_id = "165" Then   '2017.2.20 add/ 激薬対応
            Else
                If FieldFlag(12) = True And Inf.KU_LOGIC2 <> NOCHANGE Then
                    wk = wk & "KU_LOGIC2 " & Inf.KU_LOGIC2 & ","
                ElseIf APP_or_UPD = 5 Then
                    If Inf.KU_LOGIC2 <> NOCHANGE Then
                        If Inf.ku_id = "0x96" Or Inf.ku_id = "0x97" Or Inf.ku_id = "0x99" Or Inf.ku_id = "0xa0" _
                        Or Inf.ku_id = "0xa1" Or Inf.ku_id = "0xa5" Then          '2016.10.14
                            'その他の材料とその他の加工は用法が追加のためFileFlag(21)の追加チェックは無しとする"
                            wk = wk & "KU_LOGIC2 " & Inf.KU_LOGIC2 & ","            '151117
                        End If
                    End If
                End If
                If FieldFlag(9) = True And Inf.KU_LOGIC <> NOCHANGE Then
                    wk = wk & "KU_LOGIC " & Inf.KU_LOGIC & ","
                ElseIf APP_or_UPD = 5 Then
                    If Inf.KU_LOGIC <> NOCHANGE Then
                        If Inf.ku_id = "0x96" Or Inf.ku_id = "0x97" Or Inf.ku_id = "0x99" Or Inf.ku_id = "0xa0" _
                        Or Inf.ku_id = "0xa1" Or Inf.ku_id = "0xa5" Then          '2016.10.14
                            wk = wk & "KU_LOGIC " & Inf.KU_LOGIC & ","
                        End If
                    End If

                End If
            End If
        End If
        If FieldFlag(11) = True And Inf.KU_FLAG2 <> NOCHANGE Then
            wk = wk & "KU_FLAG2 " & Inf.KU_FLAG2 & ","
        ElseIf FieldFlag(39) = True And Inf.KU_FLAG2 <> NOCHANGE Then   '2013/08/22追加
            wk = wk & "KU_FLAG2 " & Inf.KU_FLAG2 & ","
        End If
        If FieldFlag(KU_MAKER_NUM) = True And Inf.KU_MAKER <> NOCHANGE Then
            wk = wk & "KU_MAKER " & Inf.KU_MAKER & ","
        End If
        If FieldFlag(13) = True And Inf.KU_DCODE <> NOCHANGE Then
            wk = wk & "KU_DCODE """ & Inf.KU_DCODE & ""","
        End If
        If FieldFlag(15) = True And Inf.KU_KIGEN <> NOCHANGE Then
            wk = wk & "KU_KIGEN " & Inf.KU_KIGEN & ","
        ElseIf (FieldFlag(30) Or FieldFlag(31)) And Inf.KU_KIGEN <> NOCHANGE Then
            wk = wk & "KU_KIGEN " & Inf.KU_KIGEN & ","
        End If
        If FieldFlag(23) = True And Inf.KU_CDAYS <> NOCHANGE Then
            If Inf.KU_CDAYS <> "" Then wk = wk & "KU_CDAYS " & Inf.KU_CDAYS & ","
        End If
        If FieldFlag(24) = True And Inf.KU_JNVOL <> NOCHANGE Then
            If Inf.KU_JNVOL <> "" Then wk = wk & "KU_JNVOL " & Inf.KU_JNVOL & ","
        End If
        If FieldFlag(25) = True And Inf.KU_JTVOL <> NOCHANGE Then
            wk = wk & "KU_JTVOL " & Inf.KU_JTVOL & ","
        End If
        If FieldFlag(KU_KMAS_NUM) = True And Inf.KU_KMAS <> NOCHANGE Then
            wk = wk & "KU_KMAS """ & Inf.KU_KMAS & ""","
        ElseIf (FieldFlag(36) Or FieldFlag(37)) And Inf.KU_KMAS <> NOCHANGE Then    '2012/12/08　追加
            wk = wk & "KU_KMAS """ & Inf.KU_KMAS & ""","
        End If
        If FieldFlag(27) = True And Inf.KU_GCODE <> NOCHANGE Then
            wk = wk & "KU_GCODE """ & Inf.KU_GCODE & ""","
        End If
        If FieldFlag(KU_MKUBUN_NUM) = True And Inf.KU_MKUBUN <> NOCHANGE Then
            wk = wk & "KU_MKUBUN """ & Inf.KU_MKUBUN & ""","
        End If
        If FieldFlag(29) = True And Inf.KU_DENCD <> NOCHANGE Then
            wk = wk & "KU_DENCD """ & Inf.KU_DENCD & ""","
        End If
        If FieldFlag(16) = True And Inf.KU_ZORO <> NOCHANGE Then
            wk = wk & "KU_ZORO " & Inf.KU_ZORO & ","
        ElseIf FieldFlag(35) = True And Inf.KU_ZORO <> NOCHANGE Then    '2012/07/06/材料複数対応用
            wk = wk & "KU_ZORO " & Inf.KU_ZORO & ","
        ElseIf FieldFlag(41) = True And Inf.KU_ZORO <> NOCHANGE Then        '2014.03 追加
            wk = wk & "KU_ZORO " & Inf.KU_ZORO & ","
        End If

        ' Drops the trailing comma in the same way as Make_Exya_dbSet.
        If wk <> "" Then wk = wk.Substring(0, Len(wk) - 1)
        Make_dbSet = wk
    End Function

    'START 2010.08.17 追加
    Private Function Make_logic_dbSet(ByVal Inf As Fields, ByVal APP_or_UPD As Integer, ByVal FieldFlag() As Boolean) As String
        ' Unlike the other builders, this one does not trim a trailing comma, and LOGIC is
        ' appended without one. With both flags set, the result is, for example, "TABANELC 3,LOGIC
        ' 7".
        ErrStr = "Make_logic_dbSet"
        Dim wk As String = ""
        If FieldFlag(TABANELC_NUM) = True Then        '2015.05.19 ツキ一覧表不具合対応
            wk = "TABANELC " & Inf.TABANELC & ","
        End If
        If FieldFlag(LOGIC_NUM) = True Then      '2015.05.19 ツキ一覧表不具合対応
            wk = wk & "LOGIC " & Inf.logic
        End If
        Make_logic_dbSet = wk
    End Function
    'END 2010.08.17 追加

End Class
