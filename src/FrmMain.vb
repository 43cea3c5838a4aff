' A Windows Forms front end that flashes a hex file onto a board over a serial port by running
' batchisp.exe as a child process. On load it restores the saved settings, lists the COM ports and
' looks for the tool's install folder, and it enables the program button only when both the
' executable and the part description file exist. A click saves the settings to the per-user
' application registry key. It can then send a trigger string over the serial port before it
' starts batchisp asynchronously. The tool's output lines and its exit come back on worker threads
' and are marshalled to the UI thread, and the exit re-enables the button.
Imports System.Text
Imports Microsoft.Win32

Public Class FrmMain
#Region "variable and function declaration"
    ' variables ----------------------------------------------------------------
    Private batchispPath As String = ""
    Private Shared programmingOutput As StringBuilder = Nothing

    ' delegates ----------------------------------------------------------------
    Private Delegate Sub EndProgrammingDelegate()
    ''' <summary>
    ''' Lets UpdateTextBox call itself again through Invoke with the text as its single argument.
    ''' </summary>
    Private Delegate Sub UpdateTextBoxDelegate(ByVal [Text] As String)
#End Region

#Region "start up routine"
    ''' <summary>
    ''' The order here matters: the settings are restored before the tool search, and the program
    ''' button stays disabled unless both required files are found.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim flippath As String = ""

        AddStatus("")
        AddStatus("XPLAINED GUI for Atmel XMEGA-1 XPLAINED")
        AddStatus("(c) Jane Doe - free to use!")
        AddStatus("Version: 1.0.2 - 07.06.2013")
        AddStatus("www.projectsite.example")
        AddStatus("")

        ' find available COM ports
        BtRefresh.PerformClick()

        ' read settings from registry
        If ReadFromRegistry("PreStrEn") = "True" Then
            ' The checkbox is set to the opposite value first so that CheckedChanged always fires
            ' and the dependent controls end up enabled or disabled to match, even when the stored
            ' value equals the designer default.
            CbPreString.Checked = False
            CbPreString.Checked = True
        Else
            CbPreString.Checked = True
            CbPreString.Checked = False
        End If
        TbString.Text = ReadFromRegistry("PreStr")
        If ReadFromRegistry("PreStrCr") = "True" Then
            CbCr.Checked = True
        Else
            CbCr.Checked = False
        End If
        If ReadFromRegistry("PreStrLf") = "True" Then
            CbLf.Checked = True
        Else
            CbLf.Checked = False
        End If
        TbFile.Text = ReadFromRegistry("File")
        CombBaud.Text = ReadFromRegistry("Baud")
        If ReadFromRegistry("Wait") <> "" Then
            ' A stored value that is not numeric makes CDec throw, because the registry holds it
            ' only as a string.
            NudWait.Value = CDec(ReadFromRegistry("Wait"))
        Else
            NudWait.Value = 0
        End If

        ' search for Flip
        If System.IO.Directory.Exists("C:\Program Files (x86)\Atmel") Then
            ' If several entries contain the text, the last one enumerated wins, because each
            ' match overwrites flippath.
            For Each folder As String In System.IO.Directory.GetFileSystemEntries("C:\Program Files (x86)\Atmel")
                If folder.Contains("Flip") = True Then
                    flippath = folder
                End If
            Next
        End If

        ' The 64-bit program folder is searched only when the x86 folder gave no match.
        If System.IO.Directory.Exists("C:\Program Files\Atmel") And flippath = "" Then
            For Each folder As String In System.IO.Directory.GetFileSystemEntries("C:\Program Files\Atmel")
                If folder.Contains("Flip") = True Then
                    flippath = folder
                End If
            Next
        End If

        ' search in registry
        If flippath = "" And ReadFromRegistry("FlipPath") <> "" Then
            ' The stored path is a fallback used only when neither program folder gave a match.
            flippath = ReadFromRegistry("FlipPath")
        End If

        'ask for directory
        If flippath = "" Then
            ' The chosen folder is saved so that later starts skip this dialog.
            FolderBrowserDialog.ShowDialog()
            flippath = FolderBrowserDialog.SelectedPath
            WriteToRegistry("FlipPath", flippath)
        End If
        If System.IO.File.Exists(flippath & "\bin\batchisp.exe") = True Then
            batchispPath = flippath & "\bin\batchisp.exe"
            AddStatus("""batchisp.exe"" found at: " & batchispPath)
        Else
            ' Clearing the stored path means the next start searches again or asks for the folder
            ' again.
            AddStatus("The ""batchisp.exe"" is not found in the Flip install directory. Plese reinstall Flip!")
            ' erase the registry entry
            WriteToRegistry("FlipPath", "")
        End If

        ' search for the device-file
        If System.IO.File.Exists(flippath & "\bin\PartDescriptionFiles\ATxmega128A1.xml") = True Then
            AddStatus("""ATxmega128A1.xml"" found at: " & flippath & "\bin\PartDescriptionFiles\ATxmega128A1.xml")

            ' check if everything is ok -> activate program-button
            If batchispPath <> "" Then
                ' Enabled only when both the executable and the part description file exist.
                ' Otherwise the button stays disabled for the whole session.
                BtProg.Enabled = True
            End If
        Else
            AddStatus("""ATxmega128A1.xml"" is missing, please copy it to " & flippath & "\bin\PartDescriptionFiles\")
        End If
    End Sub
#End Region

#Region "Programmer GUI"
    Private Sub BtRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtRefresh.Click
        ' Search for available COM ports
        Dim CPORT As String = ReadFromRegistry("CPORT")
        Dim ports As String() = System.IO.Ports.SerialPort.GetPortNames()
        CombPort.Items.Clear()

        AddStatus("Search for COM Ports")
        ' Names whose last character is not a digit are trimmed from the end, so "COM3x" is listed
        ' and logged as "COM3". The saved port is preselected when the trimmed name matches it.
        For Each Port In ports
            If IsNumeric(Microsoft.VisualBasic.Right(Port, 1)) Then
                CombPort.Items.Add(Port)
            Else
                Do While IsNumeric(Microsoft.VisualBasic.Right(Port, 1)) = False
                    Port = Microsoft.VisualBasic.Left(Port, Port.Length - 1)
                Loop
                CombPort.Items.Add(Port)
            End If
            AddStatus("found " & Port)
            If Port = CPORT Then
                CombPort.Text = CPORT
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moving the caret to the end keeps the newest status line in view after every append.
    ''' </summary>
    Private Sub TbStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TbStatus.TextChanged
        ' scroll down
        TbStatus.SelectionStart = TbStatus.TextLength
    End Sub

    Sub AddStatus(ByVal statustext As String)
        ' write text to status text-box.
        TbStatus.AppendText("- " & statustext & vbNewLine)
    End Sub

    Sub WriteToRegistry(ByVal name As String, ByVal value As String)
        Try
            Application.UserAppDataRegistry.SetValue(name, value)
        Catch ex As Exception
            AddStatus(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns String.Empty both when the value is missing and when reading fails, so callers
    ''' cannot tell an unset value from an error.
    ''' </summary>
    Function ReadFromRegistry(ByVal name As String) As String
        Dim registryValue As Object
        Try
            registryValue = Application.UserAppDataRegistry.GetValue(name)
            'if registry key does not exist then the value is nothing
            If registryValue IsNot Nothing Then
                Return CStr(registryValue)
            End If
            Return String.Empty
        Catch ex As Exception
            AddStatus(ex.Message)
            Return String.Empty
        End Try
    End Function

    Private Sub BtOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOpen.Click
        If OpenFileDialog.ShowDialog() = DialogResult.OK Then
            TbFile.Text = OpenFileDialog.FileName
            AddStatus("Select: " & OpenFileDialog.FileName)
        End If
    End Sub
#End Region

#Region "BtProg_Click - Programm"
    Private Sub BtProg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtProg.Click

        Dim command As String
        Dim preString As String
        Dim Process As System.Diagnostics.Process

        ' Both a readable file path and a chosen port are required. The else branch reports
        ' whichever one is missing.
        If System.IO.File.Exists(TbFile.Text) And CombPort.Text <> "" Then
            'disable the button
            BtProg.Enabled = False

            'Write the Registry
            WriteToRegistry("CPORT", CombPort.Text)
            If CbPreString.Checked = True Then
                WriteToRegistry("PreStrEn", "True")
            Else
                WriteToRegistry("PreStrEn", "False")
            End If
            WriteToRegistry("PreStr", TbString.Text)
            If CbCr.Checked = True Then
                WriteToRegistry("PreStrCr", "True")
            Else
                WriteToRegistry("PreStrCr", "False")
            End If
            If CbLf.Checked = True Then
                WriteToRegistry("PreStrLf", "True")
            Else
                WriteToRegistry("PreStrLf", "False")
            End If
            WriteToRegistry("File", TbFile.Text)
            WriteToRegistry("Baud", CombBaud.Text)
            ' The Decimal is converted implicitly to the String parameter, and the load code turns
            ' it back with CDec.
            WriteToRegistry("Wait", NudWait.Value)

            'create the trigger string:
            If CbPreString.Checked = True Then
                ' delay:
                AddStatus("Wait: " & NudWait.Value & " ms")
                ' Sleeps on the UI thread, so the form does not respond for the set number of
                ' milliseconds. Convert.ToInt32 rounds any fractional value.
                Threading.Thread.Sleep(Convert.ToInt32(NudWait.Value))
                ' Open COM
                Try
                    If CombBaud.Text <> "" Then
                        ' The text is converted implicitly to Integer. Non-numeric text throws
                        ' before Open, so the catch block reports it as "Failed to open".
                        SerialPort1.BaudRate = CombBaud.Text
                    Else
                        SerialPort1.BaudRate = 115200
                    End If
                    AddStatus("Baud: " & SerialPort1.BaudRate)
                    SerialPort1.PortName = CombPort.Text
                    SerialPort1.Open()
                    AddStatus("Open: " & CombPort.Text)

                    ' Builds the trigger string. For example, "boot" with CR and LF checked is
                    ' sent as "boot" followed by CR and LF, and the status line shows "- Write:
                    ' boot -CR- -LF-".
                    preString = TbString.Text
                    TbStatus.AppendText("- Write: " & preString)
                    If CbCr.Checked = True Then
                        preString = preString & vbCr
                        TbStatus.AppendText(" -CR-")
                    End If
                    If CbLf.Checked = True Then
                        preString = preString & vbLf
                        TbStatus.AppendText(" -LF-")
                    End If
                    TbStatus.AppendText(vbNewLine)
                    SerialPort1.Write(preString)
                    'close the serial port
                    SerialPort1.Close()
                    AddStatus("Close: " & CombPort.Text)
                Catch ex As Exception
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                        AddStatus("Failed to write: " & CombPort.Text & " - " & ex.Message)
                    Else
                        AddStatus("Failed to open: " & CombPort.Text & " - " & ex.Message)
                    End If
                End Try
            End If

            ' Programm:
            command = " -device ATXMEGA128A1 -hardware RS232 -baudrate 115200 -port " & CombPort.Text & _
    " -operation ONFAIL ABORT  ASSERT PASS  echo ""Load HEX file:"" Erase F BLANKCHECK MEMORY FLASH LOADBUFFER """ & _
    TbFile.Text & """ PROGRAM VERIFY START RESET 0 "
            ' The programmer's baud rate is fixed at 115200 in the arguments and does not depend
            ' on CombBaud, which applies only to the trigger string. The file path is quoted so
            ' that paths with spaces stay one argument.
            Process = New System.Diagnostics.Process
            Process.StartInfo.FileName = batchispPath
            Process.StartInfo.Arguments = command
            Process.StartInfo.UseShellExecute = False
            ' Redirection requires UseShellExecute = False. Without EnableRaisingEvents the Exited
            ' handler would never run, and the button would stay disabled.
            Process.StartInfo.RedirectStandardOutput = True
            Process.StartInfo.CreateNoWindow = True
            Process.EnableRaisingEvents = True

            ' Create a new StringBuilder. This is used to collect the output of the process
            programmingOutput = New StringBuilder

            ' Wire up the events
            AddHandler Process.Exited, AddressOf ProgrammingExitedHandler
            AddHandler Process.OutputDataReceived, AddressOf ProgrammingOutputHandler

            ' Start the process
            AddStatus("-------------------- Start programming --------------------")
            ' Start returns at once. The button is re-enabled later, from the Exited path, not
            ' here.
            Process.Start()

            ' Enable the reading of the output
            Process.BeginOutputReadLine()
        Else
            ' The three messages cover the combinations: the file exists but no port is chosen, a
            ' port is chosen but the file is missing, or both are missing.
            If System.IO.File.Exists(TbFile.Text) Then
                AddStatus("Please select a COM Port!")
            ElseIf CombPort.Text <> "" Then
                AddStatus("File doesn't exist.")
            Else
                AddStatus("Please select COM Port and choose an existing File.")
            End If
        End If
    End Sub

    Public Sub ProgrammingExitedHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Exited is raised on a worker thread, so the UI work is marshalled through
        ' EndProgramming. Exited can come before the last output lines: WaitForExit waits for them.
        CType(sender, System.Diagnostics.Process).WaitForExit()
        EndProgramming()
    End Sub

    ' invokes the function if it is not called from the main thread
    Private Sub EndProgramming()
        ' Invoke blocks the worker thread until the UI thread has run the call, so the end banner
        ' comes after the output lines already marshalled.
        If Me.InvokeRequired Then
            Dim d As New EndProgrammingDelegate(AddressOf EndProgramming) 'A new instance of the delegate created
            Me.Invoke(d) 'Re-call itself via .Invoke()
        Else
            AddStatus("-------------------- End programming --------------------")
            BtProg.Enabled = True
        End If
    End Sub

    Public Sub ProgrammingOutputHandler(ByVal sender As Object, ByVal outLine As DataReceivedEventArgs)
        ' When the output stream ends, Data is Nothing, which produces one empty line in the
        ' status box.
        UpdateTextBox(outLine.Data)
    End Sub

    ' invokes the function if it is not called from the main thread
    Private Sub UpdateTextBox(ByVal [Text] As String)
        If Me.InvokeRequired Then
            Dim d As New UpdateTextBoxDelegate(AddressOf UpdateTextBox)
            Me.Invoke(d, New Object() {[Text]})
        Else
            ' Written directly, without the "- " prefix that AddStatus adds, so tool output is
            ' easy to tell apart from the GUI's own status lines.
            TbStatus.AppendText([Text] & Environment.NewLine)
        End If
    End Sub
#End Region

    Private Sub CbPreString_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbPreString.CheckedChanged
        ' change properties of the stringelements, ask sto send a string
        If CbPreString.Checked = True Then
            ' The string, CR and LF options, the baud rate and the wait are used only when a
            ' trigger string is sent, so they are disabled together when it is off.
            TbString.Enabled = True
            CbCr.Enabled = True
            CbLf.Enabled = True
            CombBaud.Enabled = True
            NudWait.Enabled = True
        Else
            TbString.Enabled = False
            CbCr.Enabled = False
            CbLf.Enabled = False
            CombBaud.Enabled = False
            NudWait.Enabled = False
        End If
    End Sub
End Class
