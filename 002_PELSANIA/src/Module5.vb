' Packs two numeric parts into one field value and splits them apart again, using 65536 as the
' multiplier for the upper part. Non-numeric input and unsupported lengths give -1, which is
' returned as the string '-1'.
Imports DA = System.DBNull
Imports System.Runtime.InteropServices.Marshal

Module Module5


    Function GetLogicFieldStr(ByVal glc As String, ByVal lc As String, _
          ByVal Field_Length As Integer) As String

        If (Not (IsNumeric(glc)) Or Not (IsNumeric(lc))) Then
            GetLogicFieldStr = -1
            Exit Function
        End If

        If Field_Length = 2 Then
            GetLogicFieldStr = lc

        ElseIf Field_Length = 4 Then
            ' With glc 3 and lc 5 this gives 196613. A length of 2 carries lc alone.
            GetLogicFieldStr = 65536 * CLng(glc) + CLng(lc)

        Else
            GetLogicFieldStr = -1
            Exit Function
        End If
    End Function
    '*******************************************************
    '*
    '* Function Name: GetLogicStr
    '*
    '* Description: ﾊﾟﾗﾒｰﾀのﾌｨｰﾙﾄﾞﾃﾞｰﾀから論理・項目数を取得する
    '*
    '* Parameter:   FieldStr   - 元ﾃﾞｰﾀ
    '*              mode       - 0.項目数
    '*                           1.論理
    '*              Field_Length
    '*
    '*******************************************************
    Function GetLogicStr(ByVal FieldStr As String, ByVal mode As Integer, _
        ByVal Field_Length As Integer) As String

        If Not (IsNumeric(FieldStr)) Then
            GetLogicStr = -1
            Exit Function
        End If

        Dim lc As String
        Dim glc As String

        ' Reverses the packing: 196613 Mod 65536 is 5 for lc, and (196613 - 5) / 65536 is 3 for
        ' glc.
        lc = CLng(FieldStr) Mod 65536
        glc = (CLng(FieldStr) - CLng(lc)) / 65536

        If mode = 0 Then
            ' A 2-length field holds no upper part, so mode 0 reports -1 for it.
            If Field_Length = 2 Then
                GetLogicStr = -1
                Exit Function
            Else
                GetLogicStr = glc
            End If
        Else
            GetLogicStr = lc
        End If
    End Function

End Module
