' Wires this form's buttons and load event to drug-data work and parses tagged text into drug
' fields. Button8 starts the current-kusuri update and Button9 starts the kusuri16.dbf repair. The
' nested TagItem class reads each field by searching the tag string for an opening tag.
Option Explicit On
Option Strict On
Imports System.Data.OleDb
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        UpdateCurrentKusuri()
    End Sub

    '薬剤情報を保持
    Private Class TagItem
        Public Name As String
        Public Id3 As Integer
        Public Ncode As Integer
        Public NcodeP As Integer
        Public NcodeN As Integer
        Public Kcode As String
        Public Ten As Double
        Public Kigen As Integer

        ''' <summary>
        ''' Any tag that is missing gives an empty string, which Val turns into 0. The text fields
        ''' become empty.
        ''' </summary>
        Sub New(ByVal tagStr As String)
            Name = GetStr(tagStr, "NAME")
            Id3 = CInt(Val(GetStr(tagStr, "ID3")))
            Ncode = CInt(Val(GetStr(tagStr, "NCODE")))
            NcodeP = CInt(Val(GetStr(tagStr, "NCODEP")))
            NcodeN = CInt(Val(GetStr(tagStr, "NCODEN")))
            Kcode = GetStr(tagStr, "KCODE")
            Ten = Val(GetStr(tagStr, "TEN"))
            Kigen = CInt(Val(GetStr(tagStr, "KIGEN")))
        End Sub

        Private Function GetStr(ByVal tagStr As String, ByVal tagName As String) As String
            Dim startTag As String = "<" & tagName & ">"
            ' The closing ">" in the search text keeps "<NCODE>" from matching "<NCODEP>" or
            ' "<NCODEN>".
            Dim start As Integer = tagStr.IndexOf(startTag)
            If start = -1 Then Return ""

            ' The value runs up to the next "</", so "<TEN>12.5</TEN>" yields "12.5".
            Dim endP As Integer = tagStr.IndexOf("</", start + 1)
            Dim str As String = tagStr.Substring(start + startTag.Length, endP - start - startTag.Length)
            Return str
        End Function
    End Class


    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        labelStatus.Text = ""
    End Sub


    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Me.RepairKusuriDbf()
    End Sub

    Private Sub RepairKusuriDbf()
        LogOut(System.DateTime.Now.ToString & " kusuri16.dbfの修復開始")
        WriteToLog("詳細はRepairKusuriDbfLog.txtを参照")

        Dim r As New RepairKusuriDbf.Main

        ' The timestamped log lines before and after this call mark when the repair started and
        ' finished.
        r.Repair(120584, 0)

        LogOut(System.DateTime.Now.ToString & " kusuri16.dbfの修復終了")
    End Sub

End Class
