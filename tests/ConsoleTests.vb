<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts its own Adapter, so the flash begins all FF and the log holds only that test's
''' commands.
''' </summary>
Public Class ConsoleTests
    ' 20 Bytes ab 0000h: ein voller und ein kurzer Record
    Public Shared ReadOnly TestHex As String() = {":10000000000102030405060708090A0B0C0D0E0F78", ":0400100041424344E2", ":00000001FF"}

    <Fact>
    Public Sub NoArgumentsShowsSyntax()
        Using a As New Adapter
            ' The exit code starts at -1, so the check below proves that the program set 0 itself.
            Dim rc As Integer = -1
            Dim output As String = a.Console("", rc)
            Assert.Contains("Syntax:", output)
            Assert.Contains("ISP_console2c1 com5 wr test.hex", output)
            Assert.Equal(0, rc)
        End Using
    End Sub

    <Fact>
    Public Sub PortOnlyAndIdNameTheController()
        Using a As New Adapter("23")
            Assert.Contains("Gefundener Controller: AT89S2051", a.Console("com5"))
            ' With id, the output ends with the bare controller name on a line of its own.
            Assert.EndsWith(vbCrLf & "AT89S2051" & Environment.NewLine, a.Console("com5 id"))
        End Using
        ' The adapter answers any code it is given. Code 99 has no flash size there, and the
        ' console names no controller.
        Using a As New Adapter("99")
            Assert.Contains("Gefundener Controller: --- keine ---", a.Console("com5 id"))
        End Using
        Using a As New Adapter
            ' Pause freezes the adapter, so the chip query gets no reply. The console reports this
            ' as an RS-232 error rather than as an unexpected error.
            a.Pause()
            Assert.Contains("Fehler in RS-232: COM Port nicht verbunden oder nicht vorhanden", a.Console("com5 id"))
        End Using
    End Sub

    <Fact>
    Public Sub ResResetsTheTarget()
        Using a As New Adapter
            ' Received starts with the adapter's own start line, which Skip(1) drops. The commands
            ' that follow are the chip query and two resets.
            Assert.Contains("Reset Zielcontroller ... OK", a.Console("com5 res"))
            ' einmal nach der Erkennung, einmal als Reset
            Assert.Equal({"8 Chipcode 69", "4 Reset", "4 Reset"}, a.Received.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub WrFlashesAndVerifies()
        Using a As New Adapter("23")
            Dim rc As Integer = -1
            ' The blank line between the records must be skipped without error. The file holds 16
            ' + 4 data bytes at 0000h–0013h, and the adapter logs them as one write with an
            ' inclusive range.
            Dim output As String = a.Console("com5 wr " & a.WriteFile("test.hex", TestHex(0), "", TestHex(1), TestHex(2)) & " +V", rc)
            Assert.Contains("Geflashte Bytes      :  20", output)
            Assert.Contains("Verify OK", output)
            Assert.Equal(0, rc)
            Assert.Contains("6 geschrieben 0000-0013: 000102030405060708090A0B0C0D0E0F41424344 abgewiesen 0", a.Received)
        End Using
        ' falsche Prüfsumme; Record ohne seine Datenbytes
        For Each broken As String In {":0400100041424344E3", ":03000300FA"}
            Using a As New Adapter("23")
                Dim rc As Integer = -1
                ' E3 is one more than the right checksum E2, since 04+10+41+42+43+44 = 11Eh and
                ' 100h−1Eh = E2h. The record :03000300FA has a correct header checksum (100h−06h)
                ' but declares three data bytes it lacks. Either way the exit code is 1 and the
                ' chip is not even erased.
                Assert.Contains("Controller nicht geflasht", a.Console("com5 wr " & a.WriteFile("broken.hex", TestHex(0), broken, TestHex(2)) & " +V", rc))
                Assert.Equal(1, rc)
                Assert.DoesNotContain("1 Chip gelöscht", a.Received)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub RdSavesTheWholeFlashAsIntelHex()
        Using a As New Adapter("23")
            a.Console("com5 wr " & a.WriteFile("test.hex", TestHex))
            Assert.Contains(" ...OK!", a.Console("com5 rd out.hex"))
            Dim lines As String() = File.ReadAllLines(Path.Combine(a.Folder, "out.hex"))
            ' The AT89S2051 has 2048 bytes of flash, which makes 2048/16 = 128 data records plus
            ' the end record.
            Assert.Equal(129, lines.Length)
            Assert.Equal(TestHex(0), lines(0))
            ' Bytes 0014h onward were never written, so they read back as the FF the adapter
            ' starts with.
            Assert.Equal(":1000100041424344FFFFFFFFFFFFFFFFFFFFFFFFE2", lines(1))
            For i As Integer = 0 To 127
                ' The first nine characters are the colon, length 10h, the address i×16 and type
                ' 00; for example, i = 127 gives ":1007F000".
                Assert.Equal(":10" & (i * 16).ToString("X4") & "00", lines(i).Substring(0, 9))
                Dim sum As Integer = 0
                ' This sums every byte pair after the colon, checksum included, and a valid record
                ' totals 0 mod 256. A 16-byte record has 43 characters, so j runs over 1, 3 … 41,
                ' which covers all 21 bytes.
                For j As Integer = 1 To lines(i).Length - 2 Step 2
                    sum += Convert.ToInt32(lines(i).Substring(j, 2), 16)
                Next
                Assert.Equal(0, sum Mod 256)
            Next
            Assert.Equal(":00000001FF", lines(128))
        End Using
    End Sub

    <Fact>
    Public Sub MissingPortIsAnUnexpectedError()
        Using a As New Adapter
            Dim rc As Integer = -1
            ' COM7 does not exist in the adapter's folder, so opening the port fails. Unlike a
            ' silent adapter, this ends as an unexpected error with exit code 1.
            Assert.Contains("unerwarteter Fehler ist aufgetreten", a.Console("com7 id", rc))
            Assert.Equal(1, rc)
        End Using
    End Sub

    <Fact>
    Public Sub BytesPastTheFlashAreRefusedAndFailTheVerify()
        Using a As New Adapter("69")
            ' Two bytes are placed at 2000h, just past the 8192-byte flash of chip 69. The
            ' checksum is 100h−(02+20+AA+BB = 187h mod 100h) = 79h. The adapter answers E for each
            ' byte, which gives 2 errors, and the verify fails at 2000.
            Dim output As String = a.Console("com5 wr " & a.WriteFile("past.hex", ":02200000AABB79", ":00000001FF") & " +V")
            Assert.Contains("Fehler gesamt        :  2", output)
            Assert.Contains("Verify-Fehler ab Adresse: 2000", output)
        End Using
    End Sub
End Class
