Imports libMELNENO.MELNENO.Atmel

''' <summary>
''' The AVR programming wizard driven through its controls under Xvfb, with the programmer
''' stand-in (stubs/AvrIspMkII) on PATH and its chip in a temporary folder.
''' </summary>
Public Class AtmelWizardTests
    Implements IDisposable

    Private Shared ReadOnly msStubBin As String = Path.GetFullPath(Path.Combine( _
        Path.GetDirectoryName(GetType(AtmelWizardTests).Assembly.Location), "../../../../stubs/AvrIspMkII/bin"))
    Private ReadOnly msPath As String = Environment.GetEnvironmentVariable("PATH")
    Private ReadOnly mfrm As New frmAtmelWizard

    Public Sub New()
        Environment.SetEnvironmentVariable("PATH", msStubBin & Path.PathSeparator & msPath)
        ' DoEvents lets the messages queued by showing the form run before a test reads or clicks
        ' controls.
        mfrm.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mfrm.Dispose()
        ' This also undoes the test that replaces PATH with the temporary folder alone.
        Environment.SetEnvironmentVariable("PATH", msPath)
    End Sub

    ''' <summary>A chip in a new state folder, with the given state files (noprogrammer, nochip).</summary>
    Private Shared Function Chip(ByVal sSignature As String, ByVal sFuses As String, ParamArray sStates() As String) As String
        ' A GUID in "N" form gives 32 hex digits with no hyphens, so each call gets its own chip
        ' and no memory files are carried over from an earlier call.
        Dim sDir As String = Path.Combine(Path.GetTempPath, "avrchip" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "signature"), sSignature)
        File.WriteAllText(Path.Combine(sDir, "fuses"), sFuses)
        For Each sState As String In sStates
            File.WriteAllText(Path.Combine(sDir, sState), "")
        Next
        Environment.SetEnvironmentVariable("AVRISPMKII_CHIP", sDir)
        Return sDir
    End Function

    Private Function Ctl(Of T As Control)(ByVal sName As String) As T
        ' Searches nested panels too; indexing the first match throws if no control has that name.
        Return CType(mfrm.Controls.Find(sName, True)(0), T)
    End Function

    Private Sub Click(ByVal sButton As String)
        ' PerformClick runs the handler at once; DoEvents then drains what it queued.
        Ctl(Of Button)(sButton).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a file button and, in the open file dialog it shows, types the file and clicks Open.</summary>
    Private Sub ChooseFile(ByVal sButton As String, ByVal sFile As String)
        ' The timer is started before the click because the dialog is modal: Click does not return
        ' until the dialog closes, while the timer keeps ticking inside the dialog's message loop.
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     Dim frmDialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                     ' While the top open form is still the wizard, the dialog has
                                     ' not appeared yet, so the next tick tries again.
                                     If frmDialog Is mfrm Then Return
                                     ' Stopped before filling in the path so that one dialog is
                                     ' answered only once.
                                     tmr.Stop()
                                     frmDialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
                                     frmDialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                 End Sub
            tmr.Start()
            Click(sButton)
        End Using
    End Sub

    Private Function ReadSignature() As String
        ' Starting over puts every call on the start page, whatever page an earlier call left.
        Click("cmdStartOver")
        Click("cmdNext")
        Return Ctl(Of Label)("lblSigStatus").Text
    End Function

    ''' <summary>Program Device By Selecting Files with new files of the given contents; gives the status.</summary>
    Private Function ProgramByFiles(ByVal sHex As String, ByVal sEep As String) As String
        ' A fresh folder per call keeps the chosen files apart from the chip's folder and from
        ' other calls.
        Dim sDir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "new.hex"), sHex)
        File.WriteAllText(Path.Combine(sDir, "new.eep"), sEep)
        Click("cmdStartOver")
        Ctl(Of RadioButton)("optStartupProgramByFiles").Checked = True
        Click("cmdNext")
        ChooseFile("cmdProgFileFlash", Path.Combine(sDir, "new.hex"))
        ' Next stays off until both a flash and an EEPROM file are chosen.
        Assert.False(Ctl(Of Button)("cmdNext").Enabled)
        ChooseFile("cmdProgFileEeprom", Path.Combine(sDir, "new.eep"))
        Assert.True(Ctl(Of Button)("cmdNext").Enabled)
        Click("cmdNext")
        ' Program runs the whole sequence; its outcome is read from the status label.
        Click("cmdProgram")
        Return Ctl(Of Label)("lblProgStatus").Text
    End Function

    <Fact>
    Public Sub Wizard_OpensAndNavigates()
        Assert.NotNull(mfrm.Icon)
        Assert.NotNull(Ctl(Of Panel)("pnlTabs").BackgroundImage)
        Assert.True(Ctl(Of Panel)("pnlStartPage").Visible)
        Assert.False(Ctl(Of Button)("cmdPrev").Enabled)

        Ctl(Of RadioButton)("optStartupProgramByFiles").Checked = True
        Click("cmdNext")
        Assert.True(Ctl(Of Panel)("pnlProgFiles").Visible)
        Assert.False(Ctl(Of Panel)("pnlStartPage").Visible)
        Assert.False(Ctl(Of Button)("cmdNext").Enabled)
        Click("cmdPrev")
        Assert.True(Ctl(Of Panel)("pnlStartPage").Visible)

        ' The hidden option leads to the page that only allows going back.
        Ctl(Of RadioButton)("optStartupNone").Checked = True
        Click("cmdNext")
        Assert.True(Ctl(Of Panel)("pnlNoOption").Visible)
        Assert.False(Ctl(Of Button)("cmdNext").Enabled)
        Click("cmdStartOver")
        Assert.True(Ctl(Of Panel)("pnlStartPage").Visible)
        Assert.False(Ctl(Of Button)("cmdPrev").Enabled)

        ' Cancel hides the wizard rather than leaving it on screen.
        Click("cmdCancel")
        Assert.False(mfrm.Visible)
    End Sub

    <Fact>
    Public Sub ReadSignature_TellsTheLcdMicro()
        Chip("1E 95 03", "E2 D9 FF")
        Assert.Contains("This is the LCD micro.", ReadSignature())
        ' After a read, Prev is on, so the result page can go back.
        Assert.True(Ctl(Of Button)("cmdPrev").Enabled)
    End Sub

    <Fact>
    Public Sub ReadSignature_RfMicroAndWhyNot()
        Chip("1E 96 02", "E1 99 FD")
        Dim sStatus As String = ReadSignature()
        Assert.Contains("This is the RF micro.", sStatus)
        ' Guards against the status naming both micros.
        Assert.DoesNotContain("LCD", sStatus)

        Chip("1E 95 03", "E2 D9 FF", "noprogrammer")
        Assert.Contains("Programming hardware not found.", ReadSignature())
        Chip("1E 95 03", "E2 D9 FF", "nochip")
        Assert.Contains("Could not enter programming mode.", ReadSignature())
        ' No programmer tool on PATH at all.
        Chip("1E 95 03", "E2 D9 FF")
        Environment.SetEnvironmentVariable("PATH", Path.GetTempPath)
        Assert.Contains("Programming hardware not found.", ReadSignature())
    End Sub

    <Fact>
    Public Sub ProgramByFiles_ArchivesWritesAndVerifies()
        Dim sChip As String = Chip("1E 95 03", "E2 D9 FF")
        ' Seeded memories give the archive step something to read back.
        File.WriteAllText(Path.Combine(sChip, "flash.hex"), ":020000000C94DE" & vbCrLf & ":00000001FF" & vbCrLf)
        File.WriteAllText(Path.Combine(sChip, "eeprom.eep"), ":0100000055AA" & vbCrLf & ":00000001FF" & vbCrLf)
        Dim sArchive As String = Path.Combine(Path.GetDirectoryName(GetType(frmAtmelWizard).Assembly.Location), "Archive")
        ' Cleared so that each Single below finds exactly the file written by this run.
        If Directory.Exists(sArchive) Then Directory.Delete(sArchive, True)

        Dim sStatus As String = ProgramByFiles(":02000000AABB99" & vbCrLf & ":00000001FF" & vbCrLf, _
                                               ":0100000011EE" & vbCrLf & ":00000001FF" & vbCrLf)
        Assert.Contains("Process Completed.", sStatus)
        Assert.Contains("T : FusesVerified", sStatus)

        ' The archive holds what the chip held before, and its fuses.
        Assert.StartsWith(":020000000C94DE", File.ReadAllText(Directory.GetFiles(sArchive, "* RdFl.hex").Single))
        Assert.StartsWith(":0100000055AA", File.ReadAllText(Directory.GetFiles(sArchive, "* RdEp.eep").Single))
        Dim colFuses As Specialized.StringCollection = Serialization.Deserialize( _
            New Specialized.StringCollection, Directory.GetFiles(sArchive, "* Fuse.xml").Single)
        ' Fuses "E2 D9 FF" are archived in decimal: E2 is 226, D9 is 217, FF is 255.
        Assert.Equal(New String() {"226", "217", "255"}, colFuses.Cast(Of String).ToArray)

        ' The chip now holds the chosen files.
        Assert.StartsWith(":02000000AABB99", File.ReadAllText(Path.Combine(sChip, "flash.hex")))
        Assert.StartsWith(":0100000011EE", File.ReadAllText(Path.Combine(sChip, "eeprom.eep")))
    End Sub

    <Fact>
    Public Sub ProgramByFiles_FuseMismatchAfterWriting()
        ' A low fuse below &H10 must still archive (its two hex digits kept), then fail the fuse check.
        Dim sChip As String = Chip("1E 95 03", "0F D9 FF")
        Dim sStatus As String = ProgramByFiles(":02000000AABB99" & vbCrLf & ":00000001FF" & vbCrLf, ":00000001FF" & vbCrLf)
        Assert.Contains("Process Failed - fuse mismatch.", sStatus)
        Assert.Contains("F : FusesVerified", sStatus)
        Assert.StartsWith(":02000000AABB99", File.ReadAllText(Path.Combine(sChip, "flash.hex")))

        ' Program again, on a chip that does not answer: nothing past the archive runs.
        Chip("1E 95 03", "E2 D9 FF", "nochip")
        ' Program is clicked again on the same page; the archive read comes first and fails on the
        ' silent chip.
        Click("cmdProgram")
        Assert.Contains("Archiving failed - process stopped.", Ctl(Of Label)("lblProgStatus").Text)
        ' No "Erasing" shows that the steps after the archive never ran.
        Assert.DoesNotContain("Erasing", Ctl(Of Label)("lblProgStatus").Text)
    End Sub
End Class
