''' <summary>
''' Removes a field from a comma-separated user setting string, passed by reference, when the master
''' entry of the same name holds a nonzero value. Fields whose master value is zero stay in the
''' string. The master value is the text after the third blank of its entry.
''' </summary>
Module Module4

    '------------------------------------------------------------------------------
    ' 
    ' Function   : Check_Users_Values
    '
    ' Arguments  : ByRef set_str As String, ByVal tmp_fieldstr As String, 
    '              ByVal ftype As String, 
    '              set_str - ﾕｰｻﾞｰ登録値
    '              tmp_fieldstr - ﾏｽﾀﾃﾞｰﾀ値
    '              ftype - データタイプ
    '
    ' Remarks    : ユーザー登録値と基本マスタの比較関数
    '              ユーザー登録値と基本マスタ値を比較し、登録値が0、0.0の場合
    '              
    '------------------------------------------------------------------------------
    Sub Check_Users_Values(ByRef set_str As String, ByVal tmp_fieldstr As String, _
        ByVal fname As String, ByVal ftype As String)
        Dim tmp_set_str As String
        Dim wypos As Integer
        Dim tmppos As Integer
        Dim cpos As Integer
        Dim lenpos As Integer
        Dim mstr As String
        Dim wmstr As String
        Dim wmstr2 As String

        ' Cuts the master entry from the first occurrence of fname up to, but not including, the
        ' next comma, or to the end of the string when no comma follows.
        If InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") > 0 Then
            wmstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), _
            InStr(InStr(tmp_fieldstr, fname) + 1, tmp_fieldstr, ",") - 1 - (InStr(tmp_fieldstr, fname) - 1))
        Else
            wmstr = Mid(tmp_fieldstr, InStr(tmp_fieldstr, fname), _
            Len(tmp_fieldstr) - (InStr(tmp_fieldstr, fname) - 1))
        End If

        ' For an entry like 'KU a b 0.' the blanks sit at 3, 5 and 7, so wmstr2 is '0.', which
        ' matches the zero form used for type F.
        tmppos = InStr(wmstr, " ")
        cpos = InStr(tmppos + 1, wmstr, " ")
        lenpos = InStr(cpos + 1, wmstr, " ")
        wmstr2 = (Mid(wmstr, lenpos + 1, Len(wmstr) - lenpos))

        If ftype = "F" Then
            tmp_set_str = "0."
        Else
            tmp_set_str = "0"
        End If

        If wmstr2 = tmp_set_str Then
            '何もしない
        Else
            '0以外の場合
            wypos = InStr(InStr(set_str, fname) + 1, set_str, ",")
            ' For 'A 1,B 2,C 3' and fname 'B' (at 5), the next comma is at 8, so the result is 'A
            ' 1,' plus 'C 3'. For 'A 1,B 2', with no later comma, the -2 below also drops the
            ' preceding comma, leaving 'A 1'.
            If wypos > 0 Then
                mstr = Mid(set_str, 1, InStr(set_str, fname) - 1) & _
                Mid(set_str, wypos + 1, Len(set_str) - wypos)
            Else
                If InStr(set_str, fname) = 1 Then
                    mstr = ""
                Else
                    mstr = Mid(set_str, 1, InStr(set_str, fname) - 2)
                End If
            End If
            set_str = mstr
        End If
    End Sub

End Module
