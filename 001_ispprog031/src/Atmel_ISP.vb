''' <summary>
''' Drives a serial programming adapter for a microcontroller with single-character commands, and
''' presents it as a form with file, flash, erase, read, save and relay actions. A flash runs in
''' order: FileButton_Click parses an Intel HEX file through SeparateString and counts its data
''' bytes, then flashen rebuilds the image in binarray, erases the chip, streams two hex characters
''' per byte and can verify through readcontroller_verifymode. Reading goes the other way:
''' readcontroller pulls a range into chararray, and writehexfile turns it back into Intel HEX for
''' saving. Each address or length word after command "2" or "3" goes out as two two-digit halves,
''' each answered by two characters that are read and dropped. Shared fields such as mcutyp,
''' anzHexBytes, highestadress, bufferstartadr, bufferlength and bufferempty carry results between
''' these steps, so identification and file loading must come before flashing.
''' </summary>
Public Class Atmel_ISP
    Dim rs_str As String = ""     'rs232
    Dim rs_mwert As Single = 0
    Dim bin8051 As String

    Dim spansecs As TimeSpan      'allgemein


    Dim ausgabefenster As Form = New Form      'hexfenster
    Dim ausgabefensterinhalt As RichTextBox = New RichTextBox
    Dim fensterinhalt As String = ""

    ''' <summary>
    ''' Full path of the HEX file picked in FileButton_Click; flashen opens it again for both of its
    ''' passes, so the file must still exist and be unchanged when flashing starts.
    ''' </summary>
    Dim aktfilename As String     'datei
    ''' <summary>
    ''' Number of data bytes in type 00 records, counted by SeparateString. FileButton_Click and
    ''' flashen reset it to 0 before counting, and flashen refuses to run while it is 0.
    ''' </summary>
    Dim anzHexBytes As Integer
    Dim flashfehler As Integer

    ''' <summary>
    ''' Pauses in milliseconds for delay. DTime_hi follows commands such as erase and power-off,
    ''' DTime_med sits between address halves, and DTime_pagemode is used twice before page
    ''' boundaries in flashen.
    ''' </summary>
    Dim DTime_lo As Integer = 1
    Dim DTime_med As Integer = 10
    Dim DTime_hi As Integer = 83
    Dim DTime_pagemode As Integer = 2

    ''' <summary>
    ''' Two hex digits spliced into the test program by WriteTestISP; taken raw from BoxTestBye at
    ''' load and normalised by BoxTestBye_TextChanged on each later edit.
    ''' </summary>
    Dim ByeTestProg As String       ' testprogramm
    ''' <summary>
    ''' Folder of the last opened HEX file, used as the start folder of the next open dialog.
    ''' </summary>
    Dim aktpath As String = ""

    ''' <summary>
    ''' Chip image for flashen, indexed by address; a bound of 65536 gives 65537 elements, so every
    ''' 16-bit address has a slot.
    ''' </summary>
    Dim binarray(65536) As Byte
    ''' <summary>
    ''' Bytes read back during verify, compared with binarray from 0 up to highestadress.
    ''' </summary>
    Dim binarray_verify(65536) As Byte
    ''' <summary>
    ''' Raw reply of read command "7": two hex characters per byte, in address order. writehexfile
    ''' formats it starting at bufferstartadr.
    ''' </summary>
    Dim chararray(65536) As Char
    ''' <summary>
    ''' Two-character reply of the identify command. It stays "00" until GetAktController succeeds;
    ''' flashen picks its page pauses and the verify step from it.
    ''' </summary>
    Dim mcutyp As String = "00"
    ''' <summary>
    ''' Baud rate as shown in ComStatus; setnewbd updates it together with the port setting.
    ''' </summary>
    Dim baudstring As String = "115200"

    ''' <summary>
    ''' Address range for readcontroller, set through the public setters and reset to 0 by
    ''' Adressbutton_Click.
    ''' </summary>
    Dim readstartadress As Integer
    Dim readendadress As Integer
    Dim readisdone As Boolean
    ''' <summary>
    ''' True while chararray holds no complete read, so writehexfilebutton_Click refuses to save.
    ''' </summary>
    Dim bufferempty As Boolean
    ''' <summary>
    ''' Start address and length of the data in chararray. bufferlength is the byte count minus one,
    ''' the same convention as the adapter's length word, so writehexfile emits bufferlength + 1
    ''' bytes.
    ''' </summary>
    Dim bufferstartadr As Integer
    Dim bufferlength As Integer
    ''' <summary>
    ''' In flashen this first holds one past the highest address written from the file, then is
    ''' decremented to the last address, which also equals the byte count minus one sent after
    ''' command "3".
    ''' </summary>
    Dim highestadress As Integer

    Dim pufferstring As String
    Dim intelhexstring As String

    ''' <summary>
    ''' Relay choice of the user, toggled by EmuButton_Click and re-sent by PwrStatus after each
    ''' action.
    ''' </summary>
    Dim relais_pwr As Boolean = False
    ''' <summary>
    ''' Set to 1 by SeparateString on a checksum mismatch and by flashen on a file read error;
    ''' flashen will not program the chip while it is non-zero.
    ''' </summary>
    Dim fehlercode As Byte = 0


    ''' <summary>
    ''' Formats a byte as exactly two uppercase hex digits. Each nibble becomes a character code: 0
    ''' to 9 add 48 for '0' to '9', 10 to 15 add 55 for 'A' to 'F'. Example: 165 gives 165 / 16 =
    ''' 10.31, truncated to 10, so 'A', and 165 And 15 = 5, so '5', together "A5".
    ''' </summary>
    Public Function dez2hex(ByVal hexw As Byte) As String
        Dim i As Byte = 0                 'Hilfsvariable
        Dim htext As Char                 'Ausgabe-Zeichen
        Dim htext3 As String = ""         'Endstring

        i = CByte(Int(hexw / 16))
        If (i > 9) Then
            htext = Chr(i + 55)
        Else
            htext = Chr(i + 48)
        End If
        htext3 = htext
        i = hexw And 15
        If (i > 9) Then

            htext = Chr(i + 55)
        Else

            htext = Chr(i + 48)
        End If


        htext3 = htext3 + htext
        Return htext3
    End Function

    ''' <summary>
    ''' Shows s and s2 separated by two spaces in a message box titled Boxnam; the serial error
    ''' reports throughout the form go through here.
    ''' </summary>
    Public Sub StatusMeldung(ByVal s As String, ByVal s2 As String, ByVal Boxnam As String)
        Dim rslt_message As System.Text.StringBuilder = New System.Text.StringBuilder()
        rslt_message.AppendFormat("{0}  {1}", s, s2)
        rslt_message.AppendLine()

        MessageBox.Show(rslt_message.ToString, Boxnam)
    End Sub

    'com-port-connection-function

    Private Sub ComStatus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub Com10ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Com10ToolStripMenuItem.Click
        ' PortName cannot change while the port is open, so it is closed first. If Open throws
        ' because the port does not exist, the port stays disconnected and the error is shown.
        On Error GoTo fehler
        SerialPort1.Close()
        ' The status text is set before Open, so on failure the disconnect handler replaces it
        ' with the disconnected text.
        ComStatus.Text = " COM10 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM10"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        ' The baud dialog stays disabled while a port is open; only TrennenToolStripMenuItem_Click
        ' enables it again.
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub
    ''' <summary>
    ''' Same close, rename, open sequence as COM10, with the same failure path; only the port name
    ''' differs.
    ''' </summary>
    Private Sub Com9ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Com9ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM9 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM9"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM8ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM8ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM8 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM8"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM7ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM7ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM7 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM7"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM6ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM6ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM6 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM6"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM5ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM5ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM5 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM5"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM4ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles COM4ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM4 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM4"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM3ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM3 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM3"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM2ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM2 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM2"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    Private Sub COM1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COM1ToolStripMenuItem.Click
        On Error GoTo fehler
        SerialPort1.Close()
        ComStatus.Text = " COM1 - " & baudstring & " Baud - 8 Bit - Parity none"
        SerialPort1.PortName = "COM1"      ' serialport im frame1 anwählen
        SerialPort1.Open()
        Bd_Button.Enabled = False
        Exit Sub
fehler:
        TrennenToolStripMenuItem_Click(sender, e)
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
    End Sub

    ''' <summary>
    ''' Closes the port, shows the disconnected state and allows a new baud rate; every COM handler
    ''' also ends here when Open fails.
    ''' </summary>
    Private Sub TrennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrennenToolStripMenuItem.Click
        SerialPort1.Close()
        ComStatus.Text = " nicht verbunden"
        Bd_Button.Enabled = True
    End Sub


    ''' <summary>
    ''' Busy-waits at least w milliseconds by polling DateTime.Now ticks. It blocks the UI thread
    ''' without processing messages, so the form does not repaint during the wait. Example:
    ''' delay(90) loops until more than 90 × 10,000 = 900,000 ticks have passed.
    ''' </summary>
    Private Sub delay(ByVal w As Integer)
        Dim startzeit As Long
        Dim aktzeit As DateTime
        aktzeit = DateTime.Now
        startzeit = aktzeit.Ticks
        Do
            aktzeit = DateTime.Now
        Loop Until (aktzeit.Ticks - startzeit) > (w * TimeSpan.TicksPerMillisecond)
    End Sub

    ''' <summary>
    ''' Sends "a", the same byte PwrStatus sends for relay off, and clears the emulation mark to
    ''' match. Each action starts with this, and PwrStatus restores the user's relay choice
    ''' afterwards. Both send nothing while no port is open, so the action can report that.
    ''' </summary>
    Private Sub SetEmuFlashmode()
        Dim rs_wert As String
        ICEemulation.Checked = False
        rs_wert = "a"
        If (SerialPort1.IsOpen) Then SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(90)
    End Sub

    ''' <summary>
    ''' Sends identify command "8", reads the two-character reply into mcutyp and shows the matching
    ''' name in RealMCUTyp, then sends "4". The text is set to the no-controller default first, so
    ''' it stays there when the reply is unknown or the port fails. Each ReadChar waits up to
    ''' ReadTimeout; on any error mcutyp keeps its previous value.
    ''' </summary>
    Private Sub GetAktController()
        Dim rs_wert As String
        Dim rs_retval As String
        Dim rs_retval2 As Char

        RealMCUTyp.Text = "--- keine ---"
        On Error GoTo fehler
        SetEmuFlashmode()
        rs_wert = "8"
        rs_retval = ""
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        rs_retval2 = ChrW(SerialPort1.ReadChar)
        rs_retval = rs_retval2
        rs_retval2 = ChrW(SerialPort1.ReadChar)
        rs_retval = rs_retval + rs_retval2
        rs_wert = "4"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        If (rs_retval = "69") Then
            RealMCUTyp.Text = "AT89S51 / S52"
        End If
        If (rs_retval = "23") Then
            RealMCUTyp.Text = "AT89S2051"
        End If
        If (rs_retval = "43") Then
            RealMCUTyp.Text = "AT89S4051"
        End If
        If (rs_retval = "73") Then
            RealMCUTyp.Text = "AT89S8253"
        End If
        mcutyp = rs_retval
        ' Selecting everything and scrolling to the caret brings the name into view; focus then
        ' moves back to the progress bar.
        RealMCUTyp.Focus()
        RealMCUTyp.SelectAll()
        RealMCUTyp.ScrollToCaret()
        RealMCUTyp.DeselectAll()
        ProgressBar1.Focus()
        Exit Sub
fehler:
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Programs a short test program with one byte taken from ByeTestProg and reports how many
    ''' replies were not "O". Sequence: identify, erase "1", start address "2" with word 0000,
    ''' length "3" with word 0004, write mode "6", then the program one hex character at a time, and
    ''' power-off "4" at the end.
    ''' </summary>
    Private Sub WriteTestISP()
        Dim isptestprog As String = "758080FE"
        Dim rs_byte As Byte, hexbyte As Byte
        Dim puff As Char
        Dim i As Integer
        Dim fehler As Integer


        Dim rs_wert As String

        hexbyte = 0
        rs_byte = 0
        fehler = 0
        GetAktController()

        ' Inserting at character 4 makes the two digits the third byte, e.g. "0A" gives
        ' "75800A80FE", five bytes in ten characters.
        isptestprog = isptestprog.Insert(4, ByeTestProg)



        On Error GoTo fehler
        SetEmuFlashmode()

        SerialPort1.ReceivedBytesThreshold = 1

        rs_wert = "1"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(90)

        rs_wert = "2"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(90)              ' pagebelegung

        ' Each half of an address word is answered by two characters; reading and dropping them
        ' keeps later reads aligned with the next reply.
        rs_wert = "00"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 2)      ' adress output Low byte
        rs_byte = SerialPort1.ReadChar
        rs_byte = SerialPort1.ReadChar

        rs_wert = "00"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 2)         ' adress output High Byte
        rs_byte = SerialPort1.ReadChar
        rs_byte = SerialPort1.ReadChar

        rs_wert = "3"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

        rs_wert = "00"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 2)
        rs_byte = SerialPort1.ReadChar
        rs_byte = SerialPort1.ReadChar

        ' The length word is the byte count minus one: 0004 for the five bytes above, the same
        ' rule readcontroller uses when it sends end - start and then expects end - start + 1
        ' bytes.
        rs_wert = "04"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 2)
        rs_byte = SerialPort1.ReadChar
        rs_byte = SerialPort1.ReadChar

        rs_wert = "6"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

        'senden der Bytes
        For hexbyte = 0 To (isptestprog.Length - 1)

            ' One character every 2 ms; a reply is checked only if it has already arrived, so
            ' later replies are not counted and are cleared by DiscardInBuffer after the loop.
            puff = isptestprog.Substring(hexbyte, 1)
            delay(2)
            SerialPort1.Write(puff)
            i = SerialPort1.BytesToRead
            If (i > 0) Then

                rs_byte = SerialPort1.ReadChar
                If (Chr(rs_byte) <> "O") Then
                    fehler += 1
                End If
            End If

        Next

        SerialPort1.Write("4") ' poweroff
        ' The Integer count is converted to text for the message; the form-level flashfehler is
        ' cleared for the next action.
        StatusMeldung("Fehler: ", fehler, "Flashstatus")
        flashfehler = 0
        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()
        delay(DTime_hi)
        Exit Sub
fehler:
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Asks before overwriting; PwrStatus runs on either answer so the relay returns to the user's
    ''' choice.
    ''' </summary>
    Private Sub Startbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Startbutton.Click
        Dim strMessage As String = "Ein evtl. bestehendes Programm im Controller wird überschrieben" & vbLf & vbCr & "Wollen Sie das wirklich?"
        Dim strHeading As String = "Warnung"
        Dim MessageButton As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.YesNo
        Dim Antwort As System.Windows.Forms.DialogResult
        Antwort = MessageBox.Show(strMessage, strHeading, MessageButton)
        If Antwort = Windows.Forms.DialogResult.Yes Then
            SetEmuFlashmode()
            WriteTestISP()
        End If
        flashfehler = 0
        PwrStatus()
    End Sub

    ''' <summary>
    ''' Selecting all text and scrolling to the caret shows the end of the box; the selection is
    ''' then dropped again.
    ''' </summary>
    Private Sub scrolltobottom()

        HexBytes.SelectAll()
        HexBytes.ScrollToCaret()
        HexBytes.DeselectAll()
    End Sub

    Private Sub scrolltobottombuffer()
        BufferBox.SelectAll()
        BufferBox.ScrollToCaret()
        BufferBox.DeselectAll()
    End Sub

    ''' <summary>
    ''' Parses one Intel HEX line. Lines not starting with ":", empty ones included, are ignored.
    ''' When visable is True it also appends a formatted row to fensterinhalt and HexBytes.
    ''' </summary>
    Private Sub SeparateString(ByVal s As String, ByVal visable As Boolean)
        Dim hexstr As String = ""
        Dim s_ascii As String = ""

        Dim i_byte As Integer
        Dim checksumm As Byte = 0
        Dim checkstr As String
        Dim j As Integer
        Dim laenge As Integer

        If (s.StartsWith(":")) Then
            ' Number of bytes before the checksum: ":" plus 2n hex digits gives (2n + 1 - 3) / 2 =
            ' n - 1, e.g. the 11 characters of ":00000001FF" give 4.
            laenge = CInt((s.Length - 3) / 2)
            For j = 0 To (laenge - 1)
                hexstr = s.Substring((j * 2 + 1), 2)
                i_byte = CInt("&h" + hexstr)
                ' Indexes 0 to 3 are the count, both address bytes and the type; later bytes are
                ' data, counted only in type 00 records and shown as ASCII with codes below 32 as
                ' dots.
                If (j > 3) Then
                    If (s.Substring(7, 2) = "00") Then
                        anzHexBytes = anzHexBytes + 1
                    End If
                    If (i_byte > 31) Then
                        s_ascii = s_ascii & Chr(i_byte)
                    Else
                        s_ascii = s_ascii & "."
                    End If
                End If

                ' Running sum modulo 256 over every byte except the checksum itself.
                checksumm = CByte((i_byte + checksumm) And 255)
                If (visable = True) Then
                    fensterinhalt = (fensterinhalt & hexstr)
                End If
                ' Spaces after the count, address and type split the row into the L, ADR, T and
                ' data columns named in the header set by FileButton_Click.
                If ((j = 0) Or (j = 2) Or (j = 3)) Then
                    If (visable = True) Then
                        fensterinhalt = (fensterinhalt & " ")
                    End If
                End If
            Next
            ' Checksum is the two's complement of the sum, Not then +1. A sum of 0 makes Not give
            ' 255, and 256 would not fit a Byte, so that case is "00". Example ":00000001FF": sum
            ' 1, Not gives 254, +1 gives 255, "FF", equal to the line's last two digits.
            checksumm = Not checksumm
            If (checksumm = 255) Then
                checkstr = "00"
            Else
                checkstr = dez2hex(CByte(checksumm + 1))
            End If

            If (visable = True) Then
                fensterinhalt = fensterinhalt & " " & checkstr & " | " & s_ascii & vbCrLf
            End If
            ' A mismatch only sets fehlercode; flashen clears it before its check pass.
            If (checkstr <> (s.Substring(laenge * 2 + 1, 2))) Then
                fehlercode = 1
            End If

            If (visable = True) Then
                ' The whole accumulated text replaces the box on each line, so fensterinhalt must
                ' be reset before a new file is listed.
                HexBytes.Text = (fensterinhalt)
            End If

            If (visable = True) Then
                scrolltobottom()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Appends s and a line break to HexBytes and scrolls to its end; the box text is rebuilt on
    ''' each call.
    ''' </summary>
    Private Sub AddHexText(ByVal s As String)
        HexBytes.Text = (HexBytes.Text & s & vbCrLf)
        scrolltobottom()
    End Sub

    Private Sub AddHexChar(ByVal ch As Char)
        HexBytes.Text = (HexBytes.Text & ch)
        scrolltobottom()
    End Sub

    Private Sub AddBufferText(ByVal s As String)
        BufferBox.Text = (BufferBox.Text & s & vbCrLf)
    End Sub

    ''' <summary>
    ''' Same as AddBufferText but without a line break.
    ''' </summary>
    Private Sub AddBufferLine(ByVal s As String)
        BufferBox.Text = (BufferBox.Text & s)
    End Sub

    Private Sub AddbufferChar(ByVal ch As Char)
        BufferBox.Text = (BufferBox.Text & ch)
    End Sub
    'port Connection must be done before
    Function IsComPortOpen() As Boolean
        Dim rs_wert As String
        On Error GoTo fehler

        rs_wert = "4"    ' bei fehlerhafter schnittstelle port-exception
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        Return (True)

fehler:     ' fehlerbehandlung
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
        Return (False)
    End Function

    ''' <summary>
    ''' Pads Hex output with leading zeros to at least four digits, e.g. 255 gives "FF", then
    ''' "00FF". Callers send Substring(0, 2) and Substring(2, 2) as the two halves of an adapter
    ''' word.
    ''' </summary>
    Function gethexword(ByVal wert As Integer) As String
        Dim hexstring As String
        hexstring = Hex(wert)
        Do While (hexstring.Length < 4)
            hexstring = "0" & hexstring
        Loop
        Return (hexstring)
    End Function

    ''' <summary>
    ''' Builds Intel HEX text from chararray, which holds two hex characters per byte, starting at
    ''' bufferstartadr. It writes 16-byte type 00 records and an end record.
    ''' </summary>
    Private Sub writehexfile()
        Dim puff2 As String
        Dim adresszaehler As Integer
        Dim adresse As Integer
        Dim hbyte As Byte

        Dim baseadr As Integer

        Dim wert2 As Integer
        Dim zeilenstart As String
        Dim zeilenstring As String = ""
        Dim zeilenzaehler As String
        Dim zeilencheck As String
        Dim tmp As Integer

        hbyte = 0

        intelhexstring = ""
        zeilencheck = ""

        adresszaehler = 0
        adresse = bufferstartadr
        baseadr = adresse

        ' Record addresses are four hex digits, padded the same way as gethexword.
        zeilenstart = Hex(adresse)
        Do While (zeilenstart.Length < 4)
            zeilenstart = "0" & zeilenstart
        Loop
        hbyte = 0

        ' Stepping by 2 over 0 to bufferlength * 2 visits bufferlength + 1 character pairs, e.g.
        ' bufferlength 15 gives 16 bytes and exactly one full record.
        For tmp = 0 To (bufferlength * 2) Step 2

            zeilencheck = zeilencheck & chararray(tmp) & chararray(tmp + 1)
            wert2 = CInt(Val("&h" & chararray(tmp) & chararray(tmp + 1)))
            hbyte = CByte((wert2 + hbyte) And 255)
            adresszaehler += 1
            adresse += 1
            If (adresszaehler = 16) Then
                zeilenzaehler = Hex(adresszaehler)
                Do While (zeilenzaehler.Length < 2)
                    zeilenzaehler = "0" & zeilenzaehler
                Loop

                ' The checksum also covers the count and both bytes of the record's start address;
                ' baseadr then moves to the next record's start. Example: a full record at 0100h
                ' adds 10h + 01h + 00h to the data sum.
                hbyte = CByte((adresszaehler + (baseadr \ 256) + (baseadr And 255) + hbyte) And 255)  ' check summe
                baseadr = adresse

                ' Not then +1 gives the two's complement; a sum of 0 becomes "00", since 255 + 1
                ' does not fit a Byte.
                hbyte = Not hbyte ' check summe not
                If (hbyte = 255) Then
                    puff2 = "00"
                Else
                    puff2 = dez2hex(CByte(hbyte + 1))
                End If
                zeilenstring = ":" & zeilenzaehler & zeilenstart & "00" & zeilencheck & puff2 & vbCrLf

                intelhexstring = intelhexstring + zeilenstring
                zeilenstring = ""
                zeilencheck = ""

                zeilenstart = Hex(adresse)

                Do While (zeilenstart.Length < 4)
                    zeilenstart = "0" & zeilenstart
                Loop


                adresszaehler = 0
                hbyte = 0
            End If
        Next

        ' Whatever is left after the last full record becomes a shorter record with its real
        ' count, e.g. 20 bytes give one 16-byte and one 4-byte record.
        If (zeilencheck <> "") Then
            zeilenzaehler = Hex(adresszaehler)
            Do While (zeilenzaehler.Length < 2)
                zeilenzaehler = "0" & zeilenzaehler
            Loop
            hbyte = CByte((adresszaehler + (baseadr \ 256) + (baseadr And 255) + hbyte) And 255)  ' check summe
            hbyte = Not hbyte ' check summe not
            If (hbyte = 255) Then
                puff2 = "00"
            Else
                puff2 = dez2hex(CByte(hbyte + 1))
            End If
            zeilenstring = ":" & zeilenzaehler & zeilenstart & "00" & zeilencheck & puff2 & vbCrLf

            intelhexstring = intelhexstring + zeilenstring

        End If

        ' Closing end-of-file record, type 01 with no data.
        intelhexstring = intelhexstring + ":00000001FF" & vbCrLf
        BufferBox.Text = intelhexstring

    End Sub


    ''' <summary>
    ''' Reads readstartadress to readendadress from the chip into chararray and lists it in
    ''' BufferBox as 16-byte rows with an ASCII column. It sends "2" with the start word, "3" with
    ''' end - start as length word and "7" to start the transfer, which returns two hex characters
    ''' per byte; on success the buffer is marked full for saving.
    ''' </summary>
    Private Sub readcontroller()
        Dim puff1 As String
        Dim wert1, wert2, i, adresszaehler As Integer
        Dim rs_wert As String

        BufferBox.Text = ""
        Dim hbyte As Byte

        ' Example: start 0000h and end 000Fh give i = 15, sent as length word 000F; 16 bytes, 32
        ' characters, are awaited below.
        i = (readendadress - readstartadress)

        If (i < 0) Then
            StatusMeldung("Fehler im Adressbereich:", "Endadresse ist kleiner als Anfangsadresse", "Adresseingabe")
            Exit Sub
        End If



        ' Stored before any transfer so writehexfile formats exactly this range.
        bufferlength = i
        bufferstartadr = readstartadress


        Dim startadrr As String = gethexword(readstartadress)
        Dim endadr As String = gethexword(readendadress)
        Dim lbase As String = gethexword(i)

        BufferBox.Text = ""
        AddBufferText("MCU         : " & RealMCUTyp.Text)
        AddBufferText("Startadresse: " & startadrr & "h")
        AddBufferText("Endadresse  : " & endadr & "h")
        AddBufferText(vbCrLf & "Lese Microcontroller... ")
        ' Update repaints the box now, because the waits below block the UI thread.
        BufferBox.Update()

        If (IsComPortOpen() = False) Then Exit Sub

        ' ReceivedBytesThreshold only affects DataReceived events; the wait below polls
        ' BytesToRead instead.
        SerialPort1.ReceivedBytesThreshold = 10
        SerialPort1.ReadTimeout = 1000

        rs_wert = "2"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)    ' pagebelegung
        delay(DTime_hi)

        SerialPort1.Write(startadrr.Substring(0, 2))      ' adress output Low byte
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar
        SerialPort1.Write(startadrr.Substring(2, 2))         ' adress output High Byte
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar


        rs_wert = "3"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

        delay(DTime_hi)
        SerialPort1.Write(lbase.Substring(0, 2))
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar

        delay(DTime_med)
        SerialPort1.Write(lbase.Substring(2, 2))
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar
        delay(DTime_med)
        delay(DTime_med)

        ' Drops the leftover answer characters so that the buffer holds only the data stream of
        ' command "7".
        SerialPort1.DiscardInBuffer()

        rs_wert = "7"
        delay(DTime_med)

        SerialPort1.Write(rs_wert.ToCharArray, 0, 1) ' read all bytes
        AddBufferText("")


        ' i becomes the byte count; the bar counts received characters, two per byte.
        i += 1
        ProgressBar1.Minimum = 1
        ProgressBar1.Maximum = ((i * 2))
        ProgressBar1.Value = 1
        ProgressBar1.Step = 1
        ProgressBar1.ForeColor = Color.Green

        ' Waits until every character is buffered. ReadTimeout does not apply to this polling, so
        ' the loop gives up itself when no character arrives for ReadTimeout ms.
        Dim empfangszeit As Long = DateTime.Now.Ticks
        Do While (wert1 < (i * 2))     ' puffer füllen mit daten: 2 zeichen pro byte
            If (SerialPort1.BytesToRead > wert1) Then empfangszeit = DateTime.Now.Ticks
            wert1 = SerialPort1.BytesToRead
            If (wert1 > 0) Then
                ProgressBar1.Value = wert1
            End If
            If ((DateTime.Now.Ticks - empfangszeit) > (SerialPort1.ReadTimeout * TimeSpan.TicksPerMillisecond)) Then
                SerialPort1.DiscardInBuffer()
                bufferempty = True
                StatusMeldung("Fehler in RS-232:", "Zeitüberschreitung beim Lesen", "RS-232")
                Exit Sub
            End If
        Loop
        ' Takes everything counted by the loop, normally i * 2 characters.
        SerialPort1.Read(chararray, 0, wert1)
        adresszaehler = readstartadress

        pufferstring = "Adr   Code-Data                           Ascii" & vbCrLf
        pufferstring = pufferstring & "----------------------------------------------------------"
        pufferstring = pufferstring & vbCrLf & gethexword(adresszaehler) & ": "
        ' VB evaluates For bounds once, so reusing wert1 in the inner loop does not change how
        ' many characters are listed.
        For i = 0 To wert1 - 1

            ' Each 32 characters close a 16-byte row: its ASCII column is built from the row's
            ' character pairs, codes below 32 as dots, and a new row starts 16 addresses further
            ' on.
            If ((i Mod 32 = 0) And (i > 0)) Then

                puff1 = ""
                For wert2 = (i - 32) To (i - 2) Step 2
                    wert1 = CInt(Val("&h" & chararray(wert2) & chararray(wert2 + 1)))
                    If (wert1 > 31) Then

                        puff1 = puff1 & ChrW(wert1)
                    Else
                        puff1 = puff1 & "."

                    End If
                Next

                adresszaehler = adresszaehler + 16

                pufferstring = pufferstring & "    " & puff1 & vbCrLf & gethexword(adresszaehler) & ": "
            End If


            pufferstring = pufferstring & chararray(i)
        Next

        AddBufferText(pufferstring)


        ProgressBar1.ForeColor = Color.Blue

        ProgressBar1.Value = 1

        scrolltobottombuffer()


        ' Only a completed read clears bufferempty; the timeout path above sets it.
        bufferempty = False

    End Sub

    ''' <summary>
    ''' Reads addresses 0 to highestadress back after flashing and compares them with binarray,
    ''' reporting OK or the first differing address. The command sequence is that of readcontroller
    ''' with start word 0000 and length word highestadress.
    ''' </summary>
    Private Sub readcontroller_verifymode()
        Dim wert1 As Integer
        Dim adresszaehler As Integer
        Dim adresse As Integer
        Dim rs_wert As String
        ' This local fehlercode shadows the field, so a verify mismatch leaves the file-error flag
        ' untouched.
        Dim fehlercode As Byte
        Dim hbyte As Byte
        Dim heximport As String
        Dim fehlercode_adr As UInteger

        If (IsComPortOpen() = False) Then Exit Sub

        For adresse = 0 To highestadress
            binarray_verify(adresse) = 255
        Next

        SerialPort1.ReceivedBytesThreshold = 10
        SerialPort1.ReadTimeout = 1000


        rs_wert = "2"         ' pagebelegung
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(DTime_hi)
        heximport = "0000"
        SerialPort1.Write(heximport.Substring(0, 2))
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar
        SerialPort1.Write(heximport.Substring(2, 2))
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar


        rs_wert = "3"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

        delay(DTime_hi)
        heximport = gethexword(highestadress)
        SerialPort1.Write(heximport.Substring(0, 2))
        delay(DTime_med)
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar

        delay(DTime_med)
        SerialPort1.Write(heximport.Substring(2, 2))
        hbyte = SerialPort1.ReadChar
        hbyte = SerialPort1.ReadChar
        delay(DTime_med)
        delay(DTime_med)
        SerialPort1.DiscardInBuffer()

        rs_wert = "7"
        delay(DTime_med)
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(DTime_med)

        delay(DTime_med)
        AddBufferText("")
        ProgressBar1.Minimum = 1
        ProgressBar1.Maximum = ((highestadress + 1) * 2)
        ProgressBar1.Value = 1
        ProgressBar1.Step = 1
        ProgressBar1.ForeColor = Color.Green


        Dim empfangszeit As Long = DateTime.Now.Ticks
        Do While (wert1 < ((highestadress + 1) * 2))
            If (SerialPort1.BytesToRead > wert1) Then empfangszeit = DateTime.Now.Ticks
            wert1 = SerialPort1.BytesToRead
            If (wert1 > 0) Then
                ProgressBar1.Value = wert1
            End If
            If ((DateTime.Now.Ticks - empfangszeit) > (SerialPort1.ReadTimeout * TimeSpan.TicksPerMillisecond)) Then
                SerialPort1.DiscardInBuffer()
                StatusMeldung("Fehler in RS-232:", "Zeitüberschreitung beim Lesen", "RS-232")
                Exit Sub
            End If
        Loop

        SerialPort1.Read(chararray, 0, wert1)
        pufferstring = ""
        adresszaehler = 0
        For adresse = 0 To highestadress
            wert1 = CInt(Val("&h" & chararray(adresse * 2) & chararray(adresse * 2 + 1)))
            binarray_verify(adresse) = wert1
        Next
        fehlercode = 0

        For adresse = 0 To highestadress
            ' The fehlercode = 0 test keeps the address of the first mismatch; later mismatches do
            ' not replace it.
            If ((binarray(adresse) <> binarray_verify(adresse)) And (fehlercode = 0)) Then
                fehlercode_adr = adresse
                fehlercode = 1
            End If
        Next

        If (fehlercode = 0) Then
            AddHexText("... OK")
        Else
            AddHexText("Fehler ab Adresse: " & Hex(fehlercode_adr))
        End If
        ProgressBar1.ForeColor = Color.Blue
        ProgressBar1.Value = 1
        ' chararray now holds 0..highestadress, which is what a save writes.
        bufferstartadr = 0
        bufferlength = highestadress
        bufferempty = False
        SerialPort1.DiscardInBuffer()
    End Sub

    ''' <summary>
    ''' Programs the loaded HEX file: checks the port, identifies the chip, parses the file twice
    ''' into binarray, erases, sends length and start, streams each byte as two hex characters
    ''' counting "E" replies, then shows the time taken and can verify. After the first pass, paths
    ''' that finish the Try statement reach the power-off "4" after End Try.
    ''' </summary>
    Private Sub flashen()
        Dim zeit As Decimal
        Dim wert1, i1 As Integer
        Dim wert2 As Byte
        Dim bytesgeflasht As Integer
        Dim datenlaenge As Integer
        Dim hexchar1 As Char
        Dim hexchar2 As Char
        Dim shex As String
        Dim datei_bearbeitet As Integer = 0
        Dim reader As IO.Stream = Nothing
        Dim portstr As String
        Dim weiterlesen As Boolean = True
        Dim PageAdress As Integer
        Dim rs_wert As String
        ' This local flashfehler shadows the field of the same name; only the local count is
        ' reported.
        Dim flashfehler As Integer
        Dim flashzeit As String
        Dim flasheflag As Boolean
        flashfehler = 0
        datei_bearbeitet = 0

        If (IsComPortOpen() = False) Then Exit Sub
        GetAktController()
        highestadress = 0
        ' anzHexBytes comes from FileButton_Click; 0 means no file was loaded or it held no data
        ' records. This exit and the one after a first-pass error skip the final power-off.
        If (anzHexBytes = 0) Then
            MessageBox.Show("Keine Uploaddatei geladen", "Dateifehler")
            Exit Sub
        End If

        flasheflag = False
        ProgressBar1.Minimum = 1
        ProgressBar1.Maximum = anzHexBytes
        ProgressBar1.Value = 1
        ProgressBar1.Step = 1

        HexBytes.Text = ""

        ' binarray mit 65536 bytes =(255) löschen

        For i1 = 0 To 65535
            ' Every address starts at FFh, so gaps between records are sent with that value.
            binarray(i1) = &HFF
        Next

        ' datei binarray schreiben

        Try
            ' First pass only re-counts anzHexBytes, which sizes the progress bar, and checks the
            ' checksums into fehlercode; nothing is displayed.
            If (aktfilename <> "") Then
                Using sr As IO.StreamReader = IO.File.OpenText(aktfilename)
                    Dim s As String = sr.ReadLine
                    anzHexBytes = 0
                    fehlercode = 0
                    Do While Not s Is Nothing
                        SeparateString(s, False)
                        s = sr.ReadLine
                        i1 += 1
                    Loop
                    sr.Close()
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler " & ex.Message)
            Exit Sub
        Finally
        End Try


        AktDatNam.Text = "Aktuelle Datei: "
        Try
            If (aktfilename <> "") Then
                Using sr As IO.StreamReader = IO.File.OpenText(aktfilename)

                    AktDatNam.Text = "Aktuelle Datei: " & aktfilename
                    For i1 = 1 To 9
                        AddHexText(" ")
                    Next
                    portstr = SerialPort1.PortName
                    AddHexText("Datei: " & aktfilename)
                    AddHexText("Schnittstelle: " & portstr & " / " & baudstring & "Bd")

                    SerialPort1.ReceivedBytesThreshold = 10
                    SerialPort1.ReadTimeout = 2500
                    AddHexText("Datenbytes gesamt: " & Str(anzHexBytes))

                    Dim s As String = sr.ReadLine
                    datei_bearbeitet = 0
                    PageAdress = 0

                    Do While (Not s Is Nothing) And (weiterlesen = True)
                        If (s.StartsWith(":")) Then                           ' wenn in 1. spalte ein ":" dann code, ansonsten davor zeichen
                            ' Only type 00 records place data; type 01 ends parsing, and other
                            ' record types are passed over.
                            If (s.Substring(7, 2) = "00") Then
                                wert1 = CInt("&h" + s.Substring(1, 2))       ' Datenlänge aus 2 ersten Zeichen holen und in wert1 speichern
                                datenlaenge = wert1 - 1
                                ' Record address is high byte × 256 plus low byte, e.g.
                                ' ":03001000..." starts at 0010h.
                                wert1 = CInt("&h" + s.Substring(3, 2))     ' adress output High Byte  byte1
                                PageAdress = wert1
                                PageAdress = PageAdress * 256

                                wert1 = CInt("&h" + s.Substring(5, 2))     ' 2. Pageadress holen
                                PageAdress = PageAdress + wert1
                                ' Data length comes from the line length, not from the count
                                ' field: ":", 8 header digits and 2 checksum digits make 11
                                ' characters, so a 43-character line carries 16 bytes.
                                For wert2 = 0 To ((s.Length - 11) / 2) - 1
                                    hexchar1 = CChar(s.Substring(9 + (wert2 * 2), 1))     ' als strings gekennzeichnete hexzeichen in char speichern
                                    hexchar2 = CChar(s.Substring(10 + (wert2 * 2), 1)) ' die Zeichen zu einem hexwort byte zusammensetzen mit CINT erzeugt

                                    wert1 = CInt("&h" & hexchar1 & hexchar2)
                                    binarray(PageAdress) = CByte(wert1)   ' pufferspeicher beschicken
                                    PageAdress = PageAdress + 1

                                    ' highestadress ends one past the last written address; for
                                    ' ":03001000..." it becomes 0013h.
                                    If (PageAdress > highestadress) Then
                                        highestadress = PageAdress
                                    End If
                                Next
                            Else
                                If (s.Substring(7, 2) = "01") Then
                                    weiterlesen = False
                                End If
                            End If
                        End If


                        s = sr.ReadLine
                    Loop               ' ende der atmel datei

                    sr.Close()

                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler " & ex.Message)
            fehlercode = 1
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            scrolltobottom()
            ' A checksum or record error in the file leaves the chip untouched.
            If (fehlercode <> 0) Then
                AddHexText("Datei fehlerhaft: MCU nicht geflasht")
                GoTo dateifehler
            End If

            ' Now the last address, which doubles as the byte count minus one for the length word.
            ' Example: 0013h becomes 0012h, meaning 19 bytes from 0000h.
            highestadress = highestadress - 1
            shex = gethexword(highestadress)
            AddHexText("-------------------------------------------")
            AddHexText("Höchste Adresse der Datei: " & shex & "h")
            AddHexText("-------------------------------------------")
            Dim headline As String = ""
            Dim s1 As String = ""
            ' Optional listing of the image in 16-byte rows with addresses, shown only when
            ' flasheflag is True.
            If (flasheflag) Then

                For i1 = 0 To highestadress
                    If ((i1 Mod 16 = 0) And (i1 > 0)) Then
                        headline = headline + vbCrLf
                        headline = headline + dez2hex(CByte(Math.Truncate(i1 / 256))) + dez2hex(CByte(i1 And 255)) + " "
                    End If
                    headline = headline + dez2hex(binarray(i1)) + " "

                    hexchar1 = dez2hex(binarray(i1)).Substring(0, 1)
                    AddHexChar(hexchar1)
                    hexchar1 = dez2hex(binarray(i1)).Substring(1, 1)
                    AddHexChar(hexchar1)
                    If ((i1 Mod 16) = 0) Then
                        AddHexText("")
                    End If
                Next
                AddHexText("")
                HexBytes.Text = (HexBytes.Text & "0000 ")
                AddHexText(headline)
            End If
            ProgressBar1.Maximum = highestadress
            AddHexText("Flash-Modus " & RealMCUTyp.Text)
            AddHexText("-------------------------------------------")
            HexBytes.Text = (HexBytes.Text & "lösche MCU ")

            ' Everything from here runs inside Finally; after a file error it is skipped above.
            zeit = CDec(DateAndTime.Timer)

            ' Erase, then three DTime_hi pauses, 249 ms at the set values, before any addressing.
            rs_wert = "1"     'chip löschen
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

            delay(DTime_hi)

            delay(DTime_hi)

            delay(DTime_hi)


            AddHexText("... OK")
            HexBytes.Text = (HexBytes.Text & "upload MCU ")
            scrolltobottom()

            ' Here length "3" comes before start address "2"; both words go out as two halves,
            ' each answered by two characters that are read and dropped. Write mode "6" follows.
            rs_wert = "3"        '   pagecounter vorwählen und setzen
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

            rs_wert = gethexword(highestadress)    ' DataLength_Low
            SerialPort1.Write(rs_wert.ToCharArray, 0, 2)
            wert1 = SerialPort1.ReadChar
            wert1 = SerialPort1.ReadChar

            SerialPort1.Write(rs_wert.ToCharArray, 2, 2)
            wert1 = SerialPort1.ReadChar
            wert1 = SerialPort1.ReadChar

            rs_wert = "2"
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
            rs_wert = "0000"
            SerialPort1.Write(rs_wert.Substring(0, 2))
            wert1 = SerialPort1.ReadChar
            wert1 = SerialPort1.ReadChar


            SerialPort1.Write(rs_wert.Substring(2, 2))
            wert1 = SerialPort1.ReadChar
            wert1 = SerialPort1.ReadChar

            rs_wert = "6"
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)

            'upload bin daten in chip und prüfe
            For datei_bearbeitet = 0 To highestadress
                ' Per byte: two hex characters out and one reply character in, where "E" counts as
                ' a failure. Example at 115200 Bd with mcutyp "23": before bytes 0, 32, 64 and so
                ' on the loop waits twice DTime_pagemode, 4 ms; code "73" waits every 64 bytes,
                ' and at 10000 Bd or below there are no such pauses.
                If (datei_bearbeitet Mod 32 = 0) AndAlso ((mcutyp = "23") Or (mcutyp = "43")) AndAlso (SerialPort1.BaudRate > 10000) Then
                    delay(DTime_pagemode)
                    delay(DTime_pagemode)           'pagemode workarround für 89S2051/4051 166 ms = fix für hohe bd-raten 2*(31* 169ms )
                End If
                If ((datei_bearbeitet Mod 64 = 0) And (mcutyp = "73")) AndAlso (SerialPort1.BaudRate > 10000) Then
                    delay(DTime_pagemode)
                    delay(DTime_pagemode)           'pagemode workarround für 89S8253
                End If

                hexchar1 = dez2hex(binarray(datei_bearbeitet)).Substring(0, 1)
                SerialPort1.Write(hexchar1)
                hexchar1 = dez2hex(binarray(datei_bearbeitet)).Substring(1, 1)
                SerialPort1.Write(hexchar1)
                SerialPort1.DiscardOutBuffer()
                wert1 = SerialPort1.ReadChar
                If (Chr(wert1) = "E") Then
                    flashfehler += 1
                End If
                bytesgeflasht = bytesgeflasht + 1
                ProgressBar1.PerformStep()

            Next
            If (flashfehler = 0) Then
                AddHexText("... OK")
            Else
                AddHexText("... FAILED")
            End If
            AddHexText("-------------------------------------------")
            AddHexText("MCU               :  " & RealMCUTyp.Text)
            ' The failure total is listed only for identification code "69".
            If (mcutyp = "69") Then
                AddHexText("Fehler gesamt     : " & Str(flashfehler))

            End If
            AddHexText("Geflashte Bytes   : " & Str(bytesgeflasht))
            ProgressBar1.Value = 1

            ' Timer counts seconds since midnight; the difference is rounded to hundredths, e.g.
            ' 3.456 s gives 345.6, rounded to 346, shown as 3.46.
            zeit = CDec(System.Math.Round((DateAndTime.Timer - zeit) * 100) / 100)
            flashzeit = Str(zeit)
            AddHexText("Dauer Flashvorgang: " & flashzeit & " sek")
            delay(DTime_hi)
            rs_wert = "4" ' pwr off
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
            delay(DTime_hi)
            ' Code "FF" skips the verify section entirely, including its header line.
            If (mcutyp <> "FF") Then         ' verify

                delay(DTime_hi) 'verify
                delay(DTime_hi) 'verify
                delay(DTime_hi) 'verify
                AddHexText("-------------------------------------------")
                HexBytes.Text = (HexBytes.Text & "Verify ")

                If (VerifyCheck.Checked = True) Then
                    readcontroller_verifymode()
                    delay(DTime_hi)
                    delay(DTime_hi)

                    rs_wert = "4" ' pwr off
                    SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
                    delay(DTime_hi)
                Else
                    AddHexText("... ausgeschaltet")
                End If
                AddHexText("-------------------------------------------")
                scrolltobottom()

            End If

dateifehler:
        End Try
        ' Reached both after a finished flash and after the file-error jump, so the chip gets
        ' power-off "4" either way.
        delay(DTime_hi)       ' flash ende
        delay(DTime_hi)
        rs_wert = "4" ' POWEROFF
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(DTime_hi)
    End Sub


    ''' <summary>
    ''' Lets the user pick a HEX file, remembers its name and folder, and lists every line through
    ''' SeparateString with display on, counting anzHexBytes for flashen. Read errors are shown in a
    ''' message box and leave the counts as far as they got.
    ''' </summary>
    Private Sub FileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileButton.Click
        Dim start As Integer = 0
        Dim reader As IO.Stream = Nothing
        Dim OpenFileDialog1 As New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = aktpath
        OpenFileDialog1.Filter = "HEX files (*.HEX)|*.hex|HEX files (*.IHX)|*.ihx|All files (*.*)|*.*"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        AktDatNam.Text = "aktuelle Datei: "

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Try
                ' The stream from OpenFile is not read; it is closed in Finally, while the lines
                ' come from a separate StreamReader on the same file name.
                reader = OpenFileDialog1.OpenFile()

                If (reader IsNot Nothing) Then
                    Using sr As IO.StreamReader = IO.File.OpenText(OpenFileDialog1.FileName)

                        aktfilename = OpenFileDialog1.FileName
                        aktpath = IO.Path.GetDirectoryName(aktfilename)


                        AktDatNam.Text = "Aktuelle Datei: " & aktfilename
                        ' Restarting fensterinhalt with the header drops the previous file's
                        ' listing from the display text.
                        fensterinhalt = "L  ADR  T  HEX-Bytes " & vbCrLf

                        Dim s As String = sr.ReadLine
                        anzHexBytes = 0
                        Do While Not s Is Nothing
                            SeparateString(s, True)
                            s = sr.ReadLine
                            start += 1
                        Loop

                        sr.Close()
                        AddHexText("")
                        AddHexText("Datenbytes gesamt: " & Str(anzHexBytes))
                    End Using

                End If


            Catch ex As Exception
                MessageBox.Show("Lesen von Datenträger nicht möglich! Fehler: " & ex.Message)
            Finally

                If (reader IsNot Nothing) Then
                    reader.Close()
                End If

            End Try

        End If


    End Sub


    ''' <summary>
    ''' ByeTestProg takes the box text as it stands; only later edits are normalised by
    ''' BoxTestBye_TextChanged.
    ''' </summary>
    Private Sub Atmel_ISP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fensterinhalt = ""
        ByeTestProg = BoxTestBye.Text
        ' readcontroller collects the whole reply before reading it, so the reply has to fit into
        ' this buffer.
        SerialPort1.ReadBufferSize = 65536
        SerialPort1.BaudRate = 115200
        ' Without it ReadChar waits forever when no adapter answers the first identification.
        SerialPort1.ReadTimeout = 1000
        ' Nothing has been read yet, so saving is refused until readcontroller or verify
        ' completes.
        bufferempty = True

    End Sub

    Private Sub FlashButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlashButton.Click
        SetEmuFlashmode()
        flashen()
        PwrStatus()
    End Sub

    'Nur zur sicherheit fügt dar dopelten reset-button eine sofortige rücksetzung der flashalgorithmus zum controller in die mainform ein
    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Dim rs_wert As String

        On Error GoTo fehler

        SetEmuFlashmode()
        SerialPort1.ReceivedBytesThreshold = 1
        ' Queued output is dropped so power-off "4" is the next character sent.
        SerialPort1.DiscardOutBuffer()
        rs_wert = "4"
        SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
        delay(DTime_hi)
        PwrStatus()

        Exit Sub
fehler:
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
        Exit Sub
    End Sub


    ''' <summary>
    ''' Erases the chip with command "1" after confirmation; the buffers are then cleared, and
    ''' PwrStatus restores the relay whatever the answer was.
    ''' </summary>
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        Dim strMessage As String = "Ein evtl. bestehendes Programm im Controller wird gelöscht" & vbLf & vbCr & "Wollen Sie das wirklich?"
        Dim strHeading As String = "Warnung"
        Dim MessageButton As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.YesNo
        Dim Antwort As System.Windows.Forms.DialogResult
        Dim rs_wert As String

        On Error GoTo fehler
        Antwort = MessageBox.Show(strMessage, strHeading, MessageButton)
        If Antwort = Windows.Forms.DialogResult.Yes Then

            SetEmuFlashmode()  '4 PowerOn /6 Pagemode

            SerialPort1.ReceivedBytesThreshold = 1
            rs_wert = "1"
            SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
            delay(90)
        End If
        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()
        delay(DTime_hi)
        PwrStatus()
        Exit Sub
fehler:
        StatusMeldung("Fehler in RS-232:", "COM Port nicht verbunden oder nicht vorhanden", "RS-232")
        Exit Sub
    End Sub

    Private Sub BoxTestBye_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoxTestBye.TextChanged
        Dim bvalbyte As Byte
        If (BoxTestBye.Text <> "") Then
            ' Val stops at the first non-hex character. Input above FF keeps its low byte, e.g.
            ' "1A5" gives "A5", and the result is normalised, e.g. "a" becomes "0A".
            bvalbyte = CByte(Val("&H" + BoxTestBye.Text) And 255)
            ByeTestProg = dez2hex(bvalbyte)
        End If
    End Sub

    ''' <summary>
    ''' Identification switches the relay off through SetEmuFlashmode; PwrStatus then restores the
    ''' user's choice.
    ''' </summary>
    Private Sub mcucheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcucheck.Click
        GetAktController()
        PwrStatus()
    End Sub


    ''' <summary>
    ''' Shows the file and flash view: HexBytes with the file, flash, reset and clear buttons, while
    ''' BufferBox and the read, address and save buttons are hidden.
    ''' BufferActiveButton_CheckedChanged sets the exact opposite.
    ''' </summary>
    Private Sub StatusActiveButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusActiveButton.CheckedChanged
        HexBytes.Visible = True

        BufferBox.Visible = False
        FileButton.Visible = True
        FlashButton.Visible = True
        ResetButton.Visible = True
        ClearButton.Visible = True
        writehexfilebutton.Visible = False
        Adressbutton.Visible = False
        mcuread.Visible = False
    End Sub

    Private Sub BufferActiveButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BufferActiveButton.CheckedChanged
        HexBytes.Visible = False
        BufferBox.Visible = True

        FileButton.Visible = False

        FlashButton.Visible = False
        ResetButton.Visible = False

        ClearButton.Visible = False
        writehexfilebutton.Visible = True
        Adressbutton.Visible = True
        mcuread.Visible = True
    End Sub

    ''' <summary>
    ''' Public accessors let other classes read mcutyp and set the read range; readcontroller uses
    ''' the range on its next run.
    ''' </summary>
    Public Function getmcutyp() As String
        Return mcutyp
    End Function
    Public Sub setreadstartadress(ByVal i As Integer)
        readstartadress = i
    End Sub
    Public Sub setreadendadress(ByVal i As Integer)
        readendadress = i
    End Sub
    Public Sub setreadisdone(ByVal b As Boolean)
        readisdone = b
    End Sub

    Private Sub mcuread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mcuread.Click
        SetEmuFlashmode()
        readcontroller()
        PwrStatus()

    End Sub

    ''' <summary>
    ''' Resets the range, switches to the buffer view, identifies the chip and disables this button,
    ''' then opens GetAdresses without waiting, so this method returns before any address is
    ''' entered.
    ''' </summary>
    Private Sub Adressbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Adressbutton.Click

        Dim adressform As New GetAdresses
        readisdone = False
        readstartadress = 0
        readendadress = 0

        BufferActiveButton.Checked = True
        GetAktController()
        Adressbutton.Enabled = False
        adressform.Show()
        PwrStatus()

    End Sub

    Private Sub writehexfilebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles writehexfilebutton.Click
        Dim newFilename As String = ""
        Dim SaveFileDialog1 As New SaveFileDialog()
        Dim reader As IO.Stream = Nothing
        If (bufferempty = True) Then
            StatusMeldung("Bufferspeicher leer:", "Es wurde noch kein MC gelesen", "Hex-speichern")
            Exit Sub
        End If

        SaveFileDialog1.Filter = "HEX files (*.hex)|*.hex|IHX files (*.ihx)|*.ihx|All files (*.*)|*.*"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' OpenFile creates or truncates the chosen file and is closed at once; WriteAllText
            ' below overwrites it with the HEX text.
            reader = SaveFileDialog1.OpenFile()

            If (reader IsNot Nothing) Then
                reader.Close()

            End If
        End If
        ' After Cancel the dialog's FileName is still empty, so nothing is written.
        newFilename = SaveFileDialog1.FileName
        If (newFilename <> "") Then

            writehexfile()
            My.Computer.FileSystem.WriteAllText(newFilename, intelhexstring, False)
            BufferBox.Text = "Intel HEX-Format" & vbCrLf & vbCrLf & intelhexstring _
            & vbCrLf & "Hex-Datei schreiben beendet..."

        End If
    End Sub

    Private Sub Bd_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bd_Button.Click

        Dim bdform As New Baudrateneinstellung
        bdform.Show()
    End Sub

    ''' <summary>
    ''' Sets the port speed and the text the COM handlers show on the next connect; bd is stored as
    ''' its decimal text.
    ''' </summary>
    Public Sub setnewbd(ByVal bd As Integer)

        SerialPort1.BaudRate = bd
        baudstring = bd
    End Sub

    ''' <summary>
    ''' Sends "e" and checks the emulation box when relais_pwr is set, otherwise sends "a" and
    ''' clears it, then waits 90 ms. Nothing is sent while the port is closed, but the box still
    ''' follows the choice.
    ''' </summary>
    Private Sub PwrStatus()
        Dim rs_wert As String

        If (relais_pwr = True) Then
            ICEemulation.Checked = True
            rs_wert = "e"
            If (SerialPort1.IsOpen) Then SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
            delay(90)
        Else
            ICEemulation.Checked = False
            rs_wert = "a"
            If (SerialPort1.IsOpen) Then SerialPort1.Write(rs_wert.ToCharArray, 0, 1)
            delay(90)
        End If

    End Sub

    ''' <summary>
    ''' The probe in IsComPortOpen also sends "4". On a closed port the relay choice is reset to off
    ''' instead of toggled, so a later PwrStatus sends "a".
    ''' </summary>
    Private Sub EmuButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmuButton.Click

        If (IsComPortOpen() = False) Then
            ICEemulation.Checked = False
            relais_pwr = False
            Exit Sub
        End If
        relais_pwr = Not relais_pwr

        PwrStatus()

    End Sub

End Class
