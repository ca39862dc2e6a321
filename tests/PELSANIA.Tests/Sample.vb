Imports System.Reflection
Imports System.Windows.Forms
' the parts of an .xlsx workbook
Imports <xmlns="http://schemas.openxmlformats.org/spreadsheetml/2006/main">
Imports <xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">
Imports <xmlns:pr="http://schemas.openxmlformats.org/package/2006/relationships">

''' <summary>
''' The sample DRS tree copied into a temp folder that stands for the drive: root\drs\win3 (file.tbl,
''' home.dat, drs.ini, the DBF masters) and root\torvilio\WIN3 (the list XML and the agent
''' workbooks). The program runs with root\drs\win3 as its current folder.
''' </summary>
Public Module Sample
    Public Function RepoRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(dir, "Enterprise.sln"))
            dir = Path.GetDirectoryName(dir)
        End While
        Return dir
    End Function

    Public Function MakeTree() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "pelsania-" & Guid.NewGuid().ToString("N"))
        CopyDir(Path.Combine(RepoRoot(), "stubs", "drs"), Path.Combine(root, "drs"))
        CopyDir(Path.Combine(RepoRoot(), "stubs", "torvilio"), Path.Combine(root, "torvilio"))
        Return root
    End Function

    Public Sub CopyDir(ByVal src As String, ByVal dst As String)
        Directory.CreateDirectory(dst)
        For Each f As String In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(dst, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(src)
            CopyDir(d, Path.Combine(dst, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Removes a tree made by MakeTree (the current folder is moved out of it first).</summary>
    Public Sub RemoveTree(ByVal root As String)
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Try
            Directory.Delete(root, True)
        Catch ex As IOException
        End Try
    End Sub

    Public Function Win3(ByVal root As String) As String
        Return Path.Combine(root, "drs", "win3")
    End Function

    Public Function Torvilio(ByVal root As String) As String
        Return Path.Combine(root, "torvilio", "WIN3")
    End Function

    ''' <summary>A member of an object (field, property or method result), public or not.</summary>
    Public Function Member(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        Const all As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Dim t As Type = If(TypeOf obj Is Type, DirectCast(obj, Type), obj.GetType())
        Dim target As Object = If(TypeOf obj Is Type, Nothing, obj)
        While t IsNot Nothing
            Dim p As PropertyInfo = t.GetProperty(name, all)
            If p IsNot Nothing AndAlso args.Length = 0 Then Return p.GetValue(target, Nothing)
            Dim f As FieldInfo = t.GetField(name, all)
            If f IsNot Nothing Then Return f.GetValue(target)
            Dim m As MethodInfo = t.GetMethods(all).FirstOrDefault(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            t = t.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>Pumps the message loop until cond holds or ms pass; returns cond.</summary>
    Public Function Pump(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 30000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not cond()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return True
    End Function
End Module

''' <summary>
''' Answers the program's message boxes while it runs: each box's text is recorded and it is
''' closed with the answer given (OK/Yes by default).
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>The file an open-file dialog picks.</summary>
    Public FileToOpen As String
    Private ReadOnly timer As New Timer With {.Interval = 100}
    Private ReadOnly seen As New HashSet(Of Form)

    Public Sub New()
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible Then Continue For
            If f.GetType().Name = "DialogForm" AndAlso TypeOf Member(f, "owner") Is FileDialog Then
                Dim fd As Object = Member(f, "owner")
                DirectCast(Member(fd, "fileNameComboBox"), ComboBox).Text = FileToOpen
                DirectCast(Member(fd, "openSaveButton"), Button).PerformClick()
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                If seen.Add(f) Then
                    SyncLock Texts
                        Texts.Add(CStr(Member(f, "msgbox_text")))
                    End SyncLock
                End If
                Dim positive As Boolean = Answer = DialogResult.OK OrElse Answer = DialogResult.Yes
                Select Case DirectCast(Member(f, "msgbox_buttons"), MessageBoxButtons)
                    Case MessageBoxButtons.OK
                        f.DialogResult = DialogResult.OK
                    Case MessageBoxButtons.OKCancel
                        f.DialogResult = If(positive, DialogResult.OK, DialogResult.Cancel)
                    Case MessageBoxButtons.RetryCancel
                        f.DialogResult = If(positive, DialogResult.Retry, DialogResult.Cancel)
                    Case MessageBoxButtons.AbortRetryIgnore
                        f.DialogResult = If(positive, DialogResult.Ignore, DialogResult.Abort)
                    Case Else
                        f.DialogResult = If(positive, DialogResult.Yes, DialogResult.No)
                End Select
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class

''' <summary>
''' Starts the program's main form in this process as main does before Application.Run: the current
''' folder is the sample tree's drs\win3, the switches are those given, the agent workbook names
''' come from the list XML. The remote list is reached through proxy (by default a closed port
''' of this machine, so the program finds itself offline).
''' </summary>
Public Module Program
    Public ReadOnly MainModule As Type = GetType(PELSANIA.Form1).Assembly.GetType("PELSANIA.PELSANIAMAIN")

    Public Sub SetMain(ByVal name As String, ByVal value As Object)
        Const all As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static
        MainModule.GetField(name, all).SetValue(Nothing, value)
    End Sub

    Public Function GetMain(ByVal name As String) As Object
        Return Member(MainModule, name)
    End Function

    Public Function StartForm(ByVal root As String, Optional ByVal proxy As String = "http://127.0.0.1:1") As PELSANIA.Form1
        ' As under Application.Run: the worker's and the downloads' events come back to this thread.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Directory.SetCurrentDirectory(Win3(root))
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy(proxy)
        SetMain("_localXMLPath", Nothing)
        For Each flag As String In {"bCmdExecKu", "bCmdExecBy", "bKuSkipSheet", "bBySkipSheet", "bAutoExec", "bQuestionToExec", "bHideMessage", "ExcelC"}
            SetMain(flag, False)
        Next
        SetMain("noDRSUPD", True)
        SetMain("KuExcelName", "")
        SetMain("ByExcelName", "")
        Member(MainModule, "setExcelNameFromRunmaspatchList", "KUMAS")
        Dim f As New PELSANIA.Form1()
        f.Show()
        Pump(Function() f.Visible)
        Application.DoEvents()
        Return f
    End Function
End Module

''' <summary>
''' Runs the program as its own process (mono PELSANIA.exe with switches) in the sample tree's
''' drs\win3, with the stand-in TaskKill.exe on PATH and drs\win3 searched for the programs it starts
''' (as Windows searches the current folder), offline. Returns the exit code.
''' </summary>
Public Module Runs
    Public Function RunProgram(ByVal root As String, ByVal args As String, Optional ByVal ms As Integer = 120000) As Integer
        Dim exe As String = GetType(PELSANIA.Form1).Assembly.Location
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .WorkingDirectory = Win3(root)}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("http_proxy") = "http://127.0.0.1:1"
        psi.EnvironmentVariables("PATH") = Path.Combine(RepoRoot(), "stubs", "TaskKill") & ":" & Win3(root) & ":" & Environment.GetEnvironmentVariable("PATH")
        Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
            If Not p.WaitForExit(ms) Then
                p.Kill()
                Throw New TimeoutException("PELSANIA " & args & " did not end")
            End If
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>A program in drs\win3 standing for 017's RegOBBENIARecToKusuriDbf.exe: it records its arguments in 017.log.</summary>
    Public Sub PlaceRepairTool(ByVal root As String)
        Dim tool As String = Path.Combine(Win3(root), "RegOBBENIARecToKusuriDbf.exe")
        File.WriteAllText(tool, "#!/bin/sh" & vbLf & "echo ""$*"" >> ""$(dirname ""$0"")/017.log""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & tool & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' Writes a drug agent workbook (.xlsx) of a reqenv sheet (its index section and W3 naming the last
    ''' sheet, as the pre-shipping step leaves it) and one logic-master sheet of the verb given, its rows
    ''' each a bundle (TABANELC) and a logic.
    ''' </summary>
    Public Sub LogicWorkbook(ByVal file As String, ByVal sheet As String, ByVal verb As String, ParamArray rows()() As String)
        AgentWorkbook(file, sheet, verb, "論理マスター", {({"TABANELC", "LOGIC"})}.Concat(rows).ToArray())
    End Sub

    ''' <summary>As LogicWorkbook, its sheet for the masters named and its rows led by the field names.</summary>
    Public Sub AgentWorkbook(ByVal file As String, ByVal sheet As String, ByVal verb As String, ByVal masters As String, ParamArray rows()() As String)
        Dim reqenv As String()() = {New String() {"sblogic.dll", "2012/05/09 22:00:00", "", "", "", "", "DebugFileLevel", "0"},
            New String() {"", "", "", "", "", "", "ku_maste", "kumidcod.NDX", "KU_ID KU_NCODE KU_SEQ"},
            New String() {"", "", "", "", "", "", "kusuri", "ku_idcod.NDX", "KU_ID KU_NCODE KU_SEQ"}.Concat(Enumerable.Repeat("", 13)).Concat({sheet}).ToArray(),
            New String() {"", "", "", "", "", "", "", "", "<NDXINFO_E>"}}
        Dim logic As String()() = {"<SOAP-ENV:Envelope xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/"">", "<SOAP-ENV:Body xmlns:TRANSACTION="".:TRANSACTION:IKA"">",
            "<TRANSACTION:" & verb & ">", "<MASTER_NAME>" & masters & "</MASTER_NAME>", "<T>" & sheet.Substring(0, 8) & "</T>", "", "", "", ""}.Select(Function(c) {c}).Concat(rows).Concat({({"</MASTER_DATA>"})}).ToArray()
        Dim sheets = {Tuple.Create("reqenv", reqenv), Tuple.Create(sheet, logic)}
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(file), IO.Compression.ZipArchiveMode.Create)
            Dim put = Sub(name As String, x As XElement)
                          Using s As Stream = zip.CreateEntry(name).Open()
                              x.Save(s)
                          End Using
                      End Sub
            put("xl/workbook.xml", <workbook><sheets>
                                       <%= sheets.Select(Function(t, i) <sheet name=<%= t.Item1 %> sheetId=<%= i + 1 %> r:id=<%= "s" & i %>/>) %></sheets></workbook>)
            put("xl/_rels/workbook.xml.rels", <pr:Relationships>
                                                  <%= sheets.Select(Function(t, i) <pr:Relationship Id=<%= "s" & i %> Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet" Target=<%= "sheet" & i & ".xml" %>/>) %></pr:Relationships>)
            For i As Integer = 0 To sheets.Length - 1
                put("xl/sheet" & i & ".xml", <worksheet><sheetData>
                                                 <%= sheets(i).Item2.Select(Function(r, y) <row r=<%= y + 1 %>><%= r.Select(Function(v, x) If(v = "", Nothing, <c r=<%= ChrW(65 + x) & (y + 1) %> t="inlineStr"><is><t><%= v %></t></is></c>)) %></row>) %>
                                             </sheetData></worksheet>)
            Next
        End Using
    End Sub

    ''' <summary>The records of a table in the order of one of its indexes, each the named fields' values joined by blanks.</summary>
    Public Function Rows(ByVal root As String, ByVal table As String, ByVal index As String, ParamArray fields() As String) As String()
        Dim keep As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(Win3(root))
        Try
            Dim e As New PantbLib.PantbEngine()
            e.OpenDB(table, index)
            Dim found As New List(Of String)
            Dim n As Integer = e.Select(1)
            e.MoveTop()
            For i As Integer = 1 To n
                found.Add(String.Join(" ", fields.Select(Function(f) Trim(e.GetFieldValue(f)))))
                e.MoveNext()
            Next
            e.CloseDB()
            Return found.ToArray()
        Finally
            Directory.SetCurrentDirectory(keep)
        End Try
    End Function

    ''' <summary>One record of a master table read through the table engine: its fields by name.</summary>
    Public Function Record(ByVal root As String, ByVal table As String, ByVal id As Integer, ByVal ncode As Integer, Optional ByVal prefix As String = "KU") As Dictionary(Of String, String)
        Dim keep As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(Win3(root))
        Try
            Dim e As New PantbLib.PantbEngine()
            e.OpenDB(table, "")
            Dim n As Integer = e.Select(1)
            e.MoveTop()
            For i As Integer = 1 To n
                If e.GetFieldNumber(prefix & "_ID") = id AndAlso e.GetFieldNumber(prefix & "_NCODE") = ncode Then
                    Dim r As New Dictionary(Of String, String)
                    For Each f As String In e.GetFieldInfo().Split(","c)
                        Dim name As String = f.Split(" "c)(0)
                        r(name) = e.GetFieldValue(name)
                    Next
                    e.CloseDB()
                    Return r
                End If
                e.MoveNext()
            Next
            e.CloseDB()
            Return Nothing
        Finally
            Directory.SetCurrentDirectory(keep)
        End Try
    End Function
End Module
