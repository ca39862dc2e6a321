' Collects helper routines for a form that refreshes master data. GET_MEMORY reports system memory
' as text, and the sort helpers order HENMEIINFO arrays by ku_seq and end period.
' create_ndx_ku_new_kcode rebuilds table indexes through a COM database object. The APPEND_*
' routines keep pairs of comma-separated lists of codes and visit values in step, with the
' dictionaries below blocking duplicate code and visit pairs. The REMOVE variants rebuild those
' lists without entries that match a code and fall inside a period.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Duplicate guard for mode 1 of APPEND_YJ9_LIST, keyed "code+visit"; like the other three
    ''' dictionaries it is late-bound and must already hold an object with Exists, Item and Remove,
    ''' since these methods never create it.
    ''' </summary>
    Private dictTARGET_YJ9_CVISIT As Object
    ''' <summary>
    ''' Mode 2 counterpart of the dictionary above, guarding the _YAKKA YJ lists.
    ''' </summary>
    Private dictTARGET_YJ9_CVISIT_YAKKA As Object
    ''' <summary>
    ''' Mode 1 duplicate guard for the ID-NCODE lists, with keys such as "150-10+5";
    ''' APPEND_IDNCODE_LIST_REMOVE deletes keys from it.
    ''' </summary>
    Private dictTARGET_IDNCODE_CVISIT As Object
    ''' <summary>
    ''' Mode 2 counterpart guarding the _YAKKA ID-NCODE lists.
    ''' </summary>
    Private dictTARGET_IDNCODE_CVISIT_YAKKA As Object

    ''' <summary>
    ''' Converts each byte count to KB with thousands separators; for example, 8589934592 bytes
    ''' becomes "TotalPhys=8,388,608KB". On any error it returns the error description instead of
    ''' raising, so callers always get text.
    ''' </summary>
    Private Function GET_MEMORY() As String
        On Error GoTo L0
        Dim strInfo As String
        Dim ms As MEMORYSTATUS
        strInfo = ""
        GlobalMemoryStatus(ms)
        strInfo = strInfo & "TotalPhys=" & VB.Format(ms.dwTotalPhys / 1024, "#,##0") & "KB"
        strInfo = strInfo & ",AvailPhys=" & VB.Format(ms.dwAvailPhys / 1024, "#,##0") & "KB"
        strInfo = strInfo & ",TotalPageFile=" & VB.Format(ms.dwTotalPageFile / 1024, "#,##0") & "KB"
        strInfo = strInfo & ",AvailPageFile=" & VB.Format(ms.dwAvailPageFile / 1024, "#,##0") & "KB"
        strInfo = strInfo & ",TotalVirtual=" & VB.Format(ms.dwTotalVirtual / 1024, "#,##0") & "KB"
        strInfo = strInfo & ",AvailVirtual=" & VB.Format(ms.dwAvailVirtual / 1024, "#,##0") & "KB"
        Return strInfo
L0:
        Return Err.Description
    End Function

    ''' <summary>
    ''' Bubble sort in ascending order: after pass i1, the last i1 slots hold their final elements,
    ''' so each inner pass stops one slot earlier.
    ''' </summary>
    Private Sub SortHenmeiInfo(ByRef henmeiInfoArr() As HENMEIINFO)
        Dim i1, i2 As Integer
        Dim hi As HENMEIINFO
        Dim iMaxNum As Integer
        iMaxNum = UBound(henmeiInfoArr)
        For i1 = 1 To iMaxNum
            For i2 = 0 To iMaxNum - i1
                ' a pair is swapped when the first has a larger ku_seq, or the same ku_seq and a
                ' later kikanTo, with 0 counted as latest. Arrays of one element are left as is.
                If henmeiInfoArr(i2).ku_seq > henmeiInfoArr(i2 + 1).ku_seq Or (henmeiInfoArr(i2).ku_seq = henmeiInfoArr(i2 + 1).ku_seq And CompareKikanTo(henmeiInfoArr(i2).kikanTo, henmeiInfoArr(i2 + 1).kikanTo) > 0) Then
                    ' The swap goes through the temporary hi, copying field by field with
                    ' CopyHenmeiInfo.
                    CopyHenmeiInfo(hi, henmeiInfoArr(i2))
                    CopyHenmeiInfo(henmeiInfoArr(i2), henmeiInfoArr(i2 + 1))
                    CopyHenmeiInfo(henmeiInfoArr(i2 + 1), hi)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies kikanTo, ku_cc, ku_seq, ku_tanni and bNeedUpdate from hiFrom into hiDest.
    ''' </summary>
    Private Sub CopyHenmeiInfo(ByRef hiDest As HENMEIINFO, ByRef hiFrom As HENMEIINFO)
        hiDest.kikanTo = hiFrom.kikanTo
        hiDest.ku_cc = hiFrom.ku_cc
        hiDest.ku_seq = hiFrom.ku_seq
        hiDest.ku_tanni = hiFrom.ku_tanni
        hiDest.bNeedUpdate = hiFrom.bNeedUpdate
    End Sub
    ''' <summary>
    ''' Returns a sign-style result in which 0 counts as open-ended and sorts after any positive
    ''' value; for example, (20, 0) gives -1 and (30, 20) gives 10. Two zeros, or any negative
    ''' input, give 0.
    ''' </summary>
    Private Function CompareKikanTo(kikan1 As Long, kikan2 As Long) As Integer
        If kikan1 > 0 And kikan2 > 0 Then
            CompareKikanTo = kikan1 - kikan2
        ElseIf kikan1 = 0 And kikan2 > 0 Then
            CompareKikanTo = 1
        ElseIf kikan1 > 0 And kikan2 = 0 Then
            CompareKikanTo = -1
        Else
            CompareKikanTo = 0
        End If
    End Function

    ''' <summary>
    ''' Parses the text as a number, and values above 2147483647 are reduced by 2147483648 before
    ''' the Mod. For example, "131075" gives 131075 Mod 65536 = 3, and "2147483650" gives 2 Mod
    ''' 65536 = 2.
    ''' </summary>
    Private Function KIGEN_TO_FROMSTRING(ByVal ku_kigen As String) As Long
        Dim double_kigen As Double
        Dim long_kigen As Long
        Dim kigen_to As Long
        double_kigen = ku_kigen
        If double_kigen > 2147483647 Then
            long_kigen = double_kigen - 2147483647
            long_kigen = long_kigen - 1
        Else
            long_kigen = double_kigen
        End If
        kigen_to = long_kigen Mod 65536
        Return kigen_to
    End Function


    ''' <summary>
    ''' The table name is the text of ndxName before its first dot, so "KUSURI.NDX" opens table
    ''' "KUSURI". The result is the sum of every CreateIndexEx return code plus the CloseDB return
    ''' code.
    ''' </summary>
    Private Function create_ndx_ku_new_kcode(ByVal dbfName As String, ByVal ndxName As String) As Integer
        Dim i As Integer
        Dim rtn As Integer
        Dim itmp As Integer

        Dim peri1 As Integer
        Dim tableName As String
        Dim targetfile As String
        Dim ostr, hStr As String

        peri1 = InStrRev(ndxName, ".")
        tableName = ndxName.Substring(0, ndxName.IndexOf("."))

        Dim dbobj As Object
        dbobj = CreateObject("pantb32.CPantbCtrl")

        rtn = dbobj.OpenDB(dbfName, tableName)
        targetfile = dbobj.gettablename

        Dim splitndxname() As String
        Dim targetndx As String
        Dim kd_con As String
        targetndx = dbobj.GetIndexname
        ReDim splitndxname(0)
        ' GetIndexname returns comma-separated index names; empty pieces, such as one after a
        ' trailing comma, are skipped below.
        Call SplitString(splitndxname, targetndx, ",")
        rtn = 0
        For i = 0 To UBound(splitndxname)

            If splitndxname(i) <> "" Then
                hStr = targetfile & "のインデックス作成中："
                hStr = hStr & splitndxname(i) & ".NDX" & "・・・暫くお待ち下さい"
                ' The progress text goes to bgWorker when ver_No is above 8 and to show_str_V7
                ' otherwise. It is shown before the filter below, so skipped indexes are still
                ' announced.
                If ver_No > 8 Then
                    bgWorker.ReportProgress(1, String.Format(hStr))
                Else
                    itmp = show_str_V7(hStr)
                End If
                kd_con = ""
                ' For tables whose name starts with "kusuri" or "ku_mast", only indexes whose name
                ' contains KCODE or MKCOD are rebuilt, always on the key "KU_KCODE KU_NCODE".
                ' Other tables rebuild every index with an empty key expression.
                If InStr(1, targetfile, "kusuri") = 1 Or InStr(1, targetfile, "ku_mast") = 1 Then
                    If InStr(1, splitndxname(i), "KCODE") > 0 Or InStr(1, splitndxname(i), "MKCOD") > 0 Then
                        kd_con = "KU_KCODE KU_NCODE"
                    Else
                        Continue For
                    End If
                End If
                itmp = 0
                MakeDebugFile(LOG_FILENAME, "CREATEINDEX START " _
                              & "[TABLE:" & targetfile & "]" _
                              & "[INDEX:" & splitndxname(i) & "]" _
                              & "[KEYFLD:" & kd_con & "]", 2)

                ostr = dbobj.gettablename
                MakeLogFile(LOG_FILENAME, Now() & ostr & " " & splitndxname(i) & ".NDX " & kd_con & " 作成中")

                itmp = dbobj.CreateIndexEx(splitndxname(i) & ".NDX", kd_con, "")

                MakeDebugFile(LOG_FILENAME, "CREATEINDEX END", 2)
                ' A failure is logged and, unless HideMessage is set, shown in a message box; the
                ' loop then continues with the next index.
                If itmp <> 0 Then
                    If Not (HideMessage) Then
                        MsgBox(splitndxname(i) & "の作成に失敗しました")
                    End If
                    MakeLogFile(LOG_FILENAME, targetfile & "の" & splitndxname(i) & "の作成に失敗しました")
                End If
                MakeLogFile(LOG_FILENAME, Now() & ostr & " " & splitndxname(i) & ".NDX " & kd_con & " 作成終了")
                rtn = rtn + itmp


            End If
        Next
        rtn = rtn + dbobj.CloseDB()
        dbobj = Nothing
        MakeLogFile(LOG_FILENAME, Now() & " create_ndx_ku_new_kcode薬処置マスタ　KU_KCODEのインデックス作成 終了")
        create_ndx_ku_new_kcode = rtn

    End Function

    ''' <summary>
    ''' A leading double quote marks a quoted field, so the 12 characters after it are taken and
    ''' trimmed. Input is dropped unless exactly 12 characters remain and the eighth is non-numeric.
    ''' </summary>
    Private Sub APPEND_YJ9_LIST(ByVal YJ12 As String, ByVal mode As Integer)
        Dim wk1 As String
        Dim chk1 As String
        Dim hantei1 As Long
        If Mid(YJ12, 1, 1) = Chr(&H22) Then
            YJ12 = Trim$(Mid$(YJ12, 2, 12))
        End If
        If Len(YJ12) <> 12 Then
            Return
        End If
        If IsNumeric(Mid(YJ12, 8, 1)) Then
            Return
        End If

        wk1 = Mid(YJ12, 1, 9)
        ' Key example: YJ12 "ABCDEFGHIJKL" with visit 5 gives wk1 "ABCDEFGHI" and key
        ' "ABCDEFGHI+5". The same code with a different visit is therefore added again.
        chk1 = Trim(wk1) + "+" + Trim(Str(currentUpdObbeniaRecCvisit))
        If mode = 1 Then
            If dictTARGET_YJ9_CVISIT.exists(chk1) = False Then
                dictTARGET_YJ9_CVISIT.Item(chk1) = chk1
                hantei1 = 0
            Else
                hantei1 = 1
            End If
            If hantei1 = 0 Then
                If Len(TARGET_YJ9_STRING) = 0 Then
                    TARGET_YJ9_STRING = wk1
                    ' The two lists grow in parallel, so the n-th code pairs with the n-th visit.
                    ' Str leaves a leading space on positive visit numbers here, while the
                    ' dictionary key is trimmed.
                    TARGET_YJ9_CVISIT = Str(currentUpdObbeniaRecCvisit)
                Else
                    TARGET_YJ9_STRING = TARGET_YJ9_STRING + "," + wk1
                    TARGET_YJ9_CVISIT = TARGET_YJ9_CVISIT + "," + Str(currentUpdObbeniaRecCvisit)
                End If
            End If
        ElseIf mode = 2 Then
            If dictTARGET_YJ9_CVISIT_YAKKA.exists(chk1) = False Then
                dictTARGET_YJ9_CVISIT_YAKKA.Item(chk1) = chk1
                hantei1 = 0
            Else
                hantei1 = 1
            End If
            If hantei1 = 0 Then
                If Len(TARGET_YJ9_STRING_YAKKA) = 0 Then
                    TARGET_YJ9_STRING_YAKKA = wk1
                    TARGET_YJ9_CVISIT_YAKKA = Str(currentUpdObbeniaRecCvisit)
                Else
                    TARGET_YJ9_STRING_YAKKA = TARGET_YJ9_STRING_YAKKA + "," + wk1
                    TARGET_YJ9_CVISIT_YAKKA = TARGET_YJ9_CVISIT_YAKKA + "," + Str(currentUpdObbeniaRecCvisit)
                End If
            End If
        Else
            MsgBox("関数 APPEND_YJ9_LISTのパラメータmodeは1または2を指定してください")
        End If

    End Sub
    Private Sub APPEND_IDNCODE_LIST(ByVal id_dec As Long, ByVal ncode_dec As Long, ByVal mode As Integer)
        Dim ID_NCODE As String
        Dim chk1 As String
        Dim hantei1 As Long

        ' Only the five listed id values are recorded; any other id returns without changes. The
        ' code text is "id-ncode" in decimal, such as "150-10".
        If (id_dec = 150) Or (id_dec = 151) Or (id_dec = 153) Or (id_dec = 160) Or (id_dec = 161) Then
            ID_NCODE = CStr(id_dec) & "-" & CStr(ncode_dec)
        Else
            Return
        End If
        chk1 = Trim(ID_NCODE) + "+" + Trim(Str(currentUpdObbeniaRecCvisit))
        If mode = 1 Then
            If dictTARGET_IDNCODE_CVISIT.exists(chk1) = False Then
                dictTARGET_IDNCODE_CVISIT.Item(chk1) = chk1
                hantei1 = 0
            Else
                hantei1 = 1
            End If
            If hantei1 = 0 Then
                If Len(TARGET_IDNCODE_STRING) = 0 Then
                    TARGET_IDNCODE_STRING = ID_NCODE
                    TARGET_IDNCODE_CVISIT = Str(currentUpdObbeniaRecCvisit)
                Else
                    TARGET_IDNCODE_STRING = TARGET_IDNCODE_STRING + "," + ID_NCODE
                    TARGET_IDNCODE_CVISIT = TARGET_IDNCODE_CVISIT + "," + Str(currentUpdObbeniaRecCvisit)
                End If
            End If
        ElseIf mode = 2 Then
            If dictTARGET_IDNCODE_CVISIT_YAKKA.exists(chk1) = False Then
                dictTARGET_IDNCODE_CVISIT_YAKKA.Item(chk1) = chk1
                hantei1 = 0
            Else
                hantei1 = 1
            End If
            If hantei1 = 0 Then
                If Len(TARGET_IDNCODE_STRING_YAKKA) = 0 Then
                    TARGET_IDNCODE_STRING_YAKKA = ID_NCODE
                    TARGET_IDNCODE_CVISIT_YAKKA = Str(currentUpdObbeniaRecCvisit)
                Else
                    TARGET_IDNCODE_STRING_YAKKA = TARGET_IDNCODE_STRING_YAKKA + "," + ID_NCODE
                    TARGET_IDNCODE_CVISIT_YAKKA = TARGET_IDNCODE_CVISIT_YAKKA + "," + Str(currentUpdObbeniaRecCvisit)
                End If
            End If
        Else
            MsgBox("関数 APPEND_IDNCODE_LISTのパラメータmodeは1または2を指定してください")
        End If

    End Sub
    ''' <summary>
    ''' Tests the half-open period [kigen_from, kigen_to), where a kigen_to of 0 means no end. For
    ''' example, with from 100 and to 200, a target of 199 is inside, but a target of 200 is
    ''' outside.
    ''' </summary>
    Private Function isDateDuringPeriod(targetdate As Long, kigen_from As Long, kigen_to As Long) As Boolean
        Dim res As Boolean
        res = False
        If targetdate >= kigen_from AndAlso (targetdate < kigen_to Or kigen_to = 0) Then
            res = True
        End If
        isDateDuringPeriod = res
    End Function
    Private Sub APPEND_IDNCODE_LIST_REMOVE(ByVal id_dec As Long, ByVal ncode_dec As Long, ByVal mode As Integer, ByVal kukigen_str As String)
        Dim ID_NCODE As String
        Dim chk1 As String
        Dim member1(), member2(), member5(), member6() As String
        Dim member3, member4 As String
        Dim yjlp As Long
        Dim iDateval As Long
        Dim iKigenFromVal, iKigenToVal As Long
        If (id_dec = 150) Or (id_dec = 151) Or (id_dec = 153) Or (id_dec = 160) Or (id_dec = 161) Then
            ID_NCODE = CStr(id_dec) & "-" & CStr(ncode_dec)
        Else
            Return
        End If
        ' The dictionary key is removed only for the current visit, but the list rebuild below can
        ' drop entries from other visits as well.
        chk1 = Trim(ID_NCODE) + "+" + Trim(Str(currentUpdObbeniaRecCvisit))
        ReDim member1(0)
        ReDim member5(0)
        ReDim member2(0)
        ReDim member6(0)
        ' Both period limits come from the same kukigen_str value through henkanfunction.
        iKigenFromVal = henkanfunction.KIGEN_FROM_NEW2(CDbl(kukigen_str))
        iKigenToVal = henkanfunction.KIGEN_TO_NEW2(CDbl(kukigen_str))

        If mode = 1 Then
            If dictTARGET_IDNCODE_CVISIT.Exists(chk1) = True Then
                dictTARGET_IDNCODE_CVISIT.Remove(chk1)
            End If
            Call SplitString(member1, TARGET_IDNCODE_STRING, ",")
            Call SplitString(member2, TARGET_IDNCODE_CVISIT, ",")
            For yjlp = 0 To UBound(member1)
                ' Characters 1–4, 6–7 and 9–10 of CT_D's text are joined and then stored as a
                ' number, so text shaped yyyy/mm/dd becomes yyyymmdd for the period test.
                iDateval = Mid(henkanfunction.CT_D(member2(yjlp)), 1, 4) + Mid(henkanfunction.CT_D(member2(yjlp)), 6, 2) + Mid(henkanfunction.CT_D(member2(yjlp)), 9, 2)
                ' An entry is dropped, and logged, only when both its code matches and its visit
                ' date is inside the period. Every other entry is appended to member3 and member4
                ' in its original order, which keeps the two lists paired.
                If member1(yjlp) = ID_NCODE And isDateDuringPeriod(iDateval, iKigenFromVal, iKigenToVal) Then
                    MakeLogFile(LOG_FILENAME, "[IDNCODE_STRIG_REMOVE]" + member1(yjlp) + "/" + member2(yjlp))
                Else
                    If Len(member3) = 0 Then
                        member3 = member1(yjlp)
                        member4 = member2(yjlp)
                    Else
                        member3 = member3 & "," & member1(yjlp)
                        member4 = member4 & "," & member2(yjlp)
                    End If
                End If
            Next
            ' If every entry was dropped, member3 and member4 were never assigned, so both lists
            ' end up empty.
            TARGET_IDNCODE_STRING = member3
            TARGET_IDNCODE_CVISIT = member4
        ElseIf mode = 2 Then
            If dictTARGET_IDNCODE_CVISIT_YAKKA.Exists(chk1) = True Then
                dictTARGET_IDNCODE_CVISIT_YAKKA.Remove(chk1)
            End If
            Call SplitString(member5, TARGET_IDNCODE_STRING_YAKKA, ",")
            Call SplitString(member6, TARGET_IDNCODE_CVISIT_YAKKA, ",")
            For yjlp = 0 To UBound(member5)
                iDateval = Mid(henkanfunction.CT_D(member6(yjlp)), 1, 4) + Mid(henkanfunction.CT_D(member6(yjlp)), 6, 2) + Mid(henkanfunction.CT_D(member6(yjlp)), 9, 2)
                If member5(yjlp) = ID_NCODE And isDateDuringPeriod(iDateval, iKigenFromVal, iKigenToVal) Then
                    MakeLogFile(LOG_FILENAME, "[IDNCODE_STRIG_REMOVE]" + member5(yjlp) + "/" + member6(yjlp))
                Else
                    If Len(member3) = 0 Then
                        member3 = member5(yjlp)
                        member4 = member6(yjlp)
                    Else
                        member3 = member3 & "," & member5(yjlp)
                        member4 = member4 & "," & member6(yjlp)
                    End If
                End If
            Next
            TARGET_IDNCODE_STRING_YAKKA = member3
            TARGET_IDNCODE_CVISIT_YAKKA = member4

        Else
            MsgBox("関数 APPEND_IDNCODE_LISTのパラメータmodeは1または2を指定してください")
        End If

    End Sub
    Private Sub APPEND_IDNCODE_LIST_WRAP(ByVal fieldmode As String, ByVal fieldstr As String, ByVal mode As Integer)
        Dim id_dec As Long
        Dim ncode_dec As Long
        Call GET_ID_NCODE_FROM_MASTER(fieldstr, id_dec, ncode_dec, fieldmode)
        Call APPEND_IDNCODE_LIST(id_dec, ncode_dec, mode)
    End Sub
    ''' <summary>
    ''' Characters 3–4 of ID3_NCODE are read as a hex id and characters 5–8 as a hex ncode. For
    ''' example, "xx96000A" gives id 150 and ncode 10, recorded as "150-10".
    ''' </summary>
    Private Sub APPEND_IDNCODE_LIST_WRAP2(ByVal ID3_NCODE As String, ByVal mode As Integer)
        Dim wkstr As String
        Dim wk_id_long As Long
        Dim wk_ncode_long As Long

        wkstr = "&H" + Mid(ID3_NCODE, 3, 2) + "&"
        wk_id_long = Val(wkstr)
        wkstr = "&H" + Mid(ID3_NCODE, 5, 4) + "&"
        wk_ncode_long = Val(wkstr)
        APPEND_IDNCODE_LIST(wk_id_long, wk_ncode_long, mode)

    End Sub
    Private Sub APPEND_IDNCODE_LIST_WRAP2_REMOVE(ByVal id3_ncode As String, ByVal mode As Integer, ByVal kukigen_str As String)
        Dim wkstr As String
        Dim wk_id_long As Long
        Dim wk_ncode_long As Long

        wkstr = "&H" + Mid(id3_ncode, 3, 2) + "&"
        wk_id_long = Val(wkstr)
        wkstr = "&H" + Mid(id3_ncode, 5, 4) + "&"
        wk_ncode_long = Val(wkstr)
        APPEND_IDNCODE_LIST_REMOVE(wk_id_long, wk_ncode_long, mode, kukigen_str)

    End Sub
    ''' <summary>
    ''' KU_ID is read as hex text through Hex2Lng, while KU_NCODE is converted straight from decimal
    ''' text.
    ''' </summary>
    Private Sub GET_ID_NCODE_FROM_MASTER(ByVal fieldstr As String, ByRef id_dec As Long, ByRef ncode_dec As Long, ByVal fieldmode As String)
        Dim id_str As String
        Dim ncode_str As String
        id_str = ""
        ncode_str = ""
        id_str = GetMasterTagData(fieldmode, fieldstr, "KU_ID", 1)
        ncode_str = GetMasterTagData(fieldmode, fieldstr, "KU_NCODE", 1)
        id_dec = henkanfunction.Hex2Lng(id_str)
        ncode_dec = ncode_str
    End Sub

    ''' <summary>
    ''' Each grid starts 10 pixels to the right of its label, and its width is the form width minus
    ''' the label width minus 120, so it stretches as the form resizes.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DataGridViewExcel.Left = lbSheetName.Right + 10
        DataGridViewExcel.Width = Me.Width - lbSheetName.Width - 120

        BDataGridViewExcel.Left = BlbSheetName.Right + 10
        BDataGridViewExcel.Width = Me.Width - BlbSheetName.Width - 120
    End Sub

End Class
