''' <summary>
''' Shows and hides UserForm1 and keeps status text in two public string fields instead of on the
''' form. Form_Str and Form_Str2 only store their argument, and the show_str functions only return
''' 0. FormShow blanks Label1, then shows the form and keeps it on top.
''' </summary>
Module Module3
    'フォームの書式設定はもうやめました。すべてテキストのみの表示となります。
    Public UserFormLabel1 As String
    Public UserFormLabel2 As String
    Function FormShow() As Integer
        UserForm1.Label1.Text = ""
        UserForm1.Show()
        UserForm1.TopMost = True
        FormShow = 0
    End Function


    Function Form_Str2(ByVal f_str2 As String) As Integer

        UserFormLabel2 = ""
        UserFormLabel2 = f_str2
        Form_Str2 = 0
    End Function


    Function Form_Str(ByVal f_str As String) As Integer

        UserFormLabel1 = ""
        UserFormLabel1 = f_str
        Form_Str = 0
    End Function


    Function show_str_V7(ByVal str As String) As Integer
        show_str_V7 = 0
    End Function

    Function show_str2_V7(ByVal str As String) As Integer
        show_str2_V7 = 0
    End Function

    Function Form_Hide()

        UserForm1.Hide()
        Form_Hide = 0
    End Function

End Module
