Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms

Imports Installer.comfn

''' <summary>
''' Turns the running system's platform and version numbers into a readable OS name, and turns on
''' one Explorer setting in the machine-wide registry. The two methods share no state and can be
''' called in any order. Each catches its own exceptions, shows the message through
''' comfn.MessageBoxShow with the method name as caption, and then returns its default: an empty
''' string or False.
''' </summary>
Public Class clsSystemEnvironment

    ''' <summary>OSバージョンの取得</summary>
    Public Function GetOsVersion() As String
        ' Maps platform and major/minor version to a name, e.g. NT 6.1 with SP1 gives "Windows 7
        ' Service Pack 1".
        Dim uOsVer As OperatingSystem = Environment.OSVersion   'OSバージョンオブジェクト
        ' An unmatched platform version leaves this empty, and the service pack text is appended
        ' to it anyway.
        Dim strOsVer As String = ""                               'OS名を設定する文字列
        ' Stays an empty string when an exception is reported.
        GetOsVersion = ""

        Try
            'プラットフォームの識別子を取得
            Select Case uOsVer.Platform
                ' The 9x branch requires Major 4 or higher and then picks the name by Minor alone,
                ' e.g. 4.10 gives "Windows 98".
                Case PlatformID.Win32Windows
                    'Windows95/98/Me 系
                    If uOsVer.Version.Major >= 4 Then
                        Select Case uOsVer.Version.Minor
                            Case 0
                                strOsVer = "Windows 95"
                            Case 10
                                strOsVer = "Windows 98"
                            Case 90
                                strOsVer = "Windows Me"
                        End Select
                    End If
                ' Versions not listed leave the name empty, so only a space and the
                ' service pack text are returned.
                Case PlatformID.Win32NT
                    'WindowsNT4.0/2000/XP/Server2003系
                    Select Case uOsVer.Version.Major
                        ' Minor is compared as an integer, so version 3.51 arrives as Minor 51 and
                        ' 3.5 as Minor 5.
                        Case 3
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows NT 3"
                                Case 1
                                    strOsVer = "Windows NT 3.1"
                                Case 5
                                    strOsVer = "Windows NT 3.5"
                                Case 51
                                    strOsVer = "Windows NT 3.51"
                            End Select
                        Case 4
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows NT 4.0"
                            End Select
                        Case 5
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows 2000"
                                Case 1
                                    strOsVer = "Windows XP"
                                Case 2
                                    strOsVer = "Windows Server 2003"
                            End Select
                        ' Major 6 covers four names by Minor, e.g. 6.2 gives "Windows 8" and 6.3
                        ' gives "Windows 8.1".
                        Case 6
                            'Windows Vista/7系
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows Vista"
                                Case 1
                                    strOsVer = "Windows 7"
                                Case 2
                                    strOsVer = "Windows 8"
                                Case 3
                                    strOsVer = "Windows 8.1"
                            End Select
                        ' A Major of 7 with Minor 0 is also named "Windows 7", alongside 6.1
                        ' above.
                        Case 7
                            'Windows 7系
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows 7"
                            End Select
                        Case 10
                            Select Case uOsVer.Version.Minor
                                Case 0
                                    strOsVer = "Windows 10"
                            End Select
                    End Select
                ' Win32s gets a fixed name with no version check.
                Case PlatformID.Win32S
                    strOsVer = "Win32s"
                ' Any other PlatformID value falls here, and the service pack text is still
                ' appended after it.
                Case Else
                    strOsVer = "不明"
            End Select
            'サービスパック情報を付加
            strOsVer &= " " & Environment.OSVersion.ServicePack
            GetOsVersion = strOsVer

        Catch ex As Exception
            ' The return value stays the empty string set before the Try.
            comfn.MessageBoxShow(ex.Message, "clsSystemEnvironment.GetOsVersion()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try

    End Function

    ''' <summary>【レジストリキーの追加】エクスプローラでDESKTOP.INIの表示を行う</summary>
    Public Function AddRegistryKey() As Boolean

        ' CreateSubKey opens the key or creates it and needs write access to HKEY_LOCAL_MACHINE.
        ' It runs before the Try, so a failure here reaches the caller instead of the message box.
        Dim uRegistryKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer")
        ' Set before the Try, so any exception inside it leaves the result False.
        AddRegistryKey = False
        Try
            '※値を設定します。
            uRegistryKey.SetValue("UseSystemForSystemFolders", 1)
            '後処理を行います。
            If uRegistryKey IsNot Nothing Then
                ' Close is reached only after SetValue has returned.
                uRegistryKey.Close()
            End If
            ' True means the value was written and the key closed.
            AddRegistryKey = True
        Catch ex As Exception
            ' Exceptions from SetValue or Close end here, and the method returns False.
            comfn.MessageBoxShow(ex.Message, "clsSystemEnvironment.AddRegistryKey()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function
 End Class
