''' <summary>
''' Decides whether a user-registered field value should count as matching the master entry of the
''' same name. Both strings hold comma-separated entries. The master value is the text after the
''' third blank of its entry, and the user value is the text after the name plus one separator
''' character. The first function adds a date-based match for one product group, the second compares
''' raw text only, and the third compares two values after the same henkanfunction conversion.
''' </summary>
Module Module7

    Public Function CheckSameValidPeriodOrNot(ByVal set_str As String, ByVal tmp_fieldstr As String, ByVal fname As String, ByVal isSeqSet As Boolean) As Boolean
        Dim tmp_set_str As String
        Dim tmppos As Integer
        Dim cpos As Integer
        Dim lenpos As Integer
        Dim Mstr As String
        Dim WMstr As String
        Dim WMstr2 As String
        Dim wypos As Long
        Dim KigenDB1 As String
        Dim KigenDB2 As String
        Dim KigenCOS1 As String
        Dim KigenCOS2 As String
        Dim MasterKu_ID As String
        Dim ret1 As String
        Dim ret2 As String
        Dim KuSeq As String
        Dim ret_isFouri As Boolean

        '**ユーザー登録項目にkigen項目がない場合は変更対象としない
        If InStr(set_str, fname) = 0 Then
            Return (True)
        End If

        'Kigen比較用
        If InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") > 0 Then
            WMstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") - 1 - (InStr(tmp_fieldstr, fname) - 1))
        Else
            WMstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), _
            Len(tmp_fieldstr) - (InStr(tmp_fieldstr, fname) - 1))
        End If

        '**最初のカンマはキーワードをシートから取り込む際に付加されたもの
        '**よって、スペース区切りの4番目の数字部分や、マイナスの開始日などについては影響なし

        tmppos = InStr(WMstr, " ")
        cpos = InStr(tmppos + 1, WMstr, " ")
        lenpos = InStr(cpos + 1, WMstr, " ")
        WMstr2 = (Mid(WMstr, lenpos + 1, Len(WMstr) - lenpos))

        '****ＤＢからの生値取得処理
        '**ユーザー登録項目キーワードにKigenがデータ開始日も含めて定義されていない場合は全情報を変更対象としない
        wypos = InStr(InStr(set_str, fname) + 1, set_str, ",")
        If wypos > 0 Then
            ' For 'KU_KIGEN 123,X 4' the name starts at 1 and the comma sits at 13, so Mstr starts
            ' at 1+8+1 = 10 with length 13-1-9 = 3, giving '123'.
            Mstr = Mid(set_str, InStr(set_str, fname) + Len(fname) + 1, wypos - 1 - (InStr(set_str, fname) + Len(fname)))
        Else
            Mstr = Mid(set_str, InStr(set_str, fname) + Len(fname) + 1, Len(set_str) - (InStr(set_str, fname) + Len(fname)))
        End If

        ' All four conversions run before any comparison, so a non-numeric Mstr or master value
        ' makes CDbl throw even where the raw text would have matched.
        KigenDB1 = henkanfunction.KIGEN_FROM_NEW2(CDbl(Mstr))
        KigenCOS1 = henkanfunction.KIGEN_FROM_NEW2(CDbl(WMstr2))
        KigenDB2 = henkanfunction.KIGEN_TO_NEW2(CDbl(Mstr))
        KigenCOS2 = henkanfunction.KIGEN_TO_NEW2(CDbl(WMstr2))

        KuSeq = henkanfunction.GetMasterTagData("getstr", tmp_fieldstr, "KU_SEQ", 1)
        MasterKu_ID = henkanfunction.GetMasterTagData("getstr", tmp_fieldstr, "KU_ID", 1)
        ret1 = henkanfunction.GetMasterTagData("getstr", tmp_fieldstr, "KU_MAKER", 1)
        ' ret_isFouri becomes True only when KU_ID is one of the six listed codes, KU_SEQ is 0x33
        ' and KU_MAKER is 30. Otherwise it keeps its default of False.
        If (MasterKu_ID = "0x96" Or _
            MasterKu_ID = "0x97" Or _
            MasterKu_ID = "0x99" Or _
            MasterKu_ID = "0xA0" Or _
            MasterKu_ID = "0xA1" Or _
            MasterKu_ID = "0xA5" _
            ) And _
            KuSeq = "0x33" And ret1 = "30" Then
            ret_isFouri = True
        End If

        ' The converted-value match applies only to the KU_KIGEN field with isSeqSet. Other cases
        ' fall back to equal raw text or a master value of exactly '0'.
        If fname = "KU_KIGEN" And KigenCOS1 = KigenDB1 And KigenCOS2 = KigenDB2 And _
            isSeqSet = True And ret_isFouri Then
            Return (True)

        ElseIf WMstr2 = Mstr Or WMstr2 = "0" Then
            Return (True)
        Else
            Return (False)
        End If

    End Function

    Public Function CheckSameValidPeriodOrNot2(ByVal set_str As String, ByVal tmp_fieldstr As String, ByVal fname As String) As Boolean
        Dim tmp_set_str As String
        Dim tmppos As Integer
        Dim cpos As Integer
        Dim lenpos As Integer
        Dim Mstr As String
        Dim WMstr As String
        Dim WMstr2 As String
        Dim wypos As Long

        '**ユーザー登録項目にkigen項目がない場合は変更対象としない
        If InStr(set_str, fname) = 0 Then
            Return (True)
        End If

        'Kigen比較用
        If InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") > 0 Then
            WMstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") - 1 - (InStr(tmp_fieldstr, fname) - 1))
        Else
            WMstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), _
            Len(tmp_fieldstr) - (InStr(tmp_fieldstr, fname) - 1))
        End If

        '**最初のカンマはキーワードをシートから取り込む際に付加されたもの
        '**よって、スペース区切りの4番目の数字部分や、マイナスの開始日などについては影響なし

        tmppos = InStr(WMstr, " ")
        cpos = InStr(tmppos + 1, WMstr, " ")
        lenpos = InStr(cpos + 1, WMstr, " ")
        WMstr2 = (Mid(WMstr, lenpos + 1, Len(WMstr) - lenpos))

        '****ＤＢからの生値取得処理
        '**ユーザー登録項目キーワードにKigenがデータ開始日も含めて定義されていない場合は全情報を変更対象としない
        wypos = InStr(InStr(set_str, fname) + 1, set_str, ",")
        If wypos > 0 Then
            Mstr = Mid(set_str, InStr(set_str, fname) + Len(fname) + 1, wypos - 1 - (InStr(set_str, fname) + Len(fname)))
        Else
            Mstr = Mid(set_str, InStr(set_str, fname) + Len(fname) + 1, Len(set_str) - (InStr(set_str, fname) + Len(fname)))
        End If

        ' Unlike the first function, a master value of '0' does not count as a match here.
        If WMstr2 = Mstr Then
            Return (True)
        Else
            Return (False)
        End If

    End Function

    Public Function CheckSameKaishibiOrNot(ByVal kigenstr1 As String, ByVal kigenstr2 As String) As Boolean
        Dim KigenCOS1 As String
        Dim KigenCOS2 As String

        ' Both arguments go through CDbl, so a non-numeric argument throws instead of returning
        ' False.
        KigenCOS1 = henkanfunction.KIGEN_FROM_NEW2(CDbl(kigenstr1))
        KigenCOS2 = henkanfunction.KIGEN_FROM_NEW2(CDbl(kigenstr2))

        If KigenCOS1 = KigenCOS2 Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

End Module
