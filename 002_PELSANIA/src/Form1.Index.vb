' Keeps a sheet-name list ordered by a numeric prefix and suffix, turns index-file lists into
' comma-separated key strings, writes a column title line to the log, and rebuilds NDX index files
' through a late-bound table control. The three index builders follow one pattern: each index name
' is mapped to key fields, passed to CreateIndex, and logged before and after, with failures shown
' unless HideMessage is set. create_ndx_ku_new and create_ndx_ku_new_2 work on a table already
' open in the passed object and add up the result codes. create_ndx_ku_2 opens and closes each
' database itself and stops at the first failure.
Imports PELSANIA.ExStr
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' /* 2015/07 */

    '/* 2015/10 */

    Public Function sort_sheets(ByVal c_name As String)
        ' Inserts c_name into sh, which is used from index 1 upward and ordered by main_no and
        ' then sub_no. The array grows by one and entries from the insertion point shift up. A
        ' name whose two numbers equal an existing entry's goes in front of that entry.
        Dim j As Integer
        Dim m1, m2 As Long
        Dim s1, s2 As Integer

        ' j is the last used slot before the array grows, so slot j + 1 is the new empty slot that
        ' the loop can reach.
        j = UBound(sh)
        ReDim Preserve sh(UBound(sh) + 1)
        m1 = main_no(c_name)
        s1 = sub_no(c_name)
        For i As Integer = 1 To j + 1
            m2 = main_no(sh(i))
            s2 = sub_no(sh(i))
            If m2 < m1 Then GoTo NextSlot
            If m2 = m1 Then
                ' Same main number but a smaller sub number is passed over. Example: inserting
                ' "12345678-3" into "12345678-1", "12345678-5" skips slot 1, lands in slot 2 and
                ' pushes "12345678-5" to slot 3.
                If s2 < s1 Then GoTo NextSlot
                ' The shift runs from the top down so that no entry is overwritten before it has
                ' been copied up.
                For ci As Integer = j To i Step -1
                    sh(ci + 1) = sh(ci)
                Next
                sh(i) = c_name
                Exit For
            Else
                For ci As Integer = j To i Step -1
                    sh(ci + 1) = sh(ci)
                Next
                sh(i) = c_name
                Exit For
            End If
NextSlot:
            ' The empty slot j + 1 gives 0 from main_no, so a name with a positive main number
            ' reaches this point and is appended after every existing entry.
            If i = j + 1 Then
                sh(i) = c_name
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Reads the first eight characters as a number with Val, which stops at the first non-digit.
    ''' Nothing, or a name shorter than eight characters, gives 0.
    ''' </summary>
    Public Function main_no(ByVal sheet_name As String) As Long
        If sheet_name Is Nothing Then
            main_no = 0 : Exit Function
        End If
        If sheet_name.Length >= 8 Then
            main_no = Val(Trim(sheet_name).Substring(0, 8))
        Else
            main_no = 0
        End If
    End Function

    ''' <summary>
    ''' Takes everything from the tenth character of the trimmed name, skipping the ninth as a
    ''' separator. So "12345678-3" gives 3, and a name of eight or fewer characters gives 0.
    ''' </summary>
    Public Function sub_no(ByVal sheet_name As String) As Integer
        Dim w As String
        If sheet_name Is Nothing Then
            Return 0
        End If
        w = Trim(sheet_name)
        If Len(w) <= 8 Then
            Return 0
        End If
        sub_no = Val(Mid$(w, 10, Len(w)))
        Return sub_no

    End Function

    ''' <summary>
    ''' Builds index_str from slots 1 to 5 and 8 of OLMASindex, plus slot 6 only when ZEN_SYOU is 2,
    ''' keeping each entry's text before its first period. Slots 0 and 7 are never read. Example:
    ''' "IDCOD.NDX" in slot 1 and "YOMI.NDX" in slot 2 give "IDCOD,YOMI", with AI_str set to
    ''' "IDCOD".
    ''' </summary>
    Private Function make_index(ByVal OLMASindex() As String, ByRef index_str As String, ByRef AI_str As String, ByVal ZEN_SYOU As Integer)
        Dim u, a As Integer
        Dim b, Str1, str2 As String
        b = ""
        For u = 1 To 8
            If u = 1 Or u = 2 Or u = 3 Or u = 4 Or u = 5 Or u = 8 Or (u = 6 And ZEN_SYOU = 2) Then
                str1 = (Trim(OLMASindex(u)))
                If Len(str1) > 0 Then
                    a = InStr(str1, ".")
                    ' Each non-empty entry is expected to contain a period, because the text
                    ' before it is cut at the period's position minus one.
                    str2 = str1.Substring(0, a - 1)
                    b = b & str2 & ","
                    If u = 1 Then
                        AI_str = str1.Substring(0, a - 1)
                    End If
                End If

            End If
        Next u
        ' Drops the trailing comma, which exists only when at least one slot was non-empty.
        index_str = b.Substring(0, Len(b) - 1)
    End Function

    ''' <summary>
    ''' Uses the same period trimming as make_index, but only over slots 1 and 2, and AI_str comes
    ''' from slot 2 instead of slot 1.
    ''' </summary>
    Private Function make_logic_index(ByVal OLMASindex() As String, ByRef index_str As String, ByRef AI_str As String)
        Dim a As Integer
        Dim ksql, str1, str2 As String
        str1 = "" : str2 = ""
        For u As Integer = 1 To 2
            str1 = (Trim(OLMASindex(u)))
            If Len(str1) > 0 Then
                a = InStr(str1, ".")
                ksql = str1.Substring(0, a - 1)
                str2 = str2 & ksql & ","
                If u = 2 Then
                    AI_str = str1.Substring(0, a - 1)
                End If
            End If
        Next u
        index_str = str2.Substring(0, Len(str2) - 1)
    End Function
    ''' <summary>
    ''' Writes a CSV title line to the log rather than returning it. The line has three fixed
    ''' columns, then a from/to column pair for each flagged field among the 42 other than those
    ''' three and MADOKU. The function's own value is set to 0.
    ''' </summary>
    Public Function OutputSyoumasDetailsTitle() As String
        Dim ret_str, wttt As String
        Dim ii As Integer
        wttt = "KU_ID,KU_NCODE,KU_NAME"
        For ii = 1 To 42
            If FieldFlag(ii) = True AndAlso (fieldname(ii) <> "KU_ID" And _
                fieldname(ii) <> "KU_NCODE" And fieldname(ii) <> "KU_NAME" And fieldname(ii) <> "MADOKU") Then
                wttt = wttt & "," & fieldname(ii) & "(from)," & fieldname(ii) & "(to),"
            End If
        Next
        ' Removes the comma left after the last "(to)" column.
        ret_str = wttt.Substring(0, Len(wttt) - 1)
        Call Me.MakeLogFile(LOG_FILENAME, ret_str)
        OutputSyoumasDetailsTitle = 0
    End Function

    '---------------------------------------------------------------
    Private Function create_ndx_ku_new(obj As Object) As Integer
        ' Reads the open table's name and its comma-separated index names from obj, then rebuilds
        ' each non-empty index in turn. Result codes are summed, so 0 means every CreateIndex call
        ' returned 0.
        Dim ret, total, createResult As Integer
        Dim strs, KEY_NAME, all_str, table_name As String
        Dim nn() As String
        Dim idx2 As String
        table_name = obj.gettablename
        idx2 = obj.GetIndexname

        ReDim nn(0)
        SplitString(nn, idx2, ",")
        total = 0
        For ii As Integer = 0 To UBound(nn)
            If nn(ii) <> "" Then

                strs = table_name & "のインデックス作成中："
                strs = strs & nn(ii) & ".NDX・・・暫くお待ち下さい"

                ' Progress goes to the background worker when ver_No is above 8, otherwise to
                ' Module3.show_str_V7.
                If ver_No > 8 Then   '２０１１／１２月 2018/11/22
                    bgWorker.ReportProgress(1, String.Format(strs))
                Else
                    ret = Module3.show_str_V7(strs)  '2018/11/22
                End If

                KEY_NAME = ""
                ' Key fields are chosen by the table name's prefix, then by a case-sensitive
                ' substring of the index name. Tests run in order, so a name containing both
                ' "IDYOM" and "YOMI" gets the three-field key. An unmatched name leaves KEY_NAME
                ' empty, and CreateIndex is still called with it.
                If InStr(1, table_name, "kusuri") = 1 Or InStr(1, table_name, "ku_mast") = 1 Then 'ku_master.dbf
                    If InStr(1, nn(ii), "IDCOD") > 0 Or InStr(1, nn(ii), "MIDCO") > 0 Then   'ku_mast1.NDX ku_mastbu.NDX
                        KEY_NAME = "KU_ID KU_NCODE KU_SEQ"
                    ElseIf InStr(1, nn(ii), "IDYOM") > 0 Or InStr(1, nn(ii), "MIDYO") > 0 Then ''ku_mast3.NDX  ku_mastbc.NDX
                        KEY_NAME = "KU_ID KU_YOMI KU_NCODE"
                    ElseIf InStr(1, nn(ii), "YOMI") > 0 Then ''ku_mast2.NDX
                        KEY_NAME = "KU_YOMI KU_NCODE"
                    ElseIf InStr(1, nn(ii), "KCODE") > 0 Or InStr(1, nn(ii), "MKCOD") > 0 Then    ''KU_mast6.NDX
                        KEY_NAME = "KU_KCODE KU_NCODE"
                    ElseIf InStr(1, nn(ii), "MKUBU") > 0 Or InStr(1, nn(ii), "MMKUB") > 0 Then   'ku_mastcs.ndx
                        KEY_NAME = "KU_MKUBUN KU_NCODE"
                    ElseIf InStr(1, nn(ii), "DCODE") > 0 Then   'ku_mastth4.ndx    2018/12/15
                        KEY_NAME = "KU_DCODE KU_NCODE"
                    ElseIf InStr(1, nn(ii), "TABA") > 0 Then   'KU_LOGIC2用(KU_SEQNO) 2019/01/08
                        KEY_NAME = "KU_LOGIC2"
                    End If
                ElseIf InStr(1, table_name, "logic") = 1 Then
                    If InStr(1, nn(ii), "LOGIC") = 1 Then   'logic_c.dbf
                        KEY_NAME = "LOGIC"
                    ElseIf InStr(1, nn(ii), "TABANE") = 1 Then   'logic_e.dbf
                        KEY_NAME = "TABANELC"
                    End If
                End If
                createResult = 0
                MakeDebugFile(LOG_FILENAME, "CREATEINDEX START [TABLE:" & table_name & "][INDEX:" & nn(ii) & "][KEYFLD:" & KEY_NAME & "]", 2)
                all_str = obj.gettablename
                MakeLogFile(LOG_FILENAME, Now & all_str & " " & nn(ii) & ".NDX " & KEY_NAME & "作成中")
                createResult = obj.CreateIndex(nn(ii) & ".NDX", KEY_NAME)
                MakeDebugFile(LOG_FILENAME, "CREATEINDEX END", 2)
                ' A nonzero code is shown and logged, but the loop goes on to the next index.
                If createResult <> 0 Then
                    If HideMessage = False Then MsgBox(nn(ii) & "の作成に失敗しました")
                    Call Me.MakeLogFile(LOG_FILENAME, table_name & "の" & nn(ii) & "の作成に失敗しました")
                End If
                MakeLogFile(LOG_FILENAME, Now & all_str & " " & nn(ii) & ".NDX " & KEY_NAME & " 作成終了")
                total = total + createResult
            End If
        Next
        create_ndx_ku_new = total
    End Function

    ''' <summary>
    ''' Runs the same loop as create_ndx_ku_new, except that on kusuri or ku_mast tables only
    ''' indexes named with IDCOD or MIDCO are rebuilt. Other indexes there jump to NextIndex, so
    ''' they are neither logged nor counted.
    ''' </summary>
    Private Function create_ndx_ku_new_2(obj As Object) As Integer
        Dim ret, total, createResult As Integer
        Dim strs, KEY_NAME, all_str, table_name As String
        Dim nn() As String
        Dim idx2 As String
        table_name = obj.gettablename
        idx2 = obj.GetIndexname

        ReDim nn(0)
        SplitString(nn, idx2, ",")
        total = 0
        For ii As Integer = 0 To UBound(nn)
            If nn(ii) <> "" Then

                strs = table_name & "のインデックス作成中："
                strs = strs & nn(ii) & ".NDX・・・暫くお待ち下さい"

                If ver_No > 8 Then   '２０１１／１２月 2018/11/22
                    bgWorker.ReportProgress(1, String.Format(strs))
                Else
                    ret = Module3.show_str_V7(strs)  '2018/11/22
                End If

                KEY_NAME = ""
                If InStr(1, table_name, "kusuri") = 1 Or InStr(1, table_name, "ku_mast") = 1 Then 'ku_master.dbf
                    If InStr(1, nn(ii), "IDCOD") > 0 Or InStr(1, nn(ii), "MIDCO") > 0 Then   'ku_mast1.NDX ku_mastbu.NDX
                        KEY_NAME = "KU_ID KU_NCODE KU_SEQ"
                    Else
                        GoTo NextIndex
                    End If
                ElseIf InStr(1, table_name, "logic") = 1 Then
                    If InStr(1, nn(ii), "LOGIC") = 1 Then   'logic_c.dbf
                        KEY_NAME = "LOGIC"
                    ElseIf InStr(1, nn(ii), "TABANE") = 1 Then   'logic_e.dbf
                        KEY_NAME = "TABANELC"
                    End If
                End If
                createResult = 0
                all_str = obj.gettablename
                MakeLogFile(LOG_FILENAME, Now & all_str & " " & nn(ii) & ".NDX " & KEY_NAME & "作成中")
                MakeDebugFile(LOG_FILENAME, "CREATEINDEX START [TABLE:" & table_name & "][INDEX:" & nn(ii) & "][KEYFLD:" & KEY_NAME & "]", 2)
                createResult = obj.CreateIndex(nn(ii) & ".NDX", KEY_NAME)
                MakeDebugFile(LOG_FILENAME, "CREATEINDEX END", 2)
                If createResult <> 0 Then
                    If HideMessage = False Then MsgBox(nn(ii) & "の作成に失敗しました")
                    Call Me.MakeLogFile(LOG_FILENAME, table_name & "の" & nn(ii) & "の作成に失敗しました")
                End If
                MakeLogFile(LOG_FILENAME, Now & all_str & " " & nn(ii) & ".NDX " & KEY_NAME & " 作成終了")
                total = total + createResult
NextIndex:
            End If
        Next
        create_ndx_ku_new_2 = total
    End Function

    ''' <summary>
    ''' Rebuilds each index in NDXs through a new pantb32.CPantbCtrl object, opening each database
    ''' with all of its listed index files and passing the build to create_ndx_core. Returns 0 on
    ''' success, the first nonzero code from create_ndx_core, or FUNC_RET_TIMEOUT when the open or
    ''' the final close times out.
    ''' </summary>
    Private Function create_ndx_ku_2(ByVal NDXs() As ndx) As Integer
        ' Errors from the late-bound calls do not stop execution; the Err.Number check after
        ' CreateObject depends on this.
        On Error Resume Next

        Dim IDX_STR, DBNAME As String
        Dim flg As Boolean
        Dim u, y, i, ret, MADOKU_IN_ID As Integer
        Dim obj As Object
        obj = CreateObject("pantb32.CPantbCtrl")
        ' Error 429 means the COM class could not be created, so the DLL is registered silently
        ' with regsvr32 and creation is tried once more.
        If Err.Number = 429 Then
            ret = Shell("regsvr32 pantb32.dll /s", 2)
            obj = CreateObject("pantb32.CPantbCtrl")
        End If
        IDX_STR = "" : flg = False
        For u = 0 To UBound(NDXs)

            ' MADOKU_IN_ID is 1 for ku_ma tables and 2 for kusur tables, compared without regard
            ' to case. It is not reset for each entry, so any other table keeps the last value
            ' set.
            If InStr(1, NDXs(u).DBName, "ku_ma", CompareMethod.Text) <> 0 Then
                MADOKU_IN_ID = 1
            End If
            If InStr(1, NDXs(u).DBName, "kusur", CompareMethod.Text) <> 0 Then   'u=7
                MADOKU_IN_ID = 2
            End If
            ' A database is reopened only when DBName differs from the previous entry's. Entries
            ' for one database are opened once when they are adjacent; a database that reappears
            ' later is closed and opened again.
            If DBNAME <> NDXs(u).DBName Then flg = False
            If flg = False Then
                IDX_STR = ""
                If u <> 0 Then ret = obj.closeDB()
                ' Collects every NDXNAME in the whole array for this database, so the open call
                ' loads all its index files, e.g. "A.NDX,B.NDX". The current entry guarantees at
                ' least one name.
                For y = 0 To UBound(NDXs)
                    If NDXs(y).DBName = NDXs(u).DBName Then IDX_STR = IDX_STR & NDXs(y).NDXNAME & ","
                Next y
                i = Len(IDX_STR) : IDX_STR = Mid(IDX_STR, 1, i - 1)
                ret = obj.opendb(NDXs(u).DBName, IDX_STR)
                If ret = PANTB_RET_TIMEOUT Then GoTo TimedOut
                flg = True
                DBNAME = NDXs(u).DBName
            End If
            ret = create_ndx_core(obj, NDXs(u).NDXNAME, NDXs(u).KeyName, MADOKU_IN_ID)

            ' The first failing index ends the function with its code, skipping the remaining
            ' entries and the final closeDB.
            If ret <> 0 Then
                create_ndx_ku_2 = ret : Exit Function
            End If
        Next u

        ret = obj.closeDB()
        ' A timeout on the final close returns the same FUNC_RET_TIMEOUT as a timed-out open.
        If ret <> PANTB_RET_TIMEOUT Then
            create_ndx_ku_2 = 0 : Exit Function '正常終了
        Else
TimedOut:
            create_ndx_ku_2 = FUNC_RET_TIMEOUT : Exit Function 'エラー！  2015/07 
        End If

    End Function

End Class
