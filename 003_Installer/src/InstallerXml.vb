Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.IO

Imports Microsoft.Win32
''' <summary>
''' Groups the XmlSerializer record types with shared helpers that read the installer settings file,
''' read and write the per-version install record, read the per-version update record, and look up
''' or delete registry entries for this tool.
''' </summary>
Public Class InstallerXml
    ''' <summary>
    ''' Each public field maps to an element of the same name; each string array becomes a nested
    ''' list, and an element absent from the file leaves its field Nothing after deserialization.
    ''' </summary>
    Public Class install
        ''' <summary>
        ''' The XmlElement attribute makes the element lower-case "ym", while BrainsUpdateXml maps
        ''' its Ym to "YM", so the two record files are not read interchangeably.
        ''' </summary>
        <XmlElement("ym")> Public Ym As String
        Public comment As String
        Public copyFiles As String()
        Public copyNewFiles As String()
        Public createDirectory As String()
        Public copyTables As String()
        Public copyDBUpdateFiles As String()
        Public copyDBUpdateTables As String()
    End Class
    Public Class BrainsUpdateXml
        <XmlElement("YM")> Public Ym As String
        Public File As String
        Public InstallerLogFile As String
        Public Comment As String
        Public UpdAgent As Boolean
        Public UpdAgentOnly As Boolean
        Public DBUpdate As Boolean
    End Class
    Public Class EnvXml
        Public DrsDir As String
        Public LogDir As String
        Public FileDir As String
    End Class

#Region " インストーラー設定用インスタンス作成 "
    ''' <summary>
    ''' Overwritten from gstrInstallerIniPath on every ReadInstallerXml call, so it holds the path
    ''' of the last read.
    ''' </summary>
    Public Shared installerXmlFile As String

    ''' <summary>
    ''' インストーラー設定読込
    ''' </summary>
    ''' <param name="strTagName">タグ名称</param>
    ''' <returns>タグに対応したデータ</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadInstallerXml(ByVal strTagName As String) As String
        installerXmlFile = gstrInstallerIniPath

        Dim xtr As XmlTextReader = Nothing
        Dim strRes As String = ""
        Dim strReadXml As String = ""
        Try
            xtr = New XmlTextReader(installerXmlFile)
            ' With no resolver, the reader resolves no external DTDs or entities while scanning
            ' the settings file.
            xtr.XmlResolver = Nothing
            ' The whole document is scanned without stopping at a match, so a repeated tag yields
            ' its last value; for example, INSTALLER_VERSION elements holding "1" and then "2"
            ' return "2".
            Do While xtr.Read()
                Select Case xtr.NodeType
                    Case XmlNodeType.Element
                        If xtr.LocalName = strTagName Then
                            ' The comparison uses LocalName, so a namespace prefix on the element
                            ' does not prevent a match.
                            strRes = Trim(xtr.ReadString)
                        End If
                    Case XmlNodeType.Comment
                End Select
            Loop
            ' strReadXml is assigned only after the loop finishes, so a parse error anywhere in
            ' the file makes the function return "" even if the tag was already found.
            strReadXml = strRes
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "xml.ReadInstallerXml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
        Finally
            If xtr IsNot Nothing Then
                xtr.Close()
            End If
        End Try

        Return strReadXml
    End Function

    Public Shared Function readInstallXml(Optional ByVal installXml As String = "") As install
        If installXml = "" Then
            ' The default path is gstrBackupDir\install<INSTALLER_VERSION>.xml; for example,
            ' version "123" gives install123.xml, and a failed version read gives install.xml.
            installXml = gstrBackupDir & "\install" & ReadInstallerXml("INSTALLER_VERSION") & ".xml"
        End If
        If File.Exists(installXml) = False Then
            ' A missing file returns Nothing without a message; a file that fails to deserialize
            ' also returns Nothing, but only after the error is shown and logged.
            Return Nothing
        End If

        Dim o As install = Nothing
        Try
            Dim utf8Enc As System.Text.Encoding = _
            New System.Text.UTF8Encoding(False)
            Dim serializer As _
                    New XmlSerializer(GetType(install))
            Using sr = New StreamReader(installXml, utf8Enc)
                o = CType(serializer.Deserialize(sr), install)
                sr.Close()
            End Using
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Env.readInstallXml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
        End Try

        Return o
    End Function

    Public Shared Function writeInstallXml(ByVal obj As install) As Boolean
        Try
            ' The write path is always derived from INSTALLER_VERSION, matching readInstallXml's
            ' default, so a record read from an explicit path is saved back to the default file
            ' instead.
            Dim strXml As String = gstrBackupDir & "\install" & ReadInstallerXml("INSTALLER_VERSION") & ".xml"

            Dim utf8Enc As System.Text.Encoding = _
            New System.Text.UTF8Encoding(False)
            Dim serializer As _
                New XmlSerializer(GetType(install))
            ' Append is False, so an existing file is replaced; the encoder writes UTF-8 without a
            ' byte-order mark.
            Using sw = New StreamWriter(strXml, False, utf8Enc)
                serializer.Serialize(sw, obj)
                sw.Close()
            End Using

        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "xml.writeInstallXml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
            Return False
        End Try

        Return True
    End Function
#End Region

    ''' <summary>
    ''' DrsDir,LogDir,FileDirを返します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadEnvXml() As EnvXml
        Dim RegName As String = "BRAINSファイル更新"

        'REG32
        Dim regKey As RegistryKey = _
                Registry.LocalMachine.OpenSubKey("Software\jaltebex\" & RegName)
        If regKey Is Nothing Then
            'REG64
            regKey = Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\jaltebex\" & RegName, False)
        End If

        If regKey IsNot Nothing Then
            Dim env As EnvXml = New EnvXml
            ' A value missing from the key converts to Nothing rather than raising an error.
            env.DrsDir = CType(regKey.GetValue("DrsDir"), String)           'DRSディレクトリ(dbf\ tbl\ win3\ fik\)
            env.LogDir = CType(regKey.GetValue("LogDir"), String)           '現在のログディレクトリ
            env.FileDir = CType(regKey.GetValue("FileDir"), String)
            regKey.Close()

            Return env
        Else
            ' Assigning to the function name returns Nothing when neither registry key exists.
            ReadEnvXml = Nothing
        End If
    End Function

    Public Shared Function readBrainsUpdateXml(Optional ByVal version As String = "") As BrainsUpdateXml
        ' The registry lookup runs first, so without the key the function returns Nothing without
        ' reading the settings file.
        Dim env As EnvXml = ReadEnvXml()
        If env Is Nothing Then
            Return Nothing
        End If

        If version = "" Then
            version = ReadInstallerXml("INSTALLER_VERSION")
        End If

        Dim fileName As String = env.FileDir & "\BrainsUpdate" & version & ".xml"
        If File.Exists(fileName) = False Then
            Return Nothing
        End If

        Dim o As BrainsUpdateXml = Nothing
        Try
            Dim utf8Enc As System.Text.Encoding = _
            New System.Text.UTF8Encoding(False)
            Dim serializer As _
                    New XmlSerializer(GetType(BrainsUpdateXml))
            Using sr = New StreamReader(fileName, utf8Enc)
                o = CType(serializer.Deserialize(sr), BrainsUpdateXml)
                sr.Close()
            End Using
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message, "Env.readInstallXml()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, , , True)
        End Try

        Return o
    End Function

    ''' <summary>
    ''' インスタンスのパスを指定するレジストリキーを破棄します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function deleteRegkeyVersion(ByVal version As String) As Boolean
        Dim res As Boolean = False

        Const regPath As String = "BRAINSファイル更新"

        'REG32
        Dim regKey As RegistryKey = _
                Registry.LocalMachine.OpenSubKey("Software\jaltebex\" & regPath, True)
        If regKey Is Nothing Then
            'REG64
            regKey = Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\jaltebex\" & regPath, True)
        End If

        If regKey IsNot Nothing Then
            Try
                ' With throwOnMissingSubKey False, an absent subkey still counts as success; a
                ' subkey that has its own subkeys, or any other exception, leaves res False.
                regKey.DeleteSubKey(version, False)
                res = True
            Catch ex As Exception
            Finally
                regKey.Close()
            End Try
        End If

        Return res
    End Function

End Class
