''' <summary>
''' Lets the user choose one of several folders found (DRS folders, CD drives): the list is
''' cboDrive's DataSource, the prompt lblMsg; the choice is left in Tag (Nothing when cancelled).
''' </summary>
Public Class frmSelectDrsDrive

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Tag = cboDrive.Text
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Tag = Nothing
        Me.Close()
    End Sub

End Class
