Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Drives frmMain, shown as the program shows it, against a stand-in install of stubs/ in a
''' temporary working folder that holds the stand-in firmware images.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' The folder the test assembly runs from, which holds the firmware/ images copied in the
    ''' constructor and the link-firmware.sh script that Show runs.
    ''' </summary>
    Private ReadOnly here As String = AppDomain.CurrentDomain.BaseDirectory
    ' One folder for every test: Mono keeps the values of a key opened by a name that ends in a
    ' backslash, as rbstudio5/6 open theirs, after the key is deleted, so each test lays out its
    ' stand-in install where the last one was.
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "mkIIupgrader.Tests")
    ''' <summary>
    ''' The install root handed to StandInStudio.Lay. UtilityLog looks for upgrade.log here for
    ''' every version: for version 4 the utility sits in studio/JTAGICEmkII and Upgrade takes its
    ''' parent folder, and for 5 and 6 it sits in studio/extensions/Application and Upgrade goes up
    ''' two levels.
    ''' </summary>
    Private ReadOnly studio As String = Path.Combine(work, "studio")
    ''' <summary>
    ''' Replaced on each Show and Nothing until then, so a test must call Show before reading
    ''' boxes.Shown or setting boxes.Answer.
    ''' </summary>
    Private boxes As MessageBoxes

    ''' <summary>
    ''' The registry keys go first so that Lay writes into a clean ATMEL tree. The images are then
    ''' copied, and the working directory is set to work last, so relative paths opened by the form
    ''' resolve inside this test's folder.
    ''' </summary>
    Public Sub New()
        RemoveStandInKeys()
        ' File.Copy below does not overwrite, so work/firmware must be empty here; Dispose
        ' deleting the whole folder keeps that true for the next test.
        Directory.CreateDirectory(Path.Combine(work, "firmware"))
        For Each image As String In Directory.GetFiles(Path.Combine(here, "firmware"))
            File.Copy(image, Path.Combine(work, "firmware", Path.GetFileName(image)))
        Next
        Directory.SetCurrentDirectory(work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        boxes?.Dispose()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(work, True)
        RemoveStandInKeys()
    End Sub

    ''' <summary>
    ''' Passing False makes a missing key a no-op rather than an exception. Both hives are cleared
    ''' because Lay writes to CurrentUser for every version and to LocalMachine for version 4.
    ''' </summary>
    Private Shared Sub RemoveStandInKeys()
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\ATMEL", False)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\ATMEL", False)
    End Sub

    ''' <summary>
    ''' Links the images left in firmware/ as frmMain opens them, and shows a new frmMain as the
    ''' program does, with its message boxes answered.
    ''' </summary>
    Private Function Show() As frmMain
        ' Each path is passed quoted so that spaces survive sh. WaitForExit makes sure the links
        ' are in place before frmMain is constructed.
        Process.Start("sh", """" & Path.Combine(here, "link-firmware.sh") & """ """ & work & """").WaitForExit()
        ' Made before the form so that any box the form raises while loading or showing is already
        ' answered.
        boxes = New MessageBoxes()
        Dim form As New frmMain()
        ' Show rather than ShowDialog, so that control returns to the test while the form stays
        ' open.
        form.Show()
        Return form
    End Function

    ''' <summary>Checks the version radio, then the product radio and the entry where given.</summary>
    Private Shared Sub Choose(ByVal form As frmMain, ByVal version As String, Optional ByVal product As String = Nothing, Optional ByVal entry As String = Nothing)
        ' Searches nested containers as well; if no control has that name, indexing (0) throws and
        ' the test fails. Setting Checked runs the form's CheckedChanged handlers at once, as a
        ' click would.
        CType(form.Controls.Find("rbstudio" & version, True)(0), RadioButton).Checked = True
        If product IsNot Nothing Then CType(form.Controls.Find(product, True)(0), RadioButton).Checked = True
        If entry IsNot Nothing Then form.cmbFwSel.SelectedItem = entry
    End Sub

    ''' <summary>
    ''' Returns a copied image's full text, which tests compare with the log line and with the
    ''' swapped install file.
    ''' </summary>
    Private Function Image(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(work, "firmware", name))
    End Function

    ''' <summary>Waits for the stand-in upgrade utility's log in the install root, and reads it.</summary>
    Private Function UtilityLog() As String
        Dim log As String = Path.Combine(studio, StandInStudio.LogName)
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until File.Exists(log) OrElse Now > deadline
            Threading.Thread.Sleep(100)
        Loop
        Return File.ReadAllText(log)
    End Function

    <Fact>
    Public Sub Start_ComesUpLockedWithHostLineAndNote()
        Using form As frmMain = Show()
            Assert.False(form.radCN.Enabled)
            Assert.False(form.radV2.Enabled)
            Assert.False(form.cmbFwSel.Enabled)
            Assert.False(form.btnUpgrade.Enabled)
            Assert.NotEqual("host info", form.lblHost.Text)
            Assert.Contains("Upgrade!", form.txtNote.Text)
            Assert.Equal(New System.ComponentModel.ComponentResourceManager(GetType(frmMain)).GetString("txtNote.Text"), form.txtNote.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingVersion6_ReadsItsRootAndOffersCNWithItsOwnEntriesOnly()
        ' Lay returns the full path, and the label is expected to equal it with no trailing
        ' separator, unlike the version 4 fallback below.
        Dim root As String = StandInStudio.Lay("6", studio)
        Using form As frmMain = Show()
            Choose(form, "6", "radCN")
            Assert.Equal(root, form.lblStudioVer.Text)
            Assert.Equal({"ATMELStudio 6.0.1996", "ATMELStudio 6.0.1843"}, form.cmbFwSel.Items.Cast(Of String)())
            Assert.True(form.radCN.Enabled)
            Assert.False(form.radV2.Enabled)
            Assert.False(form.rbstudio4.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingVersion4_FallsBackToTheAssemblerIncludePath()
        Dim root As String = StandInStudio.Lay("4", studio)
        ' Leaves only the Assembler IncludePath (root/AvrAssembler/Appnotes), so the expected
        ' label is the root with a trailing separator.
        Registry.LocalMachine.OpenSubKey("SOFTWARE\ATMEL\AVRTools", True).DeleteValue("AVRToolsPath")
        Using form As frmMain = Show()
            Choose(form, "4")
            Assert.Equal(root & Path.DirectorySeparatorChar, form.lblStudioVer.Text)
            Assert.True(form.radV2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAVersionThatIsNotInstalled_ClosesTheForm()
        Using form As frmMain = Show()
            Choose(form, "5")
            ' Entries are kept as "caption|text", so this is a box captioned "not installed".
            Assert.Contains("not installed|AVRStuido5.1 is not installed", boxes.Shown)
            Assert.False(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAProduct_ListsTheVersionsEntriesNewestFirst()
        StandInStudio.Lay("5", studio)
        Using form As frmMain = Show()
            Choose(form, "5", "radCN")
            Assert.Equal({"AVRStudio 5.1.208", "AVRStudio 5.0.240", "AVRStudio 5.0.1163", "AVRStudio 5.0 beta1"}, form.cmbFwSel.Items.Cast(Of String)())
            Assert.True(form.cmbFwSel.Enabled)
            Assert.False(form.radV2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAProductOnVersion4_ListsOnlyEntriesWhoseImageExists()
        StandInStudio.Lay("4", studio)
        ' Removing one image before Show checks that its entry drops out of the list, which is
        ' otherwise given newest first.
        File.Delete(Path.Combine(work, "firmware", "V2_V52C.dat"))
        Using form As frmMain = Show()
            Choose(form, "4", "radV2")
            Assert.Equal({"AVRStudio 4.19", "AVRStudio 4.18 SP3", "AVRStudio 4.18", "AVRStudio 4.17", "AVRStudio 4.14", "AVRStudio 4.13",
                          "AVR32Studio 2.7", "AVR32Studio 2.6", "AVR32Studio 2.5", "AVR32Studio 2.4", "AVR32Studio 2.3", "AVR32Studio 2.2",
                          "AVR32Studio 2.0", "AVR32Studio 1.0", "Standalone IO test firmware"}, form.cmbFwSel.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAProductWithNoFirmwareFolder_KeepsTheListLocked()
        StandInStudio.Lay("6", studio)
        ' With no firmware folder at all, the form is expected to show a box with an empty caption
        ' and to leave the list empty.
        Directory.Delete(Path.Combine(work, "firmware"), True)
        Using form As frmMain = Show()
            Choose(form, "6", "radCN")
            Assert.Contains("|Firmware not available", boxes.Shown)
            Assert.Empty(form.cmbFwSel.Items)
            Assert.False(form.cmbFwSel.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAnEntry_ShowsItsImageAndTheVersion4UpgradeSwapsItInOnce()
        Dim root As String = StandInStudio.Lay("4", studio)
        Dim dat As String = Path.Combine(root, "JTAGICEmkII", "jtagicemkii.dat")
        Dim stock As String = File.ReadAllText(dat)
        Using form As frmMain = Show()
            Choose(form, "4", "radCN", "AVRStudio 4.15")
            Assert.Equal("Firmware version 052C for mkII CN", form.lblFwInfo.Text)
            Assert.True(form.btnUpgrade.Enabled)
            form.btnUpgrade.PerformClick()
            ' Each image is one 40-byte line ending in LF. The log line is therefore "path 40
            ' bytes: line" plus LF, which matches the path, the size and the whole file read by
            ' Image.
            Assert.Contains(dat & " 40 bytes: " & Image("CN_V52C.dat"), UtilityLog())
            form.cmbFwSel.SelectedItem = "AVRStudio 4.19"
            ' The button is expected to be disabled after the first upgrade, and PerformClick does
            ' nothing on a disabled button. So the 4.19 image never replaces the one swapped in
            ' first, and .old keeps the stock text.
            form.btnUpgrade.PerformClick()
            Assert.Equal(Image("CN_V52C.dat"), File.ReadAllText(dat))
            Assert.Equal(stock, File.ReadAllText(dat & ".old"))
            Assert.False(form.btnUpgrade.Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData("5", "AVRStudio 5.1.208", "CN_V714.zip")>
    <InlineData("6", "ATMELStudio 6.0.1996", "CN_V71D.zip")>
    Public Sub Upgrade_SwapsTheZipKeepingTheStockOneAsOldAndBak(ByVal version As String, ByVal entry As String, ByVal chosen As String)
        ' Versions 5 and 6 share this zip path under the root, while version 4 uses the .dat
        ' beside the utility.
        Dim zip As String = Path.Combine(StandInStudio.Lay(version, studio), "tools", "JTAGICEmkII", "jtagicemkii_fw.zip")
        Dim stock As String = File.ReadAllText(zip)
        Using form As frmMain = Show()
            Choose(form, version, "radCN", entry)
            form.btnUpgrade.PerformClick()
            Assert.Contains(zip & " 40 bytes: " & Image(chosen), UtilityLog())
            Assert.Equal(Image(chosen), File.ReadAllText(zip))
            Assert.Equal(stock, File.ReadAllText(zip & ".old"))
            Assert.Equal(stock, File.ReadAllText(zip & ".bak"))
        End Using
    End Sub

    <Fact>
    Public Sub Upgrade_WithNoUtility_SaysSo()
        Dim root As String = StandInStudio.Lay("4", studio)
        File.Delete(Path.Combine(root, "JTAGICEmkII", "JtagIIUpgrade.exe"))
        Using form As frmMain = Show()
            Choose(form, "4", "radCN", "AVRStudio 4.19")
            form.btnUpgrade.PerformClick()
            Assert.Contains("error|can not find JtagIIUpgrade.exe", boxes.Shown)
        End Using
    End Sub

    <Theory>
    <InlineData("4", "AVRStudio 4.19", "JTAGICEmkII/jtagicemkii.dat")>
    <InlineData("6", "ATMELStudio 6.0.1996", "tools/JTAGICEmkII/jtagicemkii_fw.zip")>
    Public Sub Closing_AfterAnUpgrade_CancelKeepsTheChosenImageAndOKPutsTheStockOneBack(ByVal version As String, ByVal entry As String, ByVal installed As String)
        ' The relative path uses forward slashes; Path.Combine keeps them, and they are the
        ' directory separator where Mono runs these tests.
        Dim target As String = Path.Combine(StandInStudio.Lay(version, studio), installed)
        Dim stock As String = File.ReadAllText(target)
        Using form As frmMain = Show()
            Choose(form, version, "radCN", entry)
            form.btnUpgrade.PerformClick()
            ' Waits for the log so that the upgrade has finished before the exit box is answered.
            UtilityLog()
            ' Cancelling the exit box is expected to keep the form open with the chosen image
            ' still installed. OK then closes it, puts the stock image back and removes the .old
            ' file.
            boxes.Answer = DialogResult.Cancel
            form.Close()
            Assert.True(form.Visible)
            Assert.NotEqual(stock, File.ReadAllText(target))
            boxes.Answer = DialogResult.OK
            form.Close()
            Assert.Contains("Exit?|Make sure upgrade is done", boxes.Shown)
            Assert.Equal(stock, File.ReadAllText(target))
            Assert.False(File.Exists(target & ".old"))
        End Using
    End Sub
End Class

''' <summary>
''' Answers each message box shown on the thread that made it, so that no test blocks, and keeps
''' each as "caption|text".
''' </summary>
Friend NotInheritable Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>
    ''' A Windows Forms timer ticks on the thread that made it, including inside a modal box's own
    ''' message loop, so boxes are answered while PerformClick or Close is still blocked on them.
    ''' </summary>
    Private WithEvents poll As New Timer() With {.Interval = 20, .Enabled = True}

    Private Sub poll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles poll.Tick
        For Each box As Form In Application.OpenForms
            ' frmMain is shown modeless, so only a message box passes this check.
            If box.Modal Then
                ' Mono's message box keeps its text in this field.
                Shown.Add(box.Text & "|" & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                ' Setting DialogResult on a modal form closes it, which changes OpenForms. Exit
                ' For leaves the loop before it goes on, and any further box is caught on a later
                ' tick.
                box.DialogResult = Answer
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the timer so that it no longer answers boxes once the test is done.
        poll.Dispose()
    End Sub
End Class
