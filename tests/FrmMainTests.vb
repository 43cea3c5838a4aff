' Drives FrmMain as the program does: the form is shown, its buttons clicked and its status box read.
' Flip is the stand-in in stubs/Flip, the board's serial line the one of stubs/serial-line.sh, whose port
' and received bytes BOARD_PORT and BOARD_LOG name. The settings live in Application.UserAppDataRegistry,
' which the tests and the form share within one run.
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' Made absolute because the form writes FlipPath into its status lines, and the start test
    ''' compares them with this exact string plus \bin\batchisp.exe; the four steps up lead from the
    ''' test output folder to the stubs folder.
    ''' </summary>
    Private ReadOnly flip As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Flip"))
    ''' <summary>
    ''' A fresh random folder for each test, since xUnit builds a new instance of this class per
    ''' test; Dispose deletes it with everything the test wrote there.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly boardPort As String = Environment.GetEnvironmentVariable("BOARD_PORT")
    ''' <summary>
    ''' The form under test; Start closes the one before it and Dispose closes the last one.
    ''' </summary>
    Private form As FrmMain

    Public Sub New()
        Directory.CreateDirectory(work)
        ' Every saved value is removed so that a file, port or pre-string saved by an earlier
        ' test's form is not loaded by this test's form; tests that need a saved value set it
        ' before Start.
        For Each name As String In Application.UserAppDataRegistry.GetValueNames()
            Application.UserAppDataRegistry.DeleteValue(name)
        Next
        Application.UserAppDataRegistry.SetValue("FlipPath", flip)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        Directory.Delete(work, True)
    End Sub

    ''' <summary>
    ''' Replaces any earlier form with a new one; Show raises its Load, and DoEvents lets pending
    ''' messages run, so the status lines written while loading are there when the caller reads
    ''' TbStatus.
    ''' </summary>
    Private Sub Start()
        If form IsNot Nothing Then
            form.Close()
        End If
        form = New FrmMain
        form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Polls the status box for up to 30 seconds, pumping messages between polls so the form can
    ''' keep handling events and appending output; if the text never shows, the closing Assert fails
    ''' with the status text.
    ''' </summary>
    Private Sub WaitFor(ByVal text As String)
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until form.TbStatus.Text.Contains(text) OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.Contains(text, form.TbStatus.Text)
    End Sub

    ' Answers the next modal dialog: types the answer where its focus is, if any, and presses OK, or Cancel.
    Private Sub Answer(ByVal text As String, Optional ByVal ok As Boolean = True)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   ' The last opened form is taken as the dialog, so no other form
                                   ' may open between this call and the dialog.
                                   Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If text IsNot Nothing Then
                                       ' With Nothing the focused control is left as it is, which
                                       ' keeps a path already preset in the dialog.
                                       dialog.ActiveControl.Text = text
                                   End If
                                   If ok Then
                                       dialog.AcceptButton.PerformClick()
                                   Else
                                       dialog.CancelButton.PerformClick()
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ' 16 bytes at 0x0100
    Private Function WriteHex() As String
        Dim file As String = Path.Combine(work, "test.hex")
        IO.File.WriteAllText(file, ":10010000214601360121470136007EFE09D2190140" & vbLf & ":00000001FF" & vbLf)
        Return file
    End Function

    Private Sub Program(ByVal port As String)
        ' Cleared so that text from an earlier run cannot satisfy WaitFor.
        form.TbStatus.Clear()
        form.TbFile.Text = WriteHex()
        form.CombPort.Text = port
        form.BtProg.PerformClick()
        ' The button is already disabled when PerformClick returns, so programming goes on after
        ' the click and ends only when the form writes End programming.
        Assert.False(form.BtProg.Enabled)
        WaitFor("End programming")
        ' the output has come to its end before "End programming"
        Assert.InRange(form.TbStatus.Text.IndexOf("Starting application at 0x00000 after reset PASS"), 0, form.TbStatus.Text.IndexOf("End programming"))
        Assert.True(form.BtProg.Enabled)
    End Sub

    <Fact>
    Public Sub StartFindsFlipAndEnablesTheProgramButton()
        Start()
        Assert.Equal("XPLAINED GUI", form.Text)
        Assert.Contains("- Version: 1.0.2 - 07.06.2013", form.TbStatus.Text)
        Assert.Contains("- Search for COM Ports", form.TbStatus.Text)
        ' The form's text joins the paths with backslashes, so the expected text is built the same
        ' way rather than with Path.Combine.
        Assert.Contains("- ""batchisp.exe"" found at: " & flip & "\bin\batchisp.exe", form.TbStatus.Text)
        Assert.Contains("- ""ATxmega128A1.xml"" found at: " & flip & "\bin\PartDescriptionFiles\ATxmega128A1.xml", form.TbStatus.Text)
        Assert.True(form.BtProg.Enabled)
    End Sub

    <Fact>
    Public Sub StartWithoutFlipFilesSaysWhatIsMissing()
        Application.UserAppDataRegistry.SetValue("FlipPath", work)
        Start()
        Assert.Contains("- The ""batchisp.exe"" is not found in the Flip install directory.", form.TbStatus.Text)
        Assert.Contains("- ""ATxmega128A1.xml"" is missing, please copy it to " & work & "\bin\PartDescriptionFiles\", form.TbStatus.Text)
        ' A missing batchisp.exe makes the form save an empty FlipPath, while in the second half,
        ' where an empty batchisp.exe is found and only the part file is missing, the path is kept
        ' and the button still stays off.
        Assert.Equal("", Application.UserAppDataRegistry.GetValue("FlipPath"))
        Assert.False(form.BtProg.Enabled)

        ' batchisp.exe without the part file
        Directory.CreateDirectory(Path.Combine(work, "bin"))
        File.WriteAllText(Path.Combine(work, "bin/batchisp.exe"), "")
        Application.UserAppDataRegistry.SetValue("FlipPath", work)
        Start()
        Assert.Contains("- ""batchisp.exe"" found at: ", form.TbStatus.Text)
        Assert.Contains("- ""ATxmega128A1.xml"" is missing", form.TbStatus.Text)
        Assert.Equal(work, Application.UserAppDataRegistry.GetValue("FlipPath"))
        Assert.False(form.BtProg.Enabled)
    End Sub

    <Fact>
    Public Sub StartAsksForFlipAndSavesTheChoice()
        Application.UserAppDataRegistry.DeleteValue("FlipPath")
        ' Built without Start so that the folder browser's SelectedPath can be preset before Show;
        ' with no FlipPath saved the form asks for the folder while showing, so the answer is
        ' armed first and accepts the preset path unchanged.
        form = New FrmMain
        form.FolderBrowserDialog.SelectedPath = flip
        Answer(Nothing)
        form.Show()
        Application.DoEvents()
        Assert.Equal(flip, Application.UserAppDataRegistry.GetValue("FlipPath"))
        Assert.True(form.BtProg.Enabled)
    End Sub

    <Fact>
    Public Sub OpenPutsTheChosenFileIntoTheFileBox()
        Start()
        Dim hex As String = WriteHex()
        Answer(hex)
        form.BtOpen.PerformClick()
        Assert.Equal(hex, form.TbFile.Text)
        Assert.Contains("- Select: " & hex, form.TbStatus.Text)

        ' cancelling keeps the file that the settings brought back
        Application.UserAppDataRegistry.SetValue("File", hex)
        Start()
        Answer(Nothing, False)
        form.BtOpen.PerformClick()
        Assert.Equal(hex, form.TbFile.Text)
    End Sub

    <Fact>
    Public Sub UpdateListFindsTheBoardAndPreselectsTheSavedPort()
        Application.UserAppDataRegistry.SetValue("CPORT", boardPort)
        Start()
        Assert.True(form.CombPort.Items.Contains(boardPort))
        Assert.Contains("- found " & boardPort, form.TbStatus.Text)
        Assert.Equal(boardPort, form.CombPort.Text)

        ' a saved port that is gone is not preselected
        Application.UserAppDataRegistry.SetValue("CPORT", "/dev/ttyUSB99")
        ' Cleared first so that an empty box after Refresh shows that the gone port was not
        ' selected, not that an old selection stayed.
        form.CombPort.Text = ""
        form.BtRefresh.PerformClick()
        Assert.Equal("", form.CombPort.Text)
    End Sub

    <Fact>
    Public Sub PreStringCheckboxEnablesItsControls()
        Start()
        Dim controls As Control() = {form.TbString, form.CbCr, form.CbLf, form.CombBaud, form.NudWait}
        ' The five controls start disabled and follow the checkbox both ways at once, without any
        ' message pumping.
        Assert.All(controls, Sub(c) Assert.False(c.Enabled))
        form.CbPreString.Checked = True
        Assert.All(controls, Sub(c) Assert.True(c.Enabled))
        form.CbPreString.Checked = False
        Assert.All(controls, Sub(c) Assert.False(c.Enabled))
    End Sub

    <Fact>
    Public Sub ProgramButtonSaysWhatIsMissing()
        Start()
        form.TbFile.Text = Path.Combine(work, "none.hex")
        form.CombPort.Text = boardPort
        form.BtProg.PerformClick()
        ' EndsWith on the trimmed status makes sure each message is the newest line: a missing
        ' file with a port gives this one, no port as well the next, and an existing file without
        ' a port the last.
        Assert.EndsWith("- File doesn't exist.", form.TbStatus.Text.TrimEnd())
        form.CombPort.Text = ""
        form.BtProg.PerformClick()
        Assert.EndsWith("- Please select COM Port and choose an existing File.", form.TbStatus.Text.TrimEnd())
        form.TbFile.Text = WriteHex()
        form.BtProg.PerformClick()
        Assert.EndsWith("- Please select a COM Port!", form.TbStatus.Text.TrimEnd())
        Assert.True(form.BtProg.Enabled)
    End Sub

    <Fact>
    Public Sub ProgramRunsFlipOnTheHexFileAndSavesTheSettings()
        Start()
        ' This port does not exist, yet programming passes, because the batchisp stub only prints
        ' the port it is given.
        Program("/dev/ttyUSB99")
        Dim hex As String = WriteHex()
        Assert.Contains("Parsing HEX file " & hex & ": 16 bytes at 0x00100 - 0x0010F PASS", form.TbStatus.Text)
        Assert.Contains("Verifying 16 bytes at 0x00100 - 0x0010F PASS", form.TbStatus.Text)
        ' A finished run has already saved the file and the port, without the form being closed.
        Assert.Equal(hex, Application.UserAppDataRegistry.GetValue("File"))
        Assert.Equal("/dev/ttyUSB99", Application.UserAppDataRegistry.GetValue("CPORT"))
    End Sub

    <Fact>
    Public Sub PreStringReachesTheBoardAndTheSettingsComeBack()
        ' Opened with ReadWrite sharing because the serial-line script keeps writing the log;
        ' seeking to its end skips bytes received in earlier tests.
        Dim log As New FileStream(Environment.GetEnvironmentVariable("BOARD_LOG"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        log.Seek(0, SeekOrigin.End)
        Start()
        form.CbPreString.Checked = True
        form.TbString.Text = "boot"
        form.CbCr.Checked = True
        form.CbLf.Checked = True
        form.CombBaud.Text = "9600"
        form.NudWait.Value = 20
        Program(boardPort)
        ' The form reports the pre-string steps in this order, marking the CR and LF it appends as
        ' -CR- and -LF-.
        Assert.Contains("- Wait: 20 ms" & vbCrLf & "- Baud: 9600" & vbCrLf & "- Open: " & boardPort & vbCrLf & "- Write: boot -CR- -LF-" & vbCrLf & "- Close: " & boardPort, form.TbStatus.Text)
        Dim received As String = ""
        Dim deadline As Date = Now.AddSeconds(10)
        ' Six bytes are expected, boot plus CR and LF; each pass reads what arrived since the last
        ' one, because the reader moves the shared stream on, for at most ten seconds.
        Do Until received.Length >= 6 OrElse Now > deadline
            Threading.Thread.Sleep(10)
            received &= New StreamReader(log).ReadToEnd()
        Loop
        Assert.Equal("boot" & vbCr & vbLf, received)

        ' A new form must bring back every setting of the previous run, and the string box is
        ' enabled because the checkbox comes back checked.
        Start()
        Assert.True(form.CbPreString.Checked)
        Assert.True(form.TbString.Enabled)
        Assert.Equal("boot", form.TbString.Text)
        Assert.True(form.CbCr.Checked)
        Assert.True(form.CbLf.Checked)
        Assert.Equal("9600", form.CombBaud.Text)
        ' 20D is a Decimal, the type of NumericUpDown.Value, so both sides compare as the same
        ' type.
        Assert.Equal(20D, form.NudWait.Value)
        Assert.Equal(WriteHex(), form.TbFile.Text)
        Assert.Equal(boardPort, form.CombPort.Text)
    End Sub

    <Fact>
    Public Sub PreStringFailuresAreReportedAndProgrammingGoesOn()
        Start()
        form.CbPreString.Checked = True
        Program("/dev/ttyUSB99")
        ' With only the checkbox set the default 115200 baud is used; opening the missing port
        ' fails, yet programming still runs.
        Assert.Contains("- Baud: 115200" & vbCrLf & "- Failed to open: /dev/ttyUSB99 - ", form.TbStatus.Text)
        Assert.Contains("Programming 16 bytes at 0x00100 - 0x0010F PASS", form.TbStatus.Text)

        ' a baud rate that is no number
        form.CombBaud.Text = "fast"
        Program(boardPort)
        ' The open fails with the message of Visual Basic's string conversion, which cannot turn
        ' fast into a number.
        Assert.Contains("- Failed to open: " & boardPort & " - Conversion from string ""fast""", form.TbStatus.Text)

        ' a line that drops once it is open: the write error is told and the port closed again
        Dim port As String = Path.Combine(work, "port")
        ' socat makes a pseudo-terminal, reached through the link at port, whose output goes to
        ' /dev/null; the loop waits until the link exists before the form may open it.
        Dim line As Diagnostics.Process = Diagnostics.Process.Start("socat", "-u pty,raw,echo=0,link=" & port & " OPEN:/dev/null")
        Do Until File.Exists(port)
            Threading.Thread.Sleep(10)
        Loop
        ' As soon as the status shows the port opened, socat is killed and awaited, so the line is
        ' gone before the form writes the pre-string.
        AddHandler form.TbStatus.TextChanged, Sub()
                                                  If form.TbStatus.Text.EndsWith("- Open: " & port & vbCrLf) Then
                                                      line.Kill()
                                                      line.WaitForExit()
                                                  End If
                                              End Sub
        ' Emptied so that the open does not fail on fast as in the previous run.
        form.CombBaud.Text = ""
        form.TbString.Text = "boot"
        Program(port)
        Assert.Contains("- Open: " & port & vbCrLf & "- Write: boot" & vbCrLf & "- Failed to write: " & port & " - ", form.TbStatus.Text)
        ' After the failed write the form has closed the port again.
        Assert.False(form.SerialPort1.IsOpen)
    End Sub
End Class
