' Wraps System.Diagnostics.Process for the installer: it detects a second copy of itself, finds a
' process by name, starts programs with or without waiting, and closes a named process. Names may
' carry an extension, and everything from the first period on is dropped before lookup. Every
' method except PrevInstance catches exceptions, shows them in a message box and returns False, so
' callers only see a Boolean.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms
Imports Installer.comfn
Public Class clsSystemDiagnostics

    ''' <summary>
    ''' 先行起動のチェック
    ''' </summary>
    Public Function PrevInstance() As Boolean
        ' The current process matches its own name, so a count above one means another process
        ' with the same name is running.
        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            PrevInstance = True
        Else
            PrevInstance = False
        End If
    End Function


    ''' <summary>
    ''' 実行中のプロセスのプロセスIDを取得する。
    ''' </summary>
    Public Function GetProcessesByName(ByVal strTarget As String, Optional ByRef Process As System.Diagnostics.Process = Nothing) As Boolean


        GetProcessesByName = False
        Try
            Dim uPrcId As System.Diagnostics.Process() = Nothing
            Dim strKey As String
            Dim strPrcId As String
            'プロセス名にピリオド（.）が含まれていたら、後ろを切り捨てる。　流通IFは拡張子.exeが必須の為
            If InStr(strTarget, ".") = 0 Then
                strKey = strTarget
            Else
                strKey = Mid(strTarget, 1, InStr(strTarget, ".") - 1)
            End If
            uPrcId = System.Diagnostics.Process.GetProcessesByName(strKey)

            strPrcId = String.Empty
            ' With several matches, the ByRef Process ends up as the last one enumerated; the
            ' collected ids serve only to tell whether anything matched.
            For Each ProcessWk As System.Diagnostics.Process In uPrcId
                strPrcId = strPrcId & ProcessWk.Id & Environment.NewLine
                Process = ProcessWk
            Next
            If strPrcId <> String.Empty Then  '起動している。
                GetProcessesByName = True
            End If

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemDiagnostics.GetProcessesByName()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Function

    ''' <summary>
    ''' プロセス起動　
    ''' </summary>
    ''' <param name="strFileName"></param>
    Public Function ProcessStart(ByVal strFileName As String) As Boolean

        Dim uProcess As System.Diagnostics.Process
        ProcessStart = False
        Try
            uProcess = System.Diagnostics.Process.Start(strFileName)
            ' Blocks the caller until the started program exits, so True means it ran to the end,
            ' not that it succeeded.
            uProcess.WaitForExit()
            uProcess.Dispose()
            ProcessStart = True
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemDiagnostics.ProcessStart()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function
    Public Function ProcessStart2(ByVal strFileName As String, Optional Arg As String = "") As Boolean

        Dim uProcess As System.Diagnostics.Process
        ProcessStart2 = False
        Try
            ' Same as ProcessStart, but passes Arg on the command line and likewise waits for
            ' exit.
            uProcess = System.Diagnostics.Process.Start(strFileName, Arg)
            uProcess.WaitForExit()
            ProcessStart2 = True
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemDiagnostics.ProcessStart2()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    Public Function ProcessStartInfo(ByVal hPsInfo As System.Diagnostics.ProcessStartInfo) As Boolean

        Dim uProcess As System.Diagnostics.Process
        ProcessStartInfo = False
        Try
            ' Does not wait: True only means the start call did not throw.
            uProcess = System.Diagnostics.Process.Start(hPsInfo)
            ProcessStartInfo = True
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemDiagnostics.ProcessStartInfo()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    ''' <summary>
    ''' プロセスを終了する。
    ''' アプリケーションのウィンド化を閉じる。ウィンドウを持たない場合閉じるModule
    ''' </summary>
    Public Function ProcessEnd(ByVal strTarget As String) As Boolean

        ProcessEnd = False

        Try
            Dim uProcess As System.Diagnostics.Process = Nothing
            'プロセス名にピリオド（.）が含まれていたら、後ろを切り捨てる。　流通IFは拡張子.exeが必須の為
            If InStr(strTarget, ".") = 0 Then
                strTarget = strTarget
            Else
                strTarget = Mid(strTarget, 1, InStr(strTarget, ".") - 1)
            End If
            ' Goes through CommonModule.clsSystemDiagnostics, and only the last matching process
            ' is closed; any other copies keep running.
            Call CommonModule.clsSystemDiagnostics.GetProcessesByName(strTarget, uProcess)
            ' CloseMainWindow returns False when the process has no main window, which leads to
            ' Kill. A True result only posts a close request, and the method returns without
            ' waiting for the process to exit.
            If uProcess IsNot Nothing Then
                '終了処理
                If uProcess.CloseMainWindow() = False Then
                    '終了多失敗した場合、強制終了する。
                    '強制終了の為、オブジェクトの破棄等は行ってくれない為自身で行う
                    uProcess.Kill()
                End If
                uProcess.Close()
                uProcess.Dispose()
            End If
            ' True is also returned when no matching process was found.
            ProcessEnd = True
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "clsSystemDiagnostics.ProcessEnd()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function


End Class
