' Shows UserForm1 as a topmost window with its label cleared, stores caller text in the module
' field UserFormLabel1, and hides the form again; each function returns 0.
Option Strict Off
Option Explicit On
Module BModule3
	
    Public UserFormLabel1 As String
	
	
	
	Public Function BFormShow() As Integer
		
		
		'フォームテキスト空設定
        PELSANIA.UserForm1.Label1.Text = ""
		
		'フォームオープン
        PELSANIA.UserForm1.Show()
        PELSANIA.UserForm1.TopMost = True
		
		
EXT_MSG: 
		BFormShow = 0
		
	End Function
	
	Public Function BForm_Str(ByVal f_str As String) As Integer
		
		' BForm_Str only keeps the text in this field; it does not write to Label1 itself.
		UserFormLabel1 = ""
		
		'フォームテキストセット
		UserFormLabel1 = f_str
		
EXT_MSG: 
		BForm_Str = 0
	End Function
	
	'--------------------------------------------------------------------------------->
	'   機能：表示フォームを隠す
	'--------------------------------------------------------------------------------->
	Public Function BForm_Hide()
		
		'フォームを隠す
        PELSANIA.UserForm1.Hide()
EXT_MSG: 
		BForm_Hide = 0
	End Function
	
End Module
