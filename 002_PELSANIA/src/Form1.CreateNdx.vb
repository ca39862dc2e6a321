' Rebuilds the index files of the drug master tables and of the logic code master through the
' late-bound "pantb32.CPantbCtrl" COM object. create_ndx_ku first indexes ku_maste.dbf and every
' extra ku_mast* file named in kumasDbfList, then kusuri.dbf and every extra kusuri* file named in
' kusuriDbfList. create_ndx_logic does the same for logic.dbf. Both hand each index to
' create_ndx_core, which reports progress, calls CreateIndexEx and returns its status, and callers
' add these statuses. For each file the order is opendb, then the indexes, then CloseDB.
' GetTagData and check_ku_flag read values out of tagged field text.
Option Explicit On

Imports PELSANIA.Form_Com
Imports System.Data.OleDb
Imports PELSANIA.DrRece_Common
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'ADD START 2009.09.29
    'ADD E N D 2009.09.29

    '***************************************************************
    ' 機能 : 薬剤マスタインデックス作成
    ' 引数 : bOnlyKeyndx     キーインデックスのみの場合は「True」
    '                        それ以外は「False」
    ' 戻値 : 0      作成成功
    '        -5     タイムアウトエラー
    '        負     その他のエラー
    ' 機能説明 : 
    ' 備考 : 
    '***************************************************************
    Private Function create_ndx_ku(ByVal bOnlyKeyndx As Boolean) As Integer
        Dim sts1 As Object
        Dim sts2 As Object
        Dim CpObj1 As Object
        Dim CpObj2 As Object
        Dim chk_date1 As String
        Dim chk_date2 As String
        '----> #### 2011.03.15 UPD START FOR VER.7 ########################################
        Dim strMidco() As String
        Dim strIdco() As String
        '<----- #### 2011.03.15 UPD E N D FOR VER.7 #######################################
        Dim dummy As Object
        ' Collects the summed index statuses of ku_maste.dbf and the ku_mast* copies; the kusuri
        ' side adds its statuses to sts2 instead.
        Dim stsNdx As Integer
        ' Holds the object whose database is open at that moment, so OtherError knows whether
        ' there is a database to close.
        Dim CpOpen As Object

        Call MakeLogFile(LOG_FILENAME, Now + " START CREATE_NDX_KU")

        '----> V714 INS START
        On Error Resume Next
        ' Error 429 means the COM class could not be created. The DLL is registered silently and
        ' creation is tried once more. If it still fails, CpObj1 stays Nothing and the first call
        ' under OtherError jumps to the -1 path.
        CpObj1 = CreateObject("pantb32.CPantbCtrl") 'V6
        If Err.Number = 429 Then
            dummy = Shell("regsvr32 pantb32.dll /s", AppWinStyle.MinimizedFocus, False)
            CpObj1 = CreateObject("pantb32.CPantbCtrl")
        End If
        ' Restores normal error raising, so only the creation step above runs under Resume Next.
        On Error GoTo 0
        '<---- V714 INS E N D

        On Error GoTo OtherError
        ' The index file names are passed as one comma-separated string, and the status tells
        ' whether the table could be opened.
        sts1 = CpObj1.opendb("ku_maste.dbf", "KUMIDCOD.NDX" & "," & _
                                                    "KUMIDYOM.NDX" & "," & _
                                                    "KUMYOMI.NDX" & "," & _
                                                    "KUMKCODE.NDX" & "," & _
                                                    "KUMMKUBU.NDX")

        If sts1 = PANTB_RET_TIMEOUT Then
            GoTo TimedOut
        End If

        ' Any other nonzero status skips the indexes of this table and leaves that status in sts1.
        If sts1 = 0 Then
            CpOpen = CpObj1
            ' The two key indexes are always rebuilt; the other three only when bOnlyKeyndx is
            ' False. Statuses are added, so one nonzero index result makes the total nonzero.
            sts1 = sts1 + Me.create_ndx_core(CpObj1, "KUMIDCOD.NDX", "KU_ID KU_NCODE KU_SEQ", 1)
            sts1 = sts1 + Me.create_ndx_core(CpObj1, "KUMKCODE.NDX", "KU_KCODE KU_NCODE", 1)
            If bOnlyKeyndx <> True Then
                sts1 = sts1 + Me.create_ndx_core(CpObj1, "KUMIDYOM.NDX", "KU_ID KU_YOMI KU_NCODE", 1)
                sts1 = sts1 + Me.create_ndx_core(CpObj1, "KUMYOMI.NDX", "KU_YOMI KU_NCODE", 1)
                sts1 = sts1 + Me.create_ndx_core(CpObj1, "KUMMKUBU.NDX", "KU_MKUBUN KU_NCODE", 1)
            End If
            stsNdx = stsNdx + sts1
            ' Cleared before CloseDB, so an error raised by CloseDB itself does not make the
            ' handler close the table again.
            CpOpen = Nothing
            sts1 = CpObj1.CloseDB()
            If sts1 = PANTB_RET_TIMEOUT Then
                GoTo TimedOut
            End If
        End If


        ' Each extra ku_mast* file gets the same five index layouts as ku_maste.dbf, under file
        ' names built from its own suffix.
        For Each strCopy As String In kumasDbfList
            If strCopy.ToLower = "ku_maste.dbf" Then
                Continue For
            End If

            If strCopy.ToLower.StartsWith("ku_mast") = False Then
                Continue For
            End If
            ' The suffix lies between the 7-character "ku_mast" prefix and the first dot. For
            ' example "ku_mast05.dbf" gives "05", so the first index becomes "KU05MIDCO.NDX". A
            ' name with no dot makes Substring throw, which leads to OtherError.
            chk_date1 = strCopy.Substring(7, strCopy.IndexOf(".") - 7)

            '----> INSERT START V7
            strMidco = New String() {"KU" & chk_date1 & "MIDCO.NDX", "KU" & chk_date1 & "MIDYO.NDX", "KU" & chk_date1 & "MYOMI.NDX", "KU" & chk_date1 & "MKCOD.NDX", "KU" & chk_date1 & "MMKUB.NDX"}


            ' Array order is MIDCO, MIDYO, MYOMI, MKCOD, MMKUB, so elements 0 and 3 are the key
            ' indexes used below.
            sts1 = CpObj1.opendb(strCopy, strMidco(0) & "," & strMidco(1) & "," & strMidco(2) & "," & strMidco(3) & "," & strMidco(4))
            '<---- INSERT E N D V7

            If sts1 = PANTB_RET_TIMEOUT Then
                GoTo TimedOut
            End If

            If sts1 = 0 Then

                CpOpen = CpObj1
                sts1 = sts1 + Me.create_ndx_core(CpObj1, strMidco(0), "KU_ID KU_NCODE KU_SEQ", 1)        'V7
                sts1 = sts1 + Me.create_ndx_core(CpObj1, strMidco(3), "KU_KCODE KU_NCODE", 1)        'V7
                If bOnlyKeyndx <> True Then
                    sts1 = sts1 + Me.create_ndx_core(CpObj1, strMidco(1), "KU_ID KU_YOMI KU_NCODE", 1)
                    sts1 = sts1 + Me.create_ndx_core(CpObj1, strMidco(2), "KU_YOMI KU_NCODE", 1)
                    sts1 = sts1 + Me.create_ndx_core(CpObj1, strMidco(4), "KU_MKUBUN KU_NCODE", 1)
                End If
                stsNdx = stsNdx + sts1
                CpOpen = Nothing
                sts1 = CpObj1.CloseDB()
                If sts1 = PANTB_RET_TIMEOUT Then
                    GoTo TimedOut
                End If
            End If

        Next
        ' Emptied after processing, so a later call only handles files added to the list after
        ' this one.
        kumasDbfList.Clear()

        CpObj1 = Nothing
        ' Created without the error 429 retry used for CpObj1; a creation failure here goes to
        ' OtherError.
        CpObj2 = CreateObject("pantb32.CPantbCtrl")


        ';小マスタの処理

        ';ku_flag 追加に伴いDROもku_maste同様に処理する 2001/12/02
        sts2 = CpObj2.opendb("kusuri.dbf", _
                                "KU_IDCOD.NDX" & "," & _
                                "KU_IDYOM.NDX" & "," & _
                                "KU_YOMI.NDX" & "," & _
                                "KUTABA.NDX" & "," & _
                                "KU_KCODE.NDX" & "," & _
                                "KU_DCODE.NDX" & "," & _
                                "KU_MKUBU.NDX")
        If sts2 = PANTB_RET_TIMEOUT Then
            GoTo TimedOut
        End If

        If sts2 = 0 Then

            CpOpen = CpObj2
            sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_IDCOD.NDX", "KU_ID KU_NCODE KU_SEQ", 2)
            sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_KCODE.NDX", "KU_KCODE KU_NCODE", 2)
            If bOnlyKeyndx <> True Then
                sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_IDYOM.NDX", "KU_ID KU_YOMI KU_NCODE", 2)
                sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_YOMI.NDX", "KU_YOMI KU_NCODE", 2)
                ' KUTABA is keyed only on KU_LOGIC2 and exists only for the kusuri tables.
                sts2 = sts2 + Me.create_ndx_core(CpObj2, "KUTABA.NDX", "KU_LOGIC2", 2)

                sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_DCODE.NDX", "KU_DCODE KU_NCODE", 2)
                sts2 = sts2 + Me.create_ndx_core(CpObj2, "KU_MKUBU.NDX", "KU_MKUBUN KU_NCODE", 2)
            End If
            stsNdx = stsNdx + sts2
            CpOpen = Nothing
            sts2 = CpObj2.CloseDB()
            If sts2 = PANTB_RET_TIMEOUT Then
                GoTo TimedOut
            End If
        End If

        For Each strCopy As String In kusuriDbfList
            If strCopy.ToLower = "kusuri.dbf" Then
                Continue For
            End If

            If strCopy.ToLower.StartsWith("kusuri") = False Then
                Continue For
            End If
            ' Here the prefix "kusuri" has 6 characters, so "kusuri05.dbf" gives "05" and index
            ' names such as "KU05IDCOD.NDX".
            chk_date2 = strCopy.Substring(6, strCopy.IndexOf(".") - 6)

            '----> INSERT START V7
            strIdco = New String() {"KU" & chk_date2 & "IDCOD.NDX", "KU" & chk_date2 & "IDYOM.NDX", "KU" & chk_date2 & "YOMI.NDX", "KU" & chk_date2 & "TABA.NDX", "KU" & chk_date2 & "KCODE.NDX", "KU" & chk_date2 & "DCODE.NDX", "KU" & chk_date2 & "MKUBU.NDX"}

            ' Elements 0 and 4 (IDCOD, KCODE) are the key indexes; the others follow the
            ' kusuri.dbf layout.
            sts1 = CpObj2.opendb(strCopy, strIdco(0) & "," & _
                                                        strIdco(1) & "," & _
                                                        strIdco(2) & "," & _
                                                        strIdco(3) & "," & _
                                                        strIdco(4) & "," & _
                                                        strIdco(5) & "," & _
                                                        strIdco(6))
            '<---- INSERT E N D V7

            If sts1 = PANTB_RET_TIMEOUT Then
                GoTo TimedOut
            End If

            ' In this loop opendb and CloseDB statuses go to sts1, and the index statuses are
            ' added onto sts2.
            If sts1 = 0 Then

                '----> MOD START V7
                CpOpen = CpObj2
                sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(0), "KU_ID KU_NCODE KU_SEQ", 2)
                sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(4), "KU_KCODE KU_NCODE", 2)

                If bOnlyKeyndx <> True Then
                    sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(1), "KU_ID KU_YOMI KU_NCODE", 2)
                    sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(2), "KU_YOMI KU_NCODE", 2)
                    sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(3), "KU_LOGIC2", 2)
                    sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(5), "KU_DCODE KU_NCODE", 2)
                    sts2 = sts2 + Me.create_ndx_core(CpObj2, strIdco(6), "KU_MKUBUN KU_NCODE", 2)
                End If
                '<---- MOD E N D V7

                CpOpen = Nothing
                sts1 = CpObj2.CloseDB()
                If sts1 = PANTB_RET_TIMEOUT Then
                    GoTo TimedOut
                End If
            End If

        Next
        ' Emptied for the same reason as kumasDbfList.
        kusuriDbfList.Clear()
        CpObj2 = Nothing


        ' The result is the last open or close status in sts1 plus sts2 plus the index results kept
        ' in stsNdx. A timeout has already left through TimedOut.
        create_ndx_ku = sts1 + sts2 + stsNdx

        GoTo Finished
TimedOut:
        ' FUNC_RET_TIMEOUT replaces any status gathered so far.
        create_ndx_ku = FUNC_RET_TIMEOUT
        Call MakeLogFile(LOG_FILENAME, Now + " END CREATE_NDX_KU　ERR_TIMEOUT")
        Exit Function
' Reached from any runtime error after On Error GoTo OtherError.
OtherError:
        create_ndx_ku = -1
        If CpOpen IsNot Nothing Then
            ' Resets the active error state inside the handler so a new On Error can take effect.
            ' Resume Next then keeps a failing CloseDB from raising out of the function.
            On Error GoTo -1
            On Error Resume Next
            CpOpen.CloseDB()
        End If
        Call MakeLogFile(LOG_FILENAME, Now + " END CREATE_NDX_KU　ERR_OTHERS")
        Exit Function
Finished:

        Call MakeLogFile(LOG_FILENAME, Now + " END CREATE_NDX_KU")
    End Function

    '***************************************************************
    ' 機能 : レセプトマスタインデックス作成
    ' 引数 : なし
    ' 戻値 : 0      作成成功
    '        -5     タイムアウトエラー
    '        負     その他のエラー
    ' 機能説明 : 
    ' 備考 : 
    '***************************************************************
    Private Function create_ndx_logic() As Integer
        '----> V714 INS START
        Dim sts As Object
        Dim CpObj As Object
        '<---- V714 INS E N D

        CpObj = CreateObject("pantb32.CPantbCtrl")
        ' No error handler is active here, so a COM failure raises to the caller.
        sts = CpObj.opendb("logic.dbf", _
                           "LOGIC.NDX" & "," & _
                           "TABANE.NDX")
        ' A timeout returns at once without building any index.
        If sts = PANTB_RET_TIMEOUT Then
            create_ndx_logic = FUNC_RET_TIMEOUT
            Exit Function
        End If

        ' A nonzero, non-timeout open status is returned unchanged as the result.
        If sts = 0 Then
            sts = sts + Me.create_ndx_core(CpObj, "LOGIC.NDX", "LOGIC", 3)
            sts = sts + Me.create_ndx_core(CpObj, "TABANE.NDX", "TABANELC", 3)
            ' The status returned is the index results plus the status of closeDB.
            sts = sts + CpObj.closeDB()
        End If

        CpObj = Nothing
        create_ndx_logic = sts

    End Function

    '***************************************************************
    ' 機能 : インデックス作成
    ' 引数 : ObjMas      マスタオブジェクト
    '        strNdx      作成するインデックス名
    '        strKeyFld   インデックスキーフィールド
    '        ZEN_SYOU_LO     1 = 全件マスタ
    '                        2 = 小マスタ
    '                        3 = 論理コードマスタ
    ' 戻値 : 0      作成成功
    '        負     エラー
    ' 機能説明 : 
    ' 備考 : 
    '***************************************************************
    Private Function create_ndx_core(ByVal ObjMas As Object, ByVal strNdx As String, _
                         ByVal strKeyFld As String, ByVal ZEN_SYOU_LO As Integer) As Integer

        Dim sts As Object
        Dim Gettablename As String
        Dim buff_str As String
        '----> V714 INS START
        Dim dummy As Object
        '<---- V714 INS E N D

        Call MakeLogFile(LOG_FILENAME, Now + " " + strNdx + "作成中")

        ' Picks the progress text for full master (1), small master (2) or logic code master (3).
        ' Any other value leaves buff_str Nothing, so the message starts with the index name.
        If ZEN_SYOU_LO = 1 Then
            buff_str = "全件マスタのインデックス作成中："
        ElseIf ZEN_SYOU_LO = 2 Then
            buff_str = "小マスタのインデックス作成中："
        ElseIf ZEN_SYOU_LO = 3 Then
            buff_str = "論理コードマスタのインデックス作成中:"

        End If
        buff_str = buff_str & strNdx & "・・・暫くお待ち下さい"

        ' When ver_No is above 8 the text goes through bgWorker.ReportProgress with percent 1;
        ' otherwise show_str_V7 displays it.
        If ver_No > 8 Then

            bgWorker.ReportProgress(1, String.Format(buff_str))

        Else
            dummy = show_str_V7(buff_str)
        End If

        ' The table name is read only for the log lines.
        Gettablename = ObjMas.gettablename

        Me.MakeLogFile(LOG_FILENAME, Now + Gettablename + " " + strNdx + " " + strKeyFld + " 作成中")


        ' strKeyFld is a space-separated field list, for example "KU_KCODE KU_NCODE", and the
        ' third argument is passed empty.
        sts = ObjMas.CreateIndexEx(strNdx, strKeyFld, "")

        If sts <> 0 Then
            ' Setting HideMessage to True suppresses the dialog, but the failure is still logged.
            If Me.HideMessage <> True Then
                MsgBox(strNdx + "の作成に失敗しました")
            End If
            Me.MakeLogFile(LOG_FILENAME, strNdx + "の作成に失敗しました")
        End If

        Me.MakeLogFile(LOG_FILENAME, Now + Gettablename + " " + strNdx + " " + strKeyFld + " 作成終了")
        ' The raw CreateIndexEx status is returned, and the callers add it to their totals.
        create_ndx_core = sts

    End Function


    '***************************************************************
    ' 機能 : タグデータ取出し
    ' 引数 : tagstr  : 対象データ
    '        SrcTag  : 捜すタグ
    '        dq      : ０ならダブルクオーテーション内も取り込む。
    '                  １なら省く
    ' 戻値 : TagData
    ' 機能説明 : 
    ' 備考 : 
    '***************************************************************
    Private Function GetTagData(ByVal tagstr As String, ByVal SrcTag As String, _
                                ByVal dq As Integer) As String

        ';タグデータの取出し
        ';ﾊﾟﾗﾒｰﾀはﾀｸﾞの中身がなくてはならない。
        Dim TagLocate As Integer
        Dim Delimiter As Integer

        ';必ずタグ名は前にスペースがあり、=の前にタグ名がある。
        ';この条件を満たすタグの位置
        TagLocate = InStr(tagstr, SrcTag)
        ' Returns Nothing when SrcTag is absent.
        If TagLocate = 0 Then
            Exit Function
        End If

        ' Finds the first space starting three characters past the tag name. For tagstr "T=ab
        ' 12,U" and SrcTag "T", the search starts at 5 and finds the space there, so the value
        ' begins at 6.
        TagLocate = InStr(TagLocate + Len(SrcTag) + 3, tagstr, " ")

        ';引用符があるか？
        If (Mid(tagstr, TagLocate + 1, 1) <> """") Then
            ';,を捜す
            Delimiter = InStr(TagLocate + 1, tagstr, ",")
            If Delimiter = 0 Then
                ' Same as Substring(TagLocate), meaning everything after the space. The example
                ' above instead finds a comma at 8 and returns Mid(tagstr, 6, 2), which is "12".
                GetTagData = tagstr.Substring(tagstr.Length - (Len(tagstr) - TagLocate))
            Else
                GetTagData = Mid(tagstr, TagLocate + 1, Delimiter - TagLocate - 1)
            End If
        Else
            ';引用符がある場合は、あとの引用符を捜す
            Delimiter = InStr(TagLocate + 2, tagstr, """")
            ' A doubled quote counts as part of the value, so the search moves past it to the real
            ' closing quote. For tagstr "T=ab ""x""""y""," the closing quote is found at 11.
            While (Mid(tagstr, Delimiter, 2) = """""")
                Delimiter = InStr(Delimiter + 2, tagstr, """")
            End While
            ' With dq 0 the result is the text between the quotes (x""y in the example); any other
            ' dq also keeps both quote marks.
            If (dq = 0) Then
                GetTagData = Mid(tagstr, TagLocate + 2, Delimiter - TagLocate - 2)
            Else
                GetTagData = Mid(tagstr, TagLocate + 1, Delimiter - TagLocate)
            End If
        End If

    End Function

    '***************************************************************
    ' 機能 : KU_FLAGのチェック
    ' 引数 : FieldStr
    ' 戻値 : ON,OFF
    ' 機能説明 : 
    ' 備考 : 
    '***************************************************************
    Private Function check_ku_flag(ByVal FieldStr As String) As Boolean
        Dim sht_flg As String
        ' Builds a hex literal from characters 5–6 and then 3–4 of the KU_FLAG value, which swaps
        ' the two byte pairs. Characters 3–6 of "0080" give "&H8000".
        sht_flg = "&H" & Mid(GetTagData(FieldStr, "KU_FLAG", 0), 5, 2) & Mid(GetTagData(FieldStr, "KU_FLAG", 0), 3, 2)
        ' Val reads a four-digit hex literal with the top bit set as a negative 16-bit value.
        ' Adding &H10000 turns it back into the unsigned number, so "&H8000" stays "&H8000".
        If (Val(sht_flg) < 0) Then
            sht_flg = "&H" + Hex$(Val(sht_flg) + Val("&H10000"))
        End If
        ' True only when bit &H8000 of the swapped 16-bit value is set.
        If (sht_flg And "&H8000") = "&H8000" Then
            check_ku_flag = True
        Else
            check_ku_flag = False
        End If
    End Function


End Class
