Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text

''' <summary>
''' Shared helpers for reporting errors and for finding where a table file lives.
''' </summary>
Public Class comfn
    ''' <summary>
    ''' With the defaults (intWriteLog 0, blnError True), the message is shown, logged, and followed
    ''' by a second notice box. With blnError False, no box appears and the caption is appended to
    ''' gstrErr as "caption,". Any nonzero intWriteLog skips both the log and gstrErr.
    ''' </summary>
    Public Shared Sub MessageBoxShow(ByVal strMsg As String, _
                                     ByVal strCaption As String, _
                                     ByVal btn As MessageBoxButtons, _
                                     ByVal icon As MessageBoxIcon, _
                                     Optional ByVal strTag As String = "", _
                                     Optional ByVal intWriteLog As Integer = 0, _
                                     Optional ByVal blnError As Boolean = True)
        Try
            If blnError Then
                Windows.Forms.MessageBox.Show(strMsg, strCaption, btn, icon)
            End If
            If intWriteLog = 0 Then
                Log.Write(strCaption & " " & strTag & NowDateTime() & "  ***** " & strMsg)
                If blnError Then
                    Windows.Forms.MessageBox.Show("更新処理を終了します。", _
                                        gstrAppTitle, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)
                Else
                    gstrErr = gstrErr & strCaption & ","
                End If
            End If
        Catch ex As Exception
            ' A failure while showing or logging is reported in a plain box and not rethrown.
            Windows.Forms.MessageBox.Show(ex.Message, "comfn.MessageBoxShow()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' 指定されたテーブルが存在するディレクトリ名を返す。
    ''' </summary>
    ''' <param name="dbf"></param>
    ''' <returns>オラクルの場合は、oracleが返される。</returns>
    ''' <remarks></remarks>
    Public Shared Function getLocationDBF(ByVal dbf As String) As String
        Dim strFilePath As String = ""
        Dim str As String = ""

        Try

            Dim strTblLine As String = ""
            ' The scan stops at the first line naming the table (case-insensitive substring match)
            ' or containing the "\*.dbf" wildcard, whichever comes first in the file.
            Using objFile As New StreamReader(gstrDrsDir & "\win3\File.tbl", Encoding.GetEncoding("Shift-JIS"))
                Do While objFile.Peek() > -1
                    str = objFile.ReadLine()

                    If str.ToLower.IndexOf(dbf.ToLower) >= 0 Then
                        strTblLine = str
                        Exit Do
                    End If

                    If str.ToLower.IndexOf("\*.dbf") >= 0 AndAlso strTblLine = "" Then
                        strTblLine = str
                        Exit Do
                    End If
                Loop
                objFile.Close()
                objFile.Dispose()
            End Using

            ' Order matters here because a "\\\" line also contains "\\". An odbc define returns
            ' "oracle". A line without "#define \\" (including no matching line) gives
            ' gstrDrsDir\dbf\<dbf>. A "\\" define returns the line's own path with dbf not
            ' appended. A "\\\" define joins the shared name, "\dbf\" and dbf.
            If strTblLine.ToLower.IndexOf("#define" & " " & "\odbc") < 0 Then
                If strTblLine.ToLower.IndexOf("#define" & " " & "\\") < 0 Then
                    strFilePath = gstrDrsDir & "\dbf\" & dbf
                ElseIf strTblLine.ToLower.IndexOf("#define" & " " & "\\\") < 0 Then
                    strFilePath = strTblLine.Replace("#define", "").Trim()
                Else
                    ' スペースの存在する共有名に対応します。
                    strFilePath = SystemIO.GetFiletblCommonName().Trim & "\dbf\" & dbf
                End If
            Else
                strFilePath = "oracle"
            End If

        Catch ex As Exception
            ' On error, the failure is only logged, and the function returns "" because
            ' strFilePath is assigned after the read.
            Log.Write("comfn.getLocationDBF() " & dbf & " " & NowDateTime() & "  ***** " & ex.Message)
        End Try

        Return strFilePath
    End Function

    ''' <summary>
    ''' This is a separate type from InstallerXml.EnvXml despite the same name; the two share only
    ''' DrsDir and LogDir.
    ''' </summary>
    Public Class EnvXml
        Public DrsDir As String
        Public LogDir As String
        Public ServerDrsDir As String
        Public M16 As Boolean
        Public Oracle As Boolean
        Public OraUid As String
        Public OraPwd As String
        Public OraDns As String
        Public DrstblInfo_SourceCsv As String
        Public DrstblInfo_UseTimer As Boolean
        Public DrstblInfo_TimerInterval As Integer
        Public KHSourceDir As String
        Public KHDestDir As String
    End Class

End Class
