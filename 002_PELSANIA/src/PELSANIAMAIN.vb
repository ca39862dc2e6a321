' Starts the program. It refuses to start when another process of the same name is running, turns
' the command-line switches into public module flags, and fills KuExcelName and ByExcelName. Those
' paths either come from the command line or are looked up in the local Runmaspatch XML list.
' Form1 then runs. When any switch was recognized, the program logs, ends every PELSANIA.exe
' process and exits. Local paths are built from the drive of the current directory through
' CurrentDrive, and LocalXMLPath is built once and cached. The module also provides log appending,
' certificate and TLS setup, and the help text.
Imports System.IO
Imports Microsoft.Win32

Module PELSANIAMAIN

    Public bCmdExecKu As Boolean  '処置マスタ更新エージェントを引数から起動
    Public bCmdExecBy As Boolean  '病名マスタ更新エージェントを引数から起動
    Public bKuSkipSheet As Boolean '薬処置エージェントの実行済みシートをスキップ
    Public bBySkipSheet As Boolean '病名エージェントの実行済みシートをスキップ
    Public KuExcelName As String
    Public ByExcelName As String
    Private _localXMLPath As String
    ''' <summary>
    ''' Returned unchanged by RemoteXMLPath.
    ''' </summary>
    Private Const _remoteXMLPath As String = "http://masterupdate.example/home/RunMaspatchList.xml"
    Public bAutoExec As Boolean 'メッセージを出してからエージェント実行するかどうか
    Public bQuestionToExec As Boolean 'メッセージを出す
    Public bHideMessage As Boolean
    Public swLogWrite As StreamWriter 'ログ書き込み用StreamWriter
    Public whichES As Boolean
    ''' <summary>
    ''' Set only by the /ExcelC switch, which also sets bHideMessage but leaves bArgCheck as it was.
    ''' </summary>
    Public ExcelC As Boolean
    ''' <summary>
    ''' Starts as True in main. /K and /KS keep it True, while /KN, /NK, /KSN and /KNS set it False.
    ''' The /B switches do not change it.
    ''' </summary>
    Public noDRSUPD As Boolean
    ''' <summary>
    ''' Built once from the drive of the current directory, not the program folder. Example:
    ''' "C:\app\bin" gives "C:\torvilio\WIN3\RunMaspatchList.xml". A UNC directory yields "\\" as the
    ''' drive part.
    ''' </summary>
    ReadOnly Property LocalXMLPath() As String
        Get
            ' The path is built on the first read and cached, so a later change of the current
            ' directory does not change it.
            If _localXMLPath = "" Then
                Dim drive As String
                drive = CurrentDrive()
                _localXMLPath = drive & "\torvilio\WIN3\" & "RunMaspatchList.xml"
            End If
            Return _localXMLPath
        End Get
    End Property

    ''' <summary>
    ''' The drive of the current directory: "C:" for "C:\app\bin", "\\" for a UNC directory. Where
    ''' paths carry no drive (Mono on Linux) the folder that holds drs/win3 stands for the drive:
    ''' "/srv/x" for "/srv/x/drs/win3", else the root "/".
    ''' </summary>
    Function CurrentDrive() As String
        Dim current As String = Directory.GetCurrentDirectory()
        ' On Windows the separator is ':', so the drive is the first two characters. For
        ' "C:\app\bin" this gives "C:".
        If Path.VolumeSeparatorChar = ":"c Then
            Return current.Substring(0, 2)
        End If
        ' Adding "/" lets a directory that ends in drs/win3 match, and ToLower makes the match
        ' case-insensitive. For example, "/srv/x/DRS/WIN3" gives p = 6, so the result is "/srv/x".
        Dim p As Integer = (current & "/").ToLower().LastIndexOf("/drs/win3/")
        ' p = 0 (the directory is "/drs/win3" itself) is not accepted here and falls through to
        ' the root "/".
        If p > 0 Then
            Return current.Substring(0, p)
        End If
        Return Path.GetPathRoot(current)
    End Function

    ReadOnly Property RemoteXMLPath() As String
        Get
            Return _remoteXMLPath
        End Get
    End Property

    ''' <summary>
    ''' メイン関数
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Sub main()
        ' The count includes this process, so a result above 1 means another process with the same
        ' name is running. Application.Exit has no message loop to stop yet, so Return is what
        ' actually ends the program.
        If System.Diagnostics.Process. _
                GetProcessesByName(System.Diagnostics.Process. _
                GetCurrentProcess.ProcessName).Length > 1 Then
            '既に起動していると判断する場合の処理
            System.Windows.Forms.MessageBox.Show("PELSANIA.EXEは既に起動中です")
            System.Windows.Forms.Application.Exit()
            Return
        End If
        ' Element 0 is the program path. It goes to Case Else while both "previous" flags are
        ' False, so it only clears them.
        Dim args As String() = Environment.GetCommandLineArgs()
        Dim bPrevArgIsKuExcelName As Boolean = False
        Dim bPrevArgIsByExcelName As Boolean = False
        Dim arg As String
        Dim bArgCheck As Boolean = False
        noDRSUPD = True
        KuExcelName = ""
        ByExcelName = ""
        bArgCheck = False
        ExcelC = False
        Dim arpatch As String = ""
        For Each arg In args
            Select Case arg
                Case "/K"
                    ' Each K switch first settles a B switch left without a path. For "/B /K",
                    ' ByExcelName becomes "Runmaspatch.xml", and after the loop that name makes
                    ' the By file be looked up in the XML list.
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = True
                    arpatch = arpatch & " " & arg
                Case "/KN"
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = False
                    arpatch = arpatch & " " & arg
                Case "/NK"
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = False
                    arpatch = arpatch & " " & arg
                Case "/KS"
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bKuSkipSheet = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = True
                    arpatch = arpatch & " " & arg
                Case "/KSN"
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bKuSkipSheet = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = False
                    arpatch = arpatch & " " & arg
                Case "/KNS"
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bPrevArgIsKuExcelName = True
                    bKuSkipSheet = True
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    noDRSUPD = False
                    arpatch = arpatch & " " & arg
                Case "/B"
                    setRunmaspatch(bPrevArgIsKuExcelName, KuExcelName)
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = True
                    bArgCheck = True
                    arpatch = arpatch & " " & arg
                Case "/BS"
                    setRunmaspatch(bPrevArgIsKuExcelName, KuExcelName)
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = True
                    bBySkipSheet = True
                    bArgCheck = True
                    arpatch = arpatch & " " & arg
                Case "/A"
                    ' /A, /AQ and /H settle both pending K and B switches the same way, then clear
                    ' both flags.
                    setRunmaspatch(bPrevArgIsKuExcelName, KuExcelName)
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bAutoExec = True
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    arpatch = arpatch & " " & arg
                Case "/AQ"
                    setRunmaspatch(bPrevArgIsKuExcelName, KuExcelName)
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bAutoExec = True
                    bQuestionToExec = True
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    arpatch = arpatch & " " & arg
                Case "/H"
                    setRunmaspatch(bPrevArgIsKuExcelName, KuExcelName)
                    setRunmaspatch(bPrevArgIsByExcelName, ByExcelName)
                    bHideMessage = True
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = False
                    bArgCheck = True
                    arpatch = arpatch & " " & arg
                Case "/?"
                    ' Ends main before Application.Run, so Form1 is never shown and TaskKill does
                    ' not run.
                    showCmdHelp()
                    System.Windows.Forms.Application.Exit()
                    bArgCheck = True
                    Exit Sub
                Case "/ExcelC"
                    bHideMessage = True
                    ExcelC = True
                    arpatch = arpatch & " " & arg
                Case Else
                    If bPrevArgIsKuExcelName Then
                        If File.Exists(arg) = True Then
                            KuExcelName = arg
                        Else
                            MsgBox(arg & vbCrLf & "が存在しません")
                            bCmdExecKu = False
                        End If
                        bArgCheck = True
                    ElseIf bPrevArgIsByExcelName Then
                        If File.Exists(arg) = True Then
                            ByExcelName = arg
                        Else
                            MsgBox(arg & vbCrLf & "が存在しません")
                            bCmdExecBy = False
                        End If
                        bArgCheck = True
                    End If
                    bPrevArgIsKuExcelName = False
                    bPrevArgIsByExcelName = False
            End Select

        Next
        ' "Runmaspatch.xml" here means a switch had no path, so the real path comes from the XML
        ' list.
        If KuExcelName <> "" Then
            If KuExcelName = "Runmaspatch.xml" Then
                setExcelNameFromRunmaspatchList("KUMAS")
            End If
            bCmdExecKu = True
        Else
            ' Covers a K switch given as the only argument ("PELSANIA /K"), which leaves the flag
            ' set after the loop with no following argument to settle it.
            If (args.Length = 2) And bPrevArgIsKuExcelName Then
                setExcelNameFromRunmaspatchList("KUMAS")
                bCmdExecKu = True
            End If
        End If

        If ByExcelName <> "" Then
            If ByExcelName = "Runmaspatch.xml" Then
                setExcelNameFromRunmaspatchList("BYMAS")
            End If
            bCmdExecBy = True
        Else
            If (args.Length = 2) And bPrevArgIsByExcelName Then
                setExcelNameFromRunmaspatchList("BYMAS")
                bCmdExecBy = True
            End If
        End If

        ' The Ku path is always filled from the list when still empty, even with no switches. The
        ' By path is not.
        If KuExcelName = "" Then
            setExcelNameFromRunmaspatchList("KUMAS")
        End If

        Application.Run(New Form1())
        ' bArgCheck is set by any K, B, A, AQ or H switch, and by a path that follows one of them.
        If bArgCheck Then
            WriteLog("PELSANIA.EXEを終了します。")
            ' TaskKill /f ends every PELSANIA.exe, this one included, so the log line has to be
            ' written first.
            Shell("TaskKill.exe /f /IM PELSANIA.exe", vbHide, True)

            Environment.Exit(0)
        End If

    End Sub
    Private Function Callback(ByVal sender As Object, ByVal certificate As Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' Accepts a server certificate only when there are no policy errors at all.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    Sub EnableTls12AndSsl()
        Try
            ' Replaces the process-wide validation callback, so it affects every later HTTPS
            ' request made through ServicePointManager.
            Net.ServicePointManager.ServerCertificateValidationCallback = _
            New Net.Security.RemoteCertificateValidationCallback(AddressOf Callback)

            Dim osversion As Integer = Environment.OSVersion.Version.Major
            If osversion >= 5 Then
                ' Opening HKLM for writing usually needs administrator rights. A failure is caught
                ' below and only written to the console.
                Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey( _
                    "SOFTWARE\Microsoft\.NETFramework\v2.0.50727", True)
                If key IsNot Nothing Then
                    ' Setting SchUseStrongCrypto to 1 under the .NET 2.0 framework key lets that
                    ' runtime use strong protocols such as TLS 1.2.
                    key.SetValue("SchUseStrongCrypto", 1, RegistryValueKind.DWord)
                    Console.WriteLine("TLS 1.2 has been enabled.")
                    key.Close()
                Else
                    Console.WriteLine("Registry key not found.")
                End If

            Else
                Console.WriteLine("Unsupported operating system.")
            End If

        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Called when the next switch arrives, or after the loop, and replaces the name only when the
    ''' previous argument was this agent's switch.
    ''' </summary>
    Private Sub setRunmaspatch(ByVal bPrevArgIsExecFlag As Boolean, ByRef strexcelname As String)
        If bPrevArgIsExecFlag = True Then
            strexcelname = "Runmaspatch.xml"
        End If
    End Sub

    ''Runmaspatch.xml内の各マスタの読み込み先エクセルファイル名を書き込む
    Sub setExcelNameFromRunmaspatchList(ByVal mode As String)

        ' Looks up the FILE name for the MASPATCH element whose type equals mode and turns it into
        ' a full path on the current drive. Only KuExcelName or ByExcelName is written, and the
        ' other is left alone.
        Dim xmlDoc As New System.Xml.XmlDocument()

        '要素<MASPATCH type="KUMAS">->各要素<FILE>をリスト化
        Dim xnList As System.Xml.XmlNodeList

        Dim drive As String
        drive = CurrentDrive()
        Try
            ' When the local list cannot be loaded, the message is shown and End stops the whole
            ' process at once.
            xmlDoc.Load(LocalXMLPath)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ミドリ医療システムがインストールされているフォルダに置いて実行してください")
            End
        End Try
        '// MASPATCHを検索し、NodeListを取得する.
        xnList = xmlDoc.SelectNodes("//MASPATCH")
        '// MASPATCHを繰り返し取得する
        Dim xn As System.Xml.XmlNode

        Dim excelname As String
        ' Every MASPATCH element anywhere in the document is visited. When several FILE children
        ' match, the last one wins.
        For Each xn In xnList
            'type属性取り出し
            Dim atr As String
            atr = CType(xn, System.Xml.XmlElement).GetAttribute("type")
            excelname = Nothing
            '// 子孫要素をすべて取得する
            Dim xnChild As System.Xml.XmlNode
            For Each xnChild In xn.ChildNodes
                ' Only element children of MASPATCH are considered; comment and text nodes are skipped.
                If TypeOf xnChild Is System.Xml.XmlElement AndAlso CType(xnChild, System.Xml.XmlElement).Name.Equals("FILE") Then
                    excelname = CType(xnChild, System.Xml.XmlElement).InnerText
                    Select Case atr
                        Case "KUMAS"
                            If mode = atr Then
                                ' Example: FILE "ku.xls" on drive C: gives
                                ' "C:\torvilio\WIN3\ku.xls".
                                KuExcelName = drive & "\torvilio\WIN3\" & excelname
                            End If
                        Case "BYMAS"
                            If mode = atr Then
                                ' For example, mode "BYMAS" with FILE "by.xls" on drive C: gives
                                ' "C:\torvilio\WIN3\by.xls".
                                ByExcelName = drive & "\torvilio\WIN3\" & excelname
                            End If
                        Case Else
                    End Select
                End If
            Next xnChild
        Next xn
    End Sub
    ''' <summary>
    ''' ログ(PELSANIA.log)に現在の日時をつけて1行書き込みます(追記)。
    ''' </summary>
    ''' <param name="strLine">書き込む文字列</param>
    ''' <remarks></remarks>
    Public Sub WriteLog(ByVal strLine As String)
        Dim log As String
        ' The relative name places the log in the current directory. The file is opened in append
        ' mode with Shift_JIS encoding and is closed after every line.
        Using txtwriter As New StreamWriter("PELSANIA.log", True, System.Text.Encoding.GetEncoding("Shift_JIS"))
            ' Short date and short time follow the current culture, so the timestamp format
            ' depends on the machine.
            log = DateTime.Now.ToShortDateString & " " & DateTime.Now.ToShortTimeString & " " & strLine
            txtwriter.WriteLine(log)
        End Using


        ' The log is written through a local writer, so this shared field is only cleared here.
        swLogWrite = Nothing
    End Sub

    Private Sub showCmdHelp()
        ' The text lists /F, but main has no case for it, so /F falls into Case Else like any
        ' other loose argument.
        Dim s As String = "コマンドライン引数:PELSANIA {/K|/KS [薬処置マスタ更新エージェントXLSファイルのパス]}{/B|/BS [病名マスタ更新エージェントXLSファイルのパス]}[/A|/AQ}{/H}{/F}"
        s = s & vbCrLf
        s = s & vbCrLf & "/K 薬処置マスタ更新エージェントを実行 /KS 実行済みシートをスキップ 両方指定すると/KSが優先されます"
        s = s & vbCrLf & "/KN |NK 薬処置マスタ更新エージェントを実行(NODRSUPPDのみ)"
        s = s & vbCrLf & "/KSN |KNS 薬処置マスタ更新エージェントを実行(NODRSUPPDのみ)"
        s = s & vbCrLf & "/B 病名マスタ更新エージェントを実行 /BS 実行済みシートをスキップ 両方指定すると/KSが優先されます"
        s = s & vbCrLf & "/A 実行確認メッセージを起動せず自動実行 /AQ 実行確認メッセージを起動してから自動実行"
        s = s & vbCrLf & "/H 実行時のメッセージを隠す(エラーメッセージは除く)"
        s = s & vbCrLf & "/F 実行するエージェントをファイル名から自動検索する(降順で最初のファイル名を実行)"

        MsgBox(s)
    End Sub


End Module
