' Checks whether a drug entry has an update record whose validity period covers a visit date. The
' entry is identified either by a numeric id3/ncode pair or by a YJ9 string. Each check scans the
' keys of a dictionary and splits each key at its first hyphen into an identifier part and a
' period index. It turns the visit into a yyyymmdd number and returns True on the first matching
' key whose period contains it.
Option Strict Off
Option Explicit On


Partial Public Class Form1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Late-bound dictionary keyed as "identifier-periodIndex", scanned by isUpdGenNameYJ9.
    ''' </summary>
    Dim dictUPD_DKMYYJ9 As Object

    Private Function isUpdGenNameIdcod(ByVal id3 As Long, ByVal ncode As Long, ByVal cvisit As Long) As Boolean

        isUpdGenNameIdcod = False

        For Each id3ncode As Object In dictUPD_DKMYIDNCODE.Keys
            ' The prefix stops two characters before the hyphen. Its characters 3–4 are parsed as
            ' hex for id3, and 5–8 for ncode.
            Dim strID3 As String = Mid(id3ncode, 1, InStr(1, id3ncode, "-") - 3)
            Dim ID3hex As Long = Hex2Lng("0x" & Mid(strID3, 3, 2))
            Dim ncodeHex As Long = Hex2Lng("0x" & Mid(strID3, 5, 4))

            If ID3hex = id3 And ncodeHex = ncode Then
                Dim tKIGEN_FROM_NEW2 As Long
                Dim tKIGEN_TO_NEW2 As Long

                Dim strKIGEN As String = Mid(id3ncode, InStr(1, id3ncode, "-") + 1)
                '開始・終了日エラーチェック
                Dim yyyymmdd_cvisit As Long = Mid(CT_D(cvisit), 1, 4) & Mid(CT_D(cvisit), 6, 2) & Mid(CT_D(cvisit), 9, 2)

                ' The text after the hyphen, converted through CDbl then CLng, indexes both the
                ' start and end period arrays.
                tKIGEN_FROM_NEW2 = KIGEN_FROM_NEW2(CLng(CDbl(strKIGEN)))
                tKIGEN_TO_NEW2 = KIGEN_TO_NEW2(CLng(CDbl(strKIGEN)))

                If (isDateDuringPeriod(yyyymmdd_cvisit, tKIGEN_FROM_NEW2, tKIGEN_TO_NEW2) = True) Then
                    isUpdGenNameIdcod = True
                    Exit Function
                End If
            End If
        Next


    End Function

    Private Function isUpdGenNameYJ9(ByVal yj9 As String, ByVal cvisit As Long) As Boolean

        isUpdGenNameYJ9 = False

        For Each yj9Key As Object In dictUPD_DKMYYJ9.Keys
            ' Here the identifier is everything before the first hyphen, compared as a string with
            ' yj9.
            Dim yj9tmp As String = Mid(yj9Key, 1, InStr(1, yj9Key, "-") - 1)

            If yj9tmp = yj9 Then
                Dim tKIGEN_FROM_NEW2 As Long
                Dim tKIGEN_TO_NEW2 As Long

                Dim strKIGEN As String = Mid(yj9Key, InStr(1, yj9Key, "-") + 1)
                '開始・終了日エラーチェック
                Dim yyyymmdd_cvisit As Long = Mid(CT_D(cvisit), 1, 4) & Mid(CT_D(cvisit), 6, 2) & Mid(CT_D(cvisit), 9, 2)

                tKIGEN_FROM_NEW2 = KIGEN_FROM_NEW2(CLng(CDbl(strKIGEN)))
                tKIGEN_TO_NEW2 = KIGEN_TO_NEW2(CLng(CDbl(strKIGEN)))

                If (isDateDuringPeriod(yyyymmdd_cvisit, tKIGEN_FROM_NEW2, tKIGEN_TO_NEW2) = True) Then
                    isUpdGenNameYJ9 = True
                    Exit Function
                End If
            End If
        Next


    End Function

End Class
