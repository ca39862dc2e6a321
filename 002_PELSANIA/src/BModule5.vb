''' <summary>
''' Writes records through a late-bound table object `Obj` by driving its cursor, field-setting,
''' transaction and store calls, and reports the outcome as the status codes declared below. The
''' `_ZEN_SYOU` routines act on each of `ct` records from the top. The `_NOT_ZEN_SYOU` routines
''' first compare each record with a `BFields` value, using the `taishou` selector, and write only
''' matching rows. A routine returns `FUNC_RET_TIMEOUT` as soon as a checked call on `Obj` returns
''' `PANTB_RET_TIMEOUT`, and leaves its later steps undone. `LeftB` is a separate helper that cuts a
''' string to a Shift_JIS byte length.
''' </summary>
Module BModule5

    ''' <summary>
    ''' Holds one record's values. The routines here read only `BY_ID`, `BY_NCODE`, `BY_NAME`,
    ''' `BY_GROUP` and `BY_ZTYPE` from it, to decide which stored rows match.
    ''' </summary>
    Public Structure BFields
        Dim Record As String

        Dim Opt As Integer
        Dim BY_ID As String
        Dim BY_NCODE As Long
        Dim BY_NAME As String
        Dim BY_YOMI As String
        Dim BY_SHU As String
        Dim BY_CODE As String
        Dim BY_LOGIC As Long
        Dim BY_ID1 As String
        Dim BY_NCODE1 As Long
        Dim BY_ID2 As String
        Dim BY_NCODE2 As Long
        Dim BY_ID3 As String
        Dim BY_NCODE3 As Long
        Dim BY_ID4 As String
        Dim BY_NCODE4 As Long
        Dim BY_ICD As String
        Dim BY_DENCD As String
        Dim BY_KANRINO As String
        Dim BY_GROUP As String
        Dim BY_FLAG As String
        Dim BY_KUBUN As String
        Dim BY_EDIT As String
        Dim BY_ZTYPE As String
        Dim BY_LEVEL As Long

        Dim IKOU_OLD_ID As String
        Dim IKOU_OLD_NCODE As Long
        Dim IKOU_OLD_NAME As String
        Dim IKOU_OLD_DENCD As String
        Dim IKOU_IKOU_KUBUN As Long
        Dim IKOU_BY_ID As String
        Dim IKOU_BY_NCODE As Long
        Dim IKOU_BY_NAME As String
        Dim IKOU_BY_DENCD As String

        Dim IKOU_KAKIKAEMOTO_HAISHI_DATE As String
        Dim BY_KIGEN As Double

    End Structure

    ''' <summary>
    ''' This is the timeout code returned by calls on `Obj`, which the routines turn into
    ''' `FUNC_RET_TIMEOUT` (-5) before stopping. `UPDATE_RET_NG` has the same value, -2.
    ''' </summary>
    Public Const PANTB_RET_TIMEOUT As Integer = -2
    Public Const FUNC_RET_TIMEOUT As Integer = -5

    Public Const APPEND_RET_OK As Integer = 1
    Public Const APPEND_RET_NG As Integer = -1
    Public Const UPDATE_RET_OK As Integer = 2
    Public Const UPDATE_RET_NG As Integer = -2
    ''' <summary>
    ''' These are the selectors for the `taishou` argument. `RIN_ICD` matches on ID and code, and
    ''' `RIN_ICDTITLE` and `ZOKU` match on name. Neither `_NOT_ZEN_SYOU` routine handles `zen_syou`,
    ''' so with it no row ever matches.
    ''' </summary>
    Public Const zen_syou As Integer = 0
    Public Const ZOKU As Integer = 1
    Public Const RIN_ICD As Integer = 2
    Public Const RIN_ICDTITLE As Integer = 3

    ''' <summary>
    ''' `DELETE_RET_OK` is produced only when at least one row was removed. `SONOTA_RET_ERROR` (0)
    ''' marks a clean delete pass that found nothing to remove.
    ''' </summary>
    Public Const DELETE_RET_OK As Integer = 3
    Public Const DELETE_RET_NG As Integer = -3
    Public Const SONOTA_RET_ERROR As Integer = 0

    ''' <summary>
    ''' Appends one new record: `Add`, then `SetFields` with `set_str`, then `StoreToDB(0)` inside a
    ''' `BeginTransaction`/`EndTransaction` pair. Success needs `Add`, `SetFields` and `StoreToDB`
    ''' to return 0. Results from the transaction calls are checked only for a timeout.
    ''' </summary>
    Function AddwhenNoRecord_ZEN_SYOU(ByVal Obj As Object, ByVal set_str As String) As Integer
        Dim ret1 As Integer
        Dim ret2 As Integer
        Dim ret3 As Integer
        Dim ret4 As Integer
        Dim ret5 As Integer

        ret1 = Obj.Add()
        If ret1 = PANTB_RET_TIMEOUT Then
            AddwhenNoRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        ret2 = Obj.SetFields(set_str)
        If ret2 = PANTB_RET_TIMEOUT Then
            AddwhenNoRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        ret3 = Obj.BeginTransaction("", 0)
        If ret3 = PANTB_RET_TIMEOUT Then
            AddwhenNoRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        ret4 = Obj.StoreToDB(0)
        If ret4 = PANTB_RET_TIMEOUT Then
            AddwhenNoRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        ret5 = Obj.EndTransaction(0, 0)
        If ret5 = PANTB_RET_TIMEOUT Then
            AddwhenNoRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        If ret1 = 0 And ret2 = 0 And ret4 = 0 Then
            AddwhenNoRecord_ZEN_SYOU = APPEND_RET_OK
        Else
            AddwhenNoRecord_ZEN_SYOU = APPEND_RET_NG
        End If
    End Function

    ''' <summary>
    ''' Rewrites each of `ct` records from the top with the same `set_str`, storing each with
    ''' `StoreToDB(1)` in its own transaction and then moving next. Example: with `ct` 3, if one
    ''' store returns a non-timeout error, 2 rows count and the result is `APPEND_RET_NG`. With `ct`
    ''' 0 the loop never runs and the result is `APPEND_RET_OK`.
    ''' </summary>
    Function AddwhenSomeRecord_ZEN_SYOU(ByVal Obj As Object, ByVal ct As Long, ByVal set_str As String) As Integer
        Dim i As Long
        Dim tuika_kensu As Integer
        Dim ret1 As Integer
        Dim ret2 As Integer
        Dim ret3 As Integer
        Dim ret4 As Integer
        Dim ret5 As Integer
        Dim ret6 As Integer

        ret1 = Obj.MoveTop()
        If ret1 = PANTB_RET_TIMEOUT Then
            AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If

        For i = 1 To ct
            ret2 = Obj.SetFields(set_str)
            If ret2 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret3 = Obj.BeginTransaction("", 0)
            If ret3 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret4 = Obj.StoreToDB(1)
            If ret4 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret5 = Obj.EndTransaction(0, 0)
            If ret5 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret6 = Obj.MoveNext()
            If ret6 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ' `MoveTop` must have returned 1, unlike the other calls, which must return 0. `ret1`
            ' never changes inside the loop, so if `MoveTop` gave anything else, no row counts.
            If ret1 = 1 And ret2 = 0 And ret4 = 0 Then
                tuika_kensu = tuika_kensu + 1
            End If
        Next i
        If ct = tuika_kensu Then
            AddwhenSomeRecord_ZEN_SYOU = APPEND_RET_OK
        Else
            AddwhenSomeRecord_ZEN_SYOU = APPEND_RET_NG
        End If
    End Function

    ''' <summary>
    ''' Walks `ct` records from the top and rewrites each one that matches `Inf` under `taishou`.
    ''' Unmatched rows are passed over but still counted, and `k` tracks how many were passed over.
    ''' When no row matched, a new record is appended instead. The result is `APPEND_RET_OK` only if
    ''' the count reaches `ct`.
    ''' </summary>
    Function AddwhenSomeRecord_NOT_ZEN_SYOU(ByVal Obj As Object, ByVal ct As Long, ByVal set_str As String, ByVal Inf As BFields, ByVal taishou As Integer) As Integer
        Dim i As Long
        Dim chk_matome_kubun As Integer
        Dim tuika_kensu As Integer
        Dim ret1 As Integer
        Dim ret2 As Integer
        Dim ret3 As Integer
        Dim ret4 As Integer
        Dim ret5 As Integer
        Dim ret6 As Integer
        Dim BY_ID As String
        Dim BY_NAME As String
        Dim BY_DENCD As String
        Dim dbdata As String
        Dim k As Long
        Dim chk_continue As Integer

        ret1 = Obj.MoveTop()
        If ret1 = PANTB_RET_TIMEOUT Then
            AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If
        k = 0
        For i = 1 To ct
            dbdata = Obj.getFields()
            ' For `RIN_ICD`, the text of `BY_NCODE` is compared with the `Long` `Inf.BY_NCODE`,
            ' which relies on VB's implicit conversion. A `taishou` not handled here leaves
            ' `chk_matome_kubun` at its initial 0 on every row.
            If taishou = RIN_ICD Then
                BY_ID = Trim$(Form1.read_CurRecord(dbdata, "BY_ID"))
                BY_DENCD = Trim$(Form1.read_CurRecord(dbdata, "BY_NCODE"))
                If BY_ID = Inf.BY_ID And BY_DENCD = Inf.BY_NCODE Then
                    chk_matome_kubun = 1
                Else
                    chk_matome_kubun = 0
                End If
            ElseIf taishou = RIN_ICDTITLE Or taishou = ZOKU Then
                BY_NAME = Trim$(Form1.read_CurRecord(dbdata, "BY_NAME"))
                If BY_NAME = Inf.BY_NAME Then
                    chk_matome_kubun = 1
                Else
                    chk_matome_kubun = 0
                End If
            End If
            If chk_matome_kubun = 1 Then
                ret2 = Obj.SetFields(set_str)
                If ret2 = PANTB_RET_TIMEOUT Then
                    AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If

                ret3 = Obj.BeginTransaction("", 0)
                If ret3 = PANTB_RET_TIMEOUT Then
                    AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If

                ret4 = Obj.StoreToDB(1)
                If ret4 = PANTB_RET_TIMEOUT Then
                    AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If

                ret5 = Obj.EndTransaction(0, 0)
                If ret5 = PANTB_RET_TIMEOUT Then
                    AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If

                ret6 = Obj.MoveNext()
                If ret6 = PANTB_RET_TIMEOUT Then
                    AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If

                If ret1 = 1 And ret2 = 0 And ret4 = 0 Then
                    tuika_kensu = tuika_kensu + 1
                End If

            Else
                ' `MoveNext` is not called after the `ct`-th row. An unmatched row is still
                ' counted so that it balances against `ct` at the end.
                If i < ct Then
                    ret6 = Obj.MoveNext()
                    If ret6 = PANTB_RET_TIMEOUT Then
                        AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                        Exit Function
                    End If
                Else
                    chk_continue = 0
                End If
                tuika_kensu = tuika_kensu + 1
                k = k + 1
            End If
        Next i
        ' `k` equals `ct` only when no row matched, which includes `ct` 0. One is taken off the
        ' count, so the appended record must succeed to bring it back to `ct`. Example: with `ct`
        ' 3 and no match, the count is 3, less 1 is 2, and a clean append makes 3, giving
        ' `APPEND_RET_OK`. With `ct` 0 the count drops to -1 and a clean append returns it to 0.
        If k = ct Then
            tuika_kensu = tuika_kensu - 1
            ret2 = Obj.Add()
            If ret2 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret3 = Obj.SetFields(set_str)
            If ret3 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret4 = Obj.BeginTransaction("", 0)
            If ret4 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret5 = Obj.StoreToDB(0)
            If ret5 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If

            ret6 = Obj.EndTransaction(0, 0)
            If ret6 = PANTB_RET_TIMEOUT Then
                AddwhenSomeRecord_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If
            If ret2 = 0 And ret3 = 0 And ret5 = 0 Then
                tuika_kensu = tuika_kensu + 1
            End If

        End If

        If ct = tuika_kensu Then
            AddwhenSomeRecord_NOT_ZEN_SYOU = APPEND_RET_OK
        Else
            AddwhenSomeRecord_NOT_ZEN_SYOU = APPEND_RET_NG
        End If
    End Function

    ''' <summary>
    ''' Rewrites each of `ct` records from the top with `set_str`, without any transaction calls.
    ''' `StoreToDB(1)` runs only when `SetFields` returned 0. A row counts when `MoveTop` returned 1
    ''' and both calls returned 0. The result is `UPDATE_RET_OK` when all `ct` rows count, or when
    ''' `ct` is 0.
    ''' </summary>
    Function Update_ZEN_SYOU(ByVal Obj As Object, ByVal ct As Long, ByVal set_str As String) As Integer
        Dim upd_kensu As Long
        Dim tuika_kensu As Integer
        Dim ret1 As Integer
        Dim ret2 As Integer
        Dim ret3 As Integer
        Dim ret4 As Integer

        upd_kensu = 0
        ret1 = Obj.MoveTop()
        If ret1 = PANTB_RET_TIMEOUT Then
            Update_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If
        Do While upd_kensu < ct
            ret2 = Obj.SetFields(set_str)
            If ret2 = PANTB_RET_TIMEOUT Then
                Update_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If
            If ret2 = 0 Then
                ret3 = Obj.StoreToDB(1)
                If ret3 = PANTB_RET_TIMEOUT Then
                    Update_ZEN_SYOU = FUNC_RET_TIMEOUT
                    Exit Function
                End If
            End If
            upd_kensu = upd_kensu + 1
            ret4 = Obj.MoveNext()
            If ret4 = PANTB_RET_TIMEOUT Then
                Update_ZEN_SYOU = FUNC_RET_TIMEOUT
                Exit Function
            End If
            ' If `SetFields` failed, `ret3` still holds the previous row's value, but the `ret2`
            ' test already rejects the row.
            If ret1 = 1 And ret2 = 0 And ret3 = 0 Then
                tuika_kensu = tuika_kensu + 1
            End If
        Loop
        If ct = tuika_kensu Then
            Update_ZEN_SYOU = UPDATE_RET_OK
        Else
            Update_ZEN_SYOU = UPDATE_RET_NG
        End If

    End Function

    ''' <summary>
    ''' Walks `ct` records from the top. Each row matching `Inf` under `taishou` is either
    ''' rewritten, when `APP_or_UPD_or_DEL` equals `UPDATE_RET_OK`, or removed with `RemoveFromDB`
    ''' for any other value. `seikou_kensu` counts rows handled without error, unmatched rows
    ''' included. `sakujo_kensu` counts matched rows in both modes.
    ''' </summary>
    Function Delete_NOT_ZEN_SYOU(ByVal Obj As Object, ByVal ct As Long, ByVal set_str As String, ByVal Inf As BFields, ByVal taishou As Integer, ByVal APP_or_UPD_or_DEL As Integer) As Integer
        Dim chk_matome_kubun As Integer
        Dim tuika_kensu As Long
        Dim sakujo_kensu As Long
        Dim seikou_kensu As Integer
        Dim ret1 As Integer
        Dim ret2 As Integer
        Dim ret3 As Integer
        Dim ret4 As Integer
        Dim ret5 As Integer
        Dim ret6 As Integer
        Dim BY_ID As String
        Dim BY_NAME As String
        Dim BY_DENCD As String
        Dim BY_GROUP As String
        Dim BY_ZTYPE As String
        Dim dbdata As String

        tuika_kensu = 0
        sakujo_kensu = 0
        ret1 = Obj.MoveTop()

        If ret1 = PANTB_RET_TIMEOUT Then
            Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
            Exit Function
        End If
        Do While tuika_kensu < ct
            dbdata = Obj.getFields()
            ' Here ZOKU matches on name, group and type, whereas the append routine matches ZOKU
            ' on name alone.
            If taishou = RIN_ICD Then
                BY_ID = Trim$(Form1.read_CurRecord(dbdata, "BY_ID"))
                BY_DENCD = Trim$(Form1.read_CurRecord(dbdata, "BY_NCODE"))
                If BY_ID = Inf.BY_ID And BY_DENCD = Inf.BY_NCODE Then
                    chk_matome_kubun = 1
                Else
                    chk_matome_kubun = 0
                End If

            ElseIf taishou = RIN_ICDTITLE Then
                BY_NAME = Trim$(Form1.read_CurRecord(dbdata, "BY_NAME"))
                If BY_NAME = Inf.BY_NAME Then
                    chk_matome_kubun = 1
                Else
                    chk_matome_kubun = 0
                End If
            ElseIf taishou = ZOKU Then
                BY_NAME = Trim$(Form1.read_CurRecord(dbdata, "BY_NAME"))
                BY_GROUP = Trim$(Form1.read_CurRecord(dbdata, "BY_GROUP"))
                BY_ZTYPE = Trim$(Form1.read_CurRecord(dbdata, "BY_ZTYPE"))

                If BY_NAME = Inf.BY_NAME And BY_GROUP = Inf.BY_GROUP And BY_ZTYPE = Inf.BY_ZTYPE Then
                    chk_matome_kubun = 1
                Else
                    chk_matome_kubun = 0
                End If
            End If
            If chk_matome_kubun = 1 Then
                If APP_or_UPD_or_DEL = UPDATE_RET_OK Then
                    ret2 = Obj.SetFields(set_str)
                    If ret2 = PANTB_RET_TIMEOUT Then
                        Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                        Exit Function
                    End If
                    If ret2 = 0 Then

                        ret3 = Obj.BeginTransaction("", 0)
                        If ret3 = PANTB_RET_TIMEOUT Then
                            Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                            Exit Function
                        End If

                        ret4 = Obj.StoreToDB(1)
                        If ret4 = PANTB_RET_TIMEOUT Then
                            Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                            Exit Function
                        End If

                        ret5 = Obj.EndTransaction(0, 0)
                        If ret5 = PANTB_RET_TIMEOUT Then
                            Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                            Exit Function
                        End If
                    End If
                    ret6 = Obj.MoveNext()
                    If ret6 = PANTB_RET_TIMEOUT Then
                        Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                        Exit Function
                    End If
                Else
                    ' No `MoveNext` follows `RemoveFromDB`, so where the cursor stands next is
                    ' left to `Obj`. `ret4` is set to 0 so that the success test below rests only
                    ' on `MoveTop` and `RemoveFromDB`.
                    ret2 = Obj.RemoveFromDB()
                    If ret2 = PANTB_RET_TIMEOUT Then
                        Delete_NOT_ZEN_SYOU = FUNC_RET_TIMEOUT
                        Exit Function
                    End If
                    ret3 = 0
                    ret4 = 0
                End If

                sakujo_kensu = sakujo_kensu + 1
                If ret1 = 1 And ret2 = 0 And ret4 = 0 Then
                    seikou_kensu = seikou_kensu + 1
                End If
            Else

                ' An unmatched row counts as handled whenever `MoveTop` returned 1. This
                ' `MoveNext` result is not read, so a timeout here does not stop the loop.
                Obj.MoveNext()
                If ret1 = 1 Then
                    seikou_kensu = seikou_kensu + 1
                End If
            End If
            tuika_kensu = tuika_kensu + 1
        Loop

        ' Example in delete mode: with `ct` 4 and one row matched and removed cleanly,
        ' `seikou_kensu` is 4 and `sakujo_kensu` is 1, giving `DELETE_RET_OK`. If nothing matches,
        ' `seikou_kensu` is still 4 but `sakujo_kensu` is 0, giving `SONOTA_RET_ERROR`. In update
        ' mode, a fully counted pass is `UPDATE_RET_OK` even if no row matched.
        If seikou_kensu = ct Then
            If APP_or_UPD_or_DEL = UPDATE_RET_OK Then
                Delete_NOT_ZEN_SYOU = UPDATE_RET_OK
            ElseIf sakujo_kensu > 0 Then
                Delete_NOT_ZEN_SYOU = DELETE_RET_OK
            Else
                Delete_NOT_ZEN_SYOU = SONOTA_RET_ERROR
            End If
        Else
            If APP_or_UPD_or_DEL = UPDATE_RET_OK Then
                Delete_NOT_ZEN_SYOU = UPDATE_RET_NG
            Else
                Delete_NOT_ZEN_SYOU = DELETE_RET_NG
            End If
        End If

    End Function

    ''' <summary>
    ''' Keeps the first `length` bytes of `value` in Shift_JIS. Padding with spaces to `length`
    ''' characters first guarantees at least `length` bytes, since each character encodes to one
    ''' byte or more. Example: "abc" with 5 gives "abc" plus two spaces, and "abcdef" with 3 gives
    ''' "abc". A double-byte character crossing the cut is split. A negative `length` makes
    ''' `PadRight` throw.
    ''' </summary>
    Function LeftB(ByVal value As String, ByVal length As Integer) As String
        Dim sjis As System.Text.Encoding

        Dim b() As Byte

        sjis = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim padded As String
        padded = value.PadRight(length)
        b = sjis.GetBytes(padded)
        LeftB = sjis.GetString(b, 0, length)
    End Function
End Module
