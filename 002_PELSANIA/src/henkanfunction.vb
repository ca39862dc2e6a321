' Turns hex-string record fields and packed numeric codes into display text and dates, and looks
' up names in dBase-style master tables through COM table-access controls. Small converters
' (Hex2Lng, Dec2Bin, Bin2Dec, Hex2Bin, MOD_EX and the signed/unsigned pairs) feed the field
' decoders for insurance kind, inpatient flags, time band, birth and start dates, and the packed
' "kigen" dates. The name lookups keep module-level COM objects that are created on first call and
' reused afterwards; each lookup tries a primary table, then a secondary one with the same key.
' DateToKigen and KigenToDate try a COM utility method first and switch to inline bit arithmetic
' when the call raises error 438.
Option Strict Off
Option Explicit On
Module henkanfunction
    ''' <summary>
    ''' Created and opened on the first getKuNameFromIDCODSQ call and reused by every later call;
    ''' nothing in this module releases them.
    ''' </summary>
    Public pantbobj_kum As Object
    Public pantbobj_kus As Object
    ''' <summary>
    ''' Shared by DateToKigen and KigenToDate, whichever runs first creates it.
    ''' </summary>
    Public du_kigen As Object
    ''' <summary>
    ''' Created on the first getByoumeiFromIDCOD call and reused afterwards, like the pair above.
    ''' </summary>
    Public pantbobj_bym As Object
    Public pantbobj_byo As Object
    ''' <summary>
    ''' 2^32, added or subtracted to move between a signed 32-bit value and its unsigned reading;
    ''' MAXINT_4 is the largest signed 32-bit value.
    ''' </summary>
    Private Const OFFSET_4 As Double = 4294967296.0#
    Private Const MAXINT_4 As Integer = 2147483647
    ''' <summary>
    ''' 2^16 and the largest signed 16-bit value, the same roles for 16-bit conversions.
    ''' </summary>
    Private Const OFFSET_2 As Integer = 65536
    Private Const MAXINT_2 As Integer = 32767

    ''' <summary>
    ''' Expects "0x" plus ten hex digits (five bytes) and returns the decimal value of byte number
    ''' pos (1–5) when it is non-zero; a zero byte or a pos outside 1–5 leaves the result unset. For
    ''' example "0x001f000000" with pos 2 reads "1f", which is 31, and becomes "自費".
    ''' </summary>
    Function CKIND2STR(ByVal strCKIND As String, ByVal pos As Integer) As String
        Dim strRet As String
        Dim KIND_Value As Long
        Dim i As Integer

        ''([CKIND]は先頭から5Bytesのhex stream)

        If strCKIND = "0x0000000000" Then  '保険なしも有り
            strRet = "使用保険なし"
        Else
            '1Byteずつ処理を行う
            For i = 1 To 5
                ' Character i*2+1 skips the "0x" prefix, so i=1 reads characters 3–4 and i=5 reads
                ' characters 11–12.
                KIND_Value = Hex2Lng("0x" & Mid(strCKIND, i * 2 + 1, 2))

                If KIND_Value <> 0 And pos = i Then
                    ' With Option Strict Off the Long is turned into its decimal text here, which
                    ' is why the "31" test below compares text.
                    strRet = KIND_Value
                End If
            Next
        End If

        '仮に'31'の場合:自費
        If strRet = "31" Then
            strRet = "自費"
        End If

        CKIND2STR = strRet
    End Function

    '被保険者種類の本人家族のみを返す
    Function HO_SHURUI2HONINKAZOKU(ByVal strHo_Shurui As String) As String
        Dim strBin_16 As String
        Dim lng_Bin16 As Long
        Dim strRet As String

        lng_Bin16 = Hex2Lng(strHo_Shurui)
        strBin_16 = Dec2Bin(lng_Bin16, 16)

        strBin_16 = Mid(strBin_16, 16, 1)
        If strBin_16 = "0" Then
            strRet = "本人"
        Else
            strRet = "家族"
        End If

        HO_SHURUI2HONINKAZOKU = strRet
    End Function

    '被保険者種類の種類を返す
    Function HO_SHURUI2HOUBETU(ByVal strHo_Shurui As String) As Long
        Dim strBin_16 As String
        Dim lng_Bin16 As Long
        Dim lngRet As Long

        lng_Bin16 = Hex2Lng(strHo_Shurui)
        strBin_16 = Dec2Bin(lng_Bin16, 16)
        strBin_16 = Mid(strBin_16, 1, 15)
        lngRet = Bin2Dec(strBin_16)

        HO_SHURUI2HOUBETU = lngRet
    End Function

    '入院外来の区分を返す
    Function CFIRST2NYUUGAI(ByVal strCFIRST As String) As String
        Dim lngCFIRST As Long = Hex2Lng(strCFIRST)
        Dim strRet As String = ""

        If strCFIRST = "0x00" Then
            strRet = "外来"
        Else
            strRet = "入院"
            If (lngCFIRST And Hex2Lng("0x02")) <> 0 Then
                strRet = strRet & " 外泊"
            End If
            If (lngCFIRST And Hex2Lng("0x04")) <> 0 Then
                strRet = strRet & " 開始日"
            End If
            If (lngCFIRST And Hex2Lng("0x08")) <> 0 Then
                strRet = strRet & " 退院日"
            End If
        End If

        CFIRST2NYUUGAI = strRet
    End Function

    '時間帯の区分を返す
    Function CTIME2JIKANTAI(ByVal strHex As String) As String
        Dim strBin As String = Hex2Bin(Mid(strHex, 3))
        Dim strWork As String = Right(strBin, 5)
        Dim lngWork As Long = Bin2Dec(strWork)
        Dim strRet As String

        Select Case lngWork
            Case 1
                strRet = "時間外"
            Case 2
                strRet = "休日"
            Case 3
                strRet = "深夜"
            Case 5
                strRet = "夜間等"
            Case Else
                strRet = "通常"
        End Select

        CTIME2JIKANTAI = strRet
    End Function

    '時刻(HHMM)を返す
    Function CTIME2JIKAN(ByVal strHex As String) As String
        Dim strBin As String = Hex2Bin(Mid(strHex, 3))
        Dim strWork As String = Left(strBin, 11)
        Dim lngMinutes As Long = Bin2Dec(strWork)
        Dim strHH As String
        Dim strMM As String = CStr(lngMinutes Mod 60)
        Dim strRet As String

        ' The subtraction leaves an exact multiple of 60, so the division yields a whole hour; 11
        ' bits allow at most 2047 minutes, so the hour text has at most two digits.
        strHH = CStr((lngMinutes - CLng(strMM)) / 60)
        If Len(strHH) = 1 Then
            strHH = "0" & strHH
        End If
        If Len(strMM) = 1 Then
            strMM = "0" & strMM
        End If
        strRet = strHH & strMM

        CTIME2JIKAN = strRet
    End Function

    '(処方文字列 mk_meisai)
    Function Mkensa2KensaName(ByVal mk_meisai As String, ByVal pos As Integer, ByVal mk_flag As String) As String
        Dim mk_kbn As String = ""
        Dim lng_mk_kbn As Integer
        Dim ID_COD As String = ""
        Dim KENSA_NAME As String = ""
        Dim strKENSA As String = ""
        Dim strRet As String

        '前処理 ***************************************************
        ID_COD = ""

        'mk_meisai の長さ調査: 則、strID_COD.Lenを算出する為
        lng_mk_kbn = Len(mk_meisai)
        If lng_mk_kbn = &H80 Then  '(128) → Ver4＝8Byte
            If pos = 1 Then
                If mk_flag = "0x01" Then
                    ID_COD = Mid(mk_meisai, 1, 8) & Mid(mk_meisai, 45, 2)
                Else
                    ID_COD = Mid(mk_meisai, 1, 8) & "00"
                End If
            ElseIf pos = 2 Then
                ID_COD = "0x" & Mid(mk_meisai, 45, 6) & "00"
            ElseIf pos = 3 Then
                ID_COD = "0x" & Mid(mk_meisai, 87, 6) & "00"
            Else
                mk_kbn = "ERR: parameter pos should take 1-3"
                strRet = mk_kbn
                ' An invalid pos or length returns the error text itself in place of a name, so
                ' callers see the message in their output.
                GoTo 関数抜け
            End If
        ElseIf lng_mk_kbn = &H3E Then   '(62) → Ver3＝4Byte
            If mk_flag = "0x01" Then
                ID_COD = Mid(mk_meisai, 1, 8) & Mid(mk_meisai, 45, 2)
            Else
                ID_COD = Mid(mk_meisai, 1, 8) & "00"
            End If
        Else
            mk_kbn = "ERR: wrong field length for mk_meisai"
            strRet = mk_kbn
            GoTo 関数抜け
        End If

        '**********************************************************
        If ID_COD <> "" Then
            KENSA_NAME = getKuNameFromIDCODSQ(ID_COD)
            Dim id As String = Mid(ID_COD, 1, 4)
            Dim cd As String = "0x" & Mid(ID_COD, 5, 4)
            Dim sb As String = "0x" & Mid(ID_COD, 9, 2)

            ' Example: key "0x47001205" splits into id "0x47" (71), cd "0x0012" (18) and sb "0x05"
            ' (5), giving "[code:71/18/5]". A bare code is produced only when no name is found and
            ' the id is one of the four listed; other unknown ids yield "".
            If KENSA_NAME = "" And ID_COD <> "0x00000000" And _
                (id = "0xab" Or id = "0xad" Or id = "0x47" Or id = "0x49") Then
                KENSA_NAME = "[code:" & Hex2Lng(id) & "/" & Hex2Lng(cd) & "/" & Hex2Lng(sb) & "]"
            ElseIf KENSA_NAME <> "" Then
                KENSA_NAME = KENSA_NAME & "[code:" & Hex2Lng(id) & "/" & Hex2Lng(cd) & "/" & Hex2Lng(sb) & "]"
            End If
        End If

        strRet = KENSA_NAME
関数抜け:
        Mkensa2KensaName = strRet
    End Function


    ''' <summary>
    ''' Only the exact text "0x01" counts as the new format; any other value, including an empty
    ''' one, is reported as the old format.
    ''' </summary>
    Function getSTRfromMK_FLAG(ByVal mk_flag As String) As String
        If mk_flag = "0x01" Then
            getSTRfromMK_FLAG = "新形式"
        Else
            getSTRfromMK_FLAG = "旧形式"
        End If
    End Function

    ''' <summary>
    ''' On first use opens two tables through the COM control and attaches each one's ID index; the
    ''' return codes are stored but never checked. The same key is set on both tables, the first is
    ''' searched, and only when it has no hit is the second searched. A hit's record text is parsed
    ''' by GetMasterTagData for KU_NAME; with no hit the function value stays unset and the final
    ''' Trim turns it into "".
    ''' </summary>
    Function getKuNameFromIDCODSQ(ByVal strIDCODSQ As String) As String
        Dim strRet As String
        Dim Record As String = ""
        Dim pReturnValu_kum As Integer
        Dim pReturnValu_kus As Integer

        If pantbobj_kum Is Nothing Then
            pantbobj_kum = CreateObject("pantb32.CPantbCtrl")
            pReturnValu_kum = pantbobj_kum.OpenDB("KU_MASTE.DBF", "KUMIDCOD.NDX,KUMIDYOM.NDX,KUMYOMI.NDX,KUMKCODE.NDX,KUMMKUBU.NDX")
            pReturnValu_kum = pantbobj_kum.AttachIndex("KUMIDCOD.NDX")
        End If
        If pantbobj_kus Is Nothing Then
            pantbobj_kus = CreateObject("pantb32.CPantbCtrl")
            pReturnValu_kus = pantbobj_kus.OpenDB("kusuri.dbf", "KUTABA.NDX,KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
            pReturnValu_kus = pantbobj_kus.AttachIndex("KU_IDCOD.NDX")
        End If

        'kum 检索
        pReturnValu_kum = pantbobj_kum.SetKeyValueAndKeyLength(strIDCODSQ, 4)
        ' The key is set on the second table before the first search, so the fallback branch only
        ' has to call Select.
        pReturnValu_kus = pantbobj_kus.SetKeyValueAndKeyLength(strIDCODSQ, 4)
        pReturnValu_kum = pantbobj_kum.Select(1)
        If pReturnValu_kum > 0 Then
            pReturnValu_kum = pantbobj_kum.MoveTop
            Record = pantbobj_kum.getfields
            getKuNameFromIDCODSQ = GetMasterTagData("getstr", Record, "KU_NAME", 0)
        Else
            'kus 检索
            pReturnValu_kus = pantbobj_kus.Select(1)
            If pReturnValu_kus > 0 Then
                pReturnValu_kus = pantbobj_kus.MoveTop
                Record = pantbobj_kus.getfields
                getKuNameFromIDCODSQ = GetMasterTagData("getstr", Record, "KU_NAME", 0)
            End If
        End If

        strRet = Trim(getKuNameFromIDCODSQ)
        getKuNameFromIDCODSQ = strRet
    End Function

    ''' <summary>
    ''' Age in completed years. DateDiff counts calendar-year boundaries, and CInt(True) is -1, so a
    ''' year is taken off while this year's birthday is still ahead. For example, a 20-year
    ''' difference with birthday "1231" and current day "0601" gives 19; the zero-padded "MMdd"
    ''' strings compare correctly as text. CDate parses both strings with the current culture.
    ''' </summary>
    Function getNENREI(ByVal sBirthday As String, ByVal sCurDay As String) As Long
        Dim dtBirthday As Date
        Dim dtCurDay As Date
        Dim lRet As Long

        dtBirthday = CDate(sBirthday)
        dtCurDay = CDate(sCurDay)

        lRet = DateDiff("yyyy", dtBirthday, dtCurDay) + _
                CInt(Format(dtBirthday, "MMdd") > Format(dtCurDay, "MMdd"))

        getNENREI = lRet
    End Function

    ''' <summary>
    ''' Expects "0x" plus three hex bytes: year offset from 1900, month and day. For example
    ''' "0x640a05" gives 100+1900, "10" and "05", so "2000/10/05"; any other length returns "0". Val
    ''' reads the "&amp;H" prefix as hexadecimal.
    ''' </summary>
    Function KeikaKaishibi2Date(ByVal strHex As String) As String
        Dim strRet As String
        Dim YYYY As String
        Dim MM As String
        Dim DD As String
        Dim strWork As String
        Dim strWorkV As Long

        If Len(strHex) = 8 Then
            strWork = "&H" & Mid(strHex, 3, 2)
            strWorkV = 1900 + Val(strWork)
            YYYY = CStr(strWorkV)

            strWork = "&H" & Mid(strHex, 5, 2)
            If Val(strWork) < 10 Then
                MM = "0" & CStr(Val(strWork))
            Else
                MM = CStr(Val(strWork))
            End If

            strWork = "&H" & Mid(strHex, 7, 2)
            If Val(strWork) < 10 Then
                DD = "0" & CStr(Val(strWork))
            Else
                DD = CStr(Val(strWork))
            End If
            strRet = YYYY & "/" & MM & "/" & DD
        Else
            strRet = "0"
        End If
        KeikaKaishibi2Date = strRet
    End Function

    ''' <summary>
    ''' Splits a number into its high and low 16-bit parts, so "131077" gives GLC 2 and LC 5. A
    ''' leading "*" gives -1, and values below 65536 stay whole in LC with GLC 0.
    ''' </summary>
    Function GLC(ByVal strLogic As String) As Long
        Dim lngLogic As Long

        If Mid(strLogic, 1, 1) = "*" Then
            GLC = -1
        Else
            ' CLng raises an exception on text that is not numeric, and negative numbers fall into
            ' the < 65536 branch and give 0.
            lngLogic = CLng(strLogic)
            If lngLogic < 65536 Then
                GLC = 0
            Else
                GLC = (lngLogic - LC(strLogic)) / 65536
            End If
        End If
    End Function

    ''' <summary>
    ''' GLC calls this to get the remainder it subtracts before dividing, so the two always agree on
    ''' the split; negative numbers are returned unchanged.
    ''' </summary>
    Function LC(ByVal strLogic As String) As Long
        Dim lngLogic As Long

        If Mid(strLogic, 1, 1) = "*" Then
            LC = -1
        Else
            lngLogic = CLng(strLogic)
            If lngLogic < 65536 Then
                LC = lngLogic
            Else
                LC = lngLogic Mod 65536
            End If
        End If
    End Function

    ''' <summary>
    ''' Discards the first two characters on the assumption that they are "0x", so unprefixed input
    ''' loses its first two hex digits. For example "0x1f" becomes "&amp;H1f", which is 31.
    ''' </summary>
    Public Function Hex2Lng(ByVal strHex As String) As Long
        strHex = "&H" & Mid(strHex, 3)
        Hex2Lng = Val(strHex)
    End Function

    ''' <summary>
    ''' Same prefix handling as Hex2Lng, with "&amp;" appended before Val and the result returned as
    ''' a Double.
    ''' </summary>
    Function Hex2Dbl(ByVal strHex As String) As Double
        strHex = "&H" & Mid(strHex, 3) & "&"
        Hex2Dbl = Val(strHex)
    End Function

    ''' <summary>
    ''' Lower-case hex with no prefix or padding, so 15 gives "f" and 255 gives "ff"; a negative
    ''' Long gives its 16-digit two's-complement form.
    ''' </summary>
    Function Lng2Hex(ByVal lDec As Long) As String
        Dim buf As String

        If lDec < 16 Then
            buf = LCase$(Hex$(lDec))
        Else
            buf = LCase$(Hex$(lDec))
        End If
        Lng2Hex = buf
    End Function

    ''' <summary>
    ''' Left-pads the lower-case hex to keta digits, so (10, 4) gives "000a"; when the hex is longer
    ''' than keta, as with (256, 2) giving "100", the result is Nothing.
    ''' </summary>
    Function Lng2Hex0Pad(ByVal lDec As Long, ByVal keta As Integer) As String
        Dim buf As String
        Dim size As Integer

        If lDec < 16 Then
            buf = LCase$(Hex$(lDec))
        Else
            buf = LCase$(Hex$(lDec))
        End If
        size = Len(buf)
        If keta >= size Then
            buf = (New String("0"c, keta - size)) & buf
        Else
            buf = Nothing
        End If
        Lng2Hex0Pad = buf
    End Function

    ''' <summary>
    ''' Packed date from base year 1985: the low byte holds day*8 (its low 3 bits are ignored) and
    ''' the value divided by 256 counts months from January of the base year. For example 31608 =
    ''' 123*256 + 120 gives day 15, month 123 mod 12 + 1 = 4 and year 1985 + 10, so "1995/04/15".
    ''' Zero or negative gives "不明".
    ''' </summary>
    Function CT_D(ByVal CVT As Long) As String
        Dim Ret As String
        Dim YY As Long
        Dim MM As Long
        Dim DD As Long
        Dim Y2 As String
        Dim M2 As String
        Dim D2 As String

        If CVT <= 0 Then
            Ret = "不明"
        Else
            DD = (CVT Mod 256) \ 8
            MM = (CVT \ 256) Mod 12 + 1
            YY = 1985 + CVT \ 256 \ 12

            Y2 = YY
            If MM < 10 Then
                M2 = "0" & CStr(MM)
            Else
                M2 = CStr(MM)
            End If

            If DD < 10 Then
                D2 = "0" & CStr(DD)
            Else
                D2 = CStr(DD)
            End If

            Ret = Y2 & "/" & M2 & "/" & D2
        End If

        CT_D = Ret
    End Function

    ''' <summary>
    ''' Inverse of CT_D. It reads year, month and day from fixed positions 1–4, 6–7 and 9–10
    ''' whatever the separators are, and leaves the low 3 bits zero, so "1995/04/15" gives 31608.
    ''' Non-numeric parts raise on the implicit conversion.
    ''' </summary>
    Function CT_C(ByVal DateStr As String) As Long
        Dim Ret As Long
        Dim YY As Long
        Dim MM As Long
        Dim DD As Long
        Dim Y2 As String
        Dim M2 As String
        Dim D2 As String

        Y2 = Mid$(DateStr, 1, 4)
        YY = Y2

        M2 = Mid$(DateStr, 6, 2)
        MM = M2

        D2 = Mid$(DateStr, 9, 2)
        DD = D2

        Ret = ((YY - 1985) * 12 + (MM - 1)) * 256 + DD * 8 + 0

        CT_C = Ret
    End Function

    ''' <summary>
    ''' Uses the high 16 bits of the unsigned 32-bit reading, decoded with CT_D's layout but from
    ''' base year 1995. M2 holds the padded day and Y2 the padded month, so the text is YYYYMMDD and
    ''' becomes a Long on return. A high part of 1–7 has month index 0 and day 0, giving "19950100",
    ''' which is also turned into 0.
    ''' </summary>
    Function KIGEN_FROM(ByVal KIGEN As Long) As Long
        Dim D_C As Long
        Dim DD As Long
        Dim MM As Long
        Dim YY As Long
        Dim YP As String
        Dim M2 As String
        Dim Y2 As String

        If KIGEN = 0 Then
            YP = "0"
        Else
            D_C = CLng(LongToUnsigned(KIGEN) / 65536)

            DD = (D_C Mod 256) \ 8
            MM = (D_C \ 256) Mod 12 + 1
            YY = 1995 + D_C \ 256 \ 12
            If DD < 10 Then
                M2 = "0" & CStr(DD)
            Else
                M2 = CStr(DD)
            End If

            If MM < 10 Then
                Y2 = "0" & CStr(MM)
            Else
                Y2 = CStr(MM)
            End If

            If D_C = 0 Then
                YP = "0"
            Else
                YP = YY & Y2 & M2
            End If
        End If

        If YP = "19950100" Then
            YP = "0"
        End If

        KIGEN_FROM = YP
    End Function

    ''' <summary>
    ''' Splits the unsigned reading into high and low 16 bits with MOD_EX; subtracting the low part
    ''' first makes the division by 65536 exact, and the high part goes to KigenToDate.
    ''' </summary>
    Function KIGEN_FROM_NEW(ByVal KIGEN As Long) As Long
        Dim D_C As Double
        Dim D_D As Long
        Dim YP As String

        If KIGEN = 0 Then
            YP = "0"
        Else
            D_C = LongToUnsigned(KIGEN)

            D_D = MOD_EX(D_C, OFFSET_2)
            Dim D_C2 As Long = CLng((D_C - D_D) / 65536)

            YP = KigenToDate(D_C2)
        End If

        ' KigenToDate(0) returns 1995*10000 + 1*100 + 0 = 19950100, so an empty half is reported
        ' as 0.
        If YP = "19950100" Then
            YP = "0"
        End If

        KIGEN_FROM_NEW = YP
    End Function

    Function KIGEN_TO(ByVal kigen As Long) As String
        Dim DD As Long
        Dim MM As Long
        Dim YP As String
        Dim YY As Long
        Dim YPP_YPP As Long

        If kigen = 0 Then
            YP = ""
        Else
            ' Uses the low 16 bits of the value. The result is "YYYY/M/D" without zero
            ' padding, or "" when empty.
            YPP_YPP = kigen And 65535
            ' For example 3656 = 14*256 + 72 gives day 72\8 = 9, month 14 mod 12 + 1 = 3 and year
            ' 1995 + 1, so "1996/3/9".
            DD = (YPP_YPP Mod 256) \ 8
            MM = (YPP_YPP \ 256) Mod 12 + 1
            YY = 1995 + YPP_YPP \ 256 \ 12

            If YPP_YPP = 0 Then
                YP = ""
            Else
                YP = YY & "/" & MM & "/" & DD
            End If
        End If

        KIGEN_TO = YP
    End Function

    ''' <summary>
    ''' Decodes the low 16 bits of the unsigned reading through KigenToDate, the partner of
    ''' KIGEN_FROM_NEW's high half.
    ''' </summary>
    Function KIGEN_TO_NEW(ByVal KIGEN As Long) As Long
        Dim D_D As Long
        Dim YP As String

        If KIGEN = 0 Then
            YP = "0"
        Else
            D_D = MOD_EX(LongToUnsigned(KIGEN), OFFSET_2)

            YP = KigenToDate(D_D)
        End If

        If YP = "19950100" Then
            YP = "0"
        End If

        KIGEN_TO_NEW = YP
    End Function

    ''' <summary>
    ''' Same as KIGEN_FROM_NEW but without LongToUnsigned; a negative input keeps its sign through
    ''' MOD_EX and the division, so KigenToDate receives a negative value.
    ''' </summary>
    Function KIGEN_FROM_NEW2(ByVal kigen As Long) As Long
        Dim D_C As Double
        Dim D_D As Long
        Dim YP As String

        If kigen = 0 Then
            YP = "0"
        Else
            D_C = kigen
            D_D = MOD_EX(D_C, OFFSET_2)
            Dim D_C2 As Long = CLng((D_C - D_D) / 65536)
            YP = KigenToDate(D_C2)
        End If

        If YP = "19950100" Then
            YP = "0"
        End If

        KIGEN_FROM_NEW2 = YP
    End Function

    ''' <summary>
    ''' Low-half partner of KIGEN_FROM_NEW2; a negative input gives a remainder of 0 or below,
    ''' because MOD_EX keeps the sign of num1.
    ''' </summary>
    Function KIGEN_TO_NEW2(ByVal kigen As Long) As Long
        Dim D_D As Long
        Dim YP As String

        If kigen = 0 Then
            YP = "0"
        Else
            D_D = MOD_EX(kigen, OFFSET_2)
            YP = KigenToDate(D_D)
        End If

        If YP = "19950100" Then
            YP = "0"
        End If

        KIGEN_TO_NEW2 = YP
    End Function

    ''' <summary>
    ''' Returns the unsigned 32-bit reading, so -1 gives 4294967295.
    ''' </summary>
    Function KIGEN_VAL(ByVal KIGEN As Long) As Double
        KIGEN_VAL = LongToUnsigned(KIGEN)
    End Function

    ''' <summary>
    ''' Truncating remainder done in Decimal, so Double inputs beyond the Long range divide without
    ''' floating-point rounding; the sign follows num1. For example (4294967295, 65536) gives 65535.
    ''' The Decimal result comes back as an Object and callers convert it implicitly.
    ''' </summary>
    Function MOD_EX(ByVal num1, ByVal num2) As Object
        MOD_EX = CDec(num1) - (Fix(CDec(num1) / CDec(num2)) * CDec(num2))
    End Function

    ''' <summary>
    ''' Maps 0 to 2^32-1 onto the signed 32-bit pattern, so 4294967295 gives -1; anything outside
    ''' that range raises runtime error 6 (Overflow).
    ''' </summary>
    Function UnsignedToLong(ByVal Value As Double) As Long
        If Value < 0 Or Value >= OFFSET_4 Then Error 6
        If Value <= MAXINT_4 Then
            UnsignedToLong = Value
        Else
            UnsignedToLong = Value - OFFSET_4
        End If
    End Function

    ''' <summary>
    ''' Inverse of UnsignedToLong: negative values gain 2^32, so -1 gives 4294967295.
    ''' </summary>
    Function LongToUnsigned(ByVal Value As Long) As Double
        If Value < 0 Then
            LongToUnsigned = Value + OFFSET_4
        Else
            LongToUnsigned = Value
        End If
    End Function

    ''' <summary>
    ''' 16-bit version: 0 to 65535 maps onto signed values, with 65535 giving -1, and error 6
    ''' outside that range.
    ''' </summary>
    Function UnsignedToInteger(ByVal Value As Long) As Integer
        If Value < 0 Or Value >= OFFSET_2 Then Error 6
        If Value <= MAXINT_2 Then
            UnsignedToInteger = Value
        Else
            UnsignedToInteger = Value - OFFSET_2
        End If
    End Function

    ''' <summary>
    ''' Inverse of UnsignedToInteger, so -1 gives 65535.
    ''' </summary>
    Function IntegerToUnsigned(ByVal Value As Integer) As Long
        If Value < 0 Then
            IntegerToUnsigned = Value + OFFSET_2
        Else
            IntegerToUnsigned = Value
        End If
    End Function


    ''' <summary>
    ''' Emits bits from the lowest upward while 2^i does not exceed n, then left-pads to digit
    ''' characters. For example (5, 8) builds "101" and returns "00000101". Zero or negative n skips
    ''' the loop and gives all zeros, and a value wider than digit is not cut down.
    ''' </summary>
    Public Function Dec2Bin(ByVal n As Long, ByVal digit As Long) As String
        Dim s As String
        Dim i As Long
        i = 0
        Do While n >= (2 ^ i)
            If (n And (2 ^ i)) <> 0 Then
                s = "1" & s
            Else
                s = "0" & s
            End If

            i = i + 1
        Loop

        ''左に0を充填して返す
        Dec2Bin = padZero(s, digit)
    End Function

    ''文字列の左に0を充填する
    Public Function padZero(ByVal s As String, ByVal digit As Long) As String
        ' PadLeft never shortens, so a longer string is returned unchanged.
        padZero = s.PadLeft(digit, "0"c)
    End Function

    ''' <summary>
    ''' Each character's Val is weighted by its place value from the right, so "1011" gives 8+0+2+1
    ''' = 11; an empty string gives 0 and digits other than 0/1 are still multiplied in.
    ''' </summary>
    Public Function Bin2Dec(ByVal strBin As String) As Long
        Dim i As Integer
        Dim outDec As Long
        Dim lenStr As Integer

        lenStr = Len(strBin)
        For i = lenStr To 1 Step -1
            outDec = outDec + (Val(Mid(strBin, i, 1)) * (2 ^ (lenStr - i)))
        Next

        Bin2Dec = outDec
    End Function

    ''' <summary>
    ''' Produces exactly four bits per input hex digit, keeping leading zeros, so "0a" gives
    ''' "00001010". CInt(True) is -1, so negating it writes "1" for a set bit and "0" otherwise.
    ''' </summary>
    Public Function Hex2Bin(ByVal strHex As String) As String
        Dim num As Long
        Dim i As Integer
        Dim retStr As String

        num = CLng("&H" & strHex)
        For i = Len(strHex) * 4 - 1 To 0 Step -1
            retStr = retStr & -CInt(CBool(num And (2 ^ i)))
        Next

        Hex2Bin = retStr
    End Function

    ''' <summary>
    ''' Extracts one tag's value from a record string returned by the table control. In "getstr"
    ''' mode the value starts after the first space found at least 3 characters past the end of the
    ''' tag name; in "setstr" mode, after the first space following the tag name. An unquoted value
    ''' runs to the next comma or the end of the string. A quoted value runs to the closing quote,
    ''' with doubled quotes skipped over and left doubled. dq = 0 strips the outer quotes, any other
    ''' dq keeps them, and a missing tag gives "".
    ''' </summary>
    Public Function GetMasterTagData(ByVal mode As String, ByVal master_tagstr As String, ByVal SrcTag As String, ByVal dq As Integer) As String
        Dim spos As Integer
        Dim ipos As Integer
        Dim isize As Integer

        ''SrcTagの開始位置を求める
        spos = InStr(master_tagstr, SrcTag)

        ''KU_LOGICとKU_LOGIC2との弁別処理
        isize = InStr(master_tagstr, "KU_LOGIC2")
        ' A plain InStr for "KU_LOGIC" would also match inside "KU_LOGIC2"; when the first match
        ' is that longer tag, the search restarts just after it.
        If spos = isize And SrcTag = "KU_LOGIC" Then
            spos = InStr(isize + 1, master_tagstr, SrcTag)
        End If

        ''データが取得できた場合(データなしの場合への対応 spos <> 0)
        If spos <> 0 Then
            ''データの開始位置
            If mode = "setstr" Then
                spos = InStr(spos + Len(SrcTag), master_tagstr, " ")
            ElseIf mode = "getstr" Then
                spos = InStr(spos + Len(SrcTag) + 3, master_tagstr, " ")

            End If
            If Mid$(master_tagstr, spos + 1, 1) <> """" Then
                ''データの終端（次のパラメータとの区切り）
                ipos = InStr(spos + 1, master_tagstr, ",")
                If ipos = 0 Then
                    GetMasterTagData = Right$(master_tagstr, Len(master_tagstr) - spos)
                Else
                    GetMasterTagData = Mid$(master_tagstr, spos + 1, ipos - spos - 1)
                End If
            Else
                'これ以降は文字列用処理
                ipos = InStr(spos + 2, master_tagstr, """")
                ' A quote followed by another quote is an escaped quote inside the value, so the
                ' search moves past the pair and looks for the next quote.
                Do While Mid$(master_tagstr, ipos, 2) = """"""
                    ''データの終端（次のパラメータとの区切り：""")が出てきた場合
                    ipos = InStr(ipos + 2, master_tagstr, """")
                Loop
                If dq = 0 Then
                    GetMasterTagData = Mid$(master_tagstr, spos + 2, ipos - spos - 2)
                Else
                    GetMasterTagData = Mid$(master_tagstr, spos + 1, ipos - spos)
                End If
            End If
        Else
            GetMasterTagData = ""
        End If
    End Function

    ''' <summary>
    ''' Splits a YYYYMMDD number and asks the COM utility's makeKigen to pack it. CreateObject runs
    ''' before On Error Resume Next, so a failure there reaches the caller. Any error other than 438
    ''' is ignored and the result stays 0.
    ''' </summary>
    Function DateToKigen(ByVal yyyymmdd As Long) As Long
        Dim YYYY As Long
        Dim MM As Long
        Dim DD As Long

        YYYY = yyyymmdd \ 10000
        MM = (yyyymmdd Mod 10000) \ 100
        DD = yyyymmdd Mod 100

        If du_kigen Is Nothing Then
            du_kigen = CreateObject("DrsUtilCom.DrsUtil")
        End If

        On Error Resume Next
        DateToKigen = du_kigen.makeKigen(YYYY, MM, DD)
        If Err.Number = 438 Then
            Dim x1 As Long
            Dim x2 As Long
            Dim x3 As Long
            Dim x4 As Long

            ' Fallback packing: x1 counts months from January 1995, its low byte goes into bits
            ' 8–15, day*8 into bits 3–7 and its high byte into bits 0–2. For example 19960309
            ' gives x1 = 14, so 3584 + 72 + 0 = 3656, the inverse of KigenToDate.
            x1 = ((YYYY - 1995) * 12) + MM - 1
            x2 = (x1 And 255) * 256
            x3 = DD * 8
            x4 = (x1 And 65280) / 256
            DateToKigen = x2 + x3 + x4
        End If

    End Function

    ''' <summary>
    ''' Unpacks to a YYYYMMDD number, first through the COM utility's fromKigen, which is expected
    ''' to fill the three variables it is passed. On error 438 it rebuilds the month index from bits
    ''' 8–15 plus bits 0–2 as the high part, with 7 there read as 0. For example 3656 gives month
    ''' index 14 and day 72/8 = 9, so 19960309. Other errors leave the parts at 0, so the result is
    ''' 0.
    ''' </summary>
    Function KigenToDate(ByVal value As Long) As Long
        Dim YYYY As Integer
        Dim MM As Integer
        Dim DD As Integer
        Dim x1 As Long
        Dim x2 As Long

        If du_kigen Is Nothing Then
            du_kigen = CreateObject("DrsUtilCom.DrsUtil")
        End If

        On Error Resume Next
        du_kigen.fromKigen(value, YYYY, MM, DD)
        If Err.Number = 438 Then
            x1 = (value And 65280) / 256
            x2 = value And 7
            If x2 = 7 Then x2 = 0
            x1 = ((x2 * 256) + x1)
            YYYY = (x1 \ 12) + 1995
            MM = (x1 Mod 12) + 1
            DD = (value And 248) / 8
            KigenToDate = YYYY * 10000 + MM * 100 + DD
            Exit Function
        End If

        KigenToDate = YYYY * 10000 + MM * 100 + DD
    End Function

    ''' <summary>
    ''' Same YY/MM/DD hex layout as KeikaKaishibi2Date: "0x640a05" gives "2000/10/05". Exactly
    ''' "0x000000" gives "", and any other length than 8 leaves the result unset.
    ''' </summary>
    Function PBIRTH2STR(ByVal pbirth_str As String) As Object
        Dim ld As Long
        Dim lm As Long
        Dim ly As Long
        Dim ccyymmdd As String
        Dim strRet As String

        ' 0xYYMMDD = 生年月日 (HEX)

        If pbirth_str = "0x000000" Then
            strRet = ""
        ElseIf Len(pbirth_str) = 8 Then
            ly = Hex2Lng(Mid$(pbirth_str, 1, 4)) + 1900
            lm = Hex2Lng("0x" & Mid$(pbirth_str, 5, 2))
            ld = Hex2Lng("0x" & Mid$(pbirth_str, 7, 2))

            Dim strLM As String
            Dim strLD As String
            If lm < 10 Then
                strLM = "0" & CStr(lm)
            Else
                strLM = CStr(lm)
            End If
            If ld < 10 Then
                strLD = "0" & CStr(ld)
            Else
                strLD = CStr(ld)
            End If
            strRet = CStr(ly) + "/" + strLM + "/" + strLD
        End If

        PBIRTH2STR = strRet
    End Function
    ''' <summary>
    ''' Insurance start dates share the birthday field layout, so this reuses PBIRTH2STR.
    ''' </summary>
    Function HO_KAISHI2STR(ByVal ho_kaishi_str As String) As String
        Dim strRet As String
        strRet = PBIRTH2STR(ho_kaishi_str)
        HO_KAISHI2STR = strRet
    End Function
    ''' <summary>
    ''' The end date uses the same layout and the same empty and wrong-length results as PBIRTH2STR.
    ''' </summary>
    Function HO_SHUURYO2STR(ByVal hoshuuryo_str As String) As String
        Dim strRet As String
        strRet = PBIRTH2STR(hoshuuryo_str)
        HO_SHUURYO2STR = strRet
    End Function

    ''' <summary>
    ''' Only the exact texts "0x00" and "0x01" are recognised; anything else, including upper-case
    ''' or unprefixed forms, gives "？".
    ''' </summary>
    Function PSEX2STR(ByVal psex_str As String) As Object
        If psex_str = "0x00" Then
            PSEX2STR = "男"
        ElseIf psex_str = "0x01" Then
            PSEX2STR = "女"
        Else
            PSEX2STR = "？"
        End If
    End Function

    ''' <summary>
    ''' Two upper-case hex digits per character via Asc, which uses the current ANSI code page, so
    ''' "AB" gives "4142". A character whose code needs more than two hex digits adds all of them,
    ''' and single digits are zero-padded. The ByRef argument is only read.
    ''' </summary>
    Public Function Str2Hex(ByRef in_Str As String) As String
        Dim i As Integer
        Dim outStr As String
        Dim strWork As String

        outStr = ""
        For i = 1 To Len(in_Str)
            strWork = Mid(in_Str, i, 1)
            strWork = Hex(Asc(Mid(in_Str, i, 1)))
            If Len(strWork) = 1 Then strWork = "0" & strWork
            outStr = outStr & strWork
        Next i

        Str2Hex = outStr
    End Function

    ''' <summary>
    ''' Looks up each of the nine codes in argument order and joins the names with no separator; a
    ''' code with no match adds "", so the output cannot be split back by code.
    ''' </summary>
    Function Keika2Byoumei(ByVal st1 As String, ByVal st2 As String, ByVal st3 As String, ByVal st4 As String, ByVal st5 As String, ByVal kecode As String, ByVal sb1 As String, ByVal sb2 As String, ByVal sb3 As String) As String
        Dim strRet As String
        Dim strBuf As String

        strRet = ""
        strBuf = ""
        '( 開始病、現在病名、修飾語名、修飾コード、キーとなる病名コード)
        '新規1): getByoumeiFromIDCOD()を使用する

        strBuf = getByoumeiFromIDCOD(st1)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(st2)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(st3)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(st4)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(st5)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(kecode)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(sb1)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(sb2)
        strRet = strRet & strBuf

        strBuf = getByoumeiFromIDCOD(sb3)
        strRet = strRet & strBuf

        Keika2Byoumei = strRet
    End Function

    ''' <summary>
    ''' Same lazy-open, two-table fallback pattern as getKuNameFromIDCODSQ, using the BY tables, key
    ''' length 3 and the BY_NAME tag; a code with no match in either table gives "".
    ''' </summary>
    Function getByoumeiFromIDCOD(ByVal strIDCOD As String) As String
        Dim strRet As String
        Dim Record As String = ""
        Dim pReturnValu_bym As Integer
        Dim pReturnValu_byo As Integer

        If pantbobj_bym Is Nothing Then
            pantbobj_bym = CreateObject("pantb32.CPantbCtrl")
            pReturnValu_bym = pantbobj_bym.OpenDB("BY_MASTE.DBF", "BYMIDCOD.NDX,BYMCODE.NDX,BYMYOMI.NDX,BYMDENCD.NDX,BYMYOMI2.NDX")
            pReturnValu_bym = pantbobj_bym.AttachIndex("BYMIDCOD.NDX")
        End If
        If pantbobj_byo Is Nothing Then
            pantbobj_byo = CreateObject("pantb32.CPantbCtrl")
            pReturnValu_byo = pantbobj_byo.OpenDB("byoumei.dbf", "BY_IDCOD.NDX,BY_YOMI.NDX,BY_CODE.NDX")
            pReturnValu_byo = pantbobj_byo.AttachIndex("BY_IDCOD.NDX")
        End If

        'bym 检索
        pReturnValu_bym = pantbobj_bym.SetKeyValueAndKeyLength(strIDCOD, 3)
        pReturnValu_byo = pantbobj_byo.SetKeyValueAndKeyLength(strIDCOD, 3)
        pReturnValu_bym = pantbobj_bym.Select(1)
        If pReturnValu_bym > 0 Then
            pReturnValu_bym = pantbobj_bym.MoveTop
            Record = pantbobj_bym.getfields
            getByoumeiFromIDCOD = GetMasterTagData("getstr", Record, "BY_NAME", 0)
        Else
            'byo 检索
            pReturnValu_byo = pantbobj_byo.Select(1)
            If pReturnValu_byo > 0 Then
                pReturnValu_byo = pantbobj_byo.MoveTop
                Record = pantbobj_byo.getfields
                getByoumeiFromIDCOD = GetMasterTagData("getstr", Record, "BY_NAME", 0)
            End If
        End If

        strRet = Trim(getByoumeiFromIDCOD)
        getByoumeiFromIDCOD = strRet
    End Function
End Module
