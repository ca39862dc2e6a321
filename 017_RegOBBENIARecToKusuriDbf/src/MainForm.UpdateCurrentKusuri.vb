' Brings records of the kusuri table in line with the master pools around a price-change date,
' then rebuilds the table's indexes. It checks the date of olemas32.dll, opens the OLEMAS32 COM
' objects once to read three version strings, releases them, backs up the tables when not running
' as a client, and opens the objects again for the record scan. The scan walks KusuriPool by
' record number and filters by Id3 and by the two dates packed in Kigen. It looks each record up
' in KumasPool at the before and after change dates and writes back through UpdateByKumas and
' StoreToDB. After a second release and backup, pantb32 rebuilds seven index files whose names
' come from VerChar.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs in a fixed order: version check, reading the version strings, backup, record scan,
    ''' second backup, then index rebuild. Both early returns happen before any record is written.
    ''' </summary>
    Private Sub UpdateCurrentKusuri()
        ' One-based record number into KusuriPool; it drives the scan and is the count reported in
        ' the final log message.
        Dim CurrentLine As Long
        CurrentLine = 1

        Dim DbMain As Object
        Dim ReleaseResult As Integer

        Me.LogOut(DateTime.Now.ToString & " " & "2024年4月マスタの薬価を更新します")

        Dim df As FileInfo
        ' A relative path, so the DLL is looked for in the process's current directory; when the
        ' file is missing, Exists is False and the date check is passed over.
        df = New FileInfo("olemas32.dll")

        Dim border As DateTime
        border = New DateTime(2024, 3, 12)

        ' Stops before any COM object is created when the DLL exists but was last written before
        ' the border date.
        If df.Exists And df.LastWriteTime < border Then
            Me.LogOut("olemas32.dllのバージョンが古いです(" & df.LastWriteTime.ToString & ")。薬価更新処理ができません。処理を終了します。")
            Return
        End If

        WriteToLog("4月現在のマスタの薬価の変更")

        WriteToLog("olemasのオブジェクト解放開始0")
        If DbMain IsNot Nothing Then
            ReleaseResult = ReleaseDRSComObject(DbMain)
            DbMain = Nothing
            WriteToLog("release dbmain")
        End If
        WriteToLog("olemasのオブジェクト解放終了0")

        WriteToLog("olemasのオブジェクト作成開始1")
        ' The first session is used only to read the pools' dates and the three version strings;
        ' everything is released again before the backup.
        DbMain = CreateObject("OLEMAS32.DRSOLEDBMAIN")

        Dim DbVerKumas As Object
        DbVerKumas = DbMain.CreateObject("DrsOleMasVerKumas")
        Dim KumasPool As Object
        ' All three pools are opened for the after-change date Cvisit_YakkaHenkouAfter.
        KumasPool = DbVerKumas.GetPool(Cvisit_YakkaHenkouAfter)

        Dim DbVerKusuri As Object
        DbVerKusuri = DbMain.CreateObject("DrsOleMasVerKusuri")
        Dim KusuriPool As Object
        KusuriPool = DbVerKusuri.GetPool(Cvisit_YakkaHenkouAfter)

        Dim DbVerLogic As Object
        DbVerLogic = DbMain.CreateObject("DrsOleMasVerLogic")
        Dim LogicPool As Object
        LogicPool = DbVerLogic.GetPool(Cvisit_YakkaHenkouAfter)
        WriteToLog("olemasのオブジェクト作成終了1")

        Dim CvisitStartDate As Integer
        CvisitStartDate = KumasPool.StartDate
        Dim StartYear As Integer
        Dim StartMonth As Integer
        Dim StartDay As Integer
        StartYear = GetYearFromCVISIT(CvisitStartDate)
        StartMonth = GetMonthFromCVISIT(CvisitStartDate)
        StartDay = GetDayFromCVISIT(CvisitStartDate)
        Dim StartDate As Integer
        StartDate = MakeDate(StartYear - 1900, StartMonth, StartDay)

        Dim CvisitEndDate As Integer
        CvisitEndDate = KumasPool.EndDate
        Dim EndYear As Integer
        Dim EndMonth As Integer
        Dim EndDay As Integer
        EndYear = GetYearFromCVISIT(CvisitEndDate)
        EndMonth = GetMonthFromCVISIT(CvisitEndDate)
        EndDay = GetDayFromCVISIT(CvisitEndDate)
        Dim EndDate As Integer
        EndDate = MakeDate(EndYear - 1900, EndMonth, EndDay)

        Dim VerChar As String
        Dim CurrentKumasVerChar As String
        Dim CurrentLogicVerChar As String
        ' VerChar names the kusuri table files used by the index rebuild; all three strings are
        ' passed to both backups.
        VerChar = KusuriPool.GetVerChar()
        CurrentKumasVerChar = KumasPool.GetVerChar()
        CurrentLogicVerChar = LogicPool.GetVerChar()

        WriteToLog("olemasのオブジェクト解放前1")
        ' Pools are released first, then their version objects, and DbMain last, which is the
        ' reverse of the order they were created in.
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing

        ReleaseDRSComObject(KumasPool)
        KumasPool = Nothing

        ReleaseDRSComObject(LogicPool)
        LogicPool = Nothing

        ReleaseDRSComObject(DbVerKumas)
        DbVerKumas = Nothing

        ReleaseDRSComObject(DbVerKusuri)
        DbVerKusuri = Nothing

        ReleaseDRSComObject(DbVerLogic)
        DbVerLogic = Nothing

        ReleaseDRSComObject(DbMain)
        DbMain = Nothing
        WriteToLog("olemasのオブジェクト解放後1")

        ' An empty version string stops the run after the COM objects have been released, so
        ' nothing is left open.
        If VerChar = "" Then
            Me.LogOut("2024年6月改正アップデートが実行されていません。処理を終了します。")
            Return
        End If

        ' The backup runs only when IsClient is False, and it runs while no olemas object is
        ' alive.
        If Not IsClient() Then
            WriteToLog("kusuri.dbf等のバックアップ開始1")
            BackupKusuriTables("before_UpdateCurrentKusuri", VerChar, CurrentKumasVerChar, CurrentLogicVerChar)
            WriteToLog("kusuri.dbf等のバックアップ終了1")
        End If

        WriteToLog("olemasのオブジェクト作成開始2")
        ' The second session is for the scan; the same three version objects and pools are created
        ' again for the after-change date.
        DbMain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        WriteToLog("DBMain作成後")

        DbVerKumas = DbMain.CreateObject("DrsOleMasVerKumas")
        WriteToLog("DrsOleMasVerKumas作成後")
        KumasPool = DbVerKumas.GetPool(Cvisit_YakkaHenkouAfter)
        WriteToLog("KumasPool作成後")

        DbVerKusuri = DbMain.CreateObject("DrsOleMasVerKusuri")
        WriteToLog("DrsOleMasVerKusuri作成後")
        KusuriPool = DbVerKusuri.GetPool(Cvisit_YakkaHenkouAfter)
        WriteToLog("KusuriPool作成後")

        DbVerLogic = DbMain.CreateObject("DrsOleMasVerLogic")
        WriteToLog("DrsOleMasVerLogic作成後")
        LogicPool = DbVerLogic.GetPool(Cvisit_YakkaHenkouAfter)
        WriteToLog("LogicPool作成後")

        WriteToLog("olemasのオブジェクト作成終了2")

        Dim Id3NcodeSeqs As List(Of Integer)
        ' Keys of records that have already received after-change values, built like Id3NcodeSeq.
        ' A later record with the same key skips that step.
        Id3NcodeSeqs = New List(Of Integer)

        Dim SelectCount As Long
        Dim AfterSelectCount As Integer
        Dim KumasSelectCount As Integer

        Dim Id3 As Integer
        Dim Ncode As Integer
        Dim Seq As Short
        Dim Id3NcodeSeq As Integer

        Dim BackupSeq As Short

        Dim Kigen As Long
        Dim KigenId3 As Long
        Dim KigenNcode As Long
        Dim AfterKigen As Long
        Dim AfterKigenId3 As Long
        Dim AfterKigenNcode As Long
        Dim KumasKigenId3 As Long
        Dim KumasKigenNcode As Long

        Dim KigenYear As Integer
        Dim KigenMonth As Integer
        Dim KigenDay As Integer

        Dim CurrentKigen As Integer
        Dim EndKigen As Integer
        Dim AfterCurrentKigen As Integer
        Dim AfterEndKigen As Integer
        Dim KumasCurrentKigen As Integer
        Dim FullProcess As Boolean
        Dim EndKigenProcess As Boolean
        Dim UpdatedSeq As Boolean
        Dim UpdatedId3Ncode As Boolean
        Dim AlreadyUpdated As Boolean
        Dim UpdatedBefore As Boolean
        Dim UpdatedAfter As Boolean

        WriteToLog("4月マスタの薬価変更処理開始")
        Do
            ' Refreshes the status label every 10 records; DoEvents keeps the form responsive
            ' during the long scan.
            If CurrentLine Mod 10 = 0 Then
                labelStatus.Text = Str(CurrentLine) + "レコード目を処理中・・・"
                Application.DoEvents()
            End If

            ' ResetCondition clears the previous lookup, so Select2 fetches exactly the record at
            ' CurrentLine.
            KusuriPool.ResetCondition()
            KusuriPool.SCRecno = CurrentLine

            SelectCount = KusuriPool.Select2()

            ' A result of -1 means there is no record at this number and ends the scan; a result
            ' of 2 skips the record unchanged.
            If SelectCount = -1 Then
                Exit Do
            ElseIf SelectCount = 2 Then
                CurrentLine = CurrentLine + 1
                Continue Do
            End If

            Id3 = KusuriPool.id3
            Ncode = KusuriPool.ncode
            Seq = KusuriPool.seq
            BackupSeq = Seq
            ' Only these six Id3 values are processed; every other record is passed over.
            If Not (Id3 = 150 Or Id3 = 151 Or Id3 = 153 Or Id3 = 160 Or Id3 = 161 Or Id3 = 165) Then
                CurrentLine = CurrentLine + 1
                Continue Do
            End If
            ' Packs the key with the original Seq: Id3 shifted 24 bits, Ncode shifted 8 bits, and
            ' Seq in the low byte. For example, Id3 1, Ncode 2, Seq 3 gives 16777216 + 512 + 3 =
            ' 16777731. The parts stay apart only while Ncode fits in 16 bits and Seq in 8.
            Id3NcodeSeq = (Id3 << 24) + (Ncode << 8) + BackupSeq

            'デバッグ用
            If Id3 = 153 And Ncode = 14057 Then
                Dim ivar As Object
                ivar = 0
                ivar = 1
            End If
            If Id3 = 150 And Ncode = 20168 Then
                Dim ivar As Object
                ivar = 0
                ivar = 1
            End If
            If CurrentLine = 1019 Then
                Dim ivar As Object
                ivar = 0
                ivar = 1
            End If

            UpdatedSeq = False

            ' Seq values from 150 to 255 are looked up in the master as Seq 0, and UpdatedSeq
            ' tells UpdateByKumas about it; the key above still uses BackupSeq.
            If Seq >= 150 And Seq <= 255 Then
                Seq = 0
                UpdatedSeq = True
            End If
            Kigen = KusuriPool.Kigen
            ' Kigen packs two dates: the upper 16 bits (KigenId3) give the end date and the low 16
            ' bits (KigenNcode) the start date. For example, &H12345678 splits into &H1234 and
            ' &H5678. A zero half is treated as no date.
            KigenId3 = (Kigen And &HFFFF0000) >> 16
            KigenNcode = Kigen Mod &H10000

            FromKigen(KigenNcode, KigenYear, KigenMonth, KigenDay)
            CurrentKigen = DateToCvisit(KigenYear, KigenMonth, KigenDay)

            UpdatedId3Ncode = False
            FullProcess = False

            ' A record whose start date is on or before the before-change date is skipped, unless
            ' the start equals that date and FullProcess gets set below.
            If Not KigenNcode = 0 And CurrentKigen <= Cvisit_YakkaHenkouBefore Then
                If CurrentKigen = Cvisit_YakkaHenkouBefore Then
                    KusuriPool.ResetCondition()
                    KusuriPool.SetCvisit(Cvisit_YakkaHenkouAfter)
                    ' Looks up the same Id3, Ncode and original Seq in the after-change data; this
                    ' moves KusuriPool off the current record.
                    KusuriPool.SetCId3NcodeSeqTandoku(Id3, Ncode, BackupSeq, 3)
                    AfterSelectCount = KusuriPool.Select2()
                    If AfterSelectCount = -1 Then
                        '4月マスタになかった
                        FullProcess = True
                        ' Re-selects the current record so that later reads and writes act on it
                        ' again.
                        KusuriPool.ResetCondition()
                        KusuriPool.SCRecno = CurrentLine
                        SelectCount = KusuriPool.Select2()
                    Else

                        AfterKigen = KusuriPool.Kigen
                        AfterKigenId3 = (AfterKigen And &HFFFF0000) >> 16
                        AfterKigenNcode = AfterKigen Mod &H10000

                        FromKigen(AfterKigenNcode, KigenYear, KigenMonth, KigenDay)
                        AfterCurrentKigen = DateToCvisit(KigenYear, KigenMonth, KigenDay)

                        FromKigen(AfterKigenId3, KigenYear, KigenMonth, KigenDay)
                        AfterEndKigen = DateToCvisit(KigenYear, KigenMonth, KigenDay)

                        ' FullProcess is set when the after-change record starts before the
                        ' after-change date or ends after it, that is, when its period spans that
                        ' date.
                        If (AfterKigenNcode > 0 And AfterCurrentKigen < Cvisit_YakkaHenkouAfter) _
                        Or (AfterKigenId3 > 0 And AfterEndKigen > Cvisit_YakkaHenkouAfter) Then
                            '治験・IDコマンドの等のレコードを読み込むのでその期間と重複するレコードがあれば処理対象
                            FullProcess = True
                            KusuriPool.ResetCondition()
                            KusuriPool.SCRecno = CurrentLine
                            SelectCount = KusuriPool.Select2()
                        End If
                    End If
                End If
                If FullProcess = False Then
                    CurrentLine = CurrentLine + 1
                    Continue Do
                End If
            End If

            FromKigen(KigenId3, KigenYear, KigenMonth, KigenDay)
            EndKigen = DateToCvisit(KigenYear, KigenMonth, KigenDay)

            EndKigenProcess = False
            If Not KigenId3 = 0 And EndKigen >= Cvisit_YakkaHenkouAfter Then
                'idが エンドデートが2024/4/1以降のレコードを後で更新する。
                If EndKigen = Cvisit_YakkaHenkouAfter Then
                    'idの終了日付が Cvisit_YakkaHenkouAfter のレコードを先に更新する。
                    EndKigenProcess = True
                Else
                    'idの終了日付がCvisit_YakkaHenkouAfterでないレコードは後で更新してるため更新しない。
                    CurrentLine = CurrentLine + 1
                    Continue Do
                End If
            End If

            AlreadyUpdated = False
            ' For a key already handled, only the before-change update still runs when
            ' EndKigenProcess is False (see AlreadyUpdated below); otherwise the record is
            ' skipped.
            If Id3NcodeSeqs.Contains(Id3NcodeSeq) Then
                If EndKigenProcess = False Then
                    AlreadyUpdated = True
                Else
                    CurrentLine = CurrentLine + 1
                    Continue Do
                End If
            End If

            KumasPool.ResetCondition()
            ' Master lookup at the before-change date, using Seq after the 150–255 reset.
            KumasPool.SetCvisit(Cvisit_YakkaHenkouBefore)
            KumasPool.SetCId3NcodeSeqTandoku(Id3, Ncode, Seq, 3)
            KumasSelectCount = KumasPool.Select2()

            If Not KumasSelectCount = -1 Then
                Kigen = KumasPool.Kigen
                KumasKigenNcode = Kigen Mod &H10000

                FromKigen(KumasKigenNcode, KigenYear, KigenMonth, KigenDay)
                KumasCurrentKigen = DateToCvisit(KigenYear, KigenMonth, KigenDay)

                ' Proceeds only when the master start date is set and not before the before-change
                ' date, and it either differs from the record's start date or one of the two
                ' special cases applies.
                If Not KumasKigenNcode = 0 And KumasCurrentKigen >= Cvisit_YakkaHenkouBefore And (Not KumasKigenNcode = KigenNcode Or EndKigenProcess Or FullProcess) Then
                    If Not EndKigenProcess And Not FullProcess Then
                        UpdatedBefore = False
                        ' Normal path: copies before-change values from the master, keeps the
                        ' record's end half while taking the master's start date into Kigen, and
                        ' writes with StoreToDB(1) only when the start changed or UpdateByKumas
                        ' reported a change.
                        UpdatedBefore = UpdateByKumas(KusuriPool, KumasPool, UpdatedSeq)
                        Kigen = (KigenId3 << 16) + KumasKigenNcode
                        KusuriPool.Kigen = Kigen
                        If Not KumasKigenNcode = KigenNcode Or UpdatedBefore Then
                            KusuriPool.StoreToDB(1)
                        End If

                        If AlreadyUpdated Then
                            CurrentLine = CurrentLine + 1
                            Continue Do
                        End If
                    End If

                    KumasPool.ResetCondition()
                    ' Second master lookup, at the after-change date; only the end-date half of
                    ' its Kigen is used.
                    KumasPool.SetCvisit(Cvisit_YakkaHenkouAfter)
                    KumasPool.SetCId3NcodeSeqTandoku(Id3, Ncode, Seq, 3)
                    KumasSelectCount = KumasPool.Select2()
                    If Not KumasSelectCount = -1 Then
                        Kigen = KumasPool.Kigen
                        KumasKigenId3 = (Kigen And &HFFFF0000) >> 16
                        Dim CheckKigen As Integer

                        UpdatedAfter = False

                        ' The low half is dropped, so Kigen holds only the master end date; a zero
                        ' end date skips the after-change update.
                        Kigen = (KumasKigenId3 << 16)

                        If Not Kigen = 0 Then
                            UpdatedAfter = UpdateByKumas(KusuriPool, KumasPool, UpdatedSeq)
                            If KigenNcode > 0 Then
                                Dim KigenNcodeDebug As Object
                                KigenNcodeDebug = 0
                                KigenNcodeDebug = 1
                            End If
                            ' The written Kigen is the master end date plus the record's original
                            ' start half, or the end date alone under FullProcess. For example,
                            ' end &H1234 and start &H5678 give &H12345678, or &H12340000.
                            CheckKigen = Kigen + KigenNcode
                            If FullProcess Then
                                CheckKigen = Kigen
                            End If

                            If CheckKigen <> KusuriPool.Kigen Then
                                KusuriPool.Kigen = CheckKigen
                                UpdatedAfter = True
                            End If

                            ' With EndKigenProcess and without FullProcess, the record is stored
                            ' with 1 only when something changed; in every other case it is stored
                            ' with 0.
                            If EndKigenProcess And Not FullProcess Then
                                If UpdatedAfter Then
                                    KusuriPool.StoreToDB(1)
                                End If
                            Else
                                KusuriPool.StoreToDB(0)
                            End If
                            ' The key is recorded only after an after-change update, so later
                            ' duplicates skip that step.
                            Id3NcodeSeqs.Add(Id3NcodeSeq)
                        End If
                    End If
                End If
            End If

            CurrentLine = CurrentLine + 1

        Loop
        WriteToLog("4月マスタの薬価変更処理終了")

        WriteToLog("olemasのオブジェクト解放前2")
        ' Second release in the same order, so the backup and the pantb32 index rebuild run with
        ' no olemas object alive.
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing

        ReleaseDRSComObject(KumasPool)
        KumasPool = Nothing

        ReleaseDRSComObject(LogicPool)
        LogicPool = Nothing

        ReleaseDRSComObject(DbVerKumas)
        DbVerKumas = Nothing

        ReleaseDRSComObject(DbVerKusuri)
        DbVerKusuri = Nothing

        ReleaseDRSComObject(DbVerLogic)
        DbVerLogic = Nothing

        ReleaseDRSComObject(DbMain)
        DbMain = Nothing
        WriteToLog("olemasのオブジェクト解放後2")

        If Not IsClient() Then
            WriteToLog("kusuri.dbf等のバックアップ前2")
            ' The after backup uses the version strings that were read before the scan.
            BackupKusuriTables("after_UpdateCurrentKusuri", VerChar, CurrentKumasVerChar, CurrentLogicVerChar)
            WriteToLog("kusuri.dbf等のバックアップ後2")
        End If

        WriteToLog("インデックス再作成開始")
        Dim kusuri As String
        Dim kuIdTabaCode As String
        Dim kuIdCod As String
        Dim kuIdYom As String
        Dim kuYomi As String
        Dim kuKCode As String
        Dim kuDcode As String
        Dim kuMKubun As String
        Dim PantbCtrl As Object

        ' File names are built from VerChar; for example, VerChar "A" gives kusuriA.dbf and
        ' kuAidcod.ndx.
        kusuri = "kusuri" & VerChar & ".dbf"
        kuIdTabaCode = "ku" & VerChar & "taba.ndx"
        kuIdCod = "ku" & VerChar & "idcod.ndx"
        kuIdYom = "ku" & VerChar & "idyom.ndx"
        kuYomi = "ku" & VerChar & "yomi.ndx"
        kuKCode = "ku" & VerChar & "kcode.ndx"
        kuDcode = "ku" & VerChar & "dcode.ndx"
        kuMKubun = "ku" & VerChar & "mkubu.ndx"

        PantbCtrl = CreateObject("pantb32.CPantbCtrl")

        SelectCount = PantbCtrl.OpenDB(kusuri, "")

        ' Seven indexes are recreated on the opened table, each keyed on the fields listed in the
        ' second argument.
        SelectCount = PantbCtrl.CreateIndexEx(kuIdTabaCode, "KU_LOGIC2", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuIdCod, "KU_ID KU_NCODE KU_SEQ", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuIdYom, "KU_ID KU_YOMI KU_NCODE", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuYomi, "KU_YOMI KU_NCODE", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuKCode, "KU_KCODE KU_NCODE", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuDcode, "KU_DCODE KU_NCODE", "")
        SelectCount = PantbCtrl.CreateIndexEx(kuMKubun, "KU_MKUBUN KU_NCODE", "")

        PantbCtrl.CloseDB()
        WriteToLog("インデックス再作成終了")

        Me.LogOut(DateTime.Now.ToString & " " & CurrentLine.ToString & "件のレコードを処理しました。")

    End Sub


End Class
