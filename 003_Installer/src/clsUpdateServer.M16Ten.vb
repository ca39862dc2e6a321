' Applies drug point updates to kusuri.dbf, compares drug records before and after an update into
' a CSV, and adds two fields to hokname.dbf. Each update first copies the current data into backup
' folders under both the install root (gstrDrsDir) and the backup root (gstrBackupDir). It then
' copies files named in installer settings from the media drive (gstrCdDrive) into the dbf and
' win3 folders and fills in path placeholders in the batch files. The batches are run through
' SystemIO.ExecBatFile or ExecM16Uti32, and results are checked by dumping the table again with
' sp_list. M16CompareKusuri reads a pre-update dump, $kusuri_old.txt, and fills the class-level
' arrays mudtKusuriOld, mudtKusuriNew and mudtKusuriCom.
Partial Public Class clsUpdateServer

    ''-------------------------------------------------------------------------------
    ''　機能：薬剤点数更新処理
    ''　説明：点数入力で作成した点数ファイルを適用する。
    ''　　　：点数更新を行う薬機法改正の際には本処理の追加を行えば良い
    ''-------------------------------------------------------------------------------
    Public Sub M16UpdateTen()
        ' The whole loop sits in one Try, so an exception in any pass ends all remaining passes
        ' and is shown as a message box instead of being raised to the caller.
        Try
            'ターゲットファイル名取り込み
            Dim lstFiles() As String = InstallerXml.ReadInstallerXml("DBUPDATE_TEN_TANE_DBF").Split("|")
            ' The two lists are paired by position: data entry i is applied with batch entry i.
            ' The batch list therefore needs at least as many entries as the data list, or
            ' indexing it raises inside the loop and the Catch stops the run.
            Dim lstBats() As String = InstallerXml.ReadInstallerXml("DBUPDATE_TEN_ARGUMENTS").Split("|")

            ' Backup folders are numbered i + 1, so the first pair backs up into 点数更新前_1 and the
            ' second into 点数更新前_2. Because the copy is taken inside the loop, each numbered folder
            ' holds kusuri.dbf as it stood just before that step, giving one restore point per
            ' step.
            For i As Integer = 0 To UBound(lstFiles)
                'リスト順のディレクトリへ、退避(点数更新前_x ←N1 のようにコピりたい)
                Dim strTargetDir As String = CommonModule.gstrDrsDir + "\dbf\" + InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") + "\点数更新前" + "_" + CStr(i + 1)
                If SystemIO.Exists(strTargetDir, FolderOrFile.Folder) = False Then
                    System.IO.Directory.CreateDirectory(strTargetDir)
                End If

                Dim strFName As String = ""
                Dim strSDir As String = ""
                Dim strDDir As String = ""
                'kusuri.dbf
                strFName = "kusuri.dbf"
                strSDir = CommonModule.gstrDrsDir + "\dbf\" + strFName
                strDDir = strTargetDir + "\" + strFName
                SystemIO.FileCopy(strSDir, strDDir, "退避", True)

                'kusuri.dbf（Backup）
                strTargetDir = CommonModule.gstrBackupDir + "\dbf\" + InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") + "\点数更新前" + "_" + CStr(i + 1)
                If SystemIO.Exists(strTargetDir, FolderOrFile.Folder) = False Then
                    System.IO.Directory.CreateDirectory(strTargetDir)
                End If
                ' The same pre-step copy is written a second time under the backup root with the
                ' same numbered folder name, so both trees hold matching snapshots.
                strDDir = strTargetDir + "\" + strFName
                SystemIO.FileCopy(strSDir, strDDir, "退避", True)

                '↓↓↓↓↓ 点数更新 ↓↓↓↓↓
                '    kusuri.dbf     ←N1
                'win3\yndxmak_ten.bat    ←bat1
                If System.IO.File.Exists(CommonModule.gstrCdDrive + "\" + lstBats(i)) _
                        And System.IO.File.Exists(CommonModule.gstrCdDrive + "\" + lstFiles(i)) Then

                    ' A step runs only when both the data file and its batch exist on the media;
                    ' otherwise the Else branch logs and moves on, with that index's snapshot
                    ' already taken. Only the file name part of a media entry is kept, so an entry
                    ' such as win3\x.bat lands as <DrsDir>\win3\x.bat.
                    Dim _dirS As String = CommonModule.gstrDrsDir + "\dbf\" + System.IO.Path.GetFileName( _
                            CommonModule.gstrCdDrive + "\" + lstFiles(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive + "\" + lstFiles(i), _dirS, "", True)

                    Dim _dirT As String = CommonModule.gstrDrsDir + "\win3\" + System.IO.Path.GetFileName( _
                            CommonModule.gstrCdDrive + "\" + lstBats(i))
                    SystemIO.FileCopy(CommonModule.gstrCdDrive + "\" + lstBats(i), _dirT, "", True)

                    ' Only the bare file name is passed, so the copy just placed in win3 is the
                    ' one that runs.
                    SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(_dirT))

                    'yndxmak_tenバッチは、ユーティ↑修正（ターゲット指定可）パスが前のシステムと異なる為、修正後バッチを作成するように
                    Dim _dirTb As String = CommonModule.gstrCdDrive + "\" + InstallerXml.ReadInstallerXml("YNDXMAK_KUSURI")
                    ' A fresh copy of the index batch template is taken from the media on every
                    ' pass, so the substitution below always starts from text whose placeholders
                    ' have not yet been replaced.
                    Dim _dirT2 As String = CommonModule.gstrDrsDir + "\win3\" + System.IO.Path.GetFileName(_dirTb)
                    SystemIO.FileCopy(_dirTb, _dirT2, "", True)

                    Dim _sr As New System.IO.StreamReader(_dirT2, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Dim _s As String = _sr.ReadToEnd()
                    _sr.Close()

                    ' String.Replace swaps every occurrence, so the template must use # and % only
                    ' as placeholders. With DrsDir C:\D, a line "#\yndxmak %\kusuri.dbf" becomes
                    ' "C:\D\exe\yndxmak C:\D\dbf\kusuri.dbf".
                    _s = _s.Replace("#", CommonModule.gstrDrsDir + "\exe")
                    _s = _s.Replace("%", CommonModule.gstrDrsDir + "\dbf")
                    ' The file is written back over itself in Shift_JIS, the same encoding it was
                    ' read in, so Japanese text in the batch survives the round trip.
                    Dim _sw As New System.IO.StreamWriter(_dirT2, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    _sw.Write(_s)
                    _sw.Close()

                    ' This runs in the same pass right after the update batch, so the index is
                    ' rebuilt from kusuri.dbf as this step left it.
                    SystemIO.ExecBatFile("win3\" + System.IO.Path.GetFileName(_dirT2), "", 0)

                Else
                    ' The two checks are separate, so when both files are missing both are logged.
                    If System.IO.File.Exists(CommonModule.gstrCdDrive + "\" + lstFiles(i)) = False Then
                        Log.Write("M16UpdateTen() = SKIP (" + CommonModule.gstrCdDrive + "\" + lstFiles(i) + " なしのため)")
                    End If

                    If System.IO.File.Exists(CommonModule.gstrCdDrive + "\" + lstBats(i)) = False Then
                        Log.Write("M16UpdateTen() = SKIP (" + CommonModule.gstrCdDrive + "\" + lstBats(i) + " なしのため)")
                    End If
                End If
                '↑↑↑↑↑ 点数更新 ↑↑↑↑↑
            Next
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "M16UpdateTen()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Without the pre-update dump $kusuri_old.txt the method returns at once: nothing is read,
    ''' compared or written.
    ''' </summary>
    Public Sub M16CompareKusuri()
        Dim lngCounter As Long
        Dim lngCount As Long
        Try
            If SystemIO.Exists(CommonModule.gstrDrsDir + "\dbf\$kusuri_old.txt", FolderOrFile.File) = False Then
                Exit Sub
            End If

            'txtファイル読み込み(更新前)
            lngCounter = 0

            ' Each line is a fixed-width record cut by position with MidB. The offsets for SEQ,
            ' LOGIC2, KIGEN, MKUBUN and DENCD differ between this read and the read of the new
            ' dump (SEQ starts at 227 here and at 239 there), so each set must match the file it
            ' reads.
            Using srfOld As New System.IO.StreamReader(CommonModule.gstrDrsDir + "\dbf\$kusuri_old.txt" _
                                           , System.Text.Encoding.GetEncoding("Shift-JIS"))

            While srfOld.Peek() > -1
                Dim _s As String = srfOld.ReadLine()

                ' ReDim Preserve grows the array one slot per line. Because the counter restarts
                ' at 0, the first line resizes the array to a single slot and drops anything left
                ' from an earlier call.
                ReDim Preserve mudtKusuriOld(CInt(lngCounter))
                With mudtKusuriOld(CInt(lngCounter))
                    .strID = Trim(MidB(_s, 2, 5))
                    .strNCODE = Trim(MidB(_s, 7, 7))
                    .strSEQ = Trim(MidB(_s, 227, 5))
                    ' The key joins the trimmed ID, NCODE and SEQ with no separator: ID 12, NCODE
                    ' 345 and SEQ 1 give 123451. This key is what pairs old and new records in the
                    ' comparison.
                    .strKey = .strID & .strNCODE & .strSEQ
                    .strNAME = Trim(MidB(_s, 14, 50))
                    .strYOMI = Trim(MidB(_s, 64, 6))
                    .strTEN = Trim(MidB(_s, 89, 17))
                    .strGENKA = Trim(MidB(_s, 152, 17))
                    .strLOGIC2 = Trim(MidB(_s, 194, 7))
                    .strKIGEN = Trim(MidB(_s, 214, 13))
                    .strMKUBUN = Trim(MidB(_s, 312, 15))
                    .strDENCD = Trim(MidB(_s, 327, 9))

                End With
                lngCounter = lngCounter + 1
            End While

            End Using

            'スキーマ作成
            Dim _s1 As String = ""
            ' sp_list is run on the current kusuri.dbf with a schema output and a text output; the
            ' $kusuri.txt output is read back below as the after-update side of the comparison.
            _s1 = _s1 & CommonModule.gstrDrsDir & "\exe\sp_list " & CommonModule.gstrDrsDir & "\dbf\kusuri.dbf " _
                     & CommonModule.gstrDrsDir & "\dbf\$kusuri.scm " & CommonModule.gstrDrsDir & "\dbf\$kusuri.txt" & vbCrLf
            ' exit closes the command session once sp_list returns.
            _s1 = _s1 & "exit"
            Dim _dirT As String = CommonModule.gstrDrsDir & "\win3\$splist_kusuri.bat"
            Dim _sw As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
            _sw.Write(_s1)
            _sw.Close()

            SystemIO.ExecBatFile("win3\$splist_kusuri.bat", "", 0)

            'txtファイル読み込み(更新後)
            lngCounter = 0

            Using srfNew As New System.IO.StreamReader(CommonModule.gstrDrsDir + "\dbf\$kusuri.txt" _
                                           , System.Text.Encoding.GetEncoding("Shift-JIS"))

            While srfNew.Peek() > -1
                Dim _s As String = srfNew.ReadLine()

                ReDim Preserve mudtKusuriNew(CInt(lngCounter))
                With mudtKusuriNew(CInt(lngCounter))
                    .strID = Trim(MidB(_s, 2, 5))
                    .strNCODE = Trim(MidB(_s, 7, 7))
                    .strSEQ = Trim(MidB(_s, 239, 5))
                    .strKey = .strID & .strNCODE & .strSEQ
                    .strNAME = Trim(MidB(_s, 14, 50))
                    .strYOMI = Trim(MidB(_s, 64, 6))
                    .strTEN = Trim(MidB(_s, 89, 17))
                    .strGENKA = Trim(MidB(_s, 152, 17))
                    .strLOGIC2 = Trim(MidB(_s, 200, 13))
                    .strKIGEN = Trim(MidB(_s, 226, 13))
                    .strMKUBUN = Trim(MidB(_s, 324, 15))
                    .strDENCD = Trim(MidB(_s, 339, 9))

                End With
                lngCounter = lngCounter + 1
            End While

            End Using

            'ソート
            Array.Sort(mudtKusuriOld)
            ' Sorting only sets the order of the CSV rows, which follow the old array. Which
            ' records get compared does not depend on it, because pairing is done by key lookup.
            Array.Sort(mudtKusuriNew)

            '比較
            Dim lngMax As Long
            Const cstrDelimiter As String = ","

            'フラグ
            Dim _bln As Boolean

            lngMax = UBound(mudtKusuriOld)
            lngCounter = 0
            lngCount = 0

            Dim dicNew As New System.Collections.Generic.Dictionary(Of String, Integer)
            Dim lngNew As Integer
            For i As Integer = 0 To UBound(mudtKusuriNew)
                ' Assigning through the indexer overwrites an existing entry, so if the new dump
                ' holds the same key twice, only the last occurrence is paired.
                dicNew(mudtKusuriNew(i).strKey) = i
            Next

            While lngCounter <= lngMax
                ' Each old record is paired with the new record of the same key, looked up by key,
                ' so added or removed records do not shift the pairing. An old record whose key
                ' is not in the new dump is not reported.
                If dicNew.TryGetValue(mudtKusuriOld(CInt(lngCounter)).strKey, lngNew) Then
                    ' A record is reported when any of the eight compared fields differs. ID,
                    ' NCODE and SEQ form the key, so they always match here.
                    If (mudtKusuriOld(CInt(lngCounter)).strNAME <> mudtKusuriNew(lngNew).strNAME _
                            Or mudtKusuriOld(CInt(lngCounter)).strYOMI <> mudtKusuriNew(lngNew).strYOMI _
                            Or mudtKusuriOld(CInt(lngCounter)).strTEN <> mudtKusuriNew(lngNew).strTEN _
                            Or mudtKusuriOld(CInt(lngCounter)).strGENKA <> mudtKusuriNew(lngNew).strGENKA _
                            Or mudtKusuriOld(CInt(lngCounter)).strLOGIC2 <> mudtKusuriNew(lngNew).strLOGIC2 _
                            Or mudtKusuriOld(CInt(lngCounter)).strKIGEN <> mudtKusuriNew(lngNew).strKIGEN _
                            Or mudtKusuriOld(CInt(lngCounter)).strMKUBUN <> mudtKusuriNew(lngNew).strMKUBUN _
                            Or mudtKusuriOld(CInt(lngCounter)).strDENCD <> mudtKusuriNew(lngNew).strDENCD) Then

                        ' mudtKusuriCom is resized only when a difference is found, and lngCount
                        ' holds the number of differences found so far.
                        ReDim Preserve mudtKusuriCom(CInt(lngCount))
                        With mudtKusuriCom(CInt(lngCount))
                            .strKey = mudtKusuriOld(CInt(lngCounter)).strKey
                            .strID = mudtKusuriOld(CInt(lngCounter)).strID
                            .strNCODE = mudtKusuriOld(CInt(lngCounter)).strNCODE
                            .strSEQ = mudtKusuriOld(CInt(lngCounter)).strSEQ
                            .strOldName = mudtKusuriOld(CInt(lngCounter)).strNAME
                            .strNewName = mudtKusuriNew(lngNew).strNAME
                            .strOldYomi = mudtKusuriOld(CInt(lngCounter)).strYOMI
                            .strNewYomi = mudtKusuriNew(lngNew).strYOMI
                            .strOldTen = mudtKusuriOld(CInt(lngCounter)).strTEN
                            .strNewTen = mudtKusuriNew(lngNew).strTEN
                            .strOldGenka = mudtKusuriOld(CInt(lngCounter)).strGENKA
                            .strNewGenka = mudtKusuriNew(lngNew).strGENKA
                            .strOldLogic2 = mudtKusuriOld(CInt(lngCounter)).strLOGIC2
                            .strNewLogic2 = mudtKusuriNew(lngNew).strLOGIC2
                            .strOldKigen = mudtKusuriOld(CInt(lngCounter)).strKIGEN
                            .strNewKigen = mudtKusuriNew(lngNew).strKIGEN
                            .strOldMkubun = mudtKusuriOld(CInt(lngCounter)).strMKUBUN
                            .strNewMkubun = mudtKusuriNew(lngNew).strMKUBUN
                            .strOldDencd = mudtKusuriOld(CInt(lngCounter)).strDENCD
                            .strNewDencd = mudtKusuriNew(lngNew).strDENCD
                        End With
                        lngCount = lngCount + 1

                        ' _bln gates the CSV. With no differences no file is written, and a
                        ' comparison CSV left by an earlier run stays as it was.
                        _bln = True
                    End If
                End If
                lngCounter = lngCounter + 1
            End While

            'csv出力
            If _bln = True Then
                Dim _strData As String
                ' The header and every data row have 19 columns: ID, NCODE and SEQ, then an
                ' old/new pair for each of the eight compared fields. In data rows only the two
                ' name columns are quoted.
                _strData = """ID"",""NCODE"",""SEQ"",""旧KU_NAME"",""新KU_NAME"",""旧KU_YOMI"",""新KU_YOMI""," _
                    & """旧KU_TEN"",""新KU_TEN"",""旧KU_GENKA"",""新KU_GENKA""," _
                    & """旧KU_LOGIC2"",""新KU_LOGIC2"",""旧KU_KIGEN"",""新KU_KIGEN"",""旧KU_MKUBUN"",""新KU_MKUBUN""," _
                    & """旧KU_DENCD"",""新KU_DENCD""" & vbCrLf

                ' kusuri比較表.csv in the install root is overwritten, not appended to, and is
                ' written in Shift_JIS.
                Dim srw As New System.IO.StreamWriter(CommonModule.gstrDrsDir & "\kusuri比較表.csv", False, System.Text.Encoding.GetEncoding("shift_jis"))

                lngMax = UBound(mudtKusuriCom)
                lngCounter = 0

                While lngCounter <= lngMax
                    With mudtKusuriCom(CInt(lngCounter))

                        ' The whole CSV text is built in memory and written in one call after the
                        ' loop.
                        _strData = _strData & .strID & cstrDelimiter & .strNCODE & cstrDelimiter & .strSEQ _
                                        & cstrDelimiter & """" & .strOldName & """" & cstrDelimiter & """" & .strNewName & """" _
                                        & cstrDelimiter & .strOldYomi & cstrDelimiter & .strNewYomi & cstrDelimiter & .strOldTen _
                                        & cstrDelimiter & .strNewTen & cstrDelimiter & .strOldGenka & cstrDelimiter & .strNewGenka _
                                        & cstrDelimiter & .strOldLogic2 & cstrDelimiter & .strNewLogic2 & cstrDelimiter & .strOldKigen _
                                        & cstrDelimiter & .strNewKigen & cstrDelimiter & .strOldMkubun & cstrDelimiter & .strNewMkubun _
                                        & cstrDelimiter & .strOldDencd & cstrDelimiter & .strNewDencd & vbCrLf

                    End With
                    lngCounter = lngCounter + 1
                End While

                srw.Write(_strData)
                srw.Close()

                Log.Write("作成 : " & CommonModule.gstrDrsDir & "\kusuri比較表.csv")
                Log.Write("")
            End If

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "M16CompareKusuri()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' The table is dumped, two field lines are appended to its schema, the table is rebuilt from
    ''' the old data, the index is remade, and a second dump confirms the change. Once HO_JIKORI2
    ''' exists, a rerun stops after the backup and the first dump.
    ''' </summary>
    Public Sub M16CreateHoknameDbf()
        Try
            Log.Write("*************************************************************************************")
            Log.Write("  Hokname.dbf                                          ")
            Log.Write("*************************************************************************************")


            '↓↓↓↓↓ 退避 ↓↓↓↓↓
            Dim _s As String = ""
            Dim _dirT As String
            Dim strFName As String = ""
            Dim strSDir As String = ""
            Dim strDDir As String = ""
            Dim strTargetDir As String

            'hokname.dbf
            strTargetDir = CommonModule.gstrBackupDir + "\dbf"
            If SystemIO.Exists(strTargetDir, FolderOrFile.Folder) = False Then
                System.IO.Directory.CreateDirectory(strTargetDir)
            End If

            ' The backup folder has no step number and the backup is taken before the skip check,
            ' so every run, even one that then skips, overwrites the previous backup of
            ' HOKNAME.DBF and HOKNAME.NDX.
            strFName = "HOKNAME.DBF"
            strSDir = CommonModule.gstrDrsDir + "\dbf\" + strFName
            strDDir = strTargetDir + "\" + strFName
            SystemIO.FileCopy(strSDir, strDDir, "退避", True)
            strFName = "HOKNAME.NDX"
            strSDir = CommonModule.gstrDrsDir + "\dbf\" + strFName
            strDDir = strTargetDir + "\" + strFName
            SystemIO.FileCopy(strSDir, strDDir, "退避", True)
            '↑↑↑↑↑ 退避 ↑↑↑↑↑

            'hokname.dbfからスキーマ作成（スキーマファイルへ書き込み）
            _s = ""
            ' The data dump $hokname_old.txt made here is the input to build below, so the rebuilt
            ' table keeps the existing records.
            _s = _s & CommonModule.gstrDrsDir & "\exe\sp_list " & CommonModule.gstrDrsDir & "\dbf\hokname.dbf " _
                     & CommonModule.gstrDrsDir & "\dbf\$hokname_old.scm " & CommonModule.gstrDrsDir & "\dbf\$hokname_old.txt" & vbCrLf
            _s = _s & "exit"
            _dirT = CommonModule.gstrDrsDir & "\win3\$splist_hokname_old.bat"
            Dim _sw As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
            _sw.Write(_s)
            _sw.Close()

            SystemIO.ExecBatFile("win3\$splist_hokname_old.bat", "", 0)

            'スキーマ読込
            Dim _sr As New System.IO.StreamReader(CommonModule.gstrDrsDir + "\dbf\$hokname_old.scm" _
                                          , System.Text.Encoding.GetEncoding("Shift-JIS"))
            ' Only HO_JIKORI2 decides whether the fields are already there; the final check
            ' requires both field names.
            Dim sTXT As String = _sr.ReadToEnd()
            _sr.Close()

            'チェック
            If InStr(sTXT, "HO_JIKORI2") <> 0 Then
                Log.Write("HOKNAME.DBFスキーマ追加 = SKIP （追加済みのため）" & CommonModule.NowDateTime)
                Exit Sub
            End If

            'スキーマデータ
            Dim _arrSchema(1) As String
            ' These lines are appended as they stand to the dumped schema, so their layout has to
            ' match the lines sp_list writes.
            _arrSchema(0) = "2 2  HO_JIKORI2    I  1"
            _arrSchema(1) = "2 2  HO_JIKOGE2    I  3"

            'スキーマ追加
            Dim _remark As String
            _remark = sTXT
            ' The new line is appended directly after the dumped text, so the dump is expected to
            ' end with a line break. Otherwise the first new line would join the last existing
            ' field line.
            _remark = _remark + _arrSchema(0) & vbCrLf
            _remark = _remark + _arrSchema(1)

            '$hokname.scm作成（スキーマファイル書き込み）
            Dim _srw As New System.IO.StreamWriter(CommonModule.gstrDrsDir + "\dbf\$hokname.scm", False, System.Text.Encoding.GetEncoding("shift_jis"))
            ' The extended schema goes to $hokname.scm, leaving $hokname_old.scm unchanged for
            ' comparison.
            _srw.Write(_remark)
            _srw.Close()

            'buildコマンドでhokname.dbfを上書き作成
            Dim _s1 As String = ""
            ' build recreates hokname.dbf in place from the extended schema and the old data dump.
            ' After this, the backup taken above is the only copy of the previous table.
            _s1 = _s1 & CommonModule.gstrDrsDir & "\exe\build " & CommonModule.gstrDrsDir & "\dbf\hokname.dbf " _
                     & CommonModule.gstrDrsDir & "\dbf\$hokname.scm " & CommonModule.gstrDrsDir & "\dbf\$hokname_old.txt" & vbCrLf
            _s1 = _s1 & "exit"
            _dirT = CommonModule.gstrDrsDir & "\win3\$build_hokname.bat"
            Dim _sw1 As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
            _sw1.Write(_s1)
            _sw1.Close()

            SystemIO.ExecBatFile("win3\$build_hokname.bat", "", 0)

            'インデックスファイル作成
            _s = ""
            ' The table was recreated, so its index is rebuilt on ho_kanno and ho_seq.
            _s = _s & CommonModule.gstrDrsDir & "\exe\yndxmak " & CommonModule.gstrDrsDir & "\dbf\hokname.dbf " _
                     & CommonModule.gstrDrsDir & "\dbf\HOKNAME.NDX ho_kanno ho_seq" & vbCrLf
            _s = _s & "exit"
            _dirT = CommonModule.gstrDrsDir & "\win3\$yndxmak_hokname.bat"
            Dim _sw2 As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
            _sw2.Write(_s)
            _sw2.Close()

            SystemIO.ExecBatFile("win3\" + System.IO.Path.GetFileName(_dirT), "", 0)

            'チェック用スキーマ作成
            _s = ""
            ' A fresh dump of the rebuilt table is read so that the check rests on the actual
            ' result, not on the schema file written above.
            _s = _s & CommonModule.gstrDrsDir & "\exe\sp_list " & CommonModule.gstrDrsDir & "\dbf\hokname.dbf " _
                     & CommonModule.gstrDrsDir & "\dbf\$hokname_check.scm " & CommonModule.gstrDrsDir & "\dbf\$hokname_check.txt" & vbCrLf
            _s = _s & "exit"
            _dirT = CommonModule.gstrDrsDir & "\win3\$splist_hokname_check.bat"
            Dim _sw3 As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
            _sw3.Write(_s)
            _sw3.Close()

            SystemIO.ExecBatFile("win3\$splist_hokname_check.bat", "", 0)

            'チェック　スキーマ取得
            Dim _src As New System.IO.StreamReader(CommonModule.gstrDrsDir + "\dbf\$hokname_check.scm" _
                                          , System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim sTXT2 As String = _src.ReadToEnd()
            _src.Close()

            'チェック
            If InStr(sTXT2, "HO_JIKORI2") <> 0 And InStr(sTXT2, "HO_JIKOGE2") <> 0 Then
                Log.Write("HOKNAME.DBFスキーマ追加 = OK" & CommonModule.NowDateTime)
            Else
                Log.Write("HOKNAME.DBFスキーマ追加 = NG" & CommonModule.NowDateTime)
                ' A failure is recorded by appending a marker to gstrErr rather than by raising,
                ' so the caller continues and can inspect gstrErr afterwards.
                CommonModule.gstrErr += ",M16CreateHoknameDbf(),"
            End If

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "M16CreateHoknameDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, False)
        End Try
    End Sub

#Region "Common"
    ''' <summary>
    ''' ora selects the Oracle path. On that path the table is backed up and dropped with SQL, and
    ''' the ORA_-prefixed installer keys name the source files; otherwise kusuri.dbf is copied to
    ''' backup folders and deleted as a file.
    ''' </summary>
    Public Sub UpdateTen(Optional ByVal ora As Boolean = False)
        Try

            Dim strFName As String = "kusuri.dbf"
            Dim strDDir As String = CommonModule.gstrDrsDir + "\dbf\" + strFName

            '↓↓↓↓↓ 移動（バックアップ）↓↓↓↓↓
            'Oracleの場合はテーブルを退避
            Dim strTargetDir As String
            Dim strBackupDir As String
            Dim strBackupFile As String
            If ora = True Then
                ' The backup table name includes INSTALLER_VERSION, so each installer version
                ' keeps its own table. The script drops a table of that name first, so a rerun
                ' with the same version replaces it.
                Dim _bufTableName As String = "BACKUP" + InstallerXml.ReadInstallerXml("INSTALLER_VERSION") + "_KUSURI_TEN"
                Dim _strTempSchema As String = ""
                _strTempSchema = _strTempSchema + " SET ECHO ON;" & vbCrLf
                _strTempSchema = _strTempSchema & " drop table " + _bufTableName + ";" & vbCrLf
                _strTempSchema = _strTempSchema & " create table " + _bufTableName + " as select * from kusuri_dbf;" & vbCrLf
                _strTempSchema = _strTempSchema & " SET ECHO OFF;"
                Log.Write("退避 : kusuri_dbf → " + _bufTableName)
                Call OraExecSqlPlus2("BackupTable_kusuridbf.sql", _strTempSchema)
            Else
                ' Unlike the numbered folders in M16UpdateTen, this folder has no step number, so
                ' a rerun replaces the earlier backup.
                strTargetDir = CommonModule.gstrDrsDir + "\dbf\" + InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") + "\点数更新前"
                'DBF_BACKUP
                If SystemIO.Exists(strTargetDir, FolderOrFile.Folder) = False Then
                    System.IO.Directory.CreateDirectory(strTargetDir)
                End If
                strBackupFile = strTargetDir + "\" + strFName
                SystemIO.FileCopy(strDDir, strBackupFile, "退避", True)
                'バックアップ
                strBackupDir = CommonModule.gstrBackupDir + "\dbf\" + InstallerXml.ReadInstallerXml("DBF_BACKUP_DIR") + "\点数更新前"
                'DBF_BACKUP
                If SystemIO.Exists(strBackupDir, FolderOrFile.Folder) = False Then
                    System.IO.Directory.CreateDirectory(strBackupDir)
                End If
                strBackupFile = strBackupDir + "\" + strFName
                SystemIO.FileCopy(strDDir, strBackupFile, "退避", True)
            End If

            '↑↑↑↑↑ 移動 ↑↑↑↑↑

            '↓↓↓↓↓ コピー ↓↓↓↓↓
            Dim strPrefix As String = ""
            If ora = True Then
                strPrefix = "ORA_"
            End If
            'ターゲットファイル名取り込み
            Dim lstFiles() As String = InstallerXml.ReadInstallerXml(strPrefix + "DBUPDATE_TEN_TANE_DBF").Split("|")

            ' Media files that are missing are skipped here without a log entry.
            For Each _tgt As String In lstFiles
                If SystemIO.Exists(CommonModule.gstrCdDrive + "\" + _tgt, FolderOrFile.File) = True Then
                    Dim _dirS As String = CommonModule.gstrDrsDir + "\dbf\" + IO.Path.GetFileName(CommonModule.gstrCdDrive + "\" + _tgt)
                    SystemIO.FileCopy(CommonModule.gstrCdDrive + "\" + _tgt, _dirS, "", True)
                End If
            Next

            '↓↓↓↓↓ 点数更新 ↓↓↓↓↓
            'yndxmak_ten.bat    ←win3\\bat1
            Dim lstBats() As String = InstallerXml.ReadInstallerXml(strPrefix + "DBUPDATE_TEN_ARGUMENTS").Split("|")
            Dim lstDrsFiles() As String = Nothing
            Dim lstDrsFilesCnt As Integer = 0

            For Each _tgt As String In lstBats
                Dim _dirT As String = CommonModule.gstrDrsDir + "\win3\" + IO.Path.GetFileName(CommonModule.gstrCdDrive + "\" + _tgt)
                ' Each batch path is recorded in lstDrsFiles in list order even when the media
                ' file is missing. That way positions 0 and 1 always match the first and second
                ' entries of the arguments list, and those two positions are the ones run below.
                ReDim Preserve lstDrsFiles(lstDrsFilesCnt + 1)
                lstDrsFiles(lstDrsFilesCnt) = _dirT
                If SystemIO.Exists(CommonModule.gstrCdDrive + "\" + _tgt, FolderOrFile.File) = True Then
                    SystemIO.FileCopy(CommonModule.gstrCdDrive + "\" + _tgt, _dirT, "", True)

                    'YNDXMAKバッチ書き換え
                    Dim _strdbf As String = ""
                    Using _sr As New System.IO.StreamReader(_dirT, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        _strdbf = _sr.ReadToEnd()
                    End Using

                    ' Every ? in the batch is replaced with the dbf folder: with DrsDir C:\D,
                    ' ?\kusuri.dbf becomes C:\D\dbf\kusuri.dbf.
                    _strdbf = _strdbf.Replace("?", CommonModule.gstrDrsDir + "\dbf")

                    Using _sw As New System.IO.StreamWriter(_dirT, False, System.Text.Encoding.GetEncoding("shift_jis"))
                        _sw.Write(_strdbf)
                    End Using
                End If
                lstDrsFilesCnt = lstDrsFilesCnt + 1
            Next
            If ora = True Then
                ' The Oracle path also copies the file named by DBUPDATE_KIGEN_TANE_DBF_NEW_KUSURI
                ' into the dbf folder before the batches run.
                Dim _kusuridbf As String = InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_NEW_KUSURI")
                Call SystemIO.FileCopy(CommonModule.gstrCdDrive + "\" + _kusuridbf _
                        , CommonModule.gstrDrsDir + "\dbf\" + IO.Path.GetFileName(CommonModule.gstrCdDrive + "\" + _kusuridbf) _
                        , "", True)
            End If

            'YNDXMAK_KUSURI
            If SystemIO.Exists(lstDrsFiles(0), FolderOrFile.File) = True Then
                ' The first batch runs only if its copy exists in win3, and it runs before the
                ' current kusuri data is removed below.
                SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(lstDrsFiles(0)))
            End If

            'kusuri.dbf の削除
            If ora = True Then
                Dim _strTempSchema As String = ""
                _strTempSchema = _strTempSchema & " SET ECHO ON;" & vbCrLf
                _strTempSchema = _strTempSchema & " drop table kusuri_dbf;" & vbCrLf
                _strTempSchema = _strTempSchema & " SET ECHO OFF;"
                Log.Write("削除 : kusuri_dbf")
                OraExecSqlPlus2("drop_kusuridbf.sql", _strTempSchema)
            Else
                ' On the DBF path the current kusuri.dbf is deleted only after the first batch has
                ' run; the copies taken under 点数更新前 are the way back.
                System.IO.File.Delete(strDDir)
            End If

            'yndxmakからはCALLして処理を呼ぶ事ができない為、↓のコマンドが必要となっている
            SystemIO.ExecM16Uti32(System.IO.Path.GetFileName(lstDrsFiles(1)))

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "M16UpdateTen()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub
#End Region

End Class
