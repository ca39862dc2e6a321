' Turns a data file name into a full path using a File.tbl table of "#define <path>" lines. The
' table is scanned first for a line containing the exact name, then for a wildcard entry ending in
' "*<extension>". If neither matches, a Dbf folder beside the current directory's "Drs" part is
' used. ConvWriteStrFromReadStr separately trims space-separated fields from a ",BY"-joined
' string.
Option Strict Off
Option Explicit On
Module BModule4
    Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Long, ByVal lpFileName As String, ByVal nSize As Long) As Long
	
	Public Function GetPathFromTBL(ByVal FileName As String, ByVal TBLPath As String) As String
		Dim ReadDataFilePath As String
		Dim TargetFileExtension As String
		Dim FileNumber As Integer
		Dim FindFlg As Boolean
		Dim Pos As Integer
		Dim lp_str As String
        Dim TempPath As String
		' A missing table or a path not naming File.tbl falls back to File.tbl in the current
		' directory.
		If InStr(UCase(TBLPath), "FILE.TBL") = 0 Or Len(Dir(TBLPath)) = 0 Then
            TBLPath = CurDir() & "\File.tbl"
		End If
		If UCase(TBLPath) = "FILE.TBL" Then
            TBLPath = CurDir() & "\File.tbl"
		End If
		
		'DATA\ファイル名のを探す
		Pos = InStr(FileName, ".")
		' The extension runs from the first dot, so a.b.dbf gives .b.dbf; without a dot, the
		' extension stays empty.
		If Pos > 0 Then TargetFileExtension = Mid(FileName, Pos)
		
        FileNumber = FreeFile()
		FileOpen(FileNumber, TBLPath, OpenMode.Input)
		
		Do Until EOF(FileNumber)
			lp_str = LineInput(FileNumber)
			' The name may appear anywhere in a "#define" line; the path is then everything after
			' "#define ".
			If InStr(lp_str, "#define") <> 0 Then
				If InStr(lp_str, FileName) <> 0 Then
					'ファイルが見つかった
					FindFlg = True
					Exit Do
				End If
			End If
		Loop 
		
		FileClose(FileNumber)
		
		If Not (FindFlg) Then
			
			FileNumber = FreeFile()
			
			FileOpen(FileNumber, TBLPath, OpenMode.Input)
			
			Do Until EOF(FileNumber)
				lp_str = LineInput(FileNumber)
				If InStr(lp_str, "#define") <> 0 Then
					If Len(TargetFileExtension) > 0 AndAlso InStr(lp_str, TargetFileExtension) <> 0 Then
						Pos = InStr(lp_str, TargetFileExtension)
						'ファイル拡張子の一文字手前が*でなければファイルは見つかっていない
						If Mid(lp_str, Pos - 1, 1) = "*" Then
							'ファイルが見つかった
							FindFlg = True
							'見つかったファイル名に変換
							lp_str = Mid(lp_str, Len("#define ") + 1, Len(lp_str) - Len("#define ") - Len(TargetFileExtension) - 1) & FileName
							Exit Do
						End If
					End If
				End If
			Loop 
			
            FileClose(FileNumber)
			
			'151201 Add 見つからない場合はカレントディレクトの/Dbf/以下にあるものとする。
			If Not (FindFlg) Then
				TempPath = CurDir()
                Pos = InStr(TempPath, "Drs")
                ' Keeps "Drs" plus the next character, so "C:\Drs\Bin" gives "C:\Drs\Dbf\";
                ' without "Drs", Pos is 0 and only "C:\" is kept.
                TempPath = Left(TempPath, Pos + Len("Drs")) & "Dbf\"
				lp_str = TempPath & FileName
			End If
			'from 151201mここまで
		Else
			'ファイルが見つかった
			'パスの部分だけ返す
			lp_str = Mid(lp_str, Len("#define ") + 1)
		End If
		'ドライブ名が指定されていない場合はカレントディレクトリ
		If Mid(lp_str, 2, 1) <> ":" Then
			If Mid(lp_str, 1, 1) = "\" Then
                lp_str = Left(CurDir(), 2) & lp_str
			Else
                lp_str = Left(CurDir(), 3) & lp_str
			End If
		End If
		
		GetPathFromTBL = lp_str
	End Function
	
	'修正日 0.053
	Public Function ConvWriteStrFromReadStr(ByVal readstr As String) As String
		'DAOのデータ型をテキストへ書き込む形式に変換する関数
		'引数ノイズキャラクタ前，書き込むデータ，ノイズキャラクタ後，隠し型
		Dim lp_str As String
		
		Dim ret_str As String
		
		Dim Pos As Integer

		lp_str = readstr
		While Len(lp_str)
			Pos = InStr(lp_str, " ")
			ret_str = ret_str & Left(lp_str, Pos)
			lp_str = Mid(lp_str, Pos + 1)
			Pos = InStr(lp_str, " ")
			lp_str = Mid(lp_str, Pos + 1)
			Pos = InStr(lp_str, " ")
			lp_str = Mid(lp_str, Pos + 1)
			' Per group, the first token is kept, the next two are dropped, and the rest up to the
			' comma is kept: "A x y z B,BY p q r C" gives "A z B,BY r C".
			Pos = InStr(lp_str, ",BY")
			If Pos Then
				ret_str = ret_str & Left(lp_str, Pos)
				lp_str = Mid(lp_str, Pos + 1)
			Else
				ret_str = ret_str & Left(lp_str, Len(lp_str))
				lp_str = ""
			End If
		End While 
		
		ConvWriteStrFromReadStr = ret_str
	End Function
End Module
