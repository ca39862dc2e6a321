' Repairs generic-name records in the drug table in two passes against a COM master library and a
' table control object named pantb. The first pass picks rows whose KU_SEQ is "0x33" and KU_MAKER
' is "30" and whose start date is zero or after the pool's start date. For each, it asks the pool
' for generic fields and keeps the hits in parallel lists that share one index. It then rewrites
' each kept row's KU_KIGEN to a value built from the pool's start month and closes everything. The
' second pass opens fresh pool objects and re-registers each kept record with the same pool date,
' writing CSV log rows for the old and new values.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' mode202304 picks how the pool is opened: by a numeric pool id, which also yields version
    ''' characters for the file names, or by the table name "kusuri.dbf".
    ''' </summary>
    Private Sub RepairGenRec_IppanmeiOnly(ByVal mode202304 As Boolean)
        Dim path_run = System.IO.Directory.GetCurrentDirectory()
        Dim path_root = DriveRoot(path_run)
        ' The relative dbf and index names passed to pantb.OpenDB below are resolved against this
        ' drs\WIN3 directory.
        System.IO.Directory.SetCurrentDirectory(AsOnDisk(path_root & "drs\WIN3"))

        Dim msg As String
        msg = String.Format(Date.Now.ToString() & "一般名レコード修復開始 ")
        LogOut(msg)
        LogOut("")

        msg = String.Format(Date.Now.ToString() & " 1)kusuri.dbfの更新対象となる一般名レコードを調べる")
        LogOut(msg)

        Dim dbmain As Object
        dbmain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        Dim DrsOleMasVerKusuri As Object
        DrsOleMasVerKusuri = dbmain.CreateObject("DrsOleMasVerKusuri")
        Dim KusuriPool As Object
        Dim MasVerKusuri As Object
        Dim MasVerKusuriPool As Object
        Dim poolCvisit As Integer

        Dim KusuriPoolVerPreimary As String = ""
        Dim KusuriPoolVerPreimaryMas As String = ""
        ' Outside mode202304 both version strings stay empty, so the plain file names below are
        ' kept and MasVerKusuri and MasVerKusuriPool stay Nothing.
        If mode202304 = True Then
            KusuriPool = DrsOleMasVerKusuri.GetPool(117512)
            KusuriPoolVerPreimary = KusuriPool.GetVerChar()
            MasVerKusuri = dbmain.CreateObject("DrsOleMasVerKumas")
            MasVerKusuriPool = MasVerKusuri.GetPool(117512)
            KusuriPoolVerPreimaryMas = MasVerKusuriPool.GetVerChar()
        Else
            KusuriPool = DrsOleMasVerKusuri.GetPoolWithTblName("kusuri.dbf")
        End If

        Dim dat_year As Integer
        Dim dat_month As Integer
        Dim dat_day As Integer
        Dim make_date As Date = Date.Now
        ' Today's date as a cvisit value; it is the pool date used for candidates whose own start
        ' date is not above the threshold in the second loop.
        Dim make_kusuru_date_cvisit As Integer = make_cvisit(make_date.Year, make_date.Month, make_date.Day)
        Dim startdate As Integer = KusuriPool.StartDate
        Dim endate As Integer = KusuriPool.EndDate

        ' 有効期限が2012/4/1以降でない場合
        If startdate < 83720 Then
            LogOut("kusuri.dbfの有効期限が2012/04/01以降でないので、一般名レコードを削除できません。")
            ' ReleaseComObjectsIfSet skips Nothing entries, so the master-version objects left
            ' unset outside mode202304 are harmless here.
            ReleaseComObjectsIfSet(KusuriPool, MasVerKusuriPool, MasVerKusuri, DrsOleMasVerKusuri, dbmain)
            Exit Sub
        End If

        ' The pool start date is split into parts; dat_year + 1900 is passed as the year, and
        ' new_kigen becomes the text that SetFields writes into every repaired row.
        re_cvisit(startdate, dat_year, dat_month, dat_day)
        Dim new_kigen As Integer = MakeKigen(dat_year + 1900, dat_month, 0)
        Dim KU_KIGEN_FIELD As String = "KU_KIGEN " & new_kigen

        Dim pantb As Object
        pantb = CreateObject("pantb32.CPantbCtrl")
        Dim ku_dbf_name As String = "kusuri.dbf"
        Dim ku_idcod_dbf_name As String = "ku_idcod"
        Dim ku_idcod_ndx_name As String = "ku_idcod.ndx"
        Dim ku_maste_dbf_name As String = "ku_maste.dbf"
        Dim ku_mkcod_ndx_name As String = "kumkcode.ndx"

        ' With version character "A", the names would become "kusuriA.dbf", "kuAidcod" and
        ' "kuAidcod.ndx".
        If KusuriPoolVerPreimary <> "" Then
            ku_dbf_name = "kusuri" & KusuriPoolVerPreimary & ".dbf"
            ku_idcod_dbf_name = "ku" & KusuriPoolVerPreimary & "idcod"
            ku_idcod_ndx_name = "ku" & KusuriPoolVerPreimary & "idcod.ndx"
        End If
        If KusuriPoolVerPreimaryMas <> "" Then
            ku_maste_dbf_name = "ku_mast" & KusuriPoolVerPreimaryMas & ".dbf"
            ku_mkcod_ndx_name = "ku" & KusuriPoolVerPreimaryMas & "mkcod.ndx"
        End If

        ' A nonzero return means the open failed, and pantb is then also released before
        ' returning.
        Dim ret_open As Integer = pantb.OpenDB(ku_dbf_name, ku_idcod_dbf_name)
        If ret_open <> 0 Then
            LogOut("kusuri.dbfのオープンに失敗しました")
            ReleaseComObjectsIfSet(KusuriPool, MasVerKusuriPool, MasVerKusuri, DrsOleMasVerKusuri, dbmain, pantb)
            Exit Sub
        End If

        ' Each first-pass list holds one value per candidate at the same index. The second set
        ' keeps only candidates whose generic lookup succeeded, together with the pool date used
        ' for them.
        Dim kuidcods As New List(Of Integer)()
        Dim kuncodes As New List(Of Integer)()
        Dim kuNames As New List(Of String)()
        Dim kuTens As New List(Of Double)()
        Dim kuKCode As New List(Of String)()

        Dim cvisits As New List(Of Integer)()
        Dim KIGENS As New List(Of Integer)()
        Dim idseqs As New List(Of UInteger)()

        Dim kuidcods2 As New List(Of Integer)()
        Dim kuncodes2 As New List(Of Integer)()
        Dim kuNames2 As New List(Of String)()
        Dim IDSEQS2 As New List(Of UInteger)()
        Dim kuKCode2 As New List(Of String)()
        Dim poolCvisits As New List(Of Integer)()
        Dim kuTens2 As New List(Of Double)()

        Dim i As Integer
        Dim j As Integer

        ' Select(1) starts the scan and Select(2) continues it. Each returns the number of rows
        ' the inner loop walks, and the scan stops at 0 or less.
        pantb.AttachIndex(ku_idcod_dbf_name)
        Dim leaf As Integer = pantb.[Select](1)
        While leaf > 0
            ret_open = pantb.MoveTop()
            For j = 0 To leaf - 1
                Dim sTagData As String = pantb.GetFields()
                ' Rows whose field data begin with "*" are passed over without being parsed.
                If sTagData.StartsWith("*") Then
                    pantb.MoveNext()
                Else
                    Dim KU_SEQ As String
                    KU_SEQ = GetMasterTagData("getstr", sTagData, "KU_SEQ", 0)
                    Dim KU_MAKER As String = GetMasterTagData("getstr", sTagData, "KU_MAKER", 0)
                    ' "0x33" here matches the trailing byte placed in the lookup key of the
                    ' rewrite pass.
                    If KU_SEQ = "0x33" And KU_MAKER = "30" Then
                        Dim KU_ID As String = GetMasterTagData("getstr", sTagData, "KU_ID", 0)
                        Dim KU_NCODE As String = GetMasterTagData("getstr", sTagData, "KU_NCODE", 0)
                        Dim KU_NAME As String = GetMasterTagData("getstr", sTagData, "KU_NAME", 0)
                        Dim KU_KIGEN As String = GetMasterTagData("getstr", sTagData, "KU_KIGEN", 0)
                        Dim ku_ten_in_file As String = GetKuTenStr(sTagData)
                        Dim KU_KCODE As String = GetMasterTagData("getstr", sTagData, "KU_KCODE", 0)
                        ' KU_KCODE is cut to nine characters, the same width the second-pass log
                        ' uses.
                        If KU_KCODE.Length >= 9 Then
                            KU_KCODE = KU_KCODE.Substring(0, 9)
                        End If

                        Dim START2000 As Integer
                        Dim END2000 As Integer
                        ' KU_KIGEN packs two 16-bit values, with the start in the low half and the
                        ' end in the high half. For example, 65537 (0x10001) gives START2000 = 1
                        ' and END2000 = 1.
                        START2000 = CInt(UInteger.Parse(KU_KIGEN) And 65535)
                        END2000 = CInt(UInteger.Parse(KU_KIGEN) >> 16)

                        FromKigen(START2000, dat_year, dat_month, dat_day)
                        Dim START_CVISIT As Integer = make_cvisit(dat_year, dat_month, dat_day)
                        Dim teiji_cvisit1 As Integer = make_cvisit(dat_year, dat_month, 1)

                        FromKigen(END2000, dat_year, dat_month, dat_day)
                        Dim END_CVISIT As Integer = make_cvisit(dat_year, dat_month, dat_day)
                        ' An end of zero means no end date, so END_CVISIT is forced to 0 instead
                        ' of using the FromKigen conversion of zero.
                        If END2000 = 0 Then
                            END_CVISIT = 0
                        End If

                        ' START2000=0の場合や、START_CVISIT>startdateの場合
                        If START2000 = 0 Or START_CVISIT > startdate Then

                            ' KU_ID is parsed in base 16, so "1A" gives 26. The raw KU_KIGEN is
                            ' kept in idseqs so the rewrite pass can match the exact row.
                            kuidcods.Add(Convert.ToInt32(KU_ID, 16))
                            kuncodes.Add(Integer.Parse(KU_NCODE))
                            kuNames.Add(KU_NAME.Trim(""""c, "\"c, " "c))
                            kuTens.Add(CovDouble3(Double.Parse(ku_ten_in_file)))
                            cvisits.Add(END_CVISIT)
                            KIGENS.Add(START_CVISIT)
                            idseqs.Add(UInteger.Parse(KU_KIGEN))
                            kuKCode.Add(KU_KCODE)

                        End If
                    End If
                    pantb.MoveNext()
                End If
            Next

            leaf = pantb.[Select](2)
        End While
        pantb.CloseDB()
        LogOut(Date.Now.ToString() & " " & kuidcods.Count & "件の一般名レコードが存在します。")

        ' The pool date comes from the end date when both end and start exceed the threshold,
        ' otherwise from the start date, otherwise from today. For example, an open-ended record
        ' (cvisit 0) with a start above the threshold is looked up at its start date.
        For i = 0 To kuidcods.Count - 1
            UpdStatus(String.Format("{0}件/{1}件中", i, kuidcods.Count))
            Dim KU_IDCOD As Integer = kuidcods(i)
            Dim KU_NCODE As Integer = kuncodes(i)
            Dim KuName As String = kuNames(i)
            Dim KuTen As String = kuTens(i)
            Dim cvisit As Integer = cvisits(i)
            Dim kigen As Integer = KIGENS(i)
            Dim idseq As UInteger = idseqs(i)
            Dim KuKCodeData As String = kuKCode(i)

            If cvisit > 30720 And kigen > 30720 Then
                KusuriPool.SetCvisit(cvisit)
                poolCvisit = cvisit
            ElseIf kigen > 30720 Then
                KusuriPool.SetCvisit(kigen)
                poolCvisit = kigen
            Else
                KusuriPool.SetCvisit(make_kusuru_date_cvisit)
                poolCvisit = make_kusuru_date_cvisit
            End If

            ' An empty result drops the candidate from both later passes.
            Dim YJcode As String = KusuriPool.FindAndRegOBBENIARecWORegKusuriGetGenFields(KU_IDCOD, KU_NCODE)

            If YJcode = "" Then
                Continue For
            End If
            Dim yj As New TagItem(YJcode)
            Dim yjName As String = yj.Name
            Dim KuKcodeYj As String = yj.Kcode
            Dim yjTen As Double = CovDouble3(yj.Ten)
            Dim ugokiOK As Boolean = False
            ugokiOK = True

            ' poolCvisit is stored so the re-registration pass sets the same pool date that this
            ' lookup used.
            If ugokiOK Then
                kuidcods2.Add(KU_IDCOD)
                kuncodes2.Add(KU_NCODE)
                kuNames2.Add(KuName)
                IDSEQS2.Add(idseq)
                poolCvisits.Add(poolCvisit)
                kuKCode2.Add(KuKCodeData)
                kuTens2.Add(CDbl(KuTen))
            End If
        Next
        LogOut(Date.Now.ToString() & " " & kuidcods2.Count & "件の一般名レコードを更新対象にします。")

        ' kusuri.dbf
        pantb.OpenDB(ku_dbf_name, ku_idcod_ndx_name)
        ' This time the table is opened with the .ndx index, so the keyed Select below can be
        ' used.
        pantb.AttachIndex(ku_idcod_ndx_name)

        For i = 0 To kuidcods2.Count - 1
            ' For id 26 and ncode 300, the key is "0x1a012c33": two hex digits of id, four of
            ' ncode, then 33.
            Dim id_key As String = String.Format("0x{0:x2}{1:x4}{2:x2}", kuidcods2(i), kuncodes2(i), &H33)
            pantb.SetKeyValueAndKeyLength(id_key, 4)

            leaf = pantb.[Select](1)
            pantb.MoveTop()
            For j = 0 To leaf - 1

                Dim sTagData As String = pantb.GetFields()
                Dim KU_KIGEN As String = GetMasterTagData("getstr", sTagData, "KU_KIGEN", 0)
                FromKigen(Integer.Parse(KU_KIGEN And 65535), dat_year, dat_month, dat_day)
                Dim cvisit As Integer = make_cvisit(dat_year, dat_month, dat_day)
                ' A row is rewritten only if its whole KU_KIGEN equals the value captured in the
                ' first pass, and its decoded start year is 1995, or the raw value is "0", or its
                ' start is after the pool start. The CSV row logs the old and new KU_KIGEN side by
                ' side, and StoreToDB(1) writes the change.
                If UInteger.Parse(KU_KIGEN) = IDSEQS2(i) And (dat_year = 1995 Or KU_KIGEN = "0" Or cvisit > startdate) Then
                    LogOutCsv(kuidcods2(i), kuncodes2(i), kuNames2(i), kuKCode2(i), CUInt(KU_KIGEN), kuTens2(i), kuidcods2(i), kuncodes2(i), kuNames2(i), kuKCode2(i), CUInt(new_kigen), kuTens2(i))
                    pantb.SetFields(KU_KIGEN_FIELD)
                    pantb.StoreToDB(1)
                End If
                pantb.MoveNext()
            Next
        Next
        pantb.CloseDB()
        ' All pool objects and dbmain are released here, so the second pass works from objects
        ' created after the table rewrite.
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing

        ReleaseDRSComObject(DrsOleMasVerKusuri)
        DrsOleMasVerKusuri = Nothing
        If mode202304 = True Then
            ReleaseDRSComObject(MasVerKusuriPool)
            KusuriPool = Nothing
            ReleaseDRSComObject(MasVerKusuri)
            DrsOleMasVerKusuri = Nothing

        End If
        ReleaseDRSComObject(dbmain)
        dbmain = Nothing
        LogOut("")
        msg = String.Format(Date.Now.ToString() & " 2)kusuri.dbfの一般名レコードを作成し直す ")
        LogOut(msg)

        ' In mode202304 only the kusuri pool is opened again; the Kumas pool is not needed for
        ' re-registration.
        dbmain = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        DrsOleMasVerKusuri = dbmain.CreateObject("DrsOleMasVerKusuri")
        If mode202304 = True Then
            KusuriPool = DrsOleMasVerKusuri.GetPool(117512)
        Else
            KusuriPool = DrsOleMasVerKusuri.GetPoolWithTblName("kusuri.dbf")
        End If
        ' レコードの登録本番
        Dim id3 As Integer
        Dim ncode As Integer
        Dim KusuriRec As Object
        For i = 0 To kuidcods2.Count - 1
            ' The id and the ncode go in the argument order of the earlier lookup call.
            id3 = kuidcods2(i)
            ncode = kuncodes2(i)
            Dim cvisit As Integer = poolCvisits(i)
            KusuriPool.SetCvisit(cvisit)

            ' A negative recId skips the record with no log entry.
            Dim recId As Integer = KusuriPool.FindAndRegOBBENIARec(id3, ncode, "")
            If recId >= 0 Then
                KusuriRec = KusuriPool.[Get](recId)
                If KusuriRec IsNot Nothing Then
                    Dim ChagedKigen As UInteger
                    ' Kigen arrives signed, and a negative value is turned into its unsigned
                    ' 32-bit form by keeping the low 31 bits and adding 2^31. For example, -1
                    ' becomes 2147483647 + 2147483648 = 4294967295.
                    If KusuriRec.Kigen < 0 Then
                        ChagedKigen = (KusuriRec.Kigen And 2147483647L) + 2147483647 + 1
                    Else
                        ChagedKigen = KusuriRec.Kigen
                    End If
                    Dim kcodeText As String = KusuriRec.Kcode.ToString()
                    ' The zeroed left half marks this CSV row as carrying only the newly
                    ' registered values.
                    LogOutCsv(0, 0, "", "", 0, 0, KusuriRec.Id3, KusuriRec.Ncode, KusuriRec.Name, kcodeText.Substring(0, Math.Min(9, kcodeText.Length)), ChagedKigen, KusuriRec.Ten)
                    ReleaseDRSComObject(KusuriRec)
                    KusuriRec = Nothing
                End If
            End If
        Next

        ' The count logged is the number of candidates attempted, including any whose recId was
        ' negative.
        LogOut(Date.Now.ToString() & " " & kuidcods2.Count & "件の一般名レコードを登録しました。")
        If KusuriRec IsNot Nothing Then
            ReleaseDRSComObject(KusuriRec)
        End If
        LogOut(Date.Now.ToString() & " KusuriPoolを解放中")
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing
        LogOut(Date.Now.ToString() & " KusuriPoolを解放しました")
        DoEvents10()
        LogOut(Date.Now.ToString() & " MasVerKusuriを解放中")
        ReleaseDRSComObject(DrsOleMasVerKusuri)
        DrsOleMasVerKusuri = Nothing
        LogOut(Date.Now.ToString() & " MasVerKusuriを解放しました")
        DoEvents10()

        LogOut(Date.Now.ToString() & " dbmainを解放中")
        ReleaseDRSComObject(dbmain)
        dbmain = Nothing
        LogOut(Date.Now.ToString() & " dbmainを解放しました")
        DoEvents10()

        LogOut(Date.Now.ToString() & " pantbを解放中")
        ReleaseDRSComObject(pantb)
        pantb = Nothing
        LogOut(Date.Now.ToString() & " pantbを解放しました")
        DoEvents10()
        ' EnableKigengireRecord runs only after every COM object and pantb have been released.
        EnableKigengireRecord(startdate)

        LogOut(Date.Now.ToString() & " 一般名レコードの修復が終了しました。")

    End Sub

    ''' <summary>
    ''' Releases each argument that is not Nothing, in the order given; the early exits pass each
    ''' pool before the objects that created it.
    ''' </summary>
    Private Sub ReleaseComObjectsIfSet(ByVal ParamArray objs() As Object)
        For Each o As Object In objs
            If o IsNot Nothing Then
                ReleaseDRSComObject(o)
            End If
        Next
    End Sub
End Class
