' Maintains the generic-name records in the kusuri.dbf drug master from a form whose buttons each
' ask for confirmation first. One handler walks the records keyed by six fixed codes and rewrites
' the KU_KIGEN tag of those whose KU_SEQ is 0x33, using a value derived from the master pool's
' StartDate. IppanmeiKoushin reads every record through the pantb32 table control into parallel
' arrays, then passes each candidate to the pool's FindAndRegOBBENIARec and can mirror the results
' to a Shift_JIS CSV. GetMasterTagData is the shared parser that pulls one tag's value out of the
' string returned by GetFields. Both paths stop before changing anything when the pool's StartDate
' is below 83720.
Option Strict Off

Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When checked, IppanmeiKoushin writes ippanmeilist.csv during registration; its state is read
    ''' again at every write and at the close.
    ''' </summary>
    Friend WithEvents cbOutCsv As System.Windows.Forms.CheckBox

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim button As DialogResult
        button = MessageBox.Show("kusuri.dbfに存在する全ての一般名レコードを削除します。よろしいですか？", _
                                    "質問", _
                                    MessageBoxButtons.OKCancel, _
                                    MessageBoxIcon.Question)

        'CancelボタンがクリックされたらCloseして終了
        If button = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Variables are late-bound COM objects (Option Strict Off); the DRS pool is only consulted
        ' for StartDate and all three DRS objects are released before the table is opened.
        Dim obj, pool, comm, pant
        obj = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        comm = obj.CreateObject("DrsOleMasVerKusuri")
        pool = comm.GetPoolWithTblName("kusuri.dbf")
        Dim std As Integer = pool.StartDate
        ' A start date below 83720 ends the handler before any record is touched, releasing the
        ' COM objects first.
        If std < 83720 Then
            MsgBox("kusuri.dbfの有効期限が2012/04/01以降でないので、一般名レコードを削除できません。")
            ReleaseComObjectsIfSet(pool, comm, obj)
            Exit Sub
        End If

        ReleaseDRSComObject(pool)
        pool = Nothing
        ReleaseDRSComObject(comm)
        comm = Nothing

        ReleaseDRSComObject(obj)
        obj = Nothing


        ' Worked example: StartDate 83720 gives ku_seq 83720 - 30720 - 1 = 52999, so the tag
        ' string becomes "KU_KIGEN 52999".
        Dim ku_seq As Integer = std - 30720 - 1
        Dim ku_kigen_field As String
        ku_kigen_field = "KU_KIGEN " & CStr(ku_seq)

        Dim idx As Integer
        Dim targdate
        Dim i As Integer
        Dim j As Integer
        Dim ku_kcode As String
        Dim status As Integer
        pant = CreateObject("pantb32.CPantbCtrl")
        status = pant.OpenDB("kusuri.dbf", "ku_idcod")
        If status <> 0 Then
            MsgBox("kusuri.dbfのオープンに失敗しました")
            Exit Sub
        End If
        Dim field As String
        pant.AttachIndex("ku_idcod")
        Dim s() As String
        ' The same six codes that IppanmeiKoushin looks for in the fourth space-separated token of
        ' each record.
        s = New String() {"0x96", "0x97", "0x99", "0xa0", "0xa1", "0xa5"}

        For idx = 0 To s.Length - 1
            ku_kcode = s(idx)
            status = pant.SetKeyValueAndKeyLength(ku_kcode, 1)
            ' Select(1) returns the size of the first batch for the current key and Select(2) the
            ' size of the next, so the Do loop ends when a batch comes back empty; MoveTop rewinds
            ' to the start of each batch.
            j = pant.Select(1)
            Do While (j > 0)
                status = pant.MoveTop
                For i = 0 To j - 1
                    field = pant.GetFields()
                    ' Only records whose KU_SEQ value is exactly 0x33 get the new KU_KIGEN tag;
                    ' MoveNext runs for every record, matched or not.
                    targdate = GetMasterTagData("getstr", field, "KU_SEQ", 0)
                    If targdate = "0x33" Then
                        pant.SetFields(ku_kigen_field)
                        pant.StoreToDB(1)
                    End If
                    pant.MoveNext()
                Next
                j = pant.Select(2)
            Loop
        Next
        status = pant.CloseDB
        MsgBox("一般名レコードを削除しました。")

    End Sub


    ''' <summary>
    ''' Returns the value that follows SrcTag in a tag string, or an empty string when the tag is
    ''' absent; dq chooses whether a quoted value keeps its surrounding quotes.
    ''' </summary>
    Function GetMasterTagData(ByVal mode As String, _
                         ByVal master_tagstr As String, _
                         ByVal SrcTag As String, _
                         ByVal dq As Integer) As String
        Dim tagstart As Integer
        Dim tagend As Integer
        Dim p_logic As Integer

        tagstart = InStr(master_tagstr, SrcTag)

        p_logic = InStr(master_tagstr, "KU_LOGIC2")

        ' A search for KU_LOGIC would first hit the start of KU_LOGIC2, so in that case the search
        ' restarts one character past the KU_LOGIC2 match.
        If tagstart = p_logic And SrcTag = "KU_LOGIC" Then
            tagstart = InStr(p_logic + 1, master_tagstr, SrcTag)
        End If

        If tagstart <> 0 Then
            '検索タグcstrSrcTagがマスタータグMasterTagに見つかったとき
            If mode = "setstr" Then
                ' "setstr" takes the first space right after the tag name; "getstr" skips three
                ' characters first. For a string such as "KU_SEQ C 4 0x33,...", the search starts
                ' at position 10 and finds the space at 11, so the value begins at 12.
                tagstart = InStr(tagstart + Len(SrcTag), master_tagstr, " ")
            ElseIf mode = "getstr" Then
                tagstart = InStr(tagstart + Len(SrcTag) + 3, master_tagstr, " ")
            End If
            ' An unquoted value runs up to the next comma; in the example above, the comma at 16
            ' gives Mid(12, 4) = "0x33".
            If Mid(master_tagstr, tagstart + 1, 1) <> Chr(34) Then
                '値がある場合
                tagend = InStr(tagstart + 1, master_tagstr, ",")
                If tagend = 0 Then
                    ' With no comma after it, the value is the tag's last one and runs to the end
                    ' of the string.
                    GetMasterTagData = Strings.Right(master_tagstr, Len(master_tagstr) - tagstart)
                Else
                    GetMasterTagData = Mid(master_tagstr, tagstart + 1, tagend - tagstart - 1)
                End If
            Else
                tagend = InStr(tagstart + 2, master_tagstr, Chr(34))
                ' Doubled quotes inside a quoted value are skipped, so tagend lands on the real
                ' closing quote.
                Do While Mid(master_tagstr, tagend, 2) = Chr(34) & Chr(34)
                    tagend = InStr(tagend + 2, master_tagstr, Chr(34))
                Loop
                If dq = 0 Then
                    ' dq = 0 returns only the text between the quotes; any other dq returns the
                    ' quotes too.
                    GetMasterTagData = Mid(master_tagstr, tagstart + 2, tagend - tagstart - 2)
                Else
                    GetMasterTagData = Mid(master_tagstr, tagstart + 1, tagend - tagstart)
                End If
            End If
        Else
            '検索タグSrcTagがマスタータグMasterTagに見つからないとき
            GetMasterTagData = ""
        End If
    End Function

    ''' <summary>
    ''' mode202304 selects the pool by number, adds a DLL date check and can open a version-specific
    ''' index; IsBatch suppresses the closing message box.
    ''' </summary>
    Private Sub IppanmeiKoushin(ByVal mode202304 As Boolean, ByVal IsBatch As Boolean)
        Dim obj, pool, comm, pant

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim p As Integer
        Dim q As Integer

        Dim sngUnitprice() As Double
        Dim jgn() As Short
        Dim zjcode() As Long
        Dim ipnname() As String
        Dim ipncodes() As String
        Dim nrekNo() As Short
        Dim denno() As String

        Dim f As String
        Dim fmt As String

        Dim count As Integer
        Dim sta As Integer
        Dim m As Integer

        Dim tmpstr() As String
        Dim kuKcode As String
        Dim startDate As Integer
        Dim kuDencd As String

        Dim kuKigen As String
        Dim kuSeq As String
        Dim kuId As String
        Dim kuNcode As String
        Dim kuYomi As String
        Dim kuName As String
        Dim kuMaker As String
        Dim tenstr As String

        pant = CreateObject("pantb32.CPantbCtrl")

        If mode202304 Then
            Me.LogOut(Date.Now.ToString & "一般名レコード修復(変更のあった一般名レコードのみ) 2023年4月マスタ" & " 開始")
        Else
            Me.LogOut(Date.Now.ToString & "一般名更新開始")
        End If
        Dim genIndex As Integer

        count = 1
        ' File number 1 is the append log shared by every Print below; each early Return or Exit
        ' Sub after this point closes it first.
        FileOpen(1, "RegDMKYRecToKusuriDbf.txt", OpenMode.Append)
        Print(1, vbCrLf & "開始時刻:" & Now() & " FindAndRegOBBENIARecのエラーリターン" & vbCrLf)
        Dim drsdata As String
        drsdata = ""

        Dim drsh_version As String
        If mode202304 Then
            Dim dll_info As New System.IO.FileInfo("olemas32.dll")
            ' Only an existing DLL older than the cutoff stops the run; a missing file passes the
            ' check.
            If dll_info.Exists And dll_info.LastWriteTime < New Date(2024, 3, 12) Then
                Me.LogOut("olemas32.dllのバージョンが古いです(" & dll_info.LastWriteTime.ToString &
                          ")。薬価更新処理ができません。処理を終了します。")
                FileClose(1)
                Return
            End If
        End If

        obj = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        comm = obj.CreateObject("DrsOleMasVerKusuri")
        If mode202304 Then
            '一般名実験
            pool = comm.GetPool(117512)
            drsh_version = pool.GetVerChar()
            drsdata = pool.GetTblName()
        Else
            pool = comm.GetPoolWithTblName("kusuri.dbf")
        End If
        k = 0
        If mode202304 Then
            ' An empty version string means the record layout uses the plain kusuri.dbf and
            ' ku_idcod index; otherwise both names come from the pool, for example version "X"
            ' gives index "kuXidcod".
            If drsh_version = "" Then
                'drsh 2023.03までのレコードにそのマスター(ippan, kusuriのリリース)なら
                j = pant.OpenDB("kusuri.dbf", "ku_idcod")
            Else
                j = pant.OpenDB(drsdata, "ku" & drsh_version & "idcod")
            End If
        Else
            j = pant.OpenDB("kusuri.dbf", "ku_idcod")
        End If

        If j <> 0 Then
            MsgBox("kusuri.dbfのオープンに失敗しました")
            FileClose(1)
            ReleaseComObjectsIfSet(pool, comm, obj)
            Exit Sub
        End If
        Dim totalcount As Long
        totalcount = pant.GetRecordNumInTable()

        ' ReDim sets the upper bound, so each array has totalcount + 1 slots; only indexes 0 to k
        ' - 1 are filled.
        ReDim jgn(totalcount)
        ReDim sngUnitprice(totalcount)
        ReDim ipnname(totalcount)
        ReDim ipncodes(totalcount)
        ReDim zjcode(totalcount)
        ReDim denno(totalcount)
        ReDim nrekNo(totalcount)
        ' Records arrive in buffers of 1023; the check below refills the buffer with Select(2)
        ' once the number of records read reaches the next multiple of 1023.
        q = pant.SetMaxRecordInBuf(1023)
        q = pant.Select(1)
        q = pant.MoveTop

        Try
        Do While (i < totalcount)
            f = pant.GetFields()
            ' The first 40 characters are split on spaces; token 3 holds the key code and token 7
            ' the numeric code stored in zjcode.
            fmt = Replace(Mid(f, 1, 40), " ", ",")
            tmpstr = Split(fmt, ",")
            kuId = GetMasterTagData("getstr", f, "KU_ID", 0)
            kuNcode = GetMasterTagData("getstr", f, "KU_NCODE", 0)
            kuSeq = GetMasterTagData("getstr", f, "KU_SEQ", 0)
            kuYomi = GetMasterTagData("getstr", f, "KU_YOMI", 0)
            kuName = GetMasterTagData("getstr", f, "KU_NAME", 0)
            kuKigen = GetMasterTagData("getstr", f, "KU_KIGEN", 0)
            kuMaker = GetMasterTagData("getstr", f, "KU_MAKER", 0)
            kuKcode = GetMasterTagData("getstr", f, "KU_KCODE", 0)
            tenstr = GetMasterTagData("getstr", f, "KU_TEN", 0)
            kuDencd = GetMasterTagData("getstr", f, "KU_DENCD", 0)

            ' The summed InStr positions are nonzero if any of the six codes occurs in token 3;
            ' records with KU_MAKER "30" are excluded.
            If (InStr(tmpstr(3), "0x96") + InStr(tmpstr(3), "0x97") + InStr(tmpstr(3), "0x99") + InStr(tmpstr(3), "0xa0") + InStr(tmpstr(3), "0xa1") + InStr(tmpstr(3), "0xa5")) > 0 And kuMaker <> "30" Then
                ' The last two characters are read as hex, e.g. "0x96" gives 150.
                jgn(k) = Val("&H" & Strings.Right(tmpstr(3), 2))
                zjcode(k) = CLng(tmpstr(7))

                ' Base-16 conversion accepts the 0x prefix, so KU_SEQ "0x33" gives 51.
                nrekNo(k) = Convert.ToInt32(kuSeq, 16)
                ipnname(k) = kuName.Trim
                ipncodes(k) = kuKcode
                sngUnitprice(k) = CovDouble3(Double.Parse(tenstr))
                denno(k) = kuDencd.Trim
                k = k + 1
            End If
            p = pant.MoveNext()

            ' After the 1023rd record (i = 1022) the buffer is refilled and count becomes 2, so
            ' the next refill happens when i + 1 reaches 2046.
            If i + 1 = 1023 * count Then
                sta = pant.Select(2)
                q = pant.MoveTop
                count = count + 1
            End If
            i = i + 1
            UpdStatus("kusuri.dbfの読み込み中..." & i.ToString & "レコード目")

        Loop
        Catch
            ' A parse or conversion failure in the loop closes the log file before the exception
            ' propagates.
            FileClose(1)
            Throw
        End Try
        p = pant.CloseDB
        Print(1, CStr(i) & "件のレコードを読み込んで、" & CStr(k) & "件の更新対象レコードを取得しました" & vbCrLf)

        m = 0
        count = 0

        Dim file1 As StreamWriter
        If cbOutCsv.Checked Then
            file1 = New StreamWriter( _
                                     "ippanmeilist.csv", _
                                     False, _
                                     System.Text.Encoding.GetEncoding("Shift_JIS"))

            file1.WriteLine("商品名id3,商品名ncode,商品名seq,商品名YJコード,商品名電算化コード,一般名id3,一般名ncode,一般名seq,一般名YJコード")
        End If
        ' This check runs after the whole read, so a low start date discards the collected arrays
        ' without registering anything.
        startDate = pool.StartDate
        If startDate < 83720 Then
            MsgBox("kusuri.dbfの有効期限が2012/04/01以降でないので、一般名レコードを更新できません。")
            If cbOutCsv.Checked Then
                file1.Close()
            End If
            FileClose(1)
            ReleaseComObjectsIfSet(pool, comm, obj)
            Exit Sub
        End If
        While k > m
            Me.UpdStatus("一般名レコードの登録中..." & m.ToString & "/" & k.ToString & "レコード目")
            ' A negative return means no generic record was found for this code pair; the CSV row
            ' then leaves the four generic-name columns empty.
            genIndex = pool.FindAndRegOBBENIARec(jgn(m), zjcode(m), "")
            If genIndex < 0 Then
                count = count + 1
                If cbOutCsv.Checked Then
                    ' X2 prints the numbers as two hex digits, so jgn 150 and nrekNo 51 appear as
                    ' 0x96 and 0x33.
                    Dim strline1 As String = String.Format("0x{0:X2},{1},0x{2:X2},{3},{4},,,,", jgn(m), zjcode(m), nrekNo(m), ipncodes(m), denno(m))
                    file1.WriteLine(strline1)
                End If
            Else
                If cbOutCsv.Checked Then

                    ' The returned index fetches the generic record whose Id3, Ncode, Seq and
                    ' Kcode fill the right-hand columns.
                    Dim genRec As Object = pool.Get(genIndex)
                    Dim strline2 As String = _
                        String.Format( _
                            "0x{0:X2},{1},0x{2:X2},{3},{4},0x{5:X2},{6},0x{7:X2},{8}", _
                            jgn(m), zjcode(m), nrekNo(m), ipncodes(m), denno(m), _
                            genRec.Id3, _
                            genRec.Ncode, _
                            genRec.Seq, _
                            IppanmeiYJ(genRec.Kcode))
                    file1.WriteLine(strline2)

                End If
            End If

            m = m + 1
        End While
        If cbOutCsv.Checked Then
            file1.Close()
            file1.Dispose()
        End If
        ReleaseComObjectsIfSet(pool, comm, obj)

        Print(1, CStr(k) & "件の一般名レコードを処理しました。" & vbCrLf)
        Me.LogOut(Date.Now & " " & CStr(k) & "件の一般名レコードを処理しました。")

        Print(1, "終了時刻:" & Now() & vbCrLf)
        FileClose(1)

        If Not IsBatch Then
            MsgBox(CStr(k) & "件の一般名レコードを処理しました。")
        End If
        If mode202304 Then
            Me.LogOut(Date.Now.ToString & "一般名レコード修復(変更のあった一般名レコードのみ) 2023年4月マスタ" & " 終了")
        Else
            Me.LogOut(Date.Now.ToString & "一般名更新終了")
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim button As DialogResult
        button = MessageBox.Show("kusuri.dbfに存在する全ての一般名レコードを更新します。よろしいですか？", _
                                    "質問", _
                                    MessageBoxButtons.OKCancel, _
                                    MessageBoxIcon.Question)


        'CancelボタンがクリックされたらCloseして終了
        If button = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Runs the standard update with the plain kusuri.dbf pool and a final message box.
        IppanmeiKoushin(False, False)
    End Sub

    ''' <summary>
    ''' Replaces the last three characters with ZZZ, e.g. "1234567F1021" becomes "1234567F1ZZZ";
    ''' strings shorter than three characters make Substring throw.
    ''' </summary>
    Private Function IppanmeiYJ(ByVal YJ As String) As String
        Return YJ.Substring(0, YJ.Length - 3) & "ZZZ"
    End Function

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim button As DialogResult
        button = MessageBox.Show("kusuri.dbfの一般名レコードを修復します。よろしいですか？", _
                                    "質問", _
                                    MessageBoxButtons.OKCancel, _
                                    MessageBoxIcon.Question)


        'CancelボタンがクリックされたらCloseして終了
        If button = DialogResult.Cancel Then
            Exit Sub
        End If

        RepairGenRec()

        ' The completion message follows RepairGenRec whenever that call returns without throwing.
        MsgBox("一般名レコードの修復が終了しました。")

    End Sub
End Class
