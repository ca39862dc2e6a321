' Keeps the installer's text log at the system drive root in Shift_JIS and copies every written
' line into the main form's log box. Create must run first: it replaces any old file and writes
' the header. Write then appends one line per call. Close either adds a machine summary footer,
' moves the file into gstrDrsDir under a versioned name and makes it read-only, or simply deletes
' it. gstrInstallerLogFileName is the shared path, and Close repoints it after a move.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Public Class Log
    'ログファイルの場合
    ' The system drive's root, e.g. C:\ (Mono has no System folder to take its root from).
    Public Shared hDirInfo As New DirectoryInfo(Environment.GetEnvironmentVariable("SystemDrive") & "\")
    ''' <summary>
    ''' Alias of hDirInfo; the log path below is built from it once, when the class is first used.
    ''' </summary>
    Public Shared hRootInfo As DirectoryInfo = hDirInfo
    ''' <summary>
    ''' The root ends with a backslash, so no separator is added, e.g. "C:\"
    ''' gives "C:\Installer.log".
    ''' </summary>
    Public Shared gstrInstallerLogFileName As String = hRootInfo.FullName & "Installer.log"

    ''' <summary>
    ''' ログファイルの作成処理
    ''' </summary>
    ''' <note>
    '''   既にログファイルが存在している場合は、削除してから新規作成を行う。
    ''' </note>
    Public Shared Sub Create(Optional version As String = "")
        Dim hSW As StreamWriter = Nothing
        Try
            ' A blank version falls back to INSTALLER_VERSION from the installer XML, so the XML
            ' is read only when the caller passes none.
            If version.Trim = "" Then
                version = InstallerXml.ReadInstallerXml("INSTALLER_VERSION")
            End If
            If SystemIO.Exists(gstrInstallerLogFileName, FolderOrFile.File) Then
                ' The read-only flag is cleared only when the attributes are exactly ReadOnly plus
                ' Archive (1 Or 32 = 33, and Xor 1 leaves 32), because File.Delete needs it
                ' cleared.
                If File.GetAttributes(gstrInstallerLogFileName) = (FileAttributes.ReadOnly Or FileAttributes.Archive) Then
                    File.SetAttributes(gstrInstallerLogFileName, File.GetAttributes(gstrInstallerLogFileName) Xor FileAttributes.ReadOnly)
                End If
                File.Delete(gstrInstallerLogFileName)
            End If

            ' Opened with append False so the header starts a fresh file; all three methods use
            ' Shift_JIS so the Japanese text is encoded the same way throughout.
            hSW = New StreamWriter(gstrInstallerLogFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
            With hSW
                .WriteLine("-----------------------------------------------------------------------")
                .WriteLine("Installer ログファイル                                                 ")
                .WriteLine("                                                   (株)サンプルシステム")
                .WriteLine("　バージョン　：　" & version)
                .WriteLine("")
                .WriteLine("-----------------------------------------------------------------------")
                .WriteLine("")
                .WriteLine("[START]")
                .WriteLine(CommonModule.NowDateTime)
            End With

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Log.Create()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        Finally
            If hSW IsNot Nothing Then hSW.Close()
        End Try
    End Sub

    ''' <summary>
    ''' ログファイルの書き込み処理
    ''' </summary>
    Public Shared Sub Write(strValue As String)
        Dim hSW As StreamWriter = Nothing
        Try
            ' The file is opened in append mode on each call and closed in Finally, so it is not
            ' held open between calls. After a successful Close the file is read-only, so this
            ' open then fails into the message box.
            hSW = New StreamWriter(gstrInstallerLogFileName, True, System.Text.Encoding.GetEncoding("shift_jis"))
            With hSW
                .WriteLine(strValue)
                ' The leading CrLf puts each line on its own row in the text box. Moving the caret
                ' to the end and scrolling keeps the newest line in view, and DoEvents lets the
                ' form repaint during long synchronous steps.
                frmMain.txtLog.AppendText(vbCrLf & strValue)
                frmMain.txtLog.SelectionStart = frmMain.txtLog.Text.Length
                frmMain.txtLog.ScrollToCaret()
                Application.DoEvents()

            End With

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Log.Write()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        Finally
            If hSW IsNot Nothing Then hSW.Close()
        End Try
    End Sub

    ''' <summary>
    ''' ログファイルの処理
    ''' </summary>
    ''' <param name="strKbn">
    ''' 空白：通常の処理終了時に設定  （ファイル名をInstaller(バージョン).log形式に変更する）
    ''' else : ファイル削除用に設定   （通常の処理でInstaller.logを作成後処理にNGが発生した場合に複雑な処理をさせない）
    ''' </param>
    Public Shared Sub Close(Optional strKbn As String = "", Optional version As String = "")

        Dim dstr As String
        Try
            ' An empty strKbn is the normal finish (footer, move, read-only); any other value
            ' discards the log.
            If strKbn = "" Then
                Write("")
                Write("[E N D]")
                Write("")
                Dim homeWk = SystemIO.getHomedat(1)
                Write(New String("-"c, 100))
                Write("  医療機関:       " + homeWk)
                Write("  コンピュータ名: " + System.Net.Dns.GetHostName())
                Write("  IPアドレス: " + IpAddressHelper.GetIpAddress())
                Write("  os: " + SystemIO.getRegistryProductName(System.Net.Dns.GetHostName()))
                Write("  office: " + SystemIO.getOfficeVersion())
                Write(New String("-"c, 100))

                If version.Trim = "" Then
                    version = InstallerXml.ReadInstallerXml("INSTALLER_VERSION")

                End If

                'INSTALLER_VERSION.logファイルが既に存在するならば、削除してから移動
                dstr = CommonModule.gstrDrsDir + "\Installer" + version + ".log"
                If SystemIO.Exists(dstr, FolderOrFile.File) Then
                    ' Any existing versioned log is removed in both modes, and here the flag is
                    ' cleared whether ReadOnly stands alone or with Archive. The [delete] note is
                    ' written before the move, so it ends up inside the moved log.
                    If (File.GetAttributes(dstr) = (FileAttributes.ReadOnly Or FileAttributes.Archive)) Or (File.GetAttributes(dstr) = FileAttributes.ReadOnly) Then
                        File.SetAttributes(dstr, File.GetAttributes(dstr) Xor FileAttributes.ReadOnly)
                    End If
                    File.Delete(dstr)
                    Write("[delete] " + dstr)
                End If

                '復旧処理の場合
                If CommonModule.gblnRecovery Then
                    dstr = CommonModule.gstrDrsDir & "\Installer" & version & "Recovery.log"
                    If System.IO.File.Exists(dstr) Then
                        If (File.GetAttributes(dstr) = (FileAttributes.ReadOnly Or FileAttributes.Archive)) Or (File.GetAttributes(dstr) = FileAttributes.ReadOnly) Then
                            File.SetAttributes(dstr, File.GetAttributes(dstr) Xor FileAttributes.ReadOnly)
                        End If
                        File.Delete(dstr)
                        Write("[delete] " & dstr)
                    End If
                    ' In recovery the log takes the Recovery name. The path field follows the file
                    ' so that the read-only step below acts on the new location.
                    File.Move(gstrInstallerLogFileName, dstr)
                    gstrInstallerLogFileName = dstr
                Else
                    File.Move(gstrInstallerLogFileName, dstr)
                    gstrInstallerLogFileName = dstr
                End If
                '読み取り専用に設定(ログの改ざん防止)
                File.SetAttributes(gstrInstallerLogFileName, File.GetAttributes(gstrInstallerLogFileName) Or FileAttributes.ReadOnly)
            Else
                ' Discard mode: the log stays at the system drive root and is deleted, and no
                ' footer is written.
                If (File.GetAttributes(gstrInstallerLogFileName) = (FileAttributes.ReadOnly Or FileAttributes.Archive)) Or (File.GetAttributes(gstrInstallerLogFileName) = FileAttributes.ReadOnly) Then
                    File.SetAttributes(gstrInstallerLogFileName, File.GetAttributes(gstrInstallerLogFileName) Xor FileAttributes.ReadOnly)
                End If
                '念のため不要であれば、InstallerLogファイルを削除
                File.Delete(gstrInstallerLogFileName)
            End If


        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Log.Close()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub
End Class
