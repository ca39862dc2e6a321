''' <summary>
''' The main form: the update's progress (lblMsg, txtLog) and its two buttons. The switches
''' /auto /updagent /noupdagent /dbupdate /dbupdateOption /recovery /drsdir=&lt;folder&gt;
''' /serverdrsdir=&lt;folder&gt; set the CommonModule flags; /auto runs the update and /recovery the
''' restore as soon as the form is shown, and the form then closes.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = gstrAppTitle
        For Each strArg As String In My.Application.CommandLineArgs
            Select Case strArg.ToLower
                Case "/auto" : gblnAutoExecute = True
                Case "/updagent" : gblnAutoExecuteUpdAgent = True
                Case "/noupdagent" : gblnAutoExecuteUpdAgentNo = True
                Case "/dbupdate" : gblnAutoExecuteDBUpdate = True
                Case "/dbupdateoption" : gblnAutoExecuteDBUpdateOption = True
                Case "/recovery" : gblnRecovery = True
                Case Else
                    If strArg.ToLower.StartsWith("/drsdir=") Then
                        gstrDrsDir = strArg.Substring(Len("/drsdir="))
                    ElseIf strArg.ToLower.StartsWith("/serverdrsdir=") Then
                        gServerDrsDir = strArg.Substring(Len("/serverdrsdir="))
                    End If
            End Select
        Next
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If gblnRecovery Then
            Recovery.RestoreBackup()
            Me.Close()
        ElseIf gblnAutoExecute Then
            MainCheck(True)
            Me.Close()
        End If
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        MainCheck(False)
    End Sub

    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Me.Close()
    End Sub

End Class
