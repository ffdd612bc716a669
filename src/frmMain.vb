' Swaps a chosen device firmware file into an installed studio's tool folder, starts that studio's
' upgrade program, and puts the studio's own file back when the window closes. Control runs in a
' fixed order. A studio radio button reads the install folder from the registry and enables the
' variant radios. A variant radio fills the version combo with entries whose firmware files exist,
' and a combo selection maps the entry to a firmware file and enables the upgrade button, which
' renames, copies and launches. State is shared through the Installed flags, exitNeedConfirm, and
' two label texts: lblStudioVer holds the install folder and lblfwname the relative path of the
' chosen firmware file.
Imports Microsoft.Win32
Imports System.IO
''' <summary>
''' Each handler relies on fields and label texts set by an earlier handler, so controls are enabled
''' one stage at a time to force the order studio, variant, version, upgrade, close.
''' </summary>
Public Class frmMain
    'declare consts
    Const HKEY_CLASSES_ROOT = &H80000000
    ''' <summary>
    ''' These root handles mirror the Win32 registry root-key values; registry access below goes
    ''' through My.Computer.Registry and RegistryKey instead.
    ''' </summary>
    Const HKEY_CURRENT_USER = &H80000001
    Const HKEY_LOCAL_MACHINE = &H80000002
    Const HKEY_USERS = &H80000003
    Const HKEY_PERFORMANCE_DATA = &H80000004
    Const HKEY_CURRENT_CONFIG = &H80000005
    Const HKEY_DYN_DATA = &H80000006

    Const STANDARD_RIGHTS_ALL = &H1F0000
    Const READ_CONTROL = &H20000
    Const KEY_QUERY_VALUE = &H1
    Const KEY_SET_VALUE = &H2
    Const KEY_CREATE_LINK = &H20
    Const KEY_CREATE_SUB_KEY = &H4
    Const KEY_ENUMERATE_SUB_KEYS = &H8
    Const KEY_EVENT = &H1
    Const KEY_NOTIFY = &H10
    Const SYNCHRONIZE = &H100000
    Const STANDARD_RIGHTS_READ = (READ_CONTROL)
    Const STANDARD_RIGHTS_WRITE = (READ_CONTROL)

    Const REG_DWORD = 4
    Const REG_BINARY = 3
    Const REG_CREATED_NEW_KEY = &H1
    Const REG_NONE = 0
    Const REG_SZ = 1

    ''' <summary>
    ''' Worked value: &amp;H1F0000 Or &amp;H1 Or &amp;H2 Or &amp;H4 Or &amp;H8 Or &amp;H10 Or
    ''' &amp;H20 gives &amp;H1F003F, and clearing the &amp;H100000 bit leaves &amp;H0F003F.
    ''' </summary>
    Const KEY_ALL_ACCESS = (((STANDARD_RIGHTS_ALL) Or (KEY_QUERY_VALUE) Or (KEY_SET_VALUE) Or (KEY_CREATE_SUB_KEY) Or (KEY_ENUMERATE_SUB_KEYS) Or (KEY_NOTIFY) Or (KEY_CREATE_LINK)) And (Not SYNCHRONIZE))
    ''' <summary>
    ''' Worked value: &amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10 gives &amp;H20019; the
    ''' &amp;H100000 bit was never set, so the And Not leaves it unchanged.
    ''' </summary>
    Const KEY_READ = ((STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And (Not SYNCHRONIZE))
    ''' <summary>
    ''' Worked value: &amp;H20000 Or &amp;H2 Or &amp;H4 gives &amp;H20006.
    ''' </summary>
    Const KEY_WRITE = ((STANDARD_RIGHTS_WRITE Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY) And (Not SYNCHRONIZE))

    ''' <summary>
    ''' The &amp; suffix makes this one a Long literal, while the other error codes are plain
    ''' Integer literals.
    ''' </summary>
    Const ERROR_SUCCESS = 0&
    Const ERROR_BADDB = 1
    Const ERROR_BADKEY = 2
    Const ERROR_CANTOPEN = 3
    Const ERROR_CANTREAD = 4
    Const ERROR_CANTWRITE = 5
    Const ERROR_OUTOFMEMORY = 6
    Const ERROR_INVALID_PARAMETER = 7
    Const ERROR_ACCESS_DENIED = 8
    Const ERROR_INVALID_PARAMETERS = 87
    Const ERROR_NO_MORE_ITEMS = 259


    'file path
    Const picFilePathCNM As String = "firmware\mkiicn_m.jpg"
    ''' <summary>
    ''' Both picture paths, like every firmware path below, are relative and resolve against the
    ''' process's current directory, so the firmware folder must sit under the working directory for
    ''' any file check to succeed.
    ''' </summary>
    Const picFilePathLT2 As String = "firmware\mkiiltv2.jpg"


    'firmware code and file name
    'firmware 0426
    Const strCNv0426 = "Firmware version 0426 for mkII CN"
    ''' <summary>
    ''' Each description string pairs with the file-name constant that carries the same version
    ''' code; the selection handler writes the pair into lblFwInfo and lblfwname together.
    ''' </summary>
    Const strV2v0426 = "Firmware version 0426 for mkII Lite V2"
    'firmware 0525
    Const strCNv0525 = "Firmware version 0525 for mkII CN"
    Const strV2v0525 = "Firmware version 0525 for mkII Lite V2"
    'firmware 052C
    Const strCNv052C = "Firmware version 052C for mkII CN"
    Const strV2v052C = "Firmware version 052C for mkII Lite V2"
    'firmware 0602 
    Const strCNv0602 = "Firmware version 0602 for mkII CN"
    Const strV2v0602 = "Firmware version 0602 for mkII Lite V2"
    'firmware 0606 
    Const strCNv0606 = "Firmware version 0606 for mkII CN"
    Const strV2v0606 = "Firmware version 0606 for mkII Lite V2"
    'firmware 0607 
    Const strCNv0607 = "Firmware version 0607 for mkII CN"
    Const strV2v0607 = "Firmware version 0607 for mkII Lite V2"
    'firmware 0611
    Const strCNv0611 = "Firmware version 0611 for mkII CN"
    Const strV2v0611 = "Firmware version 0611 for mkII Lite V2"

    'firmware 0706
    Const strCNv0706 = "Firmware version 0706 for mkII CN"
    Const strV2v0706 = "Firmware version 0706 for mkII Lite V2"
    'firmware 070D
    Const strCNv070D = "Firmware version 070D for mkII CN"
    Const strV2v070D = "Firmware version 070D for mkII Lite V2"
    'firmware 070F
    Const strCNv070F = "Firmware version 070F for mkII CN"
    Const strV2v070F = "Firmware version 070F for mkII Lite V2"
    'firmware 0714
    Const strCNv0714 = "Firmware version 0714 for mkII CN"
    Const strV2v0714 = "Firmware version 0714 for mkII Lite V2"
    'firmware 0719 for CN only
    Const strCNv0719 = "Firmware version 0719 for mkII CN"
    'firmware 071D
    Const strCNv071D = "Firmware version 071D for mkII CN"
    'standalone test program for CN/mkII
    Const strIOtst = "standalone IO test firmware for CN/mkII"

    'firmware version code
    Const strIDEAVR_413 = "AVRStudio 4.13"
    ''' <summary>
    ''' These strings are both the text the combo shows and the keys the selection handler compares
    ''' against, so list and mapping stay in step as long as both sides use the constants rather
    ''' than literals.
    ''' </summary>
    Const strIDEAVR_414 = "AVRStudio 4.14"
    Const strIDEAVR_415 = "AVRStudio 4.15"
    Const strIDEAVR_416 = "AVRStudio 4.16"
    Const strIDEAVR_417 = "AVRStudio 4.17"
    Const strIDEAVR_418 = "AVRStudio 4.18"
    Const strIDEAVR_418_3 = "AVRStudio 4.18 SP3"
    Const strIDEAVR_419 = "AVRStudio 4.19"

    ''' <summary>
    ''' The version-5 and version-6 strings map only to the .zip firmware packages further down,
    ''' while the 4.x strings map to the .dat files.
    ''' </summary>
    Const strIDEAVR_500_0 = "AVRStudio 5.0 beta1"
    Const strIDEAVR_500_1 = "AVRStudio 5.0 beta2"
    Const strIDEAVR_500_2 = "AVRStudio 5.0.1163"
    Const strIDEAVR_500_240 = "AVRStudio 5.0.240"
    Const strIDEAVR_501_208 = "AVRStudio 5.1.208"
    Const strIDEAVR_600_1843 = "ATMELStudio 6.0.1843"
    Const strIDEAVR_600_1996 = "ATMELStudio 6.0.1996"

    ''' <summary>
    ''' The 32-bit studio strings appear only in the lists built when version 5 is not flagged, and
    ''' each reuses one of the 4.x .dat files.
    ''' </summary>
    Const strIDEAVR32_010 = "AVR32Studio 1.0"
    Const strIDEAVR32_020 = "AVR32Studio 2.0"
    Const strIDEAVR32_021 = "AVR32Studio 2.1"
    Const strIDEAVR32_022 = "AVR32Studio 2.2"
    Const strIDEAVR32_023 = "AVR32Studio 2.3"
    Const strIDEAVR32_024 = "AVR32Studio 2.4"
    Const strIDEAVR32_025 = "AVR32Studio 2.5"
    Const strIDEAVR32_026 = "AVR32Studio 2.6"
    Const strIDEAVR32_027 = "AVR32Studio 2.7"

    ''' <summary>
    ''' This entry maps to the same IO test file for both variants.
    ''' </summary>
    Const strIDE_Indepedent = "Standalone IO test firmware"


    'firmware file name
    Const strFWFname0426CN = "firmware\CN_V426.dat"
    ''' <summary>
    ''' The .dat files are copied over the version-4 studio's firmware .dat; the .zip files below
    ''' replace the version-5/6 package instead.
    ''' </summary>
    Const strFWFname0525CN = "firmware\CN_V525.dat"
    Const strFWFname052CCN = "firmware\CN_V52C.dat"
    Const strFWFname0602CN = "firmware\CN_V602.dat"
    Const strFWFname0606CN = "firmware\CN_V606.dat"
    Const strFWFname0607CN = "firmware\CN_V607.dat"
    Const strFWFname0611CN = "firmware\CN_V611.dat"

    Const strFWFname0426V2 = "firmware\V2_V426.dat"
    Const strFWFname0525V2 = "firmware\V2_V525.dat"
    Const strFWFname052CV2 = "firmware\V2_V52C.dat"
    Const strFWFname0602V2 = "firmware\V2_V602.dat"
    Const strFWFname0606V2 = "firmware\V2_V606.dat"
    Const strFWFname0607V2 = "firmware\V2_V607.dat"
    Const strFWFname0611V2 = "firmware\V2_V611.dat"

    ''' <summary>
    ''' Zip packages, used only when version 5 or 6 is flagged; the 0719 package exists only for CN.
    ''' </summary>
    Const strFWFname0706CN = "firmware\CN_V706.zip"
    Const strFWFname070DCN = "firmware\CN_V70D.zip"
    Const strFWFname070FCN = "firmware\CN_V70F.zip"
    Const strFWFname0714CN = "firmware\CN_V714.zip"
    Const strFWFname0719CN = "firmware\CN_V719.zip"
    Const strFWFname071DCN = "firmware\CN_V71D.zip"

    Const strFWFname0706V2 = "firmware\V2_V706.zip"
    Const strFWFname070DV2 = "firmware\V2_V70D.zip"
    Const strFWFname070FV2 = "firmware\V2_V70F.zip"
    Const strFWFname0714V2 = "firmware\V2_V714.zip"
    Const strFWFname071DV2 = "firmware\V2_V71D.zip"


    ''' <summary>
    ''' Shared by both variants, so the CN and V2 lists both test this single path.
    ''' </summary>
    Const strFWFnameIOtst = "firmware\IOtest.dat"

    'module vars
    Private exitNeedConfirm As Boolean
    Private fwIndex As Integer
    ''' <summary>
    ''' Each Installed flag records a successful registry read for that studio; the list, selection,
    ''' upgrade handlers all branch on them, and a failed read leaves them at their earlier values.
    ''' </summary>
    Private bStudio4Installed As Boolean
    Private bStudio5Installed As Boolean
    Private bStudio6Installed As Boolean
    ''' <summary>
    ''' Set False by the version-4 handler and True by the version-5 and version-6 handlers, and
    ''' read only in those two handlers' own conditions.
    ''' </summary>
    Private bForceStudio5 As Boolean
    ''' <summary>
    ''' The Selected flags follow the radio choice whether or not the registry read worked, unlike
    ''' the Installed flags.
    ''' </summary>
    Private bStudio4Selected As Boolean
    Private bStudio5Selected As Boolean
    Private bStudio6Selected As Boolean



    ''' <summary>
    ''' Runs on every close request, including Me.Close calls from other handlers. It prompts only
    ''' after an upgrade has started, and on OK restores each .old file over the copied firmware for
    ''' both the version-4 .dat and version-5/6 .zip layouts, whichever exists.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' While false, as on load or after an early failure, the form closes with no prompt and no
        ' restore.
        If Me.exitNeedConfirm Then
            ' Cancel sets e.Cancel, which keeps the form open and leaves the swapped-in firmware
            ' in place.
            If MessageBox.Show("Make sure upgrade is done", "Exit?", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            Else

                ' The .old file exists only if the upgrade button renamed the studio's file, so
                ' its presence is what marks a restore as due.
                If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat.old") Then
                    Try
                        ' The copied firmware must go first because File.Move throws when the
                        ' destination exists; if this delete fails, the move below fails as well
                        ' and both errors are shown.
                        File.Delete(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    Try
                        ' Renaming back leaves the studio with its own firmware file and no .old
                        ' file, so a later upgrade starts from the original.
                        File.Move(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat.old", Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat")

                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
                'Restore the fw fiilename " if flag exist

                If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old") Then
                    Try
                        File.Delete(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    Try
                        File.Move(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old", Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the first stage: only the studio radios are usable, while variant radios, version combo
    ''' and upgrade button stay disabled until later handlers enable them.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' My.Computer.Screen is the primary screen. For a 1920-pixel screen and a 600-pixel form,
        ' Left = (1920 - 600) / 2 = 660; the / yields a Double that is converted to the Integer
        ' property.
        Me.Left = (My.Computer.Screen.Bounds.Width - Me.Width) / 2
        Me.Top = (My.Computer.Screen.Bounds.Height - Me.Height) / 2

        Me.Text &= "-Dratavia"

        Me.MaximizeBox = False

        ' Cleared here so that an early close, such as after a failed registry lookup, skips the
        ' prompt and the restore.
        Me.exitNeedConfirm = False
        Me.fwIndex = 0

        radCN.Enabled = False
        radV2.Enabled = False
        ' Only the version-4 and version-5 flags are reset; the version-6 flag starts False as a
        ' field default.
        bStudio4Installed = False
        bStudio5Installed = False


        lblHost.Text = My.Computer.Info.OSFullName & " " & My.Computer.Info.OSVersion


        btnUpgrade.Enabled = False
        cmbFwSel.Enabled = False
        lblFwInfo.Visible = False

    End Sub

    ''' <summary>
    ''' Fills the version combo for the CN variant with one entry per studio version whose firmware
    ''' file exists, newest first, choosing blocks by the Installed flags. CheckedChanged fires on
    ''' both checking and unchecking, but the work is done only when checked.
    ''' </summary>
    Private Sub radCN_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radCN.CheckedChanged
        ' Counts the blocks that added entries, not the entries: a block that adds two or three
        ' strings raises it once. It is only compared with zero to decide whether to enable the
        ' combo.
        Dim cmbIndex As Integer = 0

        If radCN.Checked Then

            ' The combo is never cleared, so with the other variant disabled it can hold only this
            ' variant's entries.
            radV2.Enabled = False
            lblNote.Visible = False
            txtNote.Visible = False
            ' The picture is optional: a missing file shows an error, but the list is still built.
            If My.Computer.FileSystem.FileExists(picFilePathCNM) Then
                Me.pctmkII.ImageLocation = picFilePathCNM
                Me.pctmkII.SizeMode = PictureBoxSizeMode.StretchImage
                Me.pctmkII.Load()
            Else
                MessageBox.Show("no picture found", "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' Without this relative folder no entries are added, the combo stays disabled, and the
            ' upgrade button can never be enabled.
            If My.Computer.FileSystem.DirectoryExists("firmware") = False Then
                MessageBox.Show("Firmware not available")
            Else
                ' Version-6 pairs: file 071D backs strIDEAVR_600_1996 and file 0719 backs
                ' strIDEAVR_600_1843, matching the pairs in the selection handler.
                If bStudio6Installed = True Then
                    If My.Computer.FileSystem.FileExists(strFWFname071DCN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_600_1996)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0719CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_600_1843)
                        cmbIndex += 1
                    End If
                End If

                ' Version 5 pairs 0714, 070F, 070D and 0706 with 501_208, 500_240, 500_2 and
                ' 500_0. The version-5 and version-4 blocks are joined by ElseIf, while the
                ' version-6 block above is independent.
                If bStudio5Installed = True Then
                    If My.Computer.FileSystem.FileExists(strFWFname0714CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_501_208)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname070FCN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_240)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname070DCN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_2)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0706CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_0)
                        cmbIndex += 1
                    End If

                ElseIf bStudio4Installed = True Then
                    ' Only version 4 reaches this list, which holds the 4.x and 32-bit studio
                    ' entries that the mapping knows for it alone.
                    If My.Computer.FileSystem.FileExists(strFWFname0611CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_419)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0607CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_418_3)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0606CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_418)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0602CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_417)
                        cmbIndex += 1
                    End If
                    ' One firmware file backs two studio versions here, so both strings are added
                    ' but the counter rises once.
                    If My.Computer.FileSystem.FileExists(strFWFname052CCN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_416)
                        Me.cmbFwSel.Items.Add(strIDEAVR_415)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0525CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_414)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0426CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_413)
                        cmbIndex += 1
                    End If
                    ' The 32-bit entries reuse the 4.x files: 0607 backs 2.7 and 2.6, 0606 backs
                    ' 2.5 to 2.3, 0602 backs 2.2, 052C 2.1, 0525 2.0 and 0426 1.0.
                    If My.Computer.FileSystem.FileExists(strFWFname0607CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_027)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_026)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0606CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_025)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_024)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_023)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0602CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_022)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname052CCN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_021)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0525CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_020)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0426CN) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_010)
                        cmbIndex += 1
                    End If
                    ' The IO test entry is offered only in this version-4 list, and only when its
                    ' file exists.
                    If My.Computer.FileSystem.FileExists(strFWFnameIOtst) Then
                        Me.cmbFwSel.Items.Add(strIDE_Indepedent)
                        cmbIndex += 1
                    End If
                End If

                ' With no matching file the combo stays disabled and the group title unchanged, so
                ' no selection and no upgrade can follow.
                If cmbIndex > 0 Then
                    Me.cmbFwSel.Enabled = True
                    Me.grpFwSel.Text = "Please select firmware version"
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Same list building for the V2 variant with the V2 file names. There is no version-6 block,
    ''' and the version-6 studio handler disables this radio; every state other than version 5
    ''' flagged takes the else branch, which does not test the version-4 flag.
    ''' </summary>
    Private Sub radV2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radV2.CheckedChanged
        Dim cmbIndex As Integer = 0

        If radV2.Checked Then
            radCN.Enabled = False
            lblNote.Visible = False
            txtNote.Visible = False

            If My.Computer.FileSystem.FileExists(picFilePathLT2) Then
                Me.pctmkII.ImageLocation = picFilePathLT2
                Me.pctmkII.SizeMode = PictureBoxSizeMode.StretchImage
                Me.pctmkII.Load()
            Else
                MessageBox.Show("no picture found", "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If



            If My.Computer.FileSystem.DirectoryExists("firmware") = False Then
                MessageBox.Show("Firmware not available")
            Else
                ' Version-5 V2 pairs mirror the CN ones: 0714, 070F, 070D and 0706 with 501_208,
                ' 500_240, 500_2 and 500_0.
                If bStudio5Installed = True Then
                    If My.Computer.FileSystem.FileExists(strFWFname0714V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_501_208)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname070FV2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_240)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname070DV2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_2)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0706V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_500_0)
                        cmbIndex += 1
                    End If

                Else
                    ' The 4.x and 32-bit entries below follow the same file-to-version pairing as
                    ' the CN list, including the two-string 052C block and the three-string 0606
                    ' block.
                    If My.Computer.FileSystem.FileExists(strFWFname0611V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_419)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0607V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_418_3)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0606V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_418)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0602V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_417)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname052CV2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_416)
                        Me.cmbFwSel.Items.Add(strIDEAVR_415)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0525V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_414)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0426V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR_413)
                        cmbIndex += 1
                    End If
                    ' The second test of 0607 adds the 32-bit entries after all 4.x entries, so
                    ' the combo lists 4.x versions first even though they share files.
                    If My.Computer.FileSystem.FileExists(strFWFname0607V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_027)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_026)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0606V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_025)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_024)
                        Me.cmbFwSel.Items.Add(strIDEAVR32_023)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0602V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_022)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname052CV2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_021)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0525V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_020)
                        cmbIndex += 1
                    End If
                    If My.Computer.FileSystem.FileExists(strFWFname0426V2) Then
                        Me.cmbFwSel.Items.Add(strIDEAVR32_010)
                        cmbIndex += 1
                    End If
                    ' As in the CN list, the IO test entry needs its file to exist and raises the
                    ' counter once.
                    If My.Computer.FileSystem.FileExists(strFWFnameIOtst) Then
                        Me.cmbFwSel.Items.Add(strIDE_Indepedent)
                        cmbIndex += 1
                    End If
                End If

                ' Enables the combo only if at least one block above found its file.
                If cmbIndex > 0 Then
                    Me.cmbFwSel.Enabled = True
                    Me.grpFwSel.Text = "Please select firmware version"
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps the chosen combo text back to a description and a relative firmware path in lblFwInfo
    ''' and lblfwname, which the upgrade button reads. Matching uses exact, case-sensitive Equals
    ''' against the same constants the list handlers added. If no pair matches, the description is
    ''' the combo text itself and lblfwname keeps whatever it held before.
    ''' </summary>
    Private Sub cmbFwSel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFwSel.SelectedIndexChanged
        Dim cmbIndex As Integer = cmbFwSel.SelectedIndex

        'default setting
        lblFwInfo.Text = cmbFwSel.Text


        'set FW algo
        'mkII CN
        If Me.radCN.Checked = True Then

            'AVRStudio 6
            If bStudio6Installed = True Then
                ' Worked case: CN with version 6 and entry strIDEAVR_600_1843 gives description
                ' strCNv0719 and path firmware\CN_V719.zip.
                If cmbFwSel.Text.Equals(strIDEAVR_600_1843) Then
                    lblFwInfo.Text = strCNv0719
                    lblfwname.Text = strFWFname0719CN
                End If

                If cmbFwSel.Text.Equals(strIDEAVR_600_1996) Then
                    lblFwInfo.Text = strCNv071D
                    lblfwname.Text = strFWFname071DCN
                End If


            End If

            'AVRStudio 5
            If bStudio5Installed = True Then
                ' The CN tests for versions 6, 5 and 4 are separate If blocks, not ElseIf; a
                ' successful studio read leaves at most one Installed flag set, so only one block
                ' can match.
                If cmbFwSel.Text.Equals(strIDEAVR_500_0) Then
                    lblFwInfo.Text = strCNv0706
                    lblfwname.Text = strFWFname0706CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_500_2) Then
                    lblFwInfo.Text = strCNv070D
                    lblfwname.Text = strFWFname070DCN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_500_240) Then
                    lblFwInfo.Text = strCNv070F
                    lblfwname.Text = strFWFname070FCN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_501_208) Then
                    lblFwInfo.Text = strCNv0714
                    lblfwname.Text = strFWFname0714CN
                End If

            End If

            'AVRStudio 4
            If bStudio4Installed = True Then

                If cmbFwSel.Text.Equals(strIDE_Indepedent) Then
                    lblFwInfo.Text = strIOtst
                    lblfwname.Text = strFWFnameIOtst
                End If

                If cmbFwSel.Text.Equals(strIDEAVR_419) Then
                    lblFwInfo.Text = strCNv0611
                    lblfwname.Text = strFWFname0611CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_418_3) Then
                    lblFwInfo.Text = strCNv0607
                    lblfwname.Text = strFWFname0607CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_418) Then
                    lblFwInfo.Text = strCNv0606
                    lblfwname.Text = strFWFname0606CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_417) Then
                    lblFwInfo.Text = strCNv0602
                    lblfwname.Text = strFWFname0602CN
                End If
                ' Two 4.x entries share one firmware: strIDEAVR_416 here and strIDEAVR_415 below
                ' both select file 052C, mirroring the two strings the list handler adds for it.
                If cmbFwSel.Text.Equals(strIDEAVR_416) Then
                    lblFwInfo.Text = strCNv052C
                    lblfwname.Text = strFWFname052CCN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_415) Then
                    lblFwInfo.Text = strCNv052C
                    lblfwname.Text = strFWFname052CCN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_414) Then
                    lblFwInfo.Text = strCNv0525
                    lblfwname.Text = strFWFname0525CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_413) Then
                    lblFwInfo.Text = strCNv0426
                    lblfwname.Text = strFWFname0426CN
                End If
                'AVR 32studio
                If cmbFwSel.Text.Equals(strIDEAVR32_027) Then
                    lblFwInfo.Text = strCNv0607
                    lblfwname.Text = strFWFname0607CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_026) Then
                    lblFwInfo.Text = strCNv0607
                    lblfwname.Text = strFWFname0607CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_025) Then
                    lblFwInfo.Text = strCNv0606
                    lblfwname.Text = strFWFname0606CN
                End If
                ' Worked case: CN, version 4, entry strIDEAVR32_024 matches only this test and
                ' gives strCNv0606 with firmware\CN_V606.dat, the same file selected by
                ' strIDEAVR_418.
                If cmbFwSel.Text.Equals(strIDEAVR32_024) Then
                    lblFwInfo.Text = strCNv0606
                    lblfwname.Text = strFWFname0606CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_023) Then
                    lblFwInfo.Text = strCNv0606
                    lblfwname.Text = strFWFname0606CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_022) Then
                    lblFwInfo.Text = strCNv0602
                    lblfwname.Text = strFWFname0602CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_021) Then
                    lblFwInfo.Text = strCNv052C
                    lblfwname.Text = strFWFname052CCN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_020) Then
                    lblFwInfo.Text = strCNv0525
                    lblfwname.Text = strFWFname0525CN
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_010) Then
                    lblFwInfo.Text = strCNv0426
                    lblfwname.Text = strFWFname0426CN
                End If

            End If
        End If

        'mkII V2
        If Me.radV2.Checked = True Then
            'AVRStudio 5
            If bStudio5Installed = True Then
                ' Version-5 V2 pairs; the V2 mapping has no version-6 section, matching the V2
                ' list.
                If cmbFwSel.Text.Equals(strIDEAVR_500_0) Then
                    lblFwInfo.Text = strV2v0706
                    lblfwname.Text = strFWFname0706V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_500_2) Then
                    lblFwInfo.Text = strV2v070D
                    lblfwname.Text = strFWFname070DV2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_500_240) Then
                    lblFwInfo.Text = strV2v070F
                    lblfwname.Text = strFWFname070FV2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_501_208) Then
                    lblFwInfo.Text = strV2v0714
                    lblfwname.Text = strFWFname0714V2
                End If

            Else
                ' Reached in every state other than version 5 flagged, mirroring the else branch
                ' of the V2 list handler.
                If cmbFwSel.Text.Equals(strIDE_Indepedent) Then
                    lblFwInfo.Text = strIOtst
                    lblfwname.Text = strFWFnameIOtst
                End If

                If cmbFwSel.Text.Equals(strIDEAVR_419) Then
                    lblFwInfo.Text = strV2v0611
                    lblfwname.Text = strFWFname0611V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_418_3) Then
                    lblFwInfo.Text = strV2v0607
                    lblfwname.Text = strFWFname0607V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_418) Then
                    lblFwInfo.Text = strV2v0606
                    lblfwname.Text = strFWFname0606V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_417) Then
                    lblFwInfo.Text = strV2v0602
                    lblfwname.Text = strFWFname0602V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_416) Then
                    lblFwInfo.Text = strV2v052C
                    lblfwname.Text = strFWFname052CV2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_415) Then
                    lblFwInfo.Text = strV2v052C
                    lblfwname.Text = strFWFname052CV2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_414) Then
                    lblFwInfo.Text = strV2v0525
                    lblfwname.Text = strFWFname0525V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR_413) Then
                    lblFwInfo.Text = strV2v0426
                    lblfwname.Text = strFWFname0426V2
                End If
                'AVR 32studio
                If cmbFwSel.Text.Equals(strIDEAVR32_027) Then
                    lblFwInfo.Text = strV2v0607
                    lblfwname.Text = strFWFname0607V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_026) Then
                    lblFwInfo.Text = strV2v0607
                    lblfwname.Text = strFWFname0607V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_025) Then
                    lblFwInfo.Text = strV2v0606
                    lblfwname.Text = strFWFname0606V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_024) Then
                    lblFwInfo.Text = strV2v0606
                    lblfwname.Text = strFWFname0606V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_023) Then
                    lblFwInfo.Text = strV2v0606
                    lblfwname.Text = strFWFname0606V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_022) Then
                    lblFwInfo.Text = strV2v0602
                    lblfwname.Text = strFWFname0602V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_021) Then
                    lblFwInfo.Text = strV2v052C
                    lblfwname.Text = strFWFname052CV2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_020) Then
                    lblFwInfo.Text = strV2v0525
                    lblfwname.Text = strFWFname0525V2
                End If
                If cmbFwSel.Text.Equals(strIDEAVR32_010) Then
                    lblFwInfo.Text = strV2v0426
                    lblfwname.Text = strFWFname0426V2
                End If

            End If
        End If

        ' Every selection recolors and shows the label, even when it only repeats the combo text.
        lblFwInfo.ForeColor = Color.Purple

        ' The button is enabled on any selection, whether or not a mapping matched, until an
        ' upgrade has started.
        btnUpgrade.Enabled = Not exitNeedConfirm
        lblFwInfo.Visible = True
    End Sub

    ''' <summary>
    ''' Performs the swap for the flagged studio: moves the current firmware file aside as .old,
    ''' copies the chosen file into its place under the folder in lblStudioVer, and starts that
    ''' studio's upgrade program. A failed step shows a message box without stopping later steps,
    ''' and at the end exitNeedConfirm is set so that closing restores the .old file.
    ''' </summary>
    Private Sub btnUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpgrade.Click
        ' Used by whichever of the version-6 or version-5 blocks runs; the version-4 block calls
        ' the shared Process.Start instead.
        Dim procAvrToolsUpgrade As New System.Diagnostics.Process

        'AVRStudio 6
        If bStudio6Installed = True Then
            ' Without the upgrade program the form closes at once; exitNeedConfirm is still false
            ' and nothing has been renamed yet, so no prompt or restore is needed.
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\extensions\Application\AVRToolsUpgrade.exe") = False Then
                MessageBox.Show("No upgrade tool found", "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Exit Sub
            Else

            End If

            ' An .old left from an earlier run is deleted first because File.Move below throws if
            ' its destination exists.
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old") Then
                Try
                    File.Delete(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip") Then
                Try
                    ' The .bak is written only when absent, so it keeps the first copy ever taken
                    ' and is never overwritten, unlike .old, which the closing handler consumes.
                    If Not My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.bak") Then
                        File.Copy(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip", Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.bak")

                    End If

                    ' Moving rather than copying frees the zip name, which File.Copy below needs
                    ' because it does not overwrite an existing file.
                    File.Move(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip", Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old")

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If



            If My.Computer.FileSystem.DirectoryExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII") Then
                Try
                    ' lblfwname holds a relative path read against the current directory; if the
                    ' earlier rename failed, the zip still exists and this copy throws, leaving
                    ' the studio's file in place.
                    File.Copy(Me.lblfwname.Text, Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip")

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            Try

                ' Process.Start returns once the program is launched; this handler does not wait
                ' for the upgrade to finish.
                procAvrToolsUpgrade.StartInfo.FileName = Me.lblStudioVer.Text & "\extensions\Application\AVRToolsUpgrade.exe"
                procAvrToolsUpgrade.Start()
                'start AVRToolsUpgrade
            Catch ex As Exception
                MessageBox.Show(ex.Message, "RPC error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If


        ' Same sequence as the version-6 block, since both studios share the relative layout under
        ' their install folder. The studio handlers leave only one of these flags set, so only one
        ' of the two blocks runs.
        If bStudio5Installed = True Then
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\extensions\Application\AVRToolsUpgrade.exe") = False Then
                MessageBox.Show("No upgrade tool found", "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Exit Sub
            Else

            End If

            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old") Then
                Try
                    File.Delete(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip") Then
                Try
                    If Not My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.bak") Then
                        File.Copy(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip", Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.bak")

                    End If

                    File.Move(Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip", Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip.old")

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If

            If My.Computer.FileSystem.DirectoryExists(Me.lblStudioVer.Text & "\tools\JTAGICEmkII") Then
                Try
                    File.Copy(Me.lblfwname.Text, Me.lblStudioVer.Text & "\tools\JTAGICEmkII\jtagicemkii_fw.zip")

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If



            Try

                procAvrToolsUpgrade.StartInfo.FileName = Me.lblStudioVer.Text & "\extensions\Application\AVRToolsUpgrade.exe"
                procAvrToolsUpgrade.Start()
                'start AVRToolsUpgrade
            Catch ex As Exception
                MessageBox.Show(ex.Message, "RPC error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If

        ' The version-4 layout keeps a .dat file under the install folder and makes no .bak copy;
        ' .dat.old is deleted before the rename for the same File.Move reason.
        If bStudio4Installed = True Then
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat.old") Then
                Try
                    File.Delete(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat.old")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat") Then
                Try
                    File.Move(Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat", Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat.old")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If


            If My.Computer.FileSystem.DirectoryExists(Me.lblStudioVer.Text & "\JTAGICEmkII") Then
                Try
                    ' If the rename above failed, the .dat still exists and this copy throws, so
                    ' the studio keeps its own file.
                    File.Copy(Me.lblfwname.Text, Me.lblStudioVer.Text & "\JTAGICEmkII\jtagicemkii.dat")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            ' A missing version-4 upgrade program is only reported, after the firmware swap has
            ' already been made.
            If My.Computer.FileSystem.FileExists(Me.lblStudioVer.Text & "\JTAGICEmkII\JtagIIUpgrade.exe") Then
                Try
                    System.Diagnostics.Process.Start(Me.lblStudioVer.Text & "\JTAGICEmkII\JtagIIUpgrade.exe")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try


            Else
                MessageBox.Show("can not find JtagIIUpgrade.exe", "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If


        ' Set even when steps above failed, so closing still offers the restore; the selection
        ' handler enables the button only while this flag is false, so it stays disabled for the
        ' rest of the session.
        Me.exitNeedConfirm = True
        Me.btnUpgrade.Enabled = False
    End Sub

    ''' <summary>
    ''' Locks in version 4: disables the other studio radios, enables both variants, and finds the
    ''' install folder, first from the machine-wide AVRToolsPath value and otherwise by trimming the
    ''' per-user assembler include path.
    ''' </summary>
    Private Sub rbstudio4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbstudio4.CheckedChanged


        rbstudio5.Enabled = False
        rbstudio6.Enabled = False

        radCN.Enabled = True
        radV2.Enabled = True

        'fw 4
        bStudio4Selected = True
        bStudio5Selected = False
        bStudio6Selected = False


        MessageBox.Show("Different version of AVRStudio need different FW", "AVRStudio Version", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Dim regkeyAVR4Host As RegistryKey
        Dim regkeyAVR4User As RegistryKey
        regkeyAVR4Host = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\ATMEL\AVRStudio4")
        regkeyAVR4User = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AVRTools\AVRStudio4")


        Dim studio4Idx As Long
        Dim nErrIdx As Long = 0
        bForceStudio5 = False

        ' The studio counts as present if either key exists. When both are missing the form is
        ' asked to close, but Close does not end this handler, so the lines after it still run.
        If regkeyAVR4Host Is Nothing And regkeyAVR4User Is Nothing Then
            MessageBox.Show("AVRStudio4 is not installed", "not installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lblStudioVer.Text = "AVRStudio4 not installed"
            bStudio4Installed = False
            Me.Close()
            nErrIdx = 3
        Else
            Try
                ' Any failure, including a missing key that makes OpenSubKey return Nothing and
                ' the following call throw, sets nErrIdx to 1 so the per-user fallback is tried.
                lblStudioVer.Text = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\ATMEL\AVRTools").GetValue("AVRToolsPath").ToString
                bStudio4Installed = True
            Catch ex As Exception
                nErrIdx = 1

            End Try

            If nErrIdx = 1 Then
                Try
                    lblStudioVer.Text = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AVRTools\Assembler").GetValue("IncludePath").ToString
                    ' InStr is 1-based and returns 0 when not found. For include path
                    ' C:\Tools\AvrAssembler\Appnotes the match is at 10, and Substring(0, 9) keeps
                    ' C:\Tools\, the folder above the assembler.
                    studio4Idx = InStr(1, lblStudioVer.Text, "AvrAssembler")
                    If studio4Idx = 0 Then
                        MessageBox.Show("Can not parse AVRStusio Path", "Internal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Close()
                    Else

                        lblStudioVer.Text = lblStudioVer.Text.Substring(0, studio4Idx - 1)
                        bStudio4Installed = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("AVRTools not valid in registry", "not installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()

                End Try

                My.Computer.Registry.CurrentUser.Close()
            End If

            My.Computer.Registry.LocalMachine.Close()
        End If
        If regkeyAVR4Host IsNot Nothing Then regkeyAVR4Host.Close()
        If regkeyAVR4User IsNot Nothing Then regkeyAVR4User.Close()

    End Sub

    ''' <summary>
    ''' Locks in version 5, enables both variants, and reads the install folder from the per-user
    ''' InstallDir value. The Installed flags change only if that read succeeds; otherwise they keep
    ''' their earlier values and the CN list stays empty.
    ''' </summary>
    Private Sub rbstudio5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbstudio5.CheckedChanged


        rbstudio6.Enabled = False
        rbstudio4.Enabled = False


        radCN.Enabled = True
        radV2.Enabled = True

        'fw 5.1.208 
        bStudio4Selected = False
        bStudio5Selected = True
        bStudio6Selected = False


        MessageBox.Show("Different version of AVRStudio need different FW", "AVRStudio Version", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Dim regkeyAVR5User As RegistryKey
        regkeyAVR5User = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AvrStudio51\5.1_Config")

        Dim studio5Idx As Long
        ' studio5Idx and bForceStudio5 are both set just above, so the outer condition is always
        ' true and only the key test decides.
        studio5Idx = 3
        bForceStudio5 = True

        If studio5Idx = 3 Or bForceStudio5 = True Then
            ' OpenSubKey returns Nothing for a missing key; the form is then asked to close and
            ' this handler runs on to its end.
            If regkeyAVR5User Is Nothing Then
                MessageBox.Show("AVRStuido5.1 is not installed", "not installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            Else
                Try
                    ' The key is opened again by path; a missing InstallDir value makes GetValue
                    ' return Nothing, so ToString throws and the Catch reports it.
                    lblStudioVer.Text = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AvrStudio51\5.1_Config\").GetValue("InstallDir").ToString
                    bStudio6Installed = False
                    bStudio5Installed = True
                    bStudio4Installed = False

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "read regitrykey error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                My.Computer.Registry.CurrentUser.Close()
                regkeyAVR5User.Close()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Locks in version 6 the same way as version 5, but enables only the CN variant, since neither
    ''' the V2 list nor the V2 mapping has version-6 entries.
    ''' </summary>
    Private Sub rbstudio6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbstudio6.CheckedChanged
        rbstudio5.Enabled = False
        rbstudio4.Enabled = False


        radCN.Enabled = True
        radV2.Enabled = False

        bStudio4Selected = False
        bStudio5Selected = False
        bStudio6Selected = True


        MessageBox.Show("Different version of AVRStudio need different FW", "AVRStudio Version", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Dim regkeyAVR6User As RegistryKey
        regkeyAVR6User = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AtmelStudio\6.0_Config")

        Dim studio6Idx As Long
        studio6Idx = 3
        ' As in the version-5 handler, studio6Idx is set to 3 just above, so the outer test always
        ' passes and only the key lookup decides.
        bForceStudio5 = True


        If studio6Idx = 3 Or bForceStudio5 = True Then
            If regkeyAVR6User Is Nothing Then
                MessageBox.Show("ATMELStuido6.0 is not installed", "not installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            Else
                Try

                    lblStudioVer.Text = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\ATMEL\AtmelStudio\6.0_Config\").GetValue("InstallDir").ToString
                    ' A successful read leaves version 6 as the only flag set, and the list,
                    ' selection and upgrade handlers each test the version-6 flag first.
                    bStudio6Installed = True
                    bStudio5Installed = False
                    bStudio4Installed = False

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "read regitrykey error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                My.Computer.Registry.CurrentUser.Close()
                regkeyAVR6User.Close()
            End If
        End If
    End Sub


End Class
