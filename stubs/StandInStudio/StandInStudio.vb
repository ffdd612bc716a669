' Stand-in for a studio install (AVR Studio 4, AVR Studio 5.1, Atmel Studio 6.0) and its upgrade
' utility, which are not on this machine. Given a version and a folder, it lays out the install
' tree and registry values that frmMain reads. Started without arguments, as the install's
' JtagIIUpgrade.exe or AVRToolsUpgrade.exe, it drives no device: it logs the image it would flash.
Imports System.IO
Imports Microsoft.Win32

Public Module StandInStudio
    Public Const LogName As String = "upgrade.log"

    Sub Main(ByVal args As String())
        If args.Length = 2 Then
            Console.WriteLine(Lay(args(0), args(1)))
        Else
            Upgrade(Reflection.Assembly.GetEntryAssembly().Location)
        End If
    End Sub

    ''' <summary>
    ''' Lays out a stand-in install of version 4, 5 (5.1) or 6 (6.0) under folder: a stock image and
    ''' this program as the upgrade utility, where frmMain looks for them, and the registry values
    ''' that rbstudio4/5/6 read. Version 4 gets both the AVRToolsPath value and the Assembler
    ''' IncludePath fallback. Returns the install root.
    ''' </summary>
    Public Function Lay(ByVal version As String, ByVal folder As String) As String
        Dim root As String = Path.GetFullPath(folder)
        Dim image As String = Path.Combine(root, "tools", "JTAGICEmkII", "jtagicemkii_fw.zip")
        Dim utility As String = Path.Combine(root, "extensions", "Application", "AVRToolsUpgrade.exe")
        Select Case version
            Case "4"
                image = Path.Combine(root, "JTAGICEmkII", "jtagicemkii.dat")
                utility = Path.Combine(root, "JTAGICEmkII", "JtagIIUpgrade.exe")
                Registry.CurrentUser.CreateSubKey("SOFTWARE\ATMEL\AVRTools\AVRStudio4").Close()
                SetValue(Registry.LocalMachine, "SOFTWARE\ATMEL\AVRTools", "AVRToolsPath", root)
                SetValue(Registry.CurrentUser, "SOFTWARE\ATMEL\AVRTools\Assembler", "IncludePath", Path.Combine(root, "AvrAssembler", "Appnotes"))
            Case "5"
                SetValue(Registry.CurrentUser, "SOFTWARE\ATMEL\AvrStudio51\5.1_Config", "InstallDir", root)
            Case "6"
                SetValue(Registry.CurrentUser, "SOFTWARE\ATMEL\AtmelStudio\6.0_Config", "InstallDir", root)
            Case Else
                Throw New ArgumentException("version must be 4, 5 or 6", "version")
        End Select
        Directory.CreateDirectory(Path.GetDirectoryName(image))
        Directory.CreateDirectory(Path.GetDirectoryName(utility))
        File.WriteAllText(image, "stock firmware image of stand-in studio " & version & vbLf)
        File.Copy(Reflection.Assembly.GetExecutingAssembly().Location, utility, True)
        Return root
    End Function

    ''' <summary>
    ''' Writes a registry value and flushes it to Mono's registry files at once: rbstudio5/6 open their
    ''' key by a name that ends in a backslash, which Mono reads from those files.
    ''' </summary>
    Private Sub SetValue(ByVal hive As RegistryKey, ByVal key As String, ByVal name As String, ByVal value As String)
        Using k As RegistryKey = hive.CreateSubKey(key)
            k.SetValue(name, value)
            k.Flush()
        End Using
    End Sub

    ''' <summary>
    ''' Does what the upgrade utility at exe would do, short of the device: reads the image it
    ''' flashes (jtagicemkii.dat beside JtagIIUpgrade.exe for version 4, else
    ''' tools\JTAGICEmkII\jtagicemkii_fw.zip under the install root) and appends its path, size and
    ''' first line to the log in the install root.
    ''' </summary>
    Public Sub Upgrade(ByVal exe As String)
        Dim folder As String = Path.GetDirectoryName(exe)
        Dim root As String = Path.GetFullPath(Path.Combine(folder, "..", ".."))
        Dim image As String = Path.Combine(root, "tools", "JTAGICEmkII", "jtagicemkii_fw.zip")
        If Path.GetFileName(exe).Equals("JtagIIUpgrade.exe", StringComparison.OrdinalIgnoreCase) Then
            root = Path.GetDirectoryName(folder)
            image = Path.Combine(folder, "jtagicemkii.dat")
        End If
        Dim firstLine As String = File.ReadAllLines(image)(0)
        File.AppendAllText(Path.Combine(root, LogName), image & " " & New FileInfo(image).Length & " bytes: " & firstLine & vbLf)
    End Sub
End Module
