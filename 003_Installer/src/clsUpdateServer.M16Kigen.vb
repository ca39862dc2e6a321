' Installs and updates DBF tables from the installation media, with paths read from the installer
' XML relative to the media root gstrCdDrive. M16CreateNewDbf copies a table and its index files
' into a dbf folder, then copies an index-build batch template into gstrDrsDir\win3, fills in its
' folder placeholders and runs it. M16UpdateKigen copies a seed DBF and an argument file the same
' way, fills in placeholders and runs the file as a batch or an M16Uti32 script. When isOra is set
' and the argument file is .txt, it works on a local copy of the server table and pushes the
' result back. Both rely on the shared globals gstrCdDrive, gstrDrsDir, gServerDrsDir and the
' gintNumber* counters, and both show errors in a message box instead of rethrowing.
Partial Public Class clsUpdateServer

    ''' <summary>
    ''' 新規DBFの追加
    ''' </summary>
    Public Sub M16CreateNewDbf(
        ByVal strTarget As String,
        Optional ByVal isOra As Boolean = False)

        ' Any exception below is caught and shown as a message box titled with the method name, so
        ' the caller cannot tell success from failure.
        Try
            ' The destination root is the local drs folder by default and the server folder when
            ' isOra is True; it decides where the DBF and NDX files land and what "%" expands to,
            ' while the batch template still goes under gstrDrsDir.
            Dim strDbfDir As String = gstrDrsDir
            If isOra = True Then strDbfDir = gServerDrsDir

            Dim dbfPath As String = ""
            Dim ndxPaths() As String = Nothing
            ' Each recognised target maps to a DBF key and an NDX key; the NDX value is a
            ' "|"-separated list, so "a.ndx|b.ndx" yields two entries. An unrecognised target
            ' leaves dbfPath empty.
            Select Case strTarget
                Case "ku_mast"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMASTE_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMASTE_NDX").Split("|"c)
                Case "kusuri"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSURI_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSURI_NDX").Split("|"c)
                Case "logic"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_LOGIC_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_LOGIC_NDX").Split("|"c)
                Case "kum_exya"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMEXYA_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMEXYA_NDX").Split("|"c)
                Case "kum_ex"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMEX_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUMEX_NDX").Split("|"c)
                Case "kus_exya"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSEXYA_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSEXYA_NDX").Split("|"c)
                Case "kus_ex"
                    dbfPath = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSEX_DBF")
                    ndxPaths = InstallerXml.ReadInstallerXml("BUILD_NEW_KUSEX_NDX").Split("|"c)
            End Select

            ' Stops before any copying for an unrecognised target or an empty XML entry.
            If dbfPath = "" Then Exit Sub

            dbfPath = gstrCdDrive & "\" & dbfPath

            ' A DBF missing from the media also ends the method without a message.
            If Not IO.File.Exists(dbfPath) Then Exit Sub

            ' Only the file name is kept, so the table lands directly in <root>\dbf whatever
            ' subfolder it had on the media.
            Dim baseDbfPath As String = strDbfDir & "\dbf\" & IO.Path.GetFileName(dbfPath)

            SystemIO.FileCopy(dbfPath, baseDbfPath, "", True)

            ' Each index entry is copied by file name into the same dbf folder, and is not checked
            ' for existence first as the DBF was.
            For Each ndxPath As String In ndxPaths
                SystemIO.FileCopy(gstrCdDrive & "\" & ndxPath _
                    , strDbfDir & "\dbf\" & IO.Path.GetFileName(gstrCdDrive & "\" & ndxPath) _
                    , "", True)
            Next ndxPath

            ' Uses the same seven targets as the first lookup, so any target that passed the
            ' empty-path exit also gets a template path here.
            Dim yndxmakSrcPath As String = ""
            Select Case strTarget
                Case "ku_mast"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUMASTE")
                Case "kusuri"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUSURI")
                Case "logic"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_LOGIC")
                Case "kum_exya"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUMEXYA")
                Case "kum_ex"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUMEX")
                Case "kus_exya"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUSEXYA")
                Case "kus_ex"
                    yndxmakSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("YNDXMAK_KUSEX")
            End Select

            ' The template is copied into gstrDrsDir\win3 even in server mode, because ExecBatFile
            ' is later given a win3-relative name.
            Dim yndxmakImgPath As String = gstrDrsDir & "\win3\" & IO.Path.GetFileName(yndxmakSrcPath)
            SystemIO.FileCopy(yndxmakSrcPath, yndxmakImgPath, "", True)

            ' The file is read as Shift-JIS and written back in the same encoding so Japanese text
            ' in the batch survives the rewrite.
            Dim sr As New System.IO.StreamReader(yndxmakImgPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim yndxmakImgText As String = sr.ReadToEnd
            sr.Close()

            ' "#" becomes the local exe folder and "%" the dbf folder of the chosen root; with
            ' gstrDrsDir "C:\drs" and isOra False, "%" becomes "C:\drs\dbf".
            yndxmakImgText = yndxmakImgText.Replace("#", gstrDrsDir & "\exe")

            yndxmakImgText = yndxmakImgText.Replace("%", strDbfDir & "\dbf")

            Dim sw As New System.IO.StreamWriter(yndxmakImgPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.Write(yndxmakImgText)
            sw.Close()

            ' Runs the rewritten copy, not the media original.
            SystemIO.ExecBatFile("win3\" & IO.Path.GetFileName(yndxmakImgPath), "", 0)
        Catch ex As Exception
            comFn.MessageBoxShow(ex.Message, "M16CreateNewDbf()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' 期限項目を指定した値にアップデート条件処理します。
    ''' </summary>
    Public Sub M16UpdateKigen(
        ByVal strTarget As String,
        Optional ByVal isOra As Boolean = False)

        ' Declared outside the Try and set only for the seven numbered targets, so the "new_"
        ' targets keep 0.
        Dim makeNumber As Integer
        Try
            Dim strDbfDir As String = gstrDrsDir
            If isOra = True Then strDbfDir = gServerDrsDir

            Dim taneDbfSrcPath As String = ""
            Dim taneDbfImgPath As String = ""
            Dim argsSrcPath As String = ""
            Dim argsImgPath As String = ""
            ' There are ten targets: the seven tables handled above plus three "new_" variants.
            ' Each gets a seed DBF path and an argument-file path on the media.
            Select Case strTarget
                Case "ku_mast"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUMAST")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUMAST")
                Case "kusuri"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUSURI")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUSURI")
                Case "logic"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_LOGIC")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_LOGIC")
                Case "kum_exya"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUMEXYA")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUMEXYA")
                Case "kum_ex"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUMEX")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUMEX")
                Case "kus_exya"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUSEXYA")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUSEXYA")
                Case "kus_ex"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_KUSEX")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_KUSEX")
                Case "new_kusuri"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_NEW_KUSURI")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_NEW_KUSURI")
                Case "new_kum_ex"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_NEW_KUMEX")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_NEW_KUMEX")
                Case "new_kus_ex"
                    taneDbfSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_TANE_DBF_NEW_KUSEX")
                    argsSrcPath = gstrCdDrive & "\" & InstallerXml.ReadInstallerXml("DBUPDATE_KIGEN_ARGUMENTS_NEW_KUSEX")
            End Select

            Dim dbfName As String = ""
            Dim ndxName As String = ""
            ' In server mode with a .txt argument script, the update runs against local files.
            ' strDbfDir is switched back to gstrDrsDir, and the current table and index are first
            ' pulled from the server dbf folder. Numbered targets embed their counter, so "kusuri"
            ' with gintNumberKusuri = 3 gives kusuri3.dbf and kusuri3.ndx; the "new_" targets use
            ' fixed names.
            If isOra AndAlso IO.Path.GetExtension(argsSrcPath).ToLower = ".txt" Then
                strDbfDir = gstrDrsDir
                Select Case strTarget
                    Case "ku_mast"
                        dbfName = String.Concat("ku_mast", gintNumberKumast.ToString, ".dbf")
                        ndxName = String.Concat("ku_mast", gintNumberKumast.ToString, ".ndx")
                    Case "kusuri"
                        dbfName = String.Concat("kusuri", gintNumberKusuri.ToString, ".dbf")
                        ndxName = String.Concat("kusuri", gintNumberKusuri.ToString, ".ndx")
                    Case "logic"
                        dbfName = String.Concat("logic", gintNumberLogic.ToString, ".dbf")
                        ndxName = String.Concat("logic", gintNumberLogic.ToString, ".ndx")
                    Case "kum_exya"
                        dbfName = String.Concat("kum_exya", gintNumberKumexya.ToString, ".dbf")
                        ndxName = String.Concat("kum_exya", gintNumberKumexya.ToString, ".ndx")
                    Case "kum_ex"
                        dbfName = String.Concat("kum_ex", gintNumberKumex.ToString, ".dbf")
                        ndxName = String.Concat("kum_ex", gintNumberKumex.ToString, ".ndx")
                    Case "kus_exya"
                        dbfName = String.Concat("kus_exya", gintNumberKusexya.ToString, ".dbf")
                        ndxName = String.Concat("kus_exya", gintNumberKusexya.ToString, ".ndx")
                    Case "kus_ex"
                        dbfName = String.Concat("kus_ex", gintNumberKusex.ToString, ".dbf")
                        ndxName = String.Concat("kus_ex", gintNumberKusex.ToString, ".ndx")
                    Case "new_kusuri"
                        dbfName = "kusuri.dbf"
                        ndxName = "kusuri.ndx"
                    Case "new_kum_ex"
                        dbfName = "kum_ex.dbf"
                        ndxName = "kum_ex.ndx"
                    Case "new_kus_ex"
                        dbfName = "kus_ex.dbf"
                        ndxName = "kus_ex.ndx"
                End Select

                SystemIO.FileCopy(gServerDrsDir & "\dbf\" & dbfName, gstrDrsDir & "\dbf\" & dbfName, "", True)
                SystemIO.FileCopy(gServerDrsDir & "\dbf\" & ndxName, gstrDrsDir & "\dbf\" & ndxName, "", True)
            End If

            ' For the kusuri targets, an M16Uti32 script is written to win3 to dump the schema of
            ' kusuri.dbf into $kusuri.scm. That dump decides which seed file is used.
            If strTarget = "kusuri" Or strTarget = "new_kusuri" Then
                Dim scmPath As String = gstrDrsDir & "\win3\$kusuri.scm"
                Dim scmTextPath As String = gstrDrsDir & "\win3\$kusuri_scm.txt"
                Using writer As New IO.StreamWriter(scmTextPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    writer.WriteLine(String.Format("sp_list kusuri.dbf {0} -s", scmPath))
                    writer.WriteLine("exit")
                End Using

                SystemIO.ExecM16Uti32(IO.Path.GetFileName(scmTextPath))
                If IO.File.Exists(scmPath) Then
                    Dim objText As String()
                    Using reader As New IO.StreamReader(scmPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        ' Splits on CR only, so each LF stays at the start of the next piece and
                        ' the last piece may be empty.
                        objText = reader.ReadToEnd.Split(Chr(13))
                    End Using

                    ' Checks the last two pieces so that a trailing CR does not hide a final
                    ' KU_ZORO field. A dump with no CR gives a single element, and this index then
                    ' raises and ends in the message box.
                    If objText(objText.Length - 2).ToUpper.Contains("KU_ZORO") Or _
                       objText(objText.Length - 1).ToUpper.Contains("KU_ZORO") Then
                        'KU_ZOROが最後にある
                        Log.Write("KU_ZOROが最後にあるのでパラメータ置換処理実行")
                        ' Builds the "_z" seed variant, e.g. "<dir>\tane.dbf" becomes
                        ' "<dir>\tane_z.dbf".
                        Dim newTaneDbfPath As String = IO.Path.GetDirectoryName(taneDbfSrcPath) & "\" & IO.Path.GetFileNameWithoutExtension(taneDbfSrcPath) & "_z" & IO.Path.GetExtension(taneDbfSrcPath)
                        Dim replaceText As String = ""
                        ' Rewrites the argument file on the media itself, not a win3 copy, so that
                        ' it names the _z seed.
                        Using reader As New IO.StreamReader(argsSrcPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
                            replaceText = reader.ReadToEnd
                            Dim newText As String = replaceText.Replace(IO.Path.GetFileName(taneDbfSrcPath), _
                                                                    IO.Path.GetFileNameWithoutExtension(taneDbfSrcPath) & "_z" & IO.Path.GetExtension(taneDbfSrcPath))
                            Log.Write("置換 : " & replaceText & " → " & newText)
                            replaceText = newText
                        End Using
                        Using writer As New IO.StreamWriter(argsSrcPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
                            writer.Write(replaceText)
                        End Using
                        ' For new_kusuri, a second media script gets the same rename. The whole
                        ' text is lower-cased before replacing, so that file is written back
                        ' entirely in lower case.
                        If strTarget = "new_kusuri" Then
                            Dim updateDbfText As String = gstrCdDrive & "\server\dbf\$dbupdate_kusuri_1.txt"
                            Using reader As New IO.StreamReader(updateDbfText, System.Text.Encoding.GetEncoding("Shift-JIS"))
                                replaceText = reader.ReadToEnd
                                Dim newText As String = replaceText.ToLower.Replace(IO.Path.GetFileName(taneDbfSrcPath).ToLower, _
                                                                        IO.Path.GetFileNameWithoutExtension(taneDbfSrcPath).ToLower & "_z" & IO.Path.GetExtension(taneDbfSrcPath).ToLower)
                                Log.Write("置換 : " & replaceText & " → " & newText)
                                replaceText = newText
                            End Using
                            Using writer As New IO.StreamWriter(updateDbfText, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                writer.Write(replaceText)
                            End Using
                        End If

                        Log.Write("置換 : " & taneDbfSrcPath & " → " & newTaneDbfPath)
                        ' Later steps copy the _z seed instead. If it is missing, the exit below
                        ' stops the run, but the media files have already been rewritten.
                        taneDbfSrcPath = newTaneDbfPath
                    End If

                End If
            End If

            ' The seed goes to the dbf folder of strDbfDir, which may have been switched to local
            ' above; the argument file always goes to the local win3 folder.
            taneDbfImgPath = strDbfDir & "\dbf\" & IO.Path.GetFileName(taneDbfSrcPath)
            argsImgPath = gstrDrsDir & "\win3\" & IO.Path.GetFileName(argsSrcPath)

            ' A missing seed ends the method without a message, before the argument file is
            ' copied.
            If Not SystemIO.Exists(taneDbfSrcPath, FolderOrFile.File) Then Exit Sub

            SystemIO.FileCopy(taneDbfSrcPath, taneDbfImgPath, "", True)

            SystemIO.FileCopy(argsSrcPath, argsImgPath, "", True)

            ' No case exists for the "new_" targets, so "?" later expands to "0" for them.
            Select Case strTarget
                Case "ku_mast"
                    makeNumber = gintNumberKumast
                Case "kusuri"
                    makeNumber = gintNumberKusuri
                Case "logic"
                    makeNumber = gintNumberLogic
                Case "kum_exya"
                    makeNumber = gintNumberKumexya
                Case "kum_ex"
                    makeNumber = gintNumberKumex
                Case "kus_exya"
                    makeNumber = gintNumberKusexya
                Case "kus_ex"
                    makeNumber = gintNumberKusex
            End Select

            Dim sr As New System.IO.StreamReader(argsImgPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Dim argsImgText As String = sr.ReadToEnd
            sr.Close()

            ' "?" becomes the table counter, so with gintNumberKumex = 2 a line naming
            ' "kum_ex?.dbf" becomes "kum_ex2.dbf". "#" becomes the local exe folder and "%" the
            ' dbf folder of strDbfDir.
            argsImgText = argsImgText.Replace("?", makeNumber.ToString)

            argsImgText = argsImgText.Replace("#", gstrDrsDir & "\exe")

            argsImgText = argsImgText.Replace("%", strDbfDir & "\dbf")
            ' Logs strDbfDir without the "\dbf" suffix that was actually substituted.
            Log.Write("置換 : % → " & strDbfDir)

            Dim sw As New System.IO.StreamWriter(argsImgPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.Write(argsImgText)
            sw.Close()

            ' The "?" substitution is logged only for numbered targets, and only after the file
            ' has been written.
            If Not strTarget.ToLower.Contains("new_") Then
                Log.Write("置換 : ? → " & makeNumber.ToString)
            End If

            ' A .bat argument file runs as a batch; any other extension is handed to M16Uti32 as a
            ' script.
            If IO.Path.GetExtension(argsImgPath).ToLower = ".bat" Then
                SystemIO.ExecBatFile("win3\" & IO.Path.GetFileName(argsImgPath), "", 0)
            Else
                SystemIO.ExecM16Uti32(IO.Path.GetFileName(argsImgPath))

                ' Copies the updated table and index back to the server dbf folder, then deletes
                ' the local copies. Delete failures are ignored, so a leftover local file does not
                ' trigger the error message.
                If isOra Then
                    SystemIO.FileCopy(gstrDrsDir & "\dbf\" & dbfName, gServerDrsDir & "\dbf\" & dbfName, "", True)

                    SystemIO.FileCopy(gstrDrsDir & "\dbf\" & ndxName, gServerDrsDir & "\dbf\" & ndxName, "", True)

                    Try
                        IO.File.Delete(gstrDrsDir & "\dbf\" & dbfName)
                    Catch ex As Exception
                    End Try

                    Try
                        IO.File.Delete(gstrDrsDir & "\dbf\" & ndxName)
                    Catch ex As Exception
                    End Try
                End If
            End If

        Catch ex As Exception
            ' Reports any failure, including the index error above, as a message box titled with
            ' the method name.
            comFn.MessageBoxShow(ex.Message, "M16UpdateKigen()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

End Class
