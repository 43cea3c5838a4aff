' Stand-in for Atmel Flip's batchisp.exe, the command-line programmer that FrmMain.BtProg_Click starts.
' It takes the arguments that its caller passes and no others. The board is a device and is not rebuilt:
' its flash is an array in memory, sized from the part description in PartDescriptionFiles beside this
' program, and is gone when the program ends. The Intel HEX file is read, checked and programmed for real.
Module Batchisp
    Private flash As Byte()
    Private buffer As Byte()
    Private loaded As Boolean()

    Function Main(ByVal args As String()) As Integer
        Dim device As String = ""
        Dim i As Integer = 0

        ' options, each with one value, up to -operation
        Do While i < args.Length AndAlso args(i).ToLower() <> "-operation"
            Select Case args(i).ToLower()
                Case "-device"
                    device = args(i + 1)
                ' These values are only printed and no connection is opened, whereas batchisp uses
                ' the hardware, port and baud rate to reach the board, so a caller may name a port
                ' that does not exist.
                Case "-hardware", "-baudrate", "-port"
                    Console.WriteLine(args(i).Substring(1) & ": " & args(i + 1))
                Case Else
                    Return Fail("unknown option " & args(i))
            End Select
            i += 2
        Loop

        ' part description, beside this program, which its caller names with backslashes
        Dim folder As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\", "/"))
        For Each file As String In Directory.GetFiles(Path.Combine(folder, "PartDescriptionFiles"), "*.xml")
            Dim part As New Xml.XmlDocument
            part.Load(file)
            If part.DocumentElement.GetAttribute("name").ToLower() = device.ToLower() Then
                flash = New Byte(CInt(part.DocumentElement.GetAttribute("flash")) - 1) {}
                Console.WriteLine("device: " & device & ", " & flash.Length & " bytes FLASH")
            End If
        Next
        If flash Is Nothing Then
            Return Fail("no part description for device " & device)
        End If
        buffer = New Byte(flash.Length - 1) {}
        loaded = New Boolean(flash.Length - 1) {}

        ' operations, in order; every failure aborts the run, as ONFAIL ABORT asks
        i += 1
        Do While i < args.Length
            Select Case args(i).ToUpper()
                ' The value after ONFAIL or ASSERT is skipped unread, so any failure ends the run
                ' whatever mode is named, unlike batchisp, which follows the named mode.
                Case "ONFAIL", "ASSERT"
                    i += 1
                Case "ECHO"
                    i += 1
                    Console.WriteLine(args(i))
                Case "ERASE"
                    i += 1
                    Fill(flash, &HFF)
                    Console.WriteLine("Erasing " & Range(0, flash.Length - 1) & " PASS")
                Case "BLANKCHECK"
                    For address As Integer = 0 To flash.Length - 1
                        If flash(address) <> &HFF Then
                            Return Fail("Blank check FAIL at " & Range(address, address))
                        End If
                    Next
                    Console.WriteLine("Blank checking " & Range(0, flash.Length - 1) & " PASS")
                Case "MEMORY"
                    i += 1
                    If args(i).ToUpper() <> "FLASH" Then
                        Return Fail("unknown memory " & args(i))
                    End If
                    Console.WriteLine("Selecting memory FLASH PASS")
                Case "LOADBUFFER"
                    i += 1
                    Dim errorText As String = LoadHex(args(i))
                    If errorText <> "" Then
                        Return Fail(errorText)
                    End If
                    Console.WriteLine("Parsing HEX file " & args(i) & ": " & LoadedBytes() & " PASS")
                Case "PROGRAM"
                    ' programming only clears bits, as on the device: unerased flash fails the VERIFY
                    For address As Integer = 0 To flash.Length - 1
                        If loaded(address) Then
                            flash(address) = flash(address) And buffer(address)
                        End If
                    Next
                    Console.WriteLine("Programming " & LoadedBytes() & " PASS")
                Case "VERIFY"
                    For address As Integer = 0 To flash.Length - 1
                        If loaded(address) AndAlso flash(address) <> buffer(address) Then
                            Return Fail("Verify FAIL at " & Range(address, address))
                        End If
                    Next
                    Console.WriteLine("Verifying " & LoadedBytes() & " PASS")
                ' Nothing is started here: the reset or noreset value and the address are only
                ' printed, while batchisp starts the application on the device.
                Case "START"
                    i += 2
                    Console.WriteLine("Starting application at " & Range(CInt(args(i)), CInt(args(i))) & " after " & args(i - 1).ToLower() & " PASS")
                Case Else
                    Return Fail("unknown operation " & args(i))
            End Select
            i += 1
        Loop
        Return 0
    End Function

    ' Reads an Intel HEX file into the buffer; returns the error, or "" when the file is good.
    Private Function LoadHex(ByVal file As String) As String
        Dim base As Integer = 0
        Dim number As Integer = 0
        Dim record As Byte()

        If Not IO.File.Exists(file) Then
            Return "file not found: " & file
        End If
        Fill(buffer, &HFF)
        Array.Clear(loaded, 0, loaded.Length)
        For Each line As String In IO.File.ReadAllLines(file)
            number += 1
            line = line.Trim()
            If line = "" Then
                Continue For
            End If
            Try
                record = New Byte(line.Length \ 2 - 1) {}
                For k As Integer = 0 To record.Length - 1
                    record(k) = Convert.ToByte(line.Substring(1 + 2 * k, 2), 16)
                Next
            Catch
                record = Nothing
            End Try
            If record Is Nothing OrElse Not line.StartsWith(":") OrElse line.Length Mod 2 = 0 OrElse record.Length < 5 OrElse record.Length <> record(0) + 5 Then
                Return "line " & number & ": not an Intel HEX record"
            End If
            Dim sum As Integer = 0
            For Each value As Byte In record
                sum += value
            Next
            If sum Mod 256 <> 0 Then
                Return "line " & number & ": checksum error"
            End If
            Select Case record(3)
                Case 0
                    For k As Integer = 0 To record(0) - 1
                        Dim address As Integer = base + record(1) * 256 + record(2) + k
                        If address >= buffer.Length Then
                            Return "line " & number & ": address " & Range(address, address) & " is outside the FLASH"
                        End If
                        buffer(address) = record(4 + k)
                        loaded(address) = True
                    Next
                Case 1
                    Return ""
                Case 2
                    base = (record(4) * 256 + record(5)) * 16
                Case 4
                    base = (record(4) * 256 + record(5)) * 65536
                Case 3, 5
                    ' start address: the device starts at its reset vector
                Case Else
                    Return "line " & number & ": unknown record type " & record(3)
            End Select
        Next
        Return "no end-of-file record"
    End Function

    ' The count and the address range of the bytes that the hex file sets.
    Private Function LoadedBytes() As String
        Dim first As Integer = Array.IndexOf(loaded, True)
        Dim count As Integer = 0
        For Each value As Boolean In loaded
            If value Then
                count += 1
            End If
        Next
        If count = 0 Then
            Return "0 bytes"
        End If
        Return count & " bytes at " & Range(first, Array.LastIndexOf(loaded, True))
    End Function

    Private Function Range(ByVal first As Integer, ByVal last As Integer) As String
        If first = last Then
            Return "0x" & first.ToString("X5")
        End If
        Return "0x" & first.ToString("X5") & " - 0x" & last.ToString("X5")
    End Function

    Private Sub Fill(ByVal memory As Byte(), ByVal value As Byte)
        For address As Integer = 0 To memory.Length - 1
            memory(address) = value
        Next
    End Sub

    Private Function Fail(ByVal errorText As String) As Integer
        Console.WriteLine("ISP Error: " & errorText)
        Return 1
    End Function
End Module
