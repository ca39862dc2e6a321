' Finds home.dat through a #define line in file.tbl, then loads the key=value lines of its license
' section into the module-level hm_buf. query_homedat_buf looks entries up there, so init_hm_buf
' must run first or every query returns an empty string.
Imports System
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions


Module homedat_buf
    Structure hm_buf_el
        Dim key As String
        Dim value As String
    End Structure

    Structure hm_buf_type
        Dim size As Short
        Dim el() As hm_buf_el
    End Structure

    ''' <summary>
    ''' Entries live at indexes 1 to size, and index 0 is allocated but left empty.
    ''' </summary>
    Dim hm_buf As hm_buf_type

    Public Function init_hm_buf() As Short

        Dim line As String
        Dim start As Integer
        Dim endPos As Integer
        Dim hmpath As String = ""
        '-----------------------------------------------
        ' home.datの存在しているドライブを取得する
        '-----------------------------------------------
        Try
            Dim sr As New System.IO.StreamReader("file.tbl", System.Text.Encoding.Default)
            While sr.Peek() >= 0
                line = sr.ReadLine()

                ' The bracket is a character class, so a line qualifies with '#define', any text,
                ' then one of *, (, h, o, m, e or ) right before '.dat'. The first such line wins.
                If Not Regex.IsMatch(line, "#define.*[\*(home)]\.dat") Then
                    Continue While
                End If
                start = line.LastIndexOf("\") - 7
                ' Takes the text from index 7, just after "#define", up to the last backslash,
                ' without the blank that follows "#define", then appends "\home.dat" whatever
                ' file name the line held.
                hmpath = line.Substring(7, line.LastIndexOf("\") - 7).Trim()
                hmpath = hmpath + "\home.dat"
                Exit While
            End While
            ' Any failure here, including a missing file.tbl, lands in the Catch, which shows a
            ' message and ends the program.
            If hmpath = "" Then
                Throw New DirectoryNotFoundException("file.tblからhome.datが存在するディレクトリの定義が見つかりません。")
            End If
            sr.Close()
        Catch e As Exception
            MessageBox.Show("ドクターソフトがインストールされているフォルダに置いて実行してください")
            End
        End Try

        '---------------------------------------------------
        'ホームドクターファイルファイル名を特定
        '---------------------------------------------------

        Dim i As Integer

        Dim hm_line As String
        Dim flag As Boolean
        Dim p As Short
        Dim ErrCd As Boolean

        ErrCd = False

        hm_buf.size = 0
        ReDim hm_buf.el(hm_buf.size)

        ' home.dat is read as code page 932. A missing file throws from here, outside the Try.
        Dim lines() As String = System.IO.File.ReadAllLines(hmpath, System.Text.Encoding.GetEncoding(932))
        '------------------------------------------------
        ' ホームドクターファイル読み込み
        '------------------------------------------------
        For i = 0 To UBound(lines)
            hm_line = lines(i)
            Trim(hm_line) ' ダミー
            ' flag is never reset, so every line from the start marker onward is parsed, the
            ' marker line included, until a line containing drslicense_end stops the loop.
            If InStr(hm_line, "drslicense_start") <> 0 Then _
            flag = True
            If flag Then
                If InStr(hm_line, "drslicense_end") <> 0 Then
                    ErrCd = True
                    Exit For
                End If

                ' Lines starting with ';' are skipped. The key is the text before the first '=',
                ' so 'a=b=c' stores key 'a' and value 'b=c'.
                If Left(hm_line, 1) <> ";" Then
                    p = InStr(1, hm_line, "=")
                    If p Then
                        hm_buf.size = hm_buf.size + 1
                        ReDim Preserve hm_buf.el(hm_buf.size)
                        hm_buf.el(hm_buf.size).key = Left(hm_line, p - 1)
                        hm_buf.el(hm_buf.size).value = Mid(hm_line, p + 1)
                    End If
                End If
            End If
        Next
        init_hm_buf = 0

    End Function

    Public Function query_homedat_buf(ByRef key As String) As String

        Dim i As Short

        ' Scans from index 1, so with duplicate keys the earliest entry wins. A missing key
        ' returns the same empty string as an empty value.
        For i = 1 To hm_buf.size
            If hm_buf.el(i).key = key Then
                query_homedat_buf = hm_buf.el(i).value
                Exit Function
            End If
        Next
        query_homedat_buf = ""

    End Function

End Module
