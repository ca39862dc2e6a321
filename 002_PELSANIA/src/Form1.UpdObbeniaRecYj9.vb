' Updates generic-name records in a drug master for two comma-separated code lists: product codes
' in TARGET_YJ9_STRING and price codes in TARGET_YJ9_STRING_YAKKA, each paired by position with a
' visit list. A pool record set comes from the OLEMAS32 COM objects, and its table name feeds two
' pantb32 handles: Hrec checks that a code has rows in the KU_KCODE index, and rs_YJ9_Yakka copies
' rows found by an ID key. For product codes, the flags b and a record that UpdateOBBENIARec2 and
' then UpdateOBBENIARec raised error 438, which moves processing to a find, copy and register
' path. Trapped errors go to ErrCls, which closes whichever handles exist and returns -1.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns retCode, which stays 0 on the normal path. It also returns 0 when both lists are
    ''' empty or the start date is below the threshold, and -1 when no pool is returned or an error
    ''' is trapped.
    ''' </summary>
    Private Function UPD_OBBENIA_REC_YJ9() As Integer
        Dim i, j, k As Integer
        Dim idx As Integer
        '
        Dim idn As String
        Dim idnKey As String
        '
        Dim lngRet As Integer
        Dim retCode As Integer
        Dim subRet As Integer
        Dim a, b As Boolean
        Dim Hrec1 As Object

        ' ErrCls writes ErrStr into the log next to the error description, so the log names this
        ' routine.
        ErrStr = "UPD_OBBENIA_REC_YJ9"

        Call MakeLogFile(LOG_FILENAME, Now & " YJ9で一般名レコードを更新 開始")
        On Error GoTo ErrCls

        '
        Dim drsOleDbMain As Object
        Dim drsOleMasVerKusuri As Object
        Dim rs_YJ9 As Object
        Dim rs_YJ9_Yakka As Object
        Dim Hrec As Object
        Dim ndxKV As String
        Dim RsCnt As Integer
        '
        Dim StartDateL As Long
        Dim TblStr As String
        '
        Dim TARGET_YJ9() As String
        Dim TARGET_YJ9_YAKKA() As String
        Dim TARGET_YJ9_CVT() As String
        Dim TARGET_YJ9_YAKKA_CVT() As String

        '
        drsOleDbMain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        drsOleMasVerKusuri = drsOleDbMain.CreateObject("DrsOleMasVerKusuri")
        ' GetPool returning Nothing means there is nothing to update, so the COM objects are
        ' released and -1 is returned before any handle is opened.
        rs_YJ9 = drsOleMasVerKusuri.GetPool(LATEST_MASGEN_FROMVST)
        'Is Nothing のチェックをする
        If rs_YJ9 Is Nothing Then
            drsOleMasVerKusuri = Nothing
            drsOleDbMain = Nothing
            UPD_OBBENIA_REC_YJ9 = -1
            Exit Function
        End If

        retCode = 0

        If rs_YJ9 Is Nothing Then
            drsOleMasVerKusuri = Nothing
            drsOleDbMain = Nothing
            UPD_OBBENIA_REC_YJ9 = -1
            Exit Function
        End If
        '
        If Len(TARGET_YJ9_STRING) = 0 And Len(TARGET_YJ9_STRING_YAKKA) = 0 Then
            UPD_OBBENIA_REC_YJ9 = retCode
            rs_YJ9 = Nothing
            drsOleMasVerKusuri = Nothing
            drsOleDbMain = Nothing
            Exit Function
        End If
        '次バージョンのテーブル名を取得する
        StartDateL = rs_YJ9.startDate
        ' Both pantb32 handles below open this table, and the start date decides whether any
        ' processing happens.
        TblStr = rs_YJ9.GetTblName

        ' Each array gets one element so it exists even if its list is never split.
        ReDim TARGET_YJ9(0)
        ReDim TARGET_YJ9_YAKKA(0)
        ReDim TARGET_YJ9_CVT(0)
        ReDim TARGET_YJ9_YAKKA_CVT(0)
        '
        If StartDateL >= 83720 Then
            Hrec = CreateObject("pantb32.CPantbCtrl")
            rs_YJ9_Yakka = CreateObject("pantb32.CPantbCtrl")
            lngRet = Hrec.OpenDB(TblStr, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            '
            lngRet = rs_YJ9_Yakka.OpenDB(TblStr, "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")

            'アタッチ
            lngRet = Hrec.AttachIndex("KU_KCODE.NDX")
            ' Hrec searches by YJ9 range on KU_KCODE, while rs_YJ9_Yakka is positioned by the ID
            ' key built from id3, ncode and seq.
            lngRet = rs_YJ9_Yakka.AttachIndex("KU_IDCOD.NDX")
            '
            a = False
            b = False
            '商品
            If Len(TARGET_YJ9_STRING) <> 0 Then
                Call SplitString(TARGET_YJ9, TARGET_YJ9_STRING, ",")
                ' TARGET_YJ9_CVT is read with the same index as TARGET_YJ9, so a visit list
                ' shorter than the code list raises an out-of-range error that lands in ErrCls.
                Call SplitString(TARGET_YJ9_CVT, TARGET_YJ9_CVISIT, ",")
                For i = 0 To UBound(TARGET_YJ9)
                    '１．SETCVISIT
                    lngRet = rs_YJ9.SetCvisit(Val(TARGET_YJ9_CVT(i)))
                    '
                    If lngRet = -1 Then
                        rs_YJ9 = Nothing
                        rs_YJ9 = drsOleMasVerKusuri.GetPool(Val(TARGET_YJ9_CVT(i)))
                    End If
                    '２．ＣＶＩТ設定
                    rs_YJ9.SetCvisit(Val(TARGET_YJ9_CVT(i)))
                    '３．該当索引ファイルを検索するキーにセット
                    '3.1- aaaaaaaaaa000 より、検索する
                    ndxKV = "0x" & StrToHex(TARGET_YJ9(i) & "000") & "-0x" & StrToHex(TARGET_YJ9(i) & "ZZZ")
                    ' A 9-character code plus the 3 suffix characters gives 12 characters,
                    ' matching the key length of 12. The range from code&"000" to code&"ZZZ"
                    ' covers the suffixes between those bounds.
                    lngRet = Hrec.setkeyvalueandkeylength(ndxKV, 12)
                    '
                    lngRet = Hrec.Select(1)
                    ' Only codes with at least one index hit are updated.
                    If lngRet > 0 Then
                        'UpdateOBBENIARec...
                        If b = False Then
                            ' Resume Next lets a missing member (error 438) set the flag instead
                            ' of jumping to ErrCls. Any other error in this block is skipped too,
                            ' until ErrCls is armed again.
                            On Error Resume Next
                            lngRet = rs_YJ9.UpdateOBBENIARec2(0, 0, TARGET_YJ9(i))
                            If Err().Number = 438 Then
                                b = True
                            End If
                            Hrec1 = rs_YJ9.get(lngRet)

                            Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_YJ9 UpdateOBBENIARec2 YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",ID3=" & Hrec1.id3 & ",NC=" & Hrec1.ncode & ",CVT=" & rs_YJ9.GetCvisit)

                            ' Error 438 means the object does not support the member. Once b is
                            ' True it stays True for the rest of the run, so UpdateOBBENIARec2 is not
                            ' called again.
                            If Err().Number = 438 Then
                                b = True
                            End If
                            If lngRet = -1 Then
                                Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec2 Err at YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",CVT=" & rs_YJ9.GetCvisit)

                            End If
                            On Error GoTo 0
                            On Error GoTo ErrCls
                            Hrec1 = Nothing
                        End If
                        ' This runs in the same pass in which b first becomes True, so a code
                        ' whose UpdateOBBENIARec2 call fails with 438 is retried at once with
                        ' UpdateOBBENIARec.
                        If a = False And b = True Then
                            On Error Resume Next
                            lngRet = rs_YJ9.UpdateOBBENIARec(0, 0, TARGET_YJ9(i))
                            If Err().Number = 438 Then
                                a = True
                            End If
                            Hrec1 = rs_YJ9.get(lngRet)
                            Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_YJ9 UpdateOBBENIARec YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",ID3=" & Hrec1.id3 & ",NC=" & Hrec1.ncode & ",CVT=" & rs_YJ9.GetCvisit)
                            If Err().Number = 438 Then
                                a = True
                            End If
                            If lngRet = -1 Then
                                Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_IDNCODE UpdateOBBENIARec Err at YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",CVT=" & rs_YJ9.GetCvisit)

                            End If
                            On Error GoTo 0
                            On Error GoTo ErrCls
                            Hrec1 = Nothing
                        End If
                        ' This path is reached only after both update methods have raised 438.
                        ' From then on, every later code takes it directly.
                        If a = True And b = True Then


                            '１．該当の個別医薬品ファイルを検索する
                            lngRet = rs_YJ9.FindOBBENIARec(0, 0, TARGET_YJ9(i))
                            If lngRet >= 0 Then
                                '２．商品コードを１６進数に直し、４桁になるようゼロを付ける
                                idn = Hex(rs_YJ9.ncode)
                                j = 0
                                j = Len(idn)
                                idn = idn.PadLeft(4, "0")
                                '
                                idnKey = "0x" & Trim(CStr(Hex(rs_YJ9.id3))) & CStr(idn) & Trim(CStr(Hex(rs_YJ9.seq)))

                                ' Rows are copied only when setting the key returns 0.
                                k = rs_YJ9_Yakka.setkeyvalueandkeylength(idnKey, 4)
                                If k = 0 Then
                                    '
                                    '2.4- これより後のレコードを検索する
                                    RsCnt = rs_YJ9_Yakka.Select(1)
                                    '
                                    '------------------------------------
                                    k = rs_YJ9_Yakka.MoveTop()
                                    '
                                    While RsCnt > 0
                                        idx = 0
                                        While idx < RsCnt
                                            subRet = rs_YJ9_Yakka.SetFields("*")
                                            subRet = rs_YJ9_Yakka.StoreToDB(1)
                                            subRet = rs_YJ9_Yakka.MoveNext()
                                            idx = idx + 1
                                        End While
                                        '
                                        RsCnt = rs_YJ9_Yakka.Select(2)
                                    End While
                                    '----------------------------------
                                End If
                            End If
                            '
                            'FindAndRegOBBENIARec...
                            lngRet = rs_YJ9.FindAndRegOBBENIARec(0, 0, TARGET_YJ9(i))
                            '
                            On Error Resume Next
                            ' Resume Next keeps a failed get or a field read on Nothing from
                            ' aborting the remaining codes.
                            Hrec1 = rs_YJ9.get(lngRet)
                            Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_YJ9 FindAndRegOBBENIARec(1) YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",ID3=" & Hrec1.id3 & ",NC=" & Hrec1.ncode & ",CVT=" & rs_YJ9.GetCvisit)
                            On Error GoTo 0
                            On Error GoTo ErrCls
                            If lngRet = -1 Then
                                Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(1) Err at YJ9=" & TARGET_YJ9(i) & ",Ret=" & lngRet & ",CVT=" & rs_YJ9.GetCvisit)
                            End If
                            Hrec1 = Nothing

                        End If

                    End If
                Next
            End If


            '薬価
            If Len(TARGET_YJ9_STRING_YAKKA) <> 0 Then
                ' Price codes skip the update step and go straight to FindAndRegOBBENIARec, and the
                ' pool is not fetched again when the visit setting is rejected.
                Call SplitString(TARGET_YJ9_YAKKA, TARGET_YJ9_STRING_YAKKA, ",")
                Call SplitString(TARGET_YJ9_YAKKA_CVT, TARGET_YJ9_CVISIT_YAKKA, ",")
                ' Price codes pair by index with TARGET_YJ9_YAKKA_CVT, just as product codes pair
                ' with their visit list.
                For i = 0 To UBound(TARGET_YJ9_YAKKA)
                    '１．ＣＶＩТ設定
                    rs_YJ9.SetCvisit(Val(TARGET_YJ9_YAKKA_CVT(i)))
                    '２．該当索引ファイルを検索するキーにセット
                    '2.1- aaaaaaaaaa000 より、検索する
                    ndxKV = "0x" & StrToHex(TARGET_YJ9_YAKKA(i) & "000") & "-0x" & StrToHex(TARGET_YJ9_YAKKA(i) & "ZZZ")
                    lngRet = Hrec.setkeyvalueandkeylength(ndxKV, 12)
                    '
                    lngRet = Hrec.Select(1)
                    ' As with product codes, only codes with index hits are registered.
                    If lngRet > 0 Then
                        '３．該当の個別医薬品ファイルを検索する
                        lngRet = rs_YJ9.FindAndRegOBBENIARec(0, 0, TARGET_YJ9_YAKKA(i))
                        '
                        On Error Resume Next
                        Hrec1 = rs_YJ9.get(lngRet)
                        Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_YJ9 FindAndRegOBBENIARec(2) YJ9=" & TARGET_YJ9_YAKKA(i) & ",Ret=" & lngRet & ",ID3=" & Hrec1.id3 & ",NC=" & Hrec1.ncode & ",CVT=" & rs_YJ9.GetCvisit)
                        On Error GoTo 0
                        On Error GoTo ErrCls
                        If lngRet = -1 Then
                            Call MakeLogFile(LOG_FILENAME, Now & " UPD_OBBENIA_REC_IDNCODE FindAndRegOBBENIARec(2) Err at YJ9=" & TARGET_YJ9_YAKKA(i) & ",Ret=" & lngRet & ",CVT=" & rs_YJ9.GetCvisit)

                        End If
                        Hrec1 = Nothing
                    End If
                Next

            End If

            ' The handles are closed here only on the normal path. They exist only inside the
            ' start-date branch.
            lngRet = Hrec.CloseDB
            lngRet = rs_YJ9_Yakka.CloseDB
        End If
        '
        If Hrec1 Is Nothing = False Then
            Hrec1 = Nothing
        End If
        ' Releasing the pool and factory objects in reverse order of creation ends the COM
        ' references held by this run.
        rs_YJ9 = Nothing
        drsOleMasVerKusuri = Nothing
        drsOleDbMain = Nothing
        UPD_OBBENIA_REC_YJ9 = retCode
        Call MakeLogFile(LOG_FILENAME, Now & " YJ9で一般名レコードを更新 終了")
        Exit Function

' Logs ErrStr with the description, closes whichever handles were created, releases the COM
' objects and returns -1.
ErrCls:
        Call MakeLogFile(LOG_FILENAME, Now & " " & ErrStr & " " & Err().Description)
        ' Hrec is Nothing if the error came before the start-date branch opened it, so it is
        ' checked before CloseDB.
        If Hrec Is Nothing = False Then
            lngRet = Hrec.CloseDB
        End If
        If rs_YJ9_Yakka Is Nothing = False Then
            lngRet = rs_YJ9_Yakka.CloseDB
        End If
        If Hrec1 Is Nothing = False Then
            Hrec1 = Nothing
        End If
        rs_YJ9 = Nothing
        drsOleMasVerKusuri = Nothing
        drsOleDbMain = Nothing

        UPD_OBBENIA_REC_YJ9 = -1
    End Function


End Class
