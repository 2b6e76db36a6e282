Imports libMELNENO.MELNENO.Atmel.AvrIspMkII

Namespace Atmel
Public Class frmAtmelWizard
    ''' <summary>
    ''' Values run 0 to 4 in declaration order. ModifyTab and miTAB_HIGH depend on this order.
    ''' </summary>
    Private Enum TabPages
        StartPage       'Run through a quick Q or 2 about what they want to do?
        NoOption        'Tells the user that the hidden option does nothing; Next stays off
        CheckSignature  'Check the signature of the micro, and state if RF or LCD micro...
        ProgramByFile   'Select files to program the micro... | maybe change some fuses...
        ProgramDevice   'Shows status of progress
    End Enum

    Private Const miTAB_LOW As Integer = 0
    ''' <summary>
    ''' This must stay equal to the last page in TabPages, or ModifyTab will reject valid pages.
    ''' </summary>
    Private Const miTAB_HIGH As Integer = TabPages.ProgramDevice

    ''' <summary>
    ''' mTabLast is the page PrevTab returns to for pages without a fixed previous page.
    ''' </summary>
    Private mTab As TabPages = TabPages.StartPage
    Private mTabLast As TabPages = TabPages.StartPage

    Private WithEvents CAtmel As New clsAvrIspMkIIProcess
    Private CAtmelCmd As New clsAvrIspMkIICommand

    Public Delegate Sub delStatus(ByVal lblIn As Label, _
                                  ByVal sStatus As String, _
                                  ByVal bAppend As Boolean)

#Region "Form Handlers"
    Private Sub frmAtmelWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Size is set before PositionTabs, which then fits every page to 497x225 inside this
            ' window.
            Me.Size = New Size(497, 266)
            PositionTabs()
            StartOver()

            ' The pages now overlap the button strip. Bringing it to the front keeps the buttons
            ' clickable.
            cmdCancel.BringToFront()
            cmdNext.BringToFront()
            cmdPrev.BringToFront()
            cmdStartOver.BringToFront()
            btnpnlNavButtons.BringToFront()
        Catch
        End Try
    End Sub

    Private Sub cmdStartOver_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStartOver.Click
        'Move To [ Startup Page ]
        StartOver()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        NextTab()
    End Sub

    Private Sub cmdPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        PrevTab()
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdProgFileFlash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProgFileFlash.Click
        'File Select HEX FILE
        SelectProgFile("Hex Files (.hex)|*.hex", lblProgFileFlash)

        'Enable next if files were selected
        cmdNext.Enabled = ProgFilesSelected()
    End Sub

    Private Sub cmdProgFileEeprom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProgFileEeprom.Click
        'File Select EEPROM FILE
        SelectProgFile("Eeprom Files (.eep)|*.eep", lblProgFileEeprom)

        'Enable next if files were selected
        cmdNext.Enabled = ProgFilesSelected()
    End Sub

    Private Sub cmdProgram_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProgram.Click
        'START PROGRAMMING DEVICE, GO TO FINAL SCREEN
        InitProgramDevice()
    End Sub
#End Region

#Region "Tab Handlers"
#Region "Wizard Control"
    ''' <summary>
    ''' Both fields are reset first, so after ChangeTab mTabLast is StartPage and not the page
    ''' being left.
    ''' </summary>
    Private Sub StartOver()
        mTab = TabPages.StartPage
        mTabLast = TabPages.StartPage
        ChangeTab(TabPages.StartPage)
    End Sub

    ''' <summary>
    ''' ProgramByFile always goes back to StartPage and ProgramDevice goes back to ProgramByFile.
    ''' NoOption and CheckSignature go back to the page they came from.
    ''' </summary>
    Private Sub PrevTab()
        Select Case mTab
            Case TabPages.ProgramByFile
                'USER CHOSE TO CHOOSE FILES, BUT CHANGED THEIR MIND AND ISNT GONNA PROGRAM
                ChangeTab(TabPages.StartPage)
            Case TabPages.ProgramDevice
                'USER CHOOSE TO PROGRAM BY FILES
                ChangeTab(TabPages.ProgramByFile)
            Case Else
                'DEFAULT TO LAST TAB
                ChangeTab(mTabLast)
        End Select
    End Sub

    Private Sub NextTab()
        Select Case mTab
            Case TabPages.StartPage
                ' optStartupNone is hidden in the designer. If no option is checked, Next does
                ' nothing.
                If optStartupNone.Checked Then
                    ChangeTab(TabPages.NoOption)
                ElseIf optStartupSig.Checked Then
                    ChangeTab(TabPages.CheckSignature)
                ElseIf optStartupProgramByFiles.Checked Then
                    'GO TO PAGE WHERE PEOPLE SELECT FILES TO PROGRAM
                    ChangeTab(TabPages.ProgramByFile)
                End If
            Case TabPages.ProgramByFile
                'USER SELECTED THE FILES TO PROGRAM, GO TO PROGRAM CONFIRMATION
                With CAtmel
                    .FileFlash = lblProgFileFlash.Text
                    .FileEeprom = lblProgFileEeprom.Text
                End With

                ChangeTab(TabPages.ProgramDevice)
        End Select
    End Sub

    'Increments or decrements the current page by 1
    Private Sub ModifyTab(ByVal bIncrement As Boolean)
        Try
            ' The result is mTab - 1, or mTab + 1 when incrementing. From ProgramByFile (3) it
            ' gives 2 or 4. Anything outside 0 to 4 is ignored.
            Dim iAdjust As Integer = mTab - 1
            If bIncrement Then iAdjust += 2
            Select Case iAdjust
                Case miTAB_LOW To miTAB_HIGH
                    ChangeTab(CType(iAdjust, TabPages))
                Case Else
                    'INVALID RANGE
            End Select
        Catch : End Try
    End Sub

    'Changes the current visible tab to this current page
    Private Sub ChangeTab(ByVal InTab As TabPages)
        Try
            Select Case InTab
                ' Values not listed here leave the current page and navigation unchanged.
                Case TabPages.StartPage, TabPages.NoOption, TabPages.CheckSignature, _
                        TabPages.ProgramByFile, TabPages.ProgramDevice
                    'Save current page for "PrevTab"
                    mTabLast = mTab
                    mTab = InTab

                    'Set Navigation Properties
                    cmdPrev.Enabled = Not (InTab = TabPages.StartPage)
                    ' These are defaults. The page-specific cases below may override Next.
                    cmdNext.Enabled = Not (InTab = TabPages.ProgramDevice)

                    'Hide all tabs, show this one...
                    HideTabs()
                    Dim pnlChange As Panel = PageToPanel(InTab)
                    If Not pnlChange Is Nothing Then
                        pnlChange.Visible = True

                        'ADD ANY INITIAL CODE HERE FOR WHEN THE PAGE CHANGES
                        Select Case InTab
                            Case TabPages.NoOption
                                'DISABLE NEXT SO NOT ALLOWED TO GO FORWARD
                                cmdNext.Enabled = False
                            Case TabPages.CheckSignature
                                ' The signature check runs synchronously on page entry, with
                                ' navigation disabled until it finishes.
                                InitCheckSig()
                            Case TabPages.ProgramByFile
                                'ENABLE NEXT IF FILES WERE SELECTED
                                cmdNext.Enabled = ProgFilesSelected()
                            Case TabPages.ProgramDevice
                                ' The status is cleared on every entry, so output from an earlier
                                ' run does not carry over.
                                lblProgStatus.Text = ""
                        End Select
                    End If
                Case Else
                    'INVALID TAB SELECTED
            End Select
        Catch : End Try
    End Sub

    'Hide all windows
    Private Sub HideTabs()
        Try
            ' Every child of pnlTabs whose name starts with "pnl" is treated as a page.
            ' btnpnlNavButtons starts with "btn" and stays visible. New pages must follow this
            ' naming.
            For Each ctlPage As Control In pnlTabs.Controls
                'If its a tabpanel, hide it and let the main page determine what should go next.
                'Check for first 3 letters
                Select Case Mid(ctlPage.Name, 1, 3)
                    Case "pnl"
                        ctlPage.Visible = False
                End Select
            Next
        Catch : End Try
    End Sub

    'Moves every page to the top-left, resizing it to the size of the panel
    Private Sub PositionTabs()
        Try
            ' The same "pnl" prefix rule applies here. All pages stack at the origin and are
            ' anchored on all sides, so they resize with the form.
            For Each ctlPage As Control In pnlTabs.Controls
                'Determine if it is a tab panel to work with. Otherwise, dont touch the control.
                'Check for first 3 letters
                Select Case Mid(ctlPage.Name, 1, 3)
                    Case "pnl"
                        ctlPage.Location = New Point(0, 0)
                        ctlPage.Size = New Size(497, 225)
                        ctlPage.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or _
                                         AnchorStyles.Top Or AnchorStyles.Right
                End Select
            Next
        Catch : End Try
    End Sub

    Private Function PageToPanel(ByVal InTab As TabPages) As Panel
        Dim pnlReturn As Panel = Nothing
        Select Case InTab
            Case TabPages.StartPage
                pnlReturn = pnlStartPage
            Case TabPages.NoOption
                pnlReturn = pnlNoOption
            Case TabPages.CheckSignature
                pnlReturn = pnlCheckSig
            Case TabPages.ProgramByFile
                pnlReturn = pnlProgFiles
            Case TabPages.ProgramDevice
                pnlReturn = pnlProgram
        End Select

        Return pnlReturn
    End Function
#End Region

    Private Sub InitCheckSig()
        Try
            EnableNavButtons(False)

            'Perform signature check...
            SetStatusLabel(lblSigStatus, "Performing check - please wait...")

            ' Each operation builds a new command object. DisplayKnownErrors and the feedback list
            ' read whichever command was sent last.
            CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.ReadSignature)
            CAtmel.SendCommand(CAtmelCmd)
            SetStatusLabel(lblSigStatus, "")
            With CAtmelCmd
                If .KnownFeedback(KnownFeedbackTypes.SignatureRead) Then
                    'GOT INFORMATION ABOUT WHAT WE ARE CONNECTED TO
                    Dim enMicro As DeviceTypes = GetDeviceTypeFromSignature(.ReadSignatureBytes)

                    'SAID WHAT MICRO WE ARE CONNECTED TO...
                    If IsDeviceType(enMicro, DeviceTypes.LcdMicro) Then lblSigStatus.Text &= "This is the LCD micro." & vbNewLine
                    If IsDeviceType(enMicro, DeviceTypes.RfMicro) Then lblSigStatus.Text &= "This is the RF micro." & vbNewLine
                Else
                    'UH OH...
                    DisplayKnownErrors(lblSigStatus)
                End If
            End With
        Catch
        Finally
            ' Navigation is re-enabled even when the check throws.
            EnableNavButtons(True)
        End Try
    End Sub

    Private Sub InitProgramDevice()
        Try
            EnableNavButtons(False)
            ' cmdProgram sits outside btnpnlNavButtons and has to be disabled on its own.
            cmdProgram.Enabled = False


            'Check the Device...
            SetStatusLabel(lblProgStatus, "Running device checks - please wait...")

            'Archive Device (if fail, stop)
            'If supposed to archive and it fails, dont program the chip. something is wrong
            Dim bCheck As Boolean = InitArchiveCurrent()

            SetStatusLabel(lblProgStatus, "Device checks complete.", True)

            Dim sStatus As String
            ' Order matters: archive, then erase, then flash, then eeprom, then fuse check.
            ' AndAlso skips the eeprom write if the flash write fails, and an archive failure
            ' stops before anything is erased.
            If Not bCheck Then
                SetStatusLabel(lblProgStatus, "Archiving failed - process stopped.", True)
            ElseIf InitEraseDevice() Then 'Erase Device
                'Erased the device
                If (InitWriteDevice(MemoryTypes.Flash) AndAlso InitWriteDevice(MemoryTypes.Eeprom)) Then 'Program Device
                    'PROGRAMMED THE DEVICE!
                    If InitVerifyFuses() Then 'Verified FUSES
                        sStatus = "Process Completed."
                    Else 'Show Programming problem... except maybe not fuses...
                        sStatus = "Process Failed - fuse mismatch."
                    End If
                Else
                    sStatus = "Process Failed."
                End If
                SetStatusLabel(lblProgStatus, "", True)
                SetStatusLabel(lblProgStatus, sStatus, True)
            Else
                SetStatusLabel(lblProgStatus, "Process Failed - could not erase device.", True)
            End If
            SetStatusLabel(lblProgStatus, "", True)

            'DISPLAY FEEDBACK STATS...
            With CAtmelCmd.KnownFeedback
                ' Each Init step replaces CAtmelCmd, so these flags come only from the last
                ' command sent, not from the whole run.
                For Each objKey As KnownFeedbackTypes In .Keys
                    SetStatusLabel(lblProgStatus, _
                                   If(.Item(objKey), "T", "F") & " : " & _
                                   objKey.ToString, True)
                Next
            End With
        Catch ex As Exception
        Finally
            EnableNavButtons(True)
            cmdProgram.Enabled = True
        End Try
    End Sub

    Private Function InitArchiveCurrent() As Boolean
        Dim bReturn As Boolean = False
        Dim sArchivePath As String = My.Application.Info.DirectoryPath & "\Archive"
        If Not IO.Directory.Exists(sArchivePath) Then IO.Directory.CreateDirectory(sArchivePath)


        '[ GENERALPATH ]\Archive\[ DATETIME ] RdFl.hex
        '[ GENERALPATH ]\Archive\[ DATETIME ] RdEp.eep
        '[ GENERALPATH ]\Archive\[ DATETIME ] Fuse.xml
        Dim sTime As String = MELNENO.Shares.DateString(True, " ")
        Dim sArchiveFlash As String = sArchivePath & "\" & sTime & " RdFl.hex"
        Dim sArchiveEeprom As String = sArchivePath & "\" & sTime & " RdEp.eep"
        Dim sArchiveFuse As String = sArchivePath & "\" & sTime & " Fuse.xml"

        ' Reads go to fixed names first. They are renamed to the timestamped archive names only
        ' after every verify step passes.
        CAtmel.FileFlashOutput = sArchivePath & "\RdFl.hex"
        CAtmel.FileEepromOutput = sArchivePath & "\RdEp.eep"

        'READ FLASH
        If InitReadDevice(MemoryTypes.Flash) AndAlso InitReadDevice(MemoryTypes.Eeprom) Then
            'READ EEPROM
            'VERIFY THE DEVICE (FLASH, EEPROM)
            'READ FUSES
            'VERIFY FUSES
            Dim sStoreFlash As String = CAtmel.FileFlash
            Dim sStoreEeprom As String = CAtmel.FileEeprom
            Try
                ' The input files are pointed at the files just read, so the verify checks the
                ' chip against its own dump. The Finally block restores the chosen files before
                ' erase and write use them.
                CAtmel.FileFlash = CAtmel.FileFlashOutput
                CAtmel.FileEeprom = CAtmel.FileEepromOutput
                If InitVerifyDevice(MemoryTypes.Flash) _
                        AndAlso InitVerifyDevice(MemoryTypes.Eeprom) Then     'Verify Device
                    If InitReadFuses(True, sArchiveFuse) Then 'Read Fuses

                        ' Fuse settings are saved here and restored in Finally, so the later fuse
                        ' check in InitProgramDevice compares against the configured values, not
                        ' the ones just read.
                        Dim iStoredFuse As Integer = CAtmel.FuseBytes
                        Dim iStoredExtFuse As Integer = CAtmel.ExtendedFuseByte
                        Try
                            ' The fuse word is built as high byte ReadFuses(1) followed by low
                            ' byte ReadFuses(0), joined as hex text. For example &HD9 and &HE2
                            ' give "&HD9E2", which is 55778.
                            CAtmel.FuseBytes = _
                                  CInt("&H" & Hex(CAtmelCmd.ReadFuses(1)) & Hex(CAtmelCmd.ReadFuses(0)).PadLeft(2, "0"c))
                            CAtmel.ExtendedFuseByte = CAtmelCmd.ReadFuses(2)
                            bReturn = InitVerifyFuses() ' verify fuses
                        Catch ex As Exception
                            ' After the rethrow the Finally still runs. InitProgramDevice then
                            ' catches the exception and re-enables the buttons.
                            Throw
                        Finally
                            CAtmel.FuseBytes = iStoredFuse
                            CAtmel.ExtendedFuseByte = iStoredExtFuse
                        End Try
                    Else
                        'Read Fuse Failed
                        SetStatusLabel(lblProgStatus, "", True)
                        SetStatusLabel(lblProgStatus, "Fuse Read Failed.", True)
                    End If
                Else
                    'Verify Device Failed
                    SetStatusLabel(lblProgStatus, "", True)
                    SetStatusLabel(lblProgStatus, "Archive Verification Failed.", True)
                End If
            Catch ex As Exception
                Throw
            Finally
                CAtmel.FileFlash = sStoreFlash
                CAtmel.FileEeprom = sStoreEeprom
            End Try
        Else
            SetStatusLabel(lblProgStatus, "", True)
            SetStatusLabel(lblProgStatus, "Read Failed.", True)
        End If

        ' A failed rename is ignored and bReturn stays True, so programming still goes ahead.
        If bReturn Then
            Try
                'Verified all the files, so save the flash/eeprom data
                System.IO.File.Move(CAtmel.FileFlashOutput, sArchiveFlash)
                System.IO.File.Move(CAtmel.FileEepromOutput, sArchiveEeprom)
            Catch
            End Try
        End If
        ' After a good archive this clears the whole status label, including the archive progress
        ' lines and the opening message, so later appends start from empty text. After a failure
        ' the label keeps the message that tells which step failed.
        If bReturn Then lblProgStatus.Text = ""

        Return bReturn
    End Function

    Private Function InitReadDevice(ByVal MemType As MemoryTypes) As Boolean
        Dim bReturn As Boolean = False
        SetStatusLabel(lblProgStatus, _
                       String.Format("Reading {0} - please wait...", _
                                      MemType.ToString), _
                       True)
        CAtmel.MemoryMode = MemType
        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.ReadDevice)
        CAtmel.SendCommand(CAtmelCmd)
        With CAtmelCmd.KnownFeedback
            Select Case MemType
                Case MemoryTypes.Flash
                    ' A read counts only if the device was read and the output file was written.
                    bReturn = (.Item(KnownFeedbackTypes.FlashRead) AndAlso _
                                .Item(KnownFeedbackTypes.FlashOutputFileWritten))
                Case MemoryTypes.Eeprom
                    bReturn = (.Item(KnownFeedbackTypes.EepromRead) AndAlso _
                                .Item(KnownFeedbackTypes.EepromOutputFileWritten))
                Case Else
            End Select
        End With
        SetStatusLabel(lblProgStatus, "Read complete.", True)
        Return bReturn
    End Function

    Private Function InitVerifyDevice(ByVal MemType As MemoryTypes) As Boolean
        Dim bReturn As Boolean = False

        SetStatusLabel(lblProgStatus, _
                       String.Format("Verifying {0} - please wait...", _
                                     MemType.ToString), _
                       True)

        CAtmel.MemoryMode = MemType
        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.VerifyDevice)
        CAtmel.SendCommand(CAtmelCmd)

        Select Case MemType
            Case MemoryTypes.Flash
                bReturn = CAtmelCmd.KnownFeedback(KnownFeedbackTypes.FlashVerified)
            Case MemoryTypes.Eeprom
                bReturn = CAtmelCmd.KnownFeedback(KnownFeedbackTypes.EepromVerified)
            Case Else
        End Select

        SetStatusLabel(lblProgStatus, "Verify complete.", True)

        Return bReturn
    End Function

    Private Function InitReadFuses(ByVal bArchiveInfo As Boolean, _
                                   Optional ByVal sSavePath As String = Nothing) As Boolean
        Dim bReturn As Boolean = False

        SetStatusLabel(lblProgStatus, _
                       "Reading fuse information - please wait...", _
                       True)

        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.ReadFuses)
        CAtmel.SendCommand(CAtmelCmd)

        bReturn = CAtmelCmd.AllFusesWereRead

        SetStatusLabel(lblProgStatus, "Read complete.", True)

        If bArchiveInfo Then SaveFuseInfo(sSavePath)

        Return bReturn
    End Function

    Private Function InitVerifyFuses() As Boolean
        Dim bReturn As Boolean = False

        SetStatusLabel(lblProgStatus, _
                       "Verifying fuses - please wait...", _
                       True)

        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.VerifyFuses)
        CAtmel.SendCommand(CAtmelCmd)

        bReturn = CAtmelCmd.KnownFeedback(KnownFeedbackTypes.FusesVerified)

        SetStatusLabel(lblProgStatus, "Verify complete.", True)

        Return bReturn
    End Function

    Private Function InitWriteDevice(ByVal MemType As MemoryTypes) As Boolean
        Dim bReturn As Boolean = False

        SetStatusLabel(lblProgStatus, _
                       String.Format("Writing {0} - please wait...", _
                                     MemType.ToString), _
                       True)

        CAtmel.MemoryMode = MemType
        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.WriteAndVerifyDevice)
        CAtmel.SendCommand(CAtmelCmd)

        With CAtmelCmd.KnownFeedback
            Select Case MemType
                Case MemoryTypes.Flash
                    ' A write counts only if the write and its verify both succeeded.
                    bReturn = (.Item(KnownFeedbackTypes.FlashWritten) AndAlso _
                                .Item(KnownFeedbackTypes.FlashVerified))
                Case MemoryTypes.Eeprom
                    bReturn = (.Item(KnownFeedbackTypes.EepromWritten) AndAlso _
                                .Item(KnownFeedbackTypes.EepromVerified))
            End Select
        End With
        SetStatusLabel(lblProgStatus, "Write complete.", True)

        Return bReturn
    End Function

    Private Function InitEraseDevice() As Boolean
        Dim bReturn As Boolean = False

        SetStatusLabel(lblProgStatus, _
                       "Erasing - please wait...", _
                       True)

        CAtmelCmd = New clsAvrIspMkIICommand(AvrIspMkIICommands.EraseDevice)
        CAtmel.SendCommand(CAtmelCmd)

        bReturn = CAtmelCmd.KnownFeedback(KnownFeedbackTypes.Erased)

        SetStatusLabel(lblProgStatus, "Erase complete.", True)

        Return bReturn
    End Function


    Private Function SaveFuseInfo(ByVal sPath As String) As Boolean
        Dim bReturn As Boolean = False
        Try
            ' A path of Nothing or "" skips saving and returns False.
            If Len(sPath) > 0 Then
                Dim fuseCollection As New Specialized.StringCollection
                With CAtmelCmd
                    ' Fuse indexes 0 to 2 are the same bytes combined in InitArchiveCurrent.
                    For i As Integer = 0 To 2
                        fuseCollection.Add(.ReadFuses(i).ToString)
                    Next
                End With

                'Save the file...
                Serialization.Serialize(Of Specialized.StringCollection)(fuseCollection, sPath)

                bReturn = True
            End If
        Catch ex As Exception
        End Try
        Return bReturn
    End Function

    Private Sub DisplayKnownErrors(ByVal lblIn As Label)
        With CAtmelCmd.KnownFeedback
            If .Item(KnownFeedbackTypes.AvrIspNotFound) Then 'Device is not responding
                lblIn.Text &= "Programming hardware not found." & vbNewLine
            ElseIf .Item(KnownFeedbackTypes.NoDeviceSpecified) Then 'Internal software issue
                lblIn.Text &= "Internal error, command not properly formed, code 2." & vbNewLine
            ElseIf .Item(KnownFeedbackTypes.CouldNotEnterProgramMode) Then
                lblIn.Text &= "Could not enter programming mode." & vbNewLine & vbNewLine & _
                                "Please check connections and try again..." & vbNewLine
            Else
                lblIn.Text &= "Reason for this error is unknown." & vbNewLine
            End If
        End With
    End Sub

    Private Function ProgFilesSelected() As Boolean
        ' Both a flash file and an eeprom file are required before Next is enabled.
        Return (FileSelected(lblProgFileEeprom) AndAlso FileSelected(lblProgFileFlash))
    End Function
    Private Function FileSelected(ByVal lblFile As Label) As Boolean
        ' "..." is the designer placeholder and means no file was chosen.
        Return (Len(lblFile.Text) > 0 AndAlso lblFile.Text <> "...")
    End Function
    Private Sub SelectProgFile(ByVal sFilter As String, ByVal lblFile As Label)
        Try
            With dlgOpen
                .Filter = sFilter
                'Try to open a file selection dialog
                ' If the dialog is cancelled, the earlier selection is kept.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    'They selected a file, so add the label
                    lblFile.Text = .FileName
                End If
            End With
        Catch : End Try
    End Sub

    Private Sub EnableNavButtons(ByVal bEnable As Boolean)
        Try
            btnpnlNavButtons.Enabled = bEnable
        Catch : End Try
    End Sub

    Private Sub SetStatusLabel(ByVal lblIn As Label, _
                               ByVal sStatus As String, _
                               Optional ByVal bAppend As Boolean = False)
        Try
            ' Calls from another thread are marshalled through delStatus, whose signature must
            ' match this method.
            If lblIn.InvokeRequired Then
                Dim d As New delStatus(AddressOf SetStatusLabel)
                Me.Invoke(d, New Object() {lblIn, sStatus, bAppend})
            Else
                If bAppend Then
                    ' Appending always puts a newline before the text, so an empty status adds a
                    ' blank line.
                    lblIn.Text &= vbNewLine & sStatus
                Else
                    lblIn.Text = sStatus
                End If
                ' DoEvents lets the label repaint during long synchronous commands. The nav panel
                ' and Program button are disabled around those runs, so clicks handled here cannot
                ' start them again.
                Application.DoEvents()
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region


End Class
End Namespace
