Imports System.Reflection
Imports System.Runtime.InteropServices

' The program's title (My.Application.Info.Title: the captions of its messages) and version.
<Assembly: AssemblyTitle("Installer")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyCompany("")>
<Assembly: AssemblyProduct("Installer")>
<Assembly: AssemblyCopyright("")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
