' Stand-in for the ISP adapter, the programmer device on the RS-232 port, which can't be had here.
' It opens a pseudo-terminal, links it under the port name in the current folder (COM5 opens it
' under Mono) and answers the adapter's one-character commands. The flash stays in memory while it
' runs (all FF at start). One line per command handled goes to its own console.
' Aufruf: IspAdapter COM5 [Chipcode: 69, 23, 43 oder 73; Vorgabe 69]
Module IspAdapter
    Declare Function openpty Lib "libc" (ByRef master As Integer, ByRef slave As Integer, name As StringBuilder, termp As IntPtr, winp As IntPtr) As Integer
    Declare Function symlink Lib "libc" (target As String, linkpath As String) As Integer
    Declare Function read Lib "libc" (fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
    Declare Function write Lib "libc" (fd As Integer, buf As Byte(), count As IntPtr) As IntPtr

    Dim master, slave As Integer
    Dim flash(65535) As Byte

    Function Main(args As String()) As Integer
        Dim port As String = args(0)
        Dim code As String = If(args.Length > 1, args(1), "69")
        Dim size As Integer = 0 'Flashgröße des Chips, 0 bei unbekanntem Code
        If code = "69" Then size = 8192
        If code = "23" Then size = 2048
        If code = "43" Then size = 4096
        If code = "73" Then size = 12288
        Dim startadr, offset As Integer
        Dim name As New StringBuilder(256)

        ' Die eigene Slave-Seite bleibt offen, damit die Programme den Port schließen und neu öffnen können.
        If openpty(master, slave, name, IntPtr.Zero, IntPtr.Zero) <> 0 Then Throw New IO.IOException("openpty")
        IO.File.Delete(port)
        If symlink(name.ToString, port) <> 0 Then Throw New IO.IOException("symlink " & port)
        Loeschen()
        Console.WriteLine("IspAdapter " & port & " -> " & name.ToString & ", Chipcode " & code)

        Do
            Dim c As String = ReadChars(1)
            Select Case c
                Case "8"
                    Send(code)
                    Console.WriteLine("8 Chipcode " & code)
                Case "4"
                    Console.WriteLine("4 Reset")
                Case "a"
                    Console.WriteLine("a Relais aus")
                Case "e"
                    Console.WriteLine("e Relais an")
                Case "1"
                    Loeschen()
                    Console.WriteLine("1 Chip gelöscht")
                Case "2"
                    startadr = ReadWord()
                    Console.WriteLine("2 Startadresse " & startadr.ToString("X4"))
                Case "3"
                    offset = ReadWord()
                    Console.WriteLine("3 Bereich " & offset.ToString("X4"))
                Case "6"
                    Dim abgewiesen As Integer = 0
                    For adr As Integer = startadr To startadr + offset
                        Dim b As Byte = Convert.ToByte(ReadChars(2), 16)
                        If adr < size Then
                            flash(adr) = b
                            Send("O")
                        Else
                            abgewiesen += 1
                            Send("E")
                        End If
                    Next
                    Console.WriteLine("6 geschrieben " & startadr.ToString("X4") & "-" & (startadr + offset).ToString("X4") & ": " & HexOf(startadr, offset) & " abgewiesen " & abgewiesen)
                Case "7"
                    Send(HexOf(startadr, offset))
                    Console.WriteLine("7 gelesen " & startadr.ToString("X4") & "-" & (startadr + offset).ToString("X4"))
                Case Else
                    Console.WriteLine("? " & c)
            End Select
        Loop
    End Function

    Sub Loeschen()
        For adr As Integer = 0 To 65535
            flash(adr) = 255
        Next
    End Sub

    ' Bytes des Bereichs als Hex-Zeichen; außerhalb des Flashs FF
    Function HexOf(startadr As Integer, offset As Integer) As String
        Dim sb As New StringBuilder
        For adr As Integer = startadr To startadr + offset
            sb.Append(If(adr < 65536, flash(adr), CByte(255)).ToString("X2"))
        Next
        Return sb.ToString
    End Function

    ' Adresse als zwei Hex-Paare, High-Byte zuerst; jedes Paar wird zurückgeschickt
    Function ReadWord() As Integer
        Dim hi As String = ReadChars(2)
        Send(hi)
        Dim lo As String = ReadChars(2)
        Send(lo)
        Return Convert.ToInt32(hi & lo, 16)
    End Function

    Function ReadChars(n As Integer) As String
        Dim buf(0) As Byte
        Dim s As String = ""
        Do While s.Length < n
            If read(master, buf, New IntPtr(1)).ToInt64 <> 1 Then Throw New IO.IOException("read")
            s &= ChrW(buf(0))
        Loop
        Return s
    End Function

    Sub Send(s As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(s)
        Dim done As Integer = 0
        Do While done < data.Length
            Dim rest(data.Length - done - 1) As Byte
            Array.Copy(data, done, rest, 0, rest.Length)
            Dim n As Long = write(master, rest, New IntPtr(rest.Length)).ToInt64
            If n <= 0 Then Throw New IO.IOException("write")
            done += CInt(n)
        Loop
    End Sub
End Module
