' Refreshes Oracle-side master data during installation by copying files from the install media
' (gstrCdDrive) into the DRS folder (gstrDrsDir), rewriting placeholders in the copied scripts,
' and running them. OraUpdateTen and OraUpdateName walk two index-paired lists read from the
' installer XML: one of data files and one of matching script files, with each script run through
' ExecM16Uti32. OraUpdateTen also caps WAITDBMAN_TIMEOUT in drs.ini at 300 for the duration and
' restores the old value afterwards. OraCompareKusuri loads a prior KUSURI_DBF dump and a fresh
' SQL*Plus dump into the arrays mudtKusuriOld and mudtKusuriNew, matches rows by key, and writes
' the changed rows to a CSV through mudtKusuriCom. The two Recno methods copy one script each and
' run it with OraExecSqlPlus3; one of them first substitutes gintNumberKusuri. Each public method
' catches its own exceptions and shows them in a warning box instead of passing them to the
' caller.
Partial Public Class clsUpdateServer

    '**********************************************************************
    ' 機能　：　[Oracle版]ＴＥＮマスタを更新する
    '
    ' 戻り値：　なし
    '
    ' 備考　：　
    '**********************************************************************
    Public Sub OraUpdateTen()
        ' The drs.ini path is built by appending this relative part to gstrDrsDir. The Finally
        ' block rebuilds the same path so it can restore the value.
        Const cstrDrsIni As String = "\win3\drs.ini"
        Const cstrSection As String = "dbman"
        Const cstrKey As String = "WAITDBMAN_TIMEOUT"

        Dim strTimeoutFile As String = CommonModule.gstrDrsDir & cstrDrsIni
        ' Stays 0 when the key is missing, so a missing key never triggers the cap below or the
        ' restore in Finally.
        Dim intTimeoutExistingValue As Integer = 0

        ' An empty result is treated as "key absent" and is only logged. A non-empty value is read
        ' a second time and converted through ToNumber and CInt.
        If IniFile.ReadIni(cstrSection, cstrKey, strTimeoutFile) = "" Then
            Log.Write("[キーなし] " & strTimeoutFile & " [" & cstrSection & "] " & cstrKey)
        Else
            intTimeoutExistingValue = CInt(ToNumber(IniFile.ReadIni(cstrSection, cstrKey, strTimeoutFile)))
            Log.Write("[現在のキー値] " & strTimeoutFile & " [" & cstrSection & "] " & cstrKey & "=" & intTimeoutExistingValue.ToString())
        End If

        ' Only values above 300 are lowered for the run. For example, 600 is written as 300 here
        ' and written back as 600 in Finally. Values of 300 or less, and a missing key, leave the
        ' file untouched.
        If intTimeoutExistingValue > 300 Then
            IniFile.WriteIni(cstrSection, cstrKey, "300", strTimeoutFile)
            Log.Write("[変更] " & strTimeoutFile & " [" & cstrSection & "] " & cstrKey & "=300")
        End If

        ' Everything after the timeout cap sits inside this Try, so the Finally restore runs even
        ' when a copy or the utility fails.
        Try
            '***************8
            '東日本、西日本
            '***************8
            Dim arySrcFile() As String = InstallerXml.ReadInstallerXml("ORA_DBUPDATE_TEN_TANE_DBF").Split("|"c)
            ' The two lists are paired by position: entry i of the script list belongs to entry i
            ' of the data-file list. Both must have the same order, and the script list needs at
            ' least as many entries.
            Dim aryInitFile() As String = InstallerXml.ReadInstallerXml("ORA_DBUPDATE_TEN_ARGUMENTS").Split("|"c)

            Dim strOraDbf As String
            Dim strOraInit As String
            Dim strDrsFolder As String = CommonModule.gstrDrsDir

            Dim i As Integer
            ' The loop runs once per data-file entry. An entry whose file is absent from the media
            ' is skipped and logged, and the loop continues with the next pair.
            For i = 0 To UBound(arySrcFile)
                If System.IO.File.Exists(CommonModule.gstrCdDrive & "\" & arySrcFile(i)) Then
                    ' The data file keeps only its file name and lands in the dbf subfolder of the
                    ' DRS folder, overwriting any existing copy. For example, "x\TENMSTA.DBF"
                    ' becomes "<gstrDrsDir>\dbf\TENMSTA.DBF".
                    strOraDbf = strDrsFolder & "\dbf\" & System.IO.Path.GetFileName(CommonModule.gstrCdDrive & "\" & arySrcFile(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive & "\" & arySrcFile(i), strOraDbf, "", True)

                    ' The paired script is copied into the win3 folder. The working copy, not the
                    ' media file, is edited and run.
                    strOraInit = CommonModule.gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(CommonModule.gstrCdDrive & "\" & aryInitFile(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive & "\" & aryInitFile(i), strOraInit, "", True)
                    ' The script is read in full as Shift-JIS. The reader is closed before the
                    ' writer below opens the same file.
                    Dim sr As New System.IO.StreamReader(strOraInit, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Dim strOraInitBuf As String = sr.ReadToEnd()
                    sr.Close()

                    '****************************************************************************************
                    '置換処理
                    '"?TENMSTA_DBF" → "c:\drs\dbf\TENMSTA.DBF"           :dbf（テーブル定義）格納フォルダ
                    '****************************************************************************************
                    strOraInitBuf = strOraInitBuf.Replace("?", strDrsFolder & "\dbf\")

                    ' The file is rewritten in place, not appended to. Every "?" in the text has
                    ' already been replaced with the dbf folder path, not just the first one.
                    Dim sw As New System.IO.StreamWriter(strOraInit, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write(strOraInitBuf)
                    sw.Close()

                    ' Only the bare file name of the edited win3 copy is passed to the utility,
                    ' not its full path.
                    SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strOraInit))
                Else
                    Log.Write("OraUpdateTen() = SKIP (" & CommonModule.gstrCdDrive & "\" & arySrcFile(i) & " なしのため)")
                End If
            Next

        Catch ex As Exception
            ' The first failure ends the loop, so later pairs are not processed. The message is
            ' shown as a warning and nothing is rethrown.
            comfn.MessageBoxShow(ex.Message, "OraUpdateTen()", MessageBoxButtons.OK, MessageBoxIcon.Warning, "", 0, True)
        Finally
            ' The condition matches the one that applied the cap, so the value is restored exactly
            ' when it was lowered.
            If intTimeoutExistingValue > 300 Then
                IniFile.WriteIni(cstrSection, cstrKey, intTimeoutExistingValue.ToString(), CommonModule.gstrDrsDir & cstrDrsIni)
                Log.Write("[元に戻す] " & strTimeoutFile & " [" & cstrSection & "] " & cstrKey & "=" & intTimeoutExistingValue.ToString())
            End If
        End Try
    End Sub

    '**********************************************************************
    ' 機能　：　Oracle用KUSURI_DBFを更新する
    '
    ' 戻り値：　なし
    '
    ' 備考　：　
    '           東日本
    '**********************************************************************
    Public Sub OraUpdateName()
        ' Follows the same copy, rewrite and run steps as OraUpdateTen, but with the NAME lists
        ' from the installer XML and without touching the drs.ini timeout.
        Try
            '***************8
            '東日本、西日本
            '***************8
            Dim arySrcFile() As String = InstallerXml.ReadInstallerXml("ORA_DBUPDATE_NAME_TANE_DBF").Split("|"c)
            Dim aryInitFile() As String = InstallerXml.ReadInstallerXml("ORA_DBUPDATE_NAME_ARGUMENTS").Split("|"c)

            Dim strOraDbf As String
            Dim strOraInit As String
            Dim strDrsFolder As String = ""
            strDrsFolder = CommonModule.gstrDrsDir

            Dim i As Integer
            ' As in OraUpdateTen, each data file and its paired script are handled together. A
            ' missing data file skips only that pair.
            For i = 0 To UBound(arySrcFile)
                If System.IO.File.Exists(CommonModule.gstrCdDrive & "\" & arySrcFile(i)) Then
                    strOraDbf = strDrsFolder & "\dbf\" & System.IO.Path.GetFileName(CommonModule.gstrCdDrive & "\" & arySrcFile(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive & "\" & arySrcFile(i), strOraDbf, "", True)

                    strOraInit = CommonModule.gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(CommonModule.gstrCdDrive & "\" & aryInitFile(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive & "\" & aryInitFile(i), strOraInit, "", True)
                    Dim sr As New System.IO.StreamReader(strOraInit, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Dim strOraInitBuf As String = sr.ReadToEnd()
                    sr.Close()

                    '****************************************************************************************
                    '置換処理
                    '"?TENMSTA_DBF" → "c:\drs\dbf\TENMSTA.DBF"           :dbf（テーブル定義）格納フォルダ
                    '****************************************************************************************
                    strOraInitBuf = strOraInitBuf.Replace("?", strDrsFolder & "\dbf\")

                    Dim sw As New System.IO.StreamWriter(strOraInit, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write(strOraInitBuf)
                    sw.Close()

                    ' The utility is again given just the file name of the rewritten copy in win3.
                    SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(strOraInit))
                Else
                    Log.Write("M16UpdateName() = SKIP (" & CommonModule.gstrCdDrive & "\" & arySrcFile(i) & " なしのため)")
                End If
            Next
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraUpdateName()", MessageBoxButtons.OK, MessageBoxIcon.Warning, "", 0, True)
        End Try
    End Sub

    '**********************************************************************
    ' 機能　：　Oracle用KUSURI_DBFの更新前後を比較しCSVに出力する
    '
    ' 戻り値：　なし
    '
    ' 備考　：　
    '**********************************************************************
    Public Sub OraCompareKusuri()
        Try
            ' The comparison needs the earlier dump. Without $kusuri_old.txt the method returns at
            ' once and writes no CSV.
            If SystemIO.Exists(CommonModule.gstrDrsDir & "\win3\$kusuri_old.txt", FolderOrFile.File) = False Then Exit Sub

            Dim lngOldRecCount As Long
            Dim lngNewRecCount As Long
            Dim lngKusuriCom As Long

            '一番新しい〜＆一番古いバックアップ作成
            '古いほうkusuri_old.txt
            lngOldRecCount = 0
            ' Each line of the old dump is one '|'-separated row. Lines containing "SQL>" are
            ' echoed commands, not data, and are skipped.
            Using sr As New System.IO.StreamReader(CommonModule.gstrDrsDir & "\win3\$kusuri_old.txt", System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim strCsvOldBuf As String = ""
            Do While sr.Peek() > -1
                strCsvOldBuf = sr.ReadLine()
                If InStr(strCsvOldBuf, "SQL>") = 0 Then     '制御記号「SQL>」を含む行を除外する
                    ' A data line must split into at least 11 fields, in the same column order as
                    ' the select statement below.
                    Dim aryCsvBuf() As String = strCsvOldBuf.Split("|"c)
                    ' Slot 0 is created when the first data row arrives. Later slots are added
                    ' only after a row is kept.
                    If lngOldRecCount = 0 Then
                        ReDim Preserve mudtKusuriOld(CInt(lngOldRecCount))
                    End If
                    With mudtKusuriOld(CInt(lngOldRecCount))
                        .strID = Trim(aryCsvBuf(0))
                        .strNCODE = Trim(aryCsvBuf(1))
                        .strSEQ = Trim(aryCsvBuf(2))
                        ' The match key joins ID, NCODE and SEQ with no separator. For example,
                        ' "1", "20", "3" give "1203".
                        .strKey = .strID & .strNCODE & .strSEQ

                        .strNAME = Trim(aryCsvBuf(3))
                        .strYOMI = Trim(aryCsvBuf(4))
                        .strTEN = Trim(aryCsvBuf(5))
                        .strGENKA = Trim(aryCsvBuf(6))
                        .strLOGIC2 = Trim(aryCsvBuf(7))
                        .strKIGEN = Trim(aryCsvBuf(8))
                        .strMKUBUN = Trim(aryCsvBuf(9))
                        .strDENCD = Trim(aryCsvBuf(10))
                    End With

                    ' And binds tighter than Or. A row is dropped when its NCODE lies in 50000 to
                    ' 59999, or when its name starts with "*". For example, NCODE 51234 is
                    ' dropped, and NCODE 60000 named "*ABC" is dropped. A dropped row leaves the
                    ' count unchanged, so the next row overwrites its slot. A kept row increments
                    ' the count and grows the array, which always leaves one spare slot at the
                    ' end.
                    If ToNumber(mudtKusuriOld(CInt(lngOldRecCount)).strNCODE) >= 50000 And ToNumber(mudtKusuriOld(CInt(lngOldRecCount)).strNCODE) <= 59999 Or Left(mudtKusuriOld(CInt(lngOldRecCount)).strNAME, 1) = "*" Then
                    Else
                        lngOldRecCount = lngOldRecCount + 1
                        ReDim Preserve mudtKusuriOld(CInt(lngOldRecCount))
                    End If
                End If
            Loop
            End Using

            '一番新しいバックアップ
            Dim strSql As String = ""
            strSql = ""

            ' These SQL*Plus settings shape the spool for the reader below. Echoed commands start
            ' with "SQL>" and are skipped, pagesize 0 removes headings, trimspool drops trailing
            ' blanks, and colsep '|' matches the Split on '|'.
            strSql = strSql & "set echo on" & vbCrLf
            strSql = strSql & "set linesize 1000" & vbCrLf
            strSql = strSql & "set pagesize 0" & vbCrLf
            strSql = strSql & "set trimspool on" & vbCrLf
            strSql = strSql & "set feedback off" & vbCrLf
            strSql = strSql & "set colsep '|'" & vbCrLf
            strSql = strSql & "spool " & CommonModule.gstrDrsDir & "\win3\$kusuri.txt" & vbCrLf
            ' The order is by the same three columns that make up strKey.
            strSql = strSql & "select KU_ID0B1,KU_NCODE0I2,KU_SEQ0B1,KU_NAME0C50,KU_YOMI0Y3,KU_TEN0F4,KU_GENKA0F4,KU_LOGIC20I4,KU_KIGEN0I4,KU_MKUBUN0C15,KU_DENCD0C9 from KUSURI_DBF ORDER BY KU_ID0B1,KU_NCODE0I2,KU_SEQ0B1;"
            ' The new dump is read from $kusuri.txt right after this call, so the spool must be
            ' complete when it returns.
            OraExecSqlPlus2("splist_kusuri.sql", strSql)

            lngNewRecCount = 0
            ' The fresh dump is parsed by exactly the same rules as the old one, including the
            ' NCODE and "*" exclusions. This keeps both arrays comparable row for row.
            Using sr2 As New System.IO.StreamReader(CommonModule.gstrDrsDir & "\win3\$kusuri.txt", System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim strCsvNewBuf As String
            Do While sr2.Peek() > -1
                strCsvNewBuf = sr2.ReadLine()
                If InStr(strCsvNewBuf, "SQL>") = 0 Then     '制御記号「SQL>」を含む行を除外する
                    Dim aryCsvBuf() As String = strCsvNewBuf.Split("|"c)
                    If lngNewRecCount = 0 Then
                        ReDim Preserve mudtKusuriNew(CInt(lngNewRecCount))
                    End If
                    With mudtKusuriNew(CInt(lngNewRecCount))
                        .strID = Trim(aryCsvBuf(0))
                        .strNCODE = Trim(aryCsvBuf(1))
                        .strSEQ = Trim(aryCsvBuf(2))
                        .strKey = .strID & .strNCODE & .strSEQ

                        .strNAME = Trim(aryCsvBuf(3))
                        .strYOMI = Trim(aryCsvBuf(4))
                        .strTEN = Trim(aryCsvBuf(5))
                        .strGENKA = Trim(aryCsvBuf(6))
                        .strLOGIC2 = Trim(aryCsvBuf(7))
                        .strKIGEN = Trim(aryCsvBuf(8))
                        .strMKUBUN = Trim(aryCsvBuf(9))
                        .strDENCD = Trim(aryCsvBuf(10))
                    End With

                    If ToNumber(mudtKusuriNew(CInt(lngNewRecCount)).strNCODE) >= 50000 And ToNumber(mudtKusuriNew(CInt(lngNewRecCount)).strNCODE) <= 59999 Or Left(mudtKusuriNew(CInt(lngNewRecCount)).strNAME, 1) = "*" Then
                    Else
                        lngNewRecCount = lngNewRecCount + 1
                        ReDim Preserve mudtKusuriNew(CInt(lngNewRecCount))
                    End If
                End If
            Loop
            End Using

            '比較
            Dim blnSabun As Boolean
            ' Maps each kept new row's key to its index. If a key appears twice, the later row
            ' wins because assignment overwrites.
            Dim dicNew As New System.Collections.Generic.Dictionary(Of String, Integer)
            Dim lngNew As Integer
            ' Stopping at UBound minus 1 leaves out the spare slot. If every row was dropped,
            ' UBound is 0 and nothing is added.
            For i As Integer = 0 To UBound(mudtKusuriNew) - 1
                dicNew(mudtKusuriNew(i).strKey) = i
            Next
            ' Old rows whose key has no new row are not reported. New rows whose key is not in the
            ' old dump are never visited. Only rows present in both dumps with at least one
            ' differing field become entries.
            For lngOldRecCount = 0 To UBound(mudtKusuriOld) - 1
                ' Each old row is paired with the new row of the same key, looked up by key, so
                ' added or removed rows do not shift the pairing. The last slot of each array is
                ' scratch space, not a kept row, and is left out.
                If dicNew.TryGetValue(mudtKusuriOld(CInt(lngOldRecCount)).strKey, lngNew) AndAlso _
                     ((mudtKusuriOld(CInt(lngOldRecCount)).strNAME <> mudtKusuriNew(lngNew).strNAME) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strYOMI <> mudtKusuriNew(lngNew).strYOMI) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strTEN <> mudtKusuriNew(lngNew).strTEN) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strGENKA <> mudtKusuriNew(lngNew).strGENKA) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strLOGIC2 <> mudtKusuriNew(lngNew).strLOGIC2) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strKIGEN <> mudtKusuriNew(lngNew).strKIGEN) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strMKUBUN <> mudtKusuriNew(lngNew).strMKUBUN) Or _
                     (mudtKusuriOld(CInt(lngOldRecCount)).strDENCD <> mudtKusuriNew(lngNew).strDENCD)) Then
                    ' lngKusuriCom starts at 0, and the array grows by exactly one per difference.
                    ' Unlike the old and new arrays, it has no spare slot.
                    ReDim Preserve mudtKusuriCom(CInt(lngKusuriCom))
                    With mudtKusuriCom(CInt(lngKusuriCom))
                        .strKey = mudtKusuriOld(CInt(lngOldRecCount)).strKey
                        .strID = mudtKusuriOld(CInt(lngOldRecCount)).strID
                        .strNCODE = mudtKusuriOld(CInt(lngOldRecCount)).strNCODE
                        .strSEQ = mudtKusuriOld(CInt(lngOldRecCount)).strSEQ
                        .strOldName = mudtKusuriOld(CInt(lngOldRecCount)).strNAME
                        .strNewName = mudtKusuriNew(lngNew).strNAME
                        .strOldYomi = mudtKusuriOld(CInt(lngOldRecCount)).strYOMI
                        .strNewYomi = mudtKusuriNew(lngNew).strYOMI
                        .strOldTen = mudtKusuriOld(CInt(lngOldRecCount)).strTEN
                        .strNewTen = mudtKusuriNew(lngNew).strTEN
                        .strOldGenka = mudtKusuriOld(CInt(lngOldRecCount)).strGENKA
                        .strNewGenka = mudtKusuriNew(lngNew).strGENKA
                        .strOldLogic2 = mudtKusuriOld(CInt(lngOldRecCount)).strLOGIC2
                        .strNewLogic2 = mudtKusuriNew(lngNew).strLOGIC2
                        .strOldKigen = mudtKusuriOld(CInt(lngOldRecCount)).strKIGEN
                        .strNewKigen = mudtKusuriNew(lngNew).strKIGEN
                        .strOldMkubun = mudtKusuriOld(CInt(lngOldRecCount)).strMKUBUN
                        .strNewMkubun = mudtKusuriNew(lngNew).strMKUBUN
                        .strOldDencd = mudtKusuriOld(CInt(lngOldRecCount)).strDENCD
                        .strNewDencd = mudtKusuriNew(lngNew).strDENCD
                    End With
                    lngKusuriCom = lngKusuriCom + 1
                    ' The CSV is written only when at least one difference was found. Otherwise
                    ' any existing CSV is left as it is.
                    blnSabun = True
                End If
            Next

            'CSVに出力
            If blnSabun Then
                Dim strOutCsvBuf As String
                ' The header has 19 columns: the three key parts, then an old and a new column for
                ' each of the eight compared fields.
                strOutCsvBuf = """ID"",""NCODE"",""SEQ"",""旧KU_NAME"",""新KU_NAME"",""旧KU_YOMI"",""新KU_YOMI"",""旧KU_TEN"",""新KU_TEN"",""旧KU_GENKA"",""新KU_GENKA"",""旧KU_LOGIC2"",""新KU_LOGIC2"",""旧KU_KIGEN"",""新KU_KIGEN"",""旧KU_MKUBUN"",""新KU_MKUBUN"",""旧KU_DENCD"",""新KU_DENCD""" & vbCrLf

                ' The CSV is written as Shift-JIS into the DRS folder and replaces any earlier
                ' file.
                Dim sw As New System.IO.StreamWriter(CommonModule.gstrDrsDir & "\kusuri比較表.csv", False, System.Text.Encoding.GetEncoding("shift_jis"))

                ' The loop runs through UBound inclusive because every slot in mudtKusuriCom holds
                ' a real difference.
                For lngOldRecCount = 0 To UBound(mudtKusuriCom)
                    With mudtKusuriCom(CInt(lngOldRecCount))
                        ' Only the two name columns are wrapped in quotes; the other values are
                        ' written as they are. Each row supplies the same 19 columns as the
                        ' header, in the same order.
                        strOutCsvBuf = strOutCsvBuf & .strID & "," & .strNCODE & "," & .strSEQ & "," & _
                                            """" & .strOldName & """,""" & .strNewName & """," & _
                                            .strOldYomi & "," & .strNewYomi & "," & _
                                            .strOldTen & "," & .strNewTen & "," & _
                                            .strOldGenka & "," & .strNewGenka & "," & _
                                            .strOldLogic2 & "," & .strNewLogic2 & "," & _
                                            .strOldKigen & "," & .strNewKigen & "," & _
                                            .strOldMkubun & "," & .strNewMkubun & "," & _
                                            .strOldDencd & "," & .strNewDencd & vbCrLf
                    End With
                Next

                sw.Write(strOutCsvBuf)
                sw.Close()

                ' The blank log line after the file name separates this entry from later log
                ' output.
                Log.Write("作成 : " & CommonModule.gstrDrsDir & "\kusuri比較表.csv")
                Log.Write("")
            End If

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraCompareKusuri()", MessageBoxButtons.OK, MessageBoxIcon.Warning, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one SQL script from the media into win3, replaces every "?" in the copy with
    ''' gintNumberKusuri, and runs the copy with OraExecSqlPlus3.
    ''' </summary>
    Public Sub OraUpdateRecnoKusuri()
        Try
            Dim strOraInit As String = ""
            Dim strOraWork As String = ""
            strOraInit = CommonModule.gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_RECNO_KUSURI")
            strOraWork = CommonModule.gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(strOraInit)
            SystemIO.FileCopy(strOraInit, strOraWork, "", True)

            ' The value is read at call time, so whatever sets gintNumberKusuri has to run before
            ' this method.
            Dim intNewCount As Integer = gintNumberKusuri

            Dim sr As New System.IO.StreamReader(strOraWork, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim strOraInitBuf As String = sr.ReadToEnd()
            sr.Close()

            ' Every "?" becomes the decimal count. For example, with gintNumberKusuri = 1234, "?"
            ' turns into "1234".
            strOraInitBuf = strOraInitBuf.Replace("?", intNewCount.ToString())

            Dim sw As New System.IO.StreamWriter(strOraWork, False, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.Write(strOraInitBuf)
            sw.Close()

            Log.Write("置換 : ? → " & intNewCount.ToString())

            ' The edited win3 copy is run, not the original on the media.
            OraExecSqlPlus3(strOraWork, "")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraUpdateRecnoKusuri()", MessageBoxButtons.OK, MessageBoxIcon.Warning, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the script named by ORA_DBUPDATE_RECNO_KUSURI_NEW into win3 and runs it with
    ''' OraExecSqlPlus3, without any placeholder substitution.
    ''' </summary>
    Public Sub OraUpdateRecnoNewKusuri()
        Try
            Dim strOraInit As String = ""
            Dim strOraWork As String = ""
            strOraInit = CommonModule.gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("ORA_DBUPDATE_RECNO_KUSURI_NEW")
            strOraWork = CommonModule.gstrDrsDir & "\win3\" & System.IO.Path.GetFileName(strOraInit)
            SystemIO.FileCopy(strOraInit, strOraWork, "", True)

            OraExecSqlPlus3(strOraWork, "")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "OraUpdateRecnoNewKusuri()", MessageBoxButtons.OK, MessageBoxIcon.Warning, "", 0, True)
        End Try
    End Sub
End Class
