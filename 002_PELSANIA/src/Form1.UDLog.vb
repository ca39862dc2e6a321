' Tracks which sheet names already exist as KU_NAME records in a database table reached through a
' late-bound table object, and adds or updates those records. ReadWrite_UDLog stores hits in the
' index arrays sh_hit_in_db or sh_hit_in_db_kumas, picked by M_I. ReadWrite_NewUDLogALL stores
' them in the dictionary sh_hit_in_db_all, keyed by table name and sheet name joined with "*".
' Both read the table one buffer at a time: Select(1) first, then Select(2) while isBufferFull
' stays True, walking each buffer with MoveTop, GetFields and MoveNext. rwMode 2 only reads the
' cache, so a scanning call with mode 0 or 1 must fill it first.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns whether sh(s_no) has a KU_NAME record. rwMode 2 reads the cached flag, 0 rebuilds
    ''' every flag while scanning, 1 scans and appends the name if it is missing, and -1 rewrites
    ''' KU_YOMI on every record it reads.
    ''' </summary>
    Private Function ReadWrite_UDLog(ByVal s_no As Integer, ByVal M_I As Integer, ByVal obj As Object, ByVal rwMode As Integer) As Boolean

        Dim recCount As Integer
        Dim i As Integer
        ReadWrite_UDLog = False

        ' Mode 2 touches no database and reads sh_hit_in_db(s_no) or sh_hit_in_db_kumas(s_no). It
        ' is False for an M_I other than 1 or 2.
        If rwMode = 2 Then
            If M_I = 2 Then
                If sh_hit_in_db(s_no) = 1 Then
                    ReadWrite_UDLog = True
                End If
            ElseIf M_I = 1 Then
                If sh_hit_in_db_kumas(s_no) = 1 Then
                    ReadWrite_UDLog = True
                End If
            End If

        ElseIf rwMode = 1 Or rwMode = 0 Or rwMode = -1 Then

            ' Mode -1 starts from True so that only a failed write turns it False.
            If rwMode = -1 Then
                ReadWrite_UDLog = True
            End If

            Dim bufOff As Integer
            Dim tagData As String
            Dim ret As Integer

            Dim StrBuf As String
            Dim k_name As String

            ' Mode 0 resizes the flag array to match sh and clears it, so names dropped from the
            ' table do not keep old hits; index 0 is left unused.
            If rwMode = 0 Then
                If M_I = 2 Then
                    ReDim sh_hit_in_db(UBound(sh))
                    For j As Integer = 1 To UBound(sh)
                        sh_hit_in_db(j) = 0
                    Next j
                ElseIf M_I = 1 Then
                    ReDim sh_hit_in_db_kumas(UBound(sh))
                    For j As Integer = 1 To UBound(sh)
                        sh_hit_in_db_kumas(j) = 0
                    Next j
                End If
            End If

            tagData = "0x00000100"

            bufOff = CInt(obj.setkeyvalueandkeylength(tagData, 4))

            i = 1
            Do
                ' The first pass selects with 1 and later passes with 2, which continues from a
                ' full buffer; a zero record count ends the scan.
                recCount = CInt(obj.Select(i))
                ret = obj.MoveTop

                If recCount = 0 Then Exit Do
                For j As Integer = 1 To CInt(obj.getrecordnuminbuf)
                    StrBuf = obj.GetFields()
                    k_name = Trim(GetMasterTagData("getstr", StrBuf, "KU_NAME", 0))

                    If rwMode = 0 Then
                        For kxx As Integer = 1 To UBound(sh)
                            ' Records whose text starts with "*" never count as hits. In mode 0,
                            ' every sheet name present in the table gets its flag set, not only
                            ' s_no.
                            If Not (Mid(StrBuf, 1, 1) = "*") And (k_name = sh(kxx)) Then
                                If M_I = 2 Then
                                    sh_hit_in_db(kxx) = 1
                                ElseIf M_I = 1 Then
                                    sh_hit_in_db_kumas(kxx) = 1
                                End If
                            End If
                        Next kxx
                    End If

                    ' A hit for the requested sheet sets the result and its cache flag in every
                    ' scanning mode.
                    If Not (Mid(StrBuf, 1, 1) = "*") And (k_name = sh(s_no)) Then

                        ReadWrite_UDLog = True
                        If M_I = 2 Then
                            sh_hit_in_db(s_no) = 1
                        ElseIf M_I = 1 Then
                            sh_hit_in_db_kumas(s_no) = 1
                        End If

                    End If

                    If rwMode = -1 Then
                        StrBuf = "KU_YOMI ""んんん"""
                        ret = CInt(obj.SetFields(StrBuf))
                        bufOff = CInt(obj.StoreToDB(1))

                        ' The result turns False when either SetFields or StoreToDB returns
                        ' nonzero.
                        If ret <> 0 Or bufOff <> 0 Then
                            ReadWrite_UDLog = False
                        End If
                    End If

                    obj.MoveNext()
                Next j

                ' The loop runs again only when the buffer came back full, meaning more records
                ' may follow.
                If obj.isBufferFull = True Then
                    i = 2
                End If

            Loop While obj.isBufferFull <> False

            ' Mode 1 appends a record only when the scan found no live record for sh(s_no).
            If ReadWrite_UDLog = False And rwMode = 1 Then
                i = obj.Add()                               'バッファに書込みレコードを追加（末尾へ）
                ' New records get KU_NCODE 1, unlike ReadWrite_NewUDLogALL, which writes its
                ' search code there.
                StrBuf = "KU_ID 0x00,KU_NCODE 1,KU_NAME """ + sh(s_no) + """,KU_YOMI ""んんん"",KU_SEQ 0x00"
                ret = CInt(obj.SetFields(StrBuf))
                bufOff = CInt(obj.StoreToDB(0))

                If (i = 0) And (ret = 0) And (bufOff = 0) Then ReadWrite_UDLog = True               'Add成功　かつ　SetFields成功　かつ　StoreToDB成功

            End If
        End If
    End Function

    ''' <summary>
    ''' Dictionary-based version that works per table. rwMode 2 checks the cache, 0 searches and
    ''' caches, and 1 also writes the sheet name into the table. It returns True when the name is
    ''' present or written, and also on any -2 or -5 error.
    ''' </summary>
    Private Function ReadWrite_NewUDLogALL(ByVal strSheetName As String, ByVal M_I As Integer, ByVal pantbObj As Object, ByVal rwMode As Integer) As Boolean

        ErrStr = "ReadWrite_NewUDLogALL"

        Dim recCount As Long
        Dim retCode As Integer = 0
        Dim tagData As String

        Dim k_name As String

        Const CONST_EQUAL As Integer = 2

        Dim bufOff As Integer
        Dim ret1, ret2, ret3 As Integer
        Dim getData As String
        Dim setData As String

        Dim k_fieldinfo As String
        Dim tbl_name As String
        Dim key_name As String
        Dim k_fld_cnt As Integer
        Dim k_name_len As Integer
        Dim pStrBuf As String
        Dim spritStrBuf() As String

        Dim i As Long
        Dim s_no As Integer

        tbl_name = pantbObj.gettablename()
        k_fieldinfo = pantbObj.getFieldInfo()

        ' Builds the cache key, for example table "T" and sheet "S1" give "T*S1". The split at
        ' next_set depends on this layout.
        key_name = tbl_name & "*" & strSheetName

        ' Reads the declared KU_NAME length from the field info. The digits start 10 characters
        ' after the start of "KU_NAME" and run up to the next comma.
        k_fld_cnt = InStr(1, k_fieldinfo, "KU_NAME")
        bufOff = InStr(k_fld_cnt + 10, k_fieldinfo, ",")
        k_name_len = CInt(Mid(k_fieldinfo, k_fld_cnt + 10, bufOff - k_fld_cnt - 10))

        ' retCode -1 becomes True through CBool at the end, and 0 becomes False.
        If rwMode = 2 Then                                                                                      '検索　比較モード
            If sh_hit_in_db_all.ContainsKey(key_name) Then
                retCode = -1
            End If

        ElseIf rwMode = 1 Or rwMode = 0 Then                                                                     '検索＋書き込み、検索　条件モード

            i = CONST_EQUAL
            ReDim spritStrBuf(0)

            ' Only a sheet not yet cached triggers a search. Every name the search returns is
            ' cached under the table prefix, with duplicates skipped.
            If Not sh_hit_in_db_all.ContainsKey(key_name) Then

                retCode = SearchUDLogInDB(pantbObj, spritStrBuf, strSheetName, i, k_name_len)
                If retCode = -5 Then
                    GoTo errset
                End If

                For xx As Long = 0 To UBound(spritStrBuf)
                    pStrBuf = tbl_name & "*" & spritStrBuf(xx)

                    If Not sh_hit_in_db_all.ContainsKey(pStrBuf) Then
                        sh_hit_in_db_all.Add(pStrBuf, pStrBuf)
                    End If
                Next xx
            Else
                retCode = -1
            End If

            ' Writing happens only when the search returned 0 and the sheet was not already
            ' cached.
            If (retCode = 0) And (rwMode = 1) Then
                bufOff = Len(Hex(i))

                ' Pads the hex value of i to four digits, for example i = 2 gives "0x000002", used
                ' as a 3-byte key.
                tagData = "0x00" + CStr(Hex(i).PadLeft(4, "0"c))

                ret1 = pantbObj.SetKeyValueAndKeyLength(tagData, 3)
                If ret1 = -2 Then GoTo errset

                s_no = 1
                recCount = 0

                Do
                    recCount = pantbObj.Select(s_no)
                    If recCount = -2 Then GoTo errset

                    ret2 = pantbObj.MoveTop
                    If ret2 = -2 Then GoTo errset

                    ' An empty selection means no record has this key, so a new one is added with
                    ' KU_NCODE i and the key is cached once the write succeeds.
                    If recCount = 0 Then

                        setData = "KU_ID 0x00,KU_NCODE " + CStr(i) + ",KU_NAME """ + strSheetName + """,KU_YOMI ""んんん"",KU_SEQ 0x00"

                        ret1 = pantbObj.Add()                               'バッファに書込みレコードを追加（末尾へ）
                        If ret1 = -2 Then GoTo errset

                        ret2 = pantbObj.SetFields(setData)
                        If ret2 = -2 Then GoTo errset

                        ret3 = pantbObj.StoreToDB(0)
                        If ret3 = -2 Then GoTo errset

                        If (ret1 = 0 And ret2 = 0 And ret3 = 0) Then           'Add成功　かつ　SetFields成功　かつ　StoreToDB成功

                            retCode = -1
                            If Not sh_hit_in_db_all.ContainsKey(key_name) Then
                                sh_hit_in_db_all.Add(key_name, key_name)
                            End If

                        End If

                        Exit Do

                    End If

                    k_name = ""
                    For cnt As Long = 1 To CLng(pantbObj.getrecordnuminbuf)
                        getData = pantbObj.GetFields()
                        k_name = Trim(GetMasterTagData("getstr", getData, "KU_NAME", 0))
                        ' If i is above 1, the first record whose current name plus "\" plus the
                        ' sheet name still fits the field length (counted by LenMbcs) takes the
                        ' sheet name appended.
                        If (i > 1) And (LenMbcs(k_name & "\" & strSheetName) <= k_name_len) Then

                            setData = "KU_NAME """ + k_name + "\" + strSheetName + """"

                            ret1 = pantbObj.SetFields(setData)
                            If ret1 = -2 Then GoTo errset

                            If ret1 = 0 Then
                                ret2 = pantbObj.StoreToDB(1)
                                If ret2 = -2 Then GoTo errset
                            End If

                            If ((ret1 = 0) And (ret2 = 0)) Then         'SetFields成功　かつ　StoreToDB成功

                                retCode = -1
                                If Not sh_hit_in_db_all.ContainsKey(key_name) Then
                                    sh_hit_in_db_all.Add(key_name, key_name)
                                End If

                            End If

                            ' After one append attempt, successful or not, the method leaves both
                            ' loops and does not look at further records.
                            GoTo next_set
                        End If

                        pantbObj.MoveNext()
                    Next

                    ' Asks for the next buffer only when the current one was full.
                    If pantbObj.isBufferFull = True Then
                        s_no = 2
                    End If
                Loop While pantbObj.isBufferFull <> False
            End If
        End If
next_set:

        ' For a search in mode 0 with M_I 1, every cached table/sheet pair is passed to
        ' SETSHEETINFO, including pairs cached by earlier calls.
        If rwMode = 0 And M_I = 1 Then

            For Each sheetval As String In sh_hit_in_db_all.Keys
                ' Index 0 is the table name and index 1 is the sheet name, following the key built
                ' above.
                spritStrBuf = sheetval.Split(New Char() {"*"c})
                SETSHEETINFO(spritStrBuf(1), spritStrBuf(0), True, 0)
            Next sheetval

        End If

        ' Any other nonzero code from SearchUDLogInDB also gives True.
        Return CBool(retCode)
' Every -2 result from the table object, and -5 from the search, jumps here.
errset:
        Return True     '排他エラーの場合、書き込み作業が終わっていないので
                        '本関数をCheck関数の判定に用いる場合は、エラー発生時も上記処理をすることでデータありと判断する。
    End Function

End Class
