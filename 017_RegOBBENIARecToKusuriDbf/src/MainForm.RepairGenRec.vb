' Rebuilds the generic-name (一般名) records in kusuri.dbf in three logged steps, as the log messages
' describe. RepairGenRec first reads the start date of the current kusuri pool and stops if it is
' below a fixed threshold. It then has the pool re-register every generic-name record. Next it
' scans the previous-generation master for matching records and adds each one to kusuri.dbf unless
' a record with the same key and expiry already exists; the expiry and price come from
' ku_maste.dbf and the pool. Finally it releases every COM object and calls EnableKigengireRecord
' with the same start date. GetKuTenStr is a separate helper that reads a price out of a record's
' field string.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports RepairKusuriDbf

Partial Public Class MainForm
    Inherits Form



    ''' <summary>
    ''' Every exit path logs a message. The early exits release the COM objects created so far,
    ''' except the exit when there is no previous-generation pool.
    ''' </summary>
    Private Sub RepairGenRec()

        Dim mLogStr As String = String.Format(DateTime.Now.ToString & "一般名レコード修復開始 ")

        LogOut(mLogStr)
        LogOut("")
        mLogStr = String.Format(DateTime.Now.ToString & " 1)kusuri.dbfの一般名レコードを削除する(期限切れレコードに変更する) ")
        LogOut(mLogStr)


        ' DBMain creates MasVerKusuri, which supplies the kusuri.dbf pool. Later code relies on
        ' this same chain to get the previous-generation pool.
        Dim DBMain As Object = CreateObject("OLEMAS32.DRSOLEDBMAIN")


        Dim MasVerKusuri As Object, KusuriPool1 As Object, KusuriPool As Object

        MasVerKusuri = DBMain.CreateObject("DrsOleMasVerKusuri")

        KusuriPool = MasVerKusuri.GetPoolWithTblName("kusuri.dbf")
        ' BaseDay does three jobs: it is the threshold for deciding which old records get a new
        ' expiry, the source of the cutoff date kigen, and the argument to EnableKigengireRecord
        ' at the end.
        Dim BaseDay As Integer = KusuriPool.StartDate
        If BaseDay >= 83720 Then
            'OK

        Else
            LogOut("kusuri.dbfの有効期限が2012/04/01以降でないので、一般名レコードを削除できません。")
            ReleaseComObjectsIfSet(KusuriPool, MasVerKusuri, DBMain)
            Exit Sub
        End If
        ' The objects are released here and created again at step 2, so registration and lookups
        ' run on new instances.
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing

        ReleaseDRSComObject(MasVerKusuri)
        MasVerKusuri = Nothing

        ReleaseDRSComObject(DBMain)
        DBMain = Nothing


        Dim openFlag As Integer




        Dim inYear As Integer = 0
        Dim inMonth As Integer = 0
        Dim inDay As Integer = 0

        ' re_cvisit splits BaseDay into a year counted from 1900, a month and a day. That is why
        ' 1900 is added back on the next call.
        re_cvisit(BaseDay, inYear, inMonth, inDay)

        Dim kigen As Integer

        ' kigen is built from the day before BaseDay. Every old record whose expiry is rewritten
        ' in step 3 gets this value.
        kigen = MakeKigen(inYear + 1900, inMonth, inDay - 1)

        Dim kigenStr As String = "KU_KIGEN " & kigen

        Dim pu As Object
        pu = CreateObject("pantb32.CPantbCtrl")

        LogOut("")
        mLogStr = String.Format(DateTime.Now.ToString & " 2)kusuri.dbfの一般名レコードを作成し直す ")
        LogOut(mLogStr)


        DBMain = CreateObject("OLEMAS32.DRSOLEDBMAIN")

        MasVerKusuri = DBMain.CreateObject("DrsOleMasVerKusuri")

        KusuriPool = MasVerKusuri.GetPoolWithTblName("kusuri.dbf")

        Dim RegOBBENIACount As Integer

        ' RegOBBENIARecAll returns the number of records it registered, and that count is logged.
        RegOBBENIACount = KusuriPool.RegOBBENIARecAll

        LogOut(RegOBBENIACount & "件の一般名レコードを登録しました。")
        LogOut("")

        mLogStr = String.Format(DateTime.Now.ToString & " 3)1世代前のマスタから一般名レコードを抽出し、kusuri.dbfに期限切れレコードとして登録する ")
        LogOut(mLogStr)

        KusuriPool1 = MasVerKusuri.GetPrevPool(KusuriPool)
        If KusuriPool1 Is Nothing Then
            LogOut("1世代前の小マスタを得られません。")
            Exit Sub
        End If

        ' The KU_IDCOD index is attached so that the 4-length key lookups below search by ID,
        ' NCODE and SEQ. Any open failure releases all objects created up to that point before
        ' returning.
        openFlag = pu.OpenDB("kusuri.dbf", "KU_IDCOD.NDX,KU_IDYOM.NDX,KU_YOMI.NDX,KUTABA.NDX,KU_KCODE.NDX,KU_DCODE.NDX,KU_MKUBU.NDX")
        If openFlag <> 0 Then
            LogOut("kusuri.dbfのオープンに失敗しました")
            ReleaseComObjectsIfSet(KusuriPool1, KusuriPool, MasVerKusuri, DBMain, pu)
            Exit Sub
        End If
        pu.AttachIndex("KU_IDCOD.NDX")

        Dim pu3 As Object
        pu3 = CreateObject("pantb32.CPantbCtrl")

        ' ku_maste.dbf gives the current KU_TEN for an ID and NCODE pair. Its value is compared
        ' with the price the pool holds.
        openFlag = pu3.OpenDB("ku_maste.dbf", "kumidcod")
        If openFlag <> 0 Then
            LogOut("ku_maste.dbfのオープンに失敗しました")
            ReleaseComObjectsIfSet(KusuriPool1, KusuriPool, MasVerKusuri, DBMain, pu, pu3)
            Exit Sub
        End If
        pu3.AttachIndex("kumidcod")


        Dim oldMasName
        Dim oldIndexName

        oldMasName = KusuriPool1.GetTblName
        ' The old table's index name is composed from its version character, so it always matches
        ' the table returned by GetTblName.
        oldIndexName = "ku" & KusuriPool1.GetVerChar & "idcod"

        Dim pu2 As Object
        pu2 = CreateObject("pantb32.CPantbCtrl")

        openFlag = pu2.OpenDB(oldMasName, oldIndexName)
        If openFlag <> 0 Then
            LogOut(oldMasName & "のオープンに失敗しました")
            ReleaseComObjectsIfSet(KusuriPool1, KusuriPool, MasVerKusuri, DBMain, pu, pu3, pu2)
            Exit Sub
        End If
        pu2.AttachIndex(oldIndexName)


        Dim idPrefixes As String() = {"0x96", "0x97", "0x99", "0xa0", "0xa1", "0xa5"}

        Dim m_id As String


        Dim i As Integer
        For i = 0 To idPrefixes.Length - 1
            m_id = idPrefixes(i)
            ' A key length of 1 selects every record whose key starts with this prefix. Select(1)
            ' returns the size of the first batch.
            openFlag = pu2.SetKeyValueAndKeyLength(m_id, 1)
            Dim selCount As Integer = pu2.Select(1)
            While selCount > 0
                openFlag = pu2.MoveTop
                Dim j As Integer
                For j = 0 To selCount - 1
                    Dim fields As String = pu2.GetFields
                    ' Only records whose KU_SEQ is "0x33" and whose KU_MAKER is "30" are copied.
                    ' All other records are skipped.
                    Dim seq As String = GetMasterTagData("getstr", fields, "KU_SEQ", 0)
                    Dim maker As String = GetMasterTagData("getstr", fields, "KU_MAKER", 0)

                    '一般名レコードを処理する
                    If seq = "0x33" And maker = "30" Then
                        Dim isNew As Boolean

                        isNew = False
                        Dim m_ID9 As String = GetMasterTagData("getstr", fields, "KU_ID", 0)
                        Dim m_NCODE9 As String = GetMasterTagData("getstr", fields, "KU_NCODE", 0)

                        Dim m_Kigen9 As String = GetMasterTagData("getstr", fields, "KU_KIGEN", 0)
                        Dim m_Ten9 As String = GetMasterTagData("getstr", fields, "KU_TEN", 0)
                        Dim m_Ten9S As String = m_Ten9

                        Dim valueD As Double
                        ' The string is converted to Double implicitly, so a non-numeric KU_KIGEN
                        ' throws InvalidCastException.
                        valueD = m_Kigen9

                        Dim w_kigen As Long
                        Dim w_hiduke As Long

                        ' Values above Int32.MaxValue lose 2^31 in total, which clears the top
                        ' bit. The value is then split into a high and a low 16-bit half. Example:
                        ' 327683 gives w_hiduke 5 and w_kigen 3.
                        If valueD > 2147483647 Then
                            valueD = valueD - 2147483647
                            valueD = valueD - 1
                        End If
                        w_hiduke = Int(valueD / (2 ^ 16))
                        w_kigen = valueD Mod (2 ^ 16)

                        Dim m_Kigen9S As String
                        ' The record gets the new cutoff kigen when its low half is 0 or not
                        ' earlier than BaseDay. A record that is already expired keeps its
                        ' original KU_KIGEN.
                        If w_kigen = 0 Or w_kigen >= BaseDay Then
                            ' The key is the ID, then NCODE as four lowercase hex digits, then a
                            ' two-character suffix. Example: ID "96" with NCODE "12" gives
                            ' "96000c00".
                            Dim masteKey As Object = m_ID9 & String.Format("{0:x4}", Integer.Parse(m_NCODE9)) & "00"

                            pu3.SetKeyValueAndKeyLength(masteKey, 4)
                            openFlag = pu3.Select(1)
                            If openFlag > 0 Then
                                Dim g_fields As String = pu3.GetFields
                                Dim g_Ten9 As String = GetMasterTagData("getstr", g_fields, "KU_TEN", 0)
                                ' The ID string is parsed as hexadecimal into Int16. Ten is read
                                ' from KusuriPool only after a non-negative find result.
                                Dim FindOK As Object = KusuriPool.FindOBBENIARec(Convert.ToInt16(m_ID9, 16), CInt(m_NCODE9), "")

                                If FindOK >= 0 Then
                                    Dim aoldTen4 As Double = KusuriPool.Ten
                                    ' The prices are compared in rounded hundredths, so 12.3 and
                                    ' 12.30 both become 1230 and count as equal. Only in this case
                                    ' is the old price replaced by the ku_maste price.
                                    If Math.Round(aoldTen4 * 100) = Math.Round(g_Ten9 * 100) Then
                                        'OK
                                        m_Kigen9S = kigen.ToString
                                        If g_Ten9 <> m_Ten9 Then
                                            m_Ten9 = g_Ten9
                                        End If
                                    Else
                                        m_Kigen9S = kigen.ToString
                                    End If
                                Else
                                    m_Kigen9S = kigen.ToString
                                End If
                            Else
                                m_Kigen9S = kigen.ToString
                            End If
                        Else
                            m_Kigen9S = m_Kigen9
                        End If

                        ' This is the same key layout with suffix "33", which looks up existing
                        ' generic-name rows in kusuri.dbf.
                        Dim kusuriKey As Object = m_ID9 & String.Format("{0:x4}", Integer.Parse(m_NCODE9)) & "33"

                        pu.SetKeyValueAndKeyLength(kusuriKey, 4)
                        Dim kusuriCount As Integer = pu.Select(1)
                        If kusuriCount = 0 Then
                            '無いのなら追加する
                            isNew = True
                        Else
                            '古いレコードが残っている 無ければ追加する
                            '有効期限に違いがある場合は古い物を保留する
                            isNew = True
                            ' Each existing row's expiry is cut to its low 16 bits, exactly as
                            ' above. A row whose value matches the candidate expiry taken mod
                            ' 65536 means the record is already present, so nothing is added.
                            openFlag = pu.MoveTop
                            Dim s As Integer
                            For s = 0 To kusuriCount - 1
                                Dim f_field4 As Object = pu.GetFields
                                Dim f_kigen4 As Object = GetMasterTagData("getstr", f_field4, "KU_KIGEN", 0)
                                Dim f_hiduke4 As Double = f_kigen4
                                Dim f_w_kigen4 As Long
                                Dim f_w_hiduke4 As Long

                                If f_hiduke4 > 2147483647 Then
                                    f_hiduke4 = f_hiduke4 - 2147483647
                                    f_hiduke4 = f_hiduke4 - 1
                                End If
                                f_w_hiduke4 = Int(f_hiduke4 / (2 ^ 16))
                                f_w_kigen4 = f_hiduke4 Mod (2 ^ 16)
                                Dim w_m_Kigen9 As Int64 = Convert.ToInt64(m_Kigen9S) Mod 65536
                                If w_m_Kigen9 = f_w_kigen4 Then
                                    isNew = False
                                    Exit For
                                End If
                                pu.MoveNext()
                            Next

                        End If

                        If isNew = True Then
                            ' The unsigned value is reinterpreted as signed Int32 before it is
                            ' written. Example: "3000000000" becomes "-1294967296". A negative or
                            ' out-of-range string throws OverflowException.
                            m_Kigen9S = BitConverter.ToInt32(BitConverter.GetBytes(Convert.ToUInt32(m_Kigen9S)), 0).ToString
                            Dim newFields As String = MakeSetStr(fields, m_Kigen9S, m_Ten9)

                            ' On each failure the old-table cursor is advanced first, because
                            ' Continue For skips the MoveNext at the bottom of the loop.
                            openFlag = pu.Add
                            If openFlag <> 0 Then
                                LogOut("kusuri.dbfへのレコード追加に失敗しました")
                                pu2.MoveNext()
                                Continue For
                            End If
                            openFlag = pu.SetFields(newFields)

                            ' SetFields and StoreToDB both treat a return of 0 or 1 as success.
                            If openFlag <> 0 And openFlag <> 1 Then
                                LogOut("不正なレコードを追加しようとしました。元のデータ：" & fields & " 間違ったデータ：" & newFields)
                                pu2.MoveNext()
                                Continue For
                            End If

                            openFlag = pu.StoreToDB(0)
                            If openFlag <> 0 And openFlag <> 1 Then
                                LogOut("kusuri.dbfへの記録に失敗しました")
                                pu2.MoveNext()
                                Continue For
                            End If

                            ' The log shows the price before and after any replacement from
                            ' ku_maste.
                            mLogStr = String.Format("Add to kusuri.dbf ID3={0} NCODE={1} SEQ=0x33 KU_KIGEN={2} KU_TEN={3}->{4}", m_ID9, m_NCODE9, m_Kigen9S, m_Ten9S, m_Ten9)

                            LogOut(mLogStr)
                        End If


                    End If

                    pu2.MoveNext()
                Next

                ' Select(2) fetches the next batch for the same key. The While loop ends when a
                ' batch count is 0 or less.
                selCount = pu2.Select(2)

            End While

        Next


        ' The tables are closed before the COM objects that own them are released.
        pu.CloseDB()
        pu2.CloseDB()

        pu3.CloseDB()


        LogOut(DateTime.Now.ToString & " " & "一般名レコードの修復が終了しました。")

        LogOut("")
        ' Objects are released one at a time. Each release is logged and followed by DoEvents10.
        LogOut(DateTime.Now.ToString & " " & "KusuriPool(1)を解放中")
        ReleaseDRSComObject(KusuriPool1)
        KusuriPool1 = Nothing
        LogOut(DateTime.Now.ToString & " " & "KusuriPool(1)を解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "KusuriPool(2)を解放中")
        ReleaseDRSComObject(KusuriPool)
        KusuriPool = Nothing
        LogOut(DateTime.Now.ToString & " " & "KusuriPool(2)を解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "MasVerKusuriを解放中")
        ReleaseDRSComObject(MasVerKusuri)
        MasVerKusuri = Nothing
        LogOut(DateTime.Now.ToString & " " & "MasVerKusuriを解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "dbmainを解放中")
        ReleaseDRSComObject(DBMain)
        DBMain = Nothing
        LogOut(DateTime.Now.ToString & " " & "dbmainを解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "pantb(1)を解放中")
        ReleaseDRSComObject(pu)
        pu = Nothing
        LogOut(DateTime.Now.ToString & " " & "pantb(1)を解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "pantb(2)を解放中")
        ReleaseDRSComObject(pu2)
        pu2 = Nothing
        LogOut(DateTime.Now.ToString & " " & "pantb(2)を解放しました")
        DoEvents10()

        LogOut(DateTime.Now.ToString & " " & "pantb(3)を解放中")
        ReleaseDRSComObject(pu3)
        pu3 = Nothing
        LogOut(DateTime.Now.ToString & " " & "pantb(3)を解放しました")


        ' This runs only after every COM object from this method has been released, and it
        ' receives the same BaseDay used for the checks above.
        EnableKigengireRecord(BaseDay)

        DoEvents10()

    End Sub

    ''' <summary>
    ''' Returns KU_TEN unless KU_GCODE contains a "&lt;t&gt;" tag, in which case the text between
    ''' "&lt;t&gt;" and "&lt;/t&gt;" is returned. Example: "ab&lt;t&gt;12.5&lt;/t&gt;" gives ix 2
    ''' and jx 9, so Substring(5, 4) returns "12.5".
    ''' </summary>
    Private Function GetKuTenStr(ByVal fields As String) As String
        Dim KuTenSTr As String
        Dim KuGcodeStr As String

        KuTenSTr = GetMasterTagData("getstr", fields, "KU_TEN", 0)
        KuGcodeStr = GetMasterTagData("getstr", fields, "KU_GCODE", 0)
        Dim ix As Int32
        Dim jx As Int32
        ix = KuGcodeStr.IndexOf("<t>")
        jx = KuGcodeStr.IndexOf("</t>")
        ' If "<t>" is present without a later "</t>", jx is -1 and the length is negative, so
        ' Substring throws ArgumentOutOfRangeException.
        If ix <> -1 Then
            KuTenSTr = KuGcodeStr.Substring(ix + 3, jx - ix - 3)
        End If

        Return KuTenSTr
    End Function

End Class
