Imports ispprog0._31

''' <summary>
''' The form's jobs through its default instance, as the program joins it, with COM5 opened on the
''' adapter stand-in (AT89S2051) through the COM menu. The chip starts with the test file written
''' by the console program.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so the folder and test.hex exist when
    ''' the constructor flashes the chip.
    ''' </summary>
    ReadOnly adapter As New Adapter("23")
    ''' <summary>
    ''' WriteFile returns only the name, so the file is joined with the folder here into the full
    ''' path that the file dialog gets typed into.
    ''' </summary>
    ReadOnly hexfile As String = Path.Combine(adapter.Folder, adapter.WriteFile("test.hex", ConsoleTests.TestHex))
    ''' <summary>
    ''' Answer reports a box as "title: text". Here the title is RS-232, and the text has two spaces
    ''' after its colon and ends with a line break.
    ''' </summary>
    Shared ReadOnly Rs232Fehler As String = "RS-232: Fehler in RS-232:  COM Port nicht verbunden oder nicht vorhanden" & Environment.NewLine

    Shared ReadOnly Property Isp As Atmel_ISP
        Get
            ' Dialog code such as Atmel_ISP.setnewbd reaches this same default instance. Visual
            ' Basic keeps default instances per thread, so this property is read only inside
            ' Ui.Run, where it yields the form that the program's code works on.
            Return Global.ispprog0._31.My.MyProject.Forms.Atmel_ISP
        End Get
    End Property

    Public Sub New()
        ' Mono's file dialogs start in the desktop folder and refuse a typed name where it does not exist.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        ' The console program must finish, and so release COM5, before the form opens the port. It
        ' runs in the adapter folder, so the relative name test.hex is found.
        adapter.Console("com5 wr test.hex")
        Environment.CurrentDirectory = adapter.Folder
        Ui.Run(Sub()
                   Isp.Show()
                   ' Connecting uses the port's present rate, which is 115200 here, as the first
                   ' test checks.
                   Isp.COM5ToolStripMenuItem.PerformClick()
               End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing a shown form disposes it, and a disposed default instance is replaced on next
        ' access, so each test starts with a fresh form. The form closes its port before the
        ' adapter is killed.
        Ui.Run(Sub() Isp.Close())
        adapter.Dispose()
    End Sub

    Function LastCommands(n As Integer) As String()
        ' Skip(Length − n) keeps the last n log lines. If there are fewer than n lines, a negative
        ' count skips nothing and every line is returned.
        Dim lines As String() = adapter.Received.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Return lines.Skip(lines.Length - n).ToArray()
    End Function

    Function OpenAddressDialog() As GetAdresses
        ' Adressbutton is visible only in the buffer view, and PerformClick does nothing on a
        ' hidden button, so the view is switched first.
        Isp.BufferActiveButton.PerformClick()
        Isp.Adressbutton.PerformClick()
        ' The dialog opens without blocking. Single fails the test if it did not open or if two
        ' are open.
        Return Application.OpenForms.OfType(Of GetAdresses)().Single()
    End Function

    ''' <summary>
    ''' OK stores both addresses and marks the read as prepared; only after that does mcuread read
    ''' the range.
    ''' </summary>
    Sub ReadRange(dialog As GetAdresses, startadr As String, endadr As String)
        dialog.StartBox.Text = startadr
        dialog.EndBox.Text = endadr
        dialog.OKButton.PerformClick()
        Isp.mcuread.PerformClick()
    End Sub

    <Fact>
    Public Sub ComMenuConnectsAndDisconnects()
        Ui.Run(Sub()
                   Assert.Equal(" COM5 - 115200 Baud - 8 Bit - Parity none", Isp.ComStatus.Text)
                   Assert.True(Isp.SerialPort1.IsOpen)
                   ' While connected, the baud rate cannot be changed; Trennen frees the button
                   ' again.
                   Assert.False(Isp.Bd_Button.Enabled)
                   Isp.TrennenToolStripMenuItem.PerformClick()
                   Assert.Equal(" nicht verbunden", Isp.ComStatus.Text)
                   Assert.False(Isp.SerialPort1.IsOpen)
                   Assert.True(Isp.Bd_Button.Enabled)
                   Isp.COM5ToolStripMenuItem.PerformClick()
                   ' Opening COM7 fails with the RS-232 box, and COM5, connected just before, is
                   ' left closed as well. Element 0 is the first box Answer met.
                   Assert.Equal(Rs232Fehler, Answer(AddressOf Isp.COM7ToolStripMenuItem.PerformClick, {"OK"})(0))
                   Assert.Equal(" nicht verbunden", Isp.ComStatus.Text)
                   Assert.True(Isp.Bd_Button.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub BaudrateDialogSetsPortAndStatus()
        Ui.Run(Sub()
                   ' Bd_Button is disabled while connected, so the port is disconnected first.
                   Isp.TrennenToolStripMenuItem.PerformClick()
                   Isp.Bd_Button.PerformClick()
                   Dim dialog As Baudrateneinstellung = Application.OpenForms.OfType(Of Baudrateneinstellung)().Single()
                   Assert.Equal(115200, dialog.BdBox.SelectedItem)
                   dialog.BdBox.SelectedItem = 57600
                   dialog.OKButton.PerformClick()
                   ' The new rate reaches SerialPort1 at once, but the status line shows it only
                   ' after reconnecting.
                   Assert.Equal(57600, Isp.SerialPort1.BaudRate)
                   Isp.COM5ToolStripMenuItem.PerformClick()
                   Assert.Equal(" COM5 - 57600 Baud - 8 Bit - Parity none", Isp.ComStatus.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub McuCheckShowsTheChip()
        Ui.Run(Sub() Isp.mcucheck.PerformClick())
        Ui.Run(Sub() Assert.Equal("AT89S2051", Isp.RealMCUTyp.Text))
        ' Pause touches no form, so it runs outside Ui.Run. After it, mcucheck gets no reply and
        ' shows the RS-232 box.
        adapter.Pause()
        Ui.Run(Sub() Assert.Equal(Rs232Fehler, Answer(AddressOf Isp.mcucheck.PerformClick, {"OK"})(0)))
    End Sub

    <Fact>
    Public Sub FileButtonLoadsTheHexFile()
        Ui.Run(Sub()
                   ' Answer types the full path into the Open dialog's editable box and then
                   ' presses Open.
                   Answer(AddressOf Isp.FileButton.PerformClick, {"Open"}, hexfile)
                   ' Each record is shown as length, address, type, data and checksum, then its
                   ' bytes as text, with a dot for each byte that is not printable.
                   Assert.Contains("10 0000 00 000102030405060708090A0B0C0D0E0F 78 | ................" & vbCrLf & "04 0010 00 41424344 E2 | ABCD" & vbCrLf, Isp.HexBytes.Text)
                   Assert.Contains("Datenbytes gesamt:  20" & vbCrLf, Isp.HexBytes.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub FlashWritesAndVerifies()
        ' A single 3-byte record at 0000 is used. Its checksum is 03+75+80+55 = 14Dh, and 100h−4Dh
        ' = B3h; the blank line must be skipped.
        File.WriteAllLines(hexfile, {":03000000758055B3", "", ":00000001FF"})
        Ui.Run(Sub()
                   Answer(AddressOf Isp.FileButton.PerformClick, {"Open"}, hexfile)
                   Isp.FlashButton.PerformClick()
                   Assert.Contains("upload MCU ... OK" & vbCrLf, Isp.HexBytes.Text)
                   Assert.Contains("Verify ... OK" & vbCrLf, Isp.HexBytes.Text)
               End Sub)
        ' The adapter logs one write of exactly the three bytes, at 0000–0002.
        Assert.Contains("6 geschrieben 0000-0002: 758055 abgewiesen 0", adapter.Received)
        ' falsche Prüfsumme; Record ohne seine Datenbytes
        Dim before As String = adapter.Received
        ' The checksum B4 is one more than the right B3, so the file is refused and no box opens.
        File.WriteAllLines(hexfile, {":03000000758055B4", ":00000001FF"})
        Ui.Run(Sub()
                   Answer(AddressOf Isp.FileButton.PerformClick, {"Open"}, hexfile)
                   Isp.FlashButton.PerformClick()
                   Assert.Contains("Datei fehlerhaft: MCU nicht geflasht", Isp.HexBytes.Text)
               End Sub)
        ' The middle record declares three bytes but carries none. This raises a box with an empty
        ' title, so Answer's entry starts with ": ".
        File.WriteAllLines(hexfile, {":03000000758055B3", ":03000300FA", ":00000001FF"})
        Ui.Run(Sub()
                   Answer(AddressOf Isp.FileButton.PerformClick, {"Open"}, hexfile)
                   Assert.StartsWith(": Fehler ", Answer(AddressOf Isp.FlashButton.PerformClick, {"OK"})(0))
                   Assert.Contains("Datei fehlerhaft: MCU nicht geflasht", Isp.HexBytes.Text)
               End Sub)
        ' Only the log lines written after `before` are checked, so the first, successful flash
        ' does not count. Neither broken file may erase the chip.
        Assert.DoesNotContain("1 Chip gelöscht", adapter.Received.Substring(before.Length))
    End Sub

    <Fact>
    Public Sub ResetAndEraseReachTheAdapter()
        Ui.Run(Sub() Isp.ResetButton.PerformClick())
        ' The reset is framed by two relay-off commands.
        Assert.Equal({"a Relais aus", "4 Reset", "a Relais aus"}, LastCommands(3))
        ' ClearButton asks first, and "Yes" lets the erase go through, again framed by relay-off
        ' commands.
        Ui.Run(Sub() Answer(AddressOf Isp.ClearButton.PerformClick, {"Yes"}))
        Assert.Equal({"a Relais aus", "1 Chip gelöscht", "a Relais aus"}, LastCommands(3))
    End Sub

    <Fact>
    Public Sub TestIspWritesTheTestProgramWithTheBoxByte()
        Dim boxes As List(Of String) = Nothing
        Ui.Run(Sub()
                   ' The box text "1a5" ends up as the byte A5 at 0002 in the written program, as
                   ' the log check below shows.
                   Isp.BoxTestBye.Text = "1a5"
                   ' Two boxes appear: a question answered Yes, then the flash status answered OK,
                   ' which is element 1.
                   boxes = Answer(AddressOf Isp.Startbutton.PerformClick, {"Yes", "OK"})
               End Sub)
        ' The test program has five bytes, 0000–0004.
        Assert.Contains("6 geschrieben 0000-0004: 7580A580FE abgewiesen 0", adapter.Received)
        Assert.Equal("Flashstatus: Fehler:   0" & Environment.NewLine, boxes(1))
    End Sub

    <Fact>
    Public Sub StatusAndBufferSwitchTheControls()
        Ui.Run(Sub()
                   Isp.BufferActiveButton.PerformClick()
                   ' The buffer view shows BufferBox with the save, address and read buttons; it
                   ' hides HexBytes and the flash button. The status view turns all six around.
                   Assert.Equal({False, True, False, True, True, True}, {Isp.HexBytes.Visible, Isp.BufferBox.Visible, Isp.FlashButton.Visible, Isp.writehexfilebutton.Visible, Isp.Adressbutton.Visible, Isp.mcuread.Visible})
                   Isp.StatusActiveButton.PerformClick()
                   Assert.Equal({True, False, True, False, False, False}, {Isp.HexBytes.Visible, Isp.BufferBox.Visible, Isp.FlashButton.Visible, Isp.writehexfilebutton.Visible, Isp.Adressbutton.Visible, Isp.mcuread.Visible})
               End Sub)
    End Sub

    <Fact>
    Public Sub AddressDialogThenReadDumpsThatRange()
        Ui.Run(Sub()
                   Dim dialog As GetAdresses = OpenAddressDialog()
                   ' The dialog offers the whole AT89S2051 flash, 0000–07FF.
                   Assert.Equal({"0000", "07FF"}, {dialog.StartBox.Text, dialog.EndBox.Text})
                   Assert.False(Isp.Adressbutton.Enabled)
                   ' 0000–001F is 32 bytes, which makes two dump lines. Bytes 0014h onward show
                   ' the FF of unwritten flash.
                   ReadRange(dialog, "0000", "001F")
                   Assert.True(Isp.Adressbutton.Enabled)
                   Assert.EndsWith("0000: 000102030405060708090A0B0C0D0E0F    ................" & vbCrLf & "0010: 41424344FFFFFFFFFFFFFFFFFFFFFFFF" & vbCrLf, Isp.BufferBox.Text)
                   ' 32769 Bytes sind mehr Zeichen, als der Empfangspuffer fasst.
                   Assert.Equal("RS-232: Fehler in RS-232:  Zeitüberschreitung beim Lesen" & Environment.NewLine, Answer(Sub() ReadRange(OpenAddressDialog(), "0000", "8000"), {"OK"})(0))
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesTheReadAsIntelHex()
        Dim saved As String = Path.Combine(adapter.Folder, "out.hex")
        Ui.Run(Sub()
                   ReadRange(OpenAddressDialog(), "0000", "001F")
                   Answer(AddressOf Isp.writehexfilebutton.PerformClick, {"Save"}, saved)
               End Sub)
        ' The saved file holds two 16-byte records for 0000–001F and then the end record. The
        ' first record matches the console test's first line exactly.
        Assert.Equal({ConsoleTests.TestHex(0), ":1000100041424344FFFFFFFFFFFFFFFFFFFFFFFFE2", ":00000001FF"}, File.ReadAllLines(saved))
    End Sub

    <Fact>
    Public Sub EmuButtonSwitchesTheRelay()
        Ui.Run(Sub() Isp.EmuButton.PerformClick())
        ' Each click on EmuButton resets the target and then switches the relay. The first click
        ' turns it on, and ICEemulation follows.
        Assert.Equal({"4 Reset", "e Relais an"}, LastCommands(2))
        Ui.Run(Sub()
                   Assert.True(Isp.ICEemulation.Checked)
                   Isp.EmuButton.PerformClick()
                   Assert.False(Isp.ICEemulation.Checked)
               End Sub)
        Assert.Equal({"4 Reset", "a Relais aus"}, LastCommands(2))
    End Sub

    <Fact>
    Public Sub JobsWithoutTheirDataAreRefused()
        Ui.Run(Sub()
                   ' Without a loaded file, Flash only shows a file error box.
                   Assert.Equal("Dateifehler: Keine Uploaddatei geladen", Answer(AddressOf Isp.FlashButton.PerformClick, {"OK"})(0))
                   Isp.BufferActiveButton.PerformClick()
                   ' Saving before any read is refused.
                   Assert.Contains("Bufferspeicher leer:  Es wurde noch kein MC gelesen", Answer(AddressOf Isp.writehexfilebutton.PerformClick, {"OK"})(0))
                   ' An end address below the start address is rejected once mcuread runs.
                   Assert.Contains("Endadresse ist kleiner als Anfangsadresse", Answer(Sub() ReadRange(OpenAddressDialog(), "0010", "0000"), {"OK"})(0))
                   Isp.TrennenToolStripMenuItem.PerformClick()
                   ' The view goes back to status so that the flash button is visible and
                   ' PerformClick reaches it.
                   Isp.StatusActiveButton.PerformClick()
                   Assert.Equal(Rs232Fehler, Answer(AddressOf Isp.FlashButton.PerformClick, {"OK"})(0))
                   ' The confirmation comes first, and even after "No" the missing connection is
                   ' reported as a second box.
                   Assert.Equal(Rs232Fehler, Answer(AddressOf Isp.ClearButton.PerformClick, {"No", "OK"})(1))
               End Sub)
    End Sub
End Class
