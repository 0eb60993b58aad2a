Option Strict Off
Option Explicit On

Imports System.IO.Ports.SerialPort      'fügt serialport namespace hinzu -> http://msdn.microsoft.com/en-us/library/system.io.ports.serialport.aspx

Module ISP_console3c1
    Dim s As String

    Dim param() As String
    Dim paramanz As Byte

    Dim cmdzeil As String = Command() 'Kommandozeile

    Dim aktfilename As String 'Name der Datei für aktuellen Lese/Schreibvorgang
    Dim baudstring As String = "115200" 'momentane Baudrate in String
    Dim mcutyp As String = "-----" 'typ des aktuellen, angeschlossenen Controllers
    ''' <summary>
    ''' Holds two hex characters per flash byte as they arrive after command "7".
    ''' </summary>
    Dim chararray(65536) As Char    'Puffer zum Lesen / Schreiben
    Dim progressbar1 As New textbargraph

    Dim serialPort1 As New System.IO.Ports.SerialPort   'serieller Port

    Dim conkey As New ConsoleKeyInfo
    Dim i As Integer
    Dim anzhexbytes As Integer

    Dim fehlercode As Integer

    Dim b As Byte
    Dim ch As Char

    ' Verzögerungszeiten atmega
    Dim DTime_lo As Integer = 1 'kleinste Zeiteinheit(6 cpu takte)
    Dim DTime_med As Integer = 10
    Dim DTime_hi As Integer = 83
    Dim DTime_pagemode As Integer = 2   'Wartezeit im flash-pagemode
    Dim spansecs As TimeSpan
    Dim flashfehler As Integer

    Dim ByeTestProg As String

    'Controller Daten Lesepuffer
    Dim readstartadress As Integer 'Startadresse zum Lesen
    Dim readendadress As Integer 'Endadresse zum Lesen
    Dim readisdone As Boolean 'Signalisiert Fertigkeit des Ausleseprozesses
    Dim bufferempty As Boolean 'Signalisiert ob der Puffer schon mit valider Flashdaten gefüllt ist
    Dim bufferstartadr As Integer 'ist die Startadresse der Flashdaten im Puffer
    Dim bufferlength As Integer 'ist die Länge der Flashdaten im Puffer

    Dim pufferstring As String ' Puffer, ein String für Mess- bzw. Lesedaten
    Dim binarray(65536) As Byte 'Array Puffer, Byte-Array für auszuwertende Verify - Daten
    Dim binarray_verify(65536) As Byte ' temporäres Array für das Verify nach dem Flashen
    Dim intelhexstring As String ' String im Intel-Hex Format für das Lesen und Schreiben

    Dim highestadress As UInt32 ' höchste Adresse im Intel-HEX File, wichtig zum flashen
    Dim mcuident As String 'Identifizierung des Atmel µC
    Dim checkverify As Boolean 'für 1 nach dem Flashen einen Verify aufrufen

    '---------------------------------------
    Public Function GetCommandLineArgs() As String()
        Return cmdzeil.Split(" "c)
    End Function

    Private Sub writeln(ByVal s As Object)
        Console.WriteLine(s)
    End Sub
    Private Sub write(ByVal s As Object)
        Console.Write(s)
    End Sub
    ''' <summary>
    ''' Returns exactly two uppercase hex digits. 48 is "0" and 55 is "A" minus 10. Example: 171
    ''' splits into 10 and 11, which gives "AB".
    ''' </summary>
    Function dez2hex(ByVal hexw As Byte) As String
        'wandelt dezimal in hexadecimale Werte
        Dim highbyte As Byte = 0
        Dim c As Char = Chr(0)
        Dim hexstring As String = ""

        highbyte = Int(hexw / 16) 'highbyte ermitteln
        If highbyte > 9 Then
            c = Chr(highbyte + 55)
        Else
            c = Chr(highbyte + 48)
        End If
        hexstring = c
        highbyte = hexw And 15
        If highbyte > 9 Then
            c = Chr(highbyte + 55)
        Else
            c = Chr(highbyte + 48)
        End If
        hexstring = hexstring & c

        Return hexstring
    End Function
    Private Sub delay(ByVal w As Integer)
        Dim ztdt As Date = Date.Now
        Dim zt As Int64 = ztdt.Ticks

        ' Date ticks count 100 ns units, so w is in milliseconds and the wait lasts more than w
        ' ms. The loop keeps a core busy the whole time.
        Do
            ztdt = Date.Now
        Loop Until ztdt.Ticks - zt > w * TimeSpan.TicksPerMillisecond
    End Sub
    Private Function GetAktController() As String
        'liefert typ des aktuellen Controllers
        'Wert vom Controller abholen
        Dim idstring As String = "--- keine ---"
        Dim id As String
        Dim serstring As String

        ' A serial error or a ReadChar timeout jumps to Abbruch and leaves mcuident and mcutyp as
        ' they were.
        On Error GoTo Abbruch

        serstring = "8"

        ' Command "8" makes the programmer return two ID characters. The "4" sent after it resets
        ' the target, so every identification also restarts the chip.
        serialPort1.Write(serstring.ToCharArray, 0, 1)
        id = ChrW(serialPort1.ReadChar())
        id = id & ChrW(serialPort1.ReadChar())

        serstring = "4"
        serialPort1.Write(serstring.ToCharArray, 0, 1)

        ' An unknown ID keeps "--- keine ---", but mcuident still receives the raw code, which
        ' flashen uses for the page timing.
        If id = "69" Then idstring = "AT89S51 / S52"
        If id = "23" Then idstring = "AT89S2051"
        If id = "43" Then idstring = "AT89S4051"
        If id = "73" Then idstring = "AT89S8253"

        mcuident = id
        mcutyp = idstring
        Return idstring
Abbruch:
        writeln("Fehler in RS-232: COM Port nicht verbunden oder nicht vorhanden")
        Return Nothing
    End Function
    Private Sub SeparateString(ByVal s As String, ByVal visable As Boolean)

        ' Funktion: wandelt den übergebenen Intel-Hex-Record in Daten und 
        '           checkt den String.. wenn s visable=true ausgabe des
        '           Datencontents als Hex- und ASCII-Werte

        'Aktionen: anzhexbytes zählt die Gesamtzahl der Datenbytes
        '          mcutyp ist Typ des Targetcontrollers

        Dim wert As Integer
        Dim hexstring As String = ""
        Dim rechcheck As String
        Dim check1 As Byte
        Dim i As Integer
        Dim anzbytes As Integer
        Dim asciistring As String = ""

        check1 = 0
        If s.StartsWith(":") Then
            ' A record is ":" followed by hex pairs, and the last pair is the checksum. anzbytes
            ' therefore counts the length, two address bytes, the type and the data. Example: 17
            ' characters give 7 bytes, 3 of them data. A blank line is passed over.
            anzbytes = (s.Length - 3) / 2

            ' The first four bytes (i 0 to 3) are the length, address high, address low and type,
            ' so they are neither counted nor shown as ASCII.
            For i = 0 To anzbytes - 1
                hexstring = s.Substring(i * 2 + 1, 2)
                ' With Option Strict Off, the "&h" string converts to Integer as a hex literal.
                wert = "&h" & hexstring
                'Datenbytes zählen und als ASCII sammeln
                If i > 3 Then               '4 Bytes übergehen
                    If s.Substring(7, 2) = "00" Then 'nur Daten records zählen
                        anzhexbytes = anzhexbytes + 1
                    End If
                    If wert > 31 Then
                        asciistring = asciistring & Chr(wert)
                    Else
                        asciistring = asciistring & "."
                    End If
                End If
                check1 = wert + check1 And 255
            Next i
            check1 = Not check1
            ' The checksum is the two's complement of the byte sum. A sum of 0 gives Not = 255 and
            ' a checksum of 00; handling that case apart keeps 256 out of dez2hex, which takes a
            ' Byte. Example: a sum of E2h, after Not, gives 1Dh, and adding 1 gives 1Eh.
            If check1 = 255 Then ' checksumme ermitteln
                rechcheck = "00"
            Else
                rechcheck = dez2hex(check1 + 1)
            End If
            If rechcheck <> s.Substring(anzbytes * 2 + 1, 2) Then
                ' fehlercode stops flashen before the chip is erased.
                fehlercode = 1
            End If


        End If
    End Sub
    ''' <summary>
    ''' Works in two passes over the file: a check pass, then a pass that fills binarray. Erasing
    ''' and writing the chip happen in the Finally block, which skips them when fehlercode tells of
    ''' a checksum error, a record the second pass could not read, or a file without data bytes.
    ''' </summary>
    Private Sub flashen()
        'Funktion:  liest aktuelle INTEL-HEX-Datei aus aktfilename und übergibt die Daten an den 
        '           angeschlossenen Atmel_µC
        '
        'Aktionen:  *aktfilename enthält den Namen der aktuellen INTEL-HEX-Datei
        '           *mcutyp (string )bestimmt den Atmel-Typ (wird gesetzt)

        Dim adrlow As Integer
        Dim adr As Integer
        Dim recadr As Integer 'Adresse des aktuellen Datenbytes im Record
        Dim adrlow_i As Byte
        Dim i As Integer 'allround-zähler
        Dim wert1 As Char
        Dim wert2 As Char
        Dim readingdone As Boolean
        Dim bytesgelesen As Integer 'soviel bytes vom HEX-File wurden gelesen
        Dim tp As Double 'Zeitpunkt
        Dim flashzeit As Decimal
        Dim tdauer As String
        Dim bytesgeflasht As Integer
        Dim flashfehler As Integer
        Dim rs232_string As String
        Dim statusstring As String 'Status-String vom MC


        Dim binary As System.IO.Stream = Nothing

        readingdone = False      'Notifikation für fertiges Lesen der HEX-Datei
        bytesgelesen = 0
        bytesgeflasht = 0
        tp = 0
        flashfehler = 0

        GetAktController()

        'Array binarray für Flashdaten initialisieren

        highestadress = 0
        ' 255 is the value of erased flash. Addresses that no record covers are sent as FF,
        ' because the transfer always runs from 0 to highestadress.
        For adr = 0 To 65535
            binarray(adr) = 255
        Next

        Try
            If aktfilename <> "" Then
                Using sr As System.IO.StreamReader = _
                    System.IO.File.OpenText(aktfilename)
                    Dim s1 As String
                    ' Schleife, läuft bis Reader am Ende der Datei
                    s1 = sr.ReadLine()
                    ' This first pass only checks checksums and counts data bytes into
                    ' anzhexbytes.
                    anzhexbytes = 0
                    Do While (Not s1 Is Nothing)
                        SeparateString(s1, False)
                        s1 = sr.ReadLine()
                        adr = adr + 1
                    Loop
                    sr.Close()

                End Using
            End If
            'In Puffer strhex stehen jetzt die Flash-Daten des Intel-HEX-Files
        Finally
        End Try
        'Progressbar initialisieren
        progressbar1.minimum = 1
        progressbar1.value = 1

        'Jetzt Einlesen der HEX-Datei und Flashen des Datenstroms
        Try
            Dim s1 As String
            Dim sr As IO.StreamReader

            If aktfilename <> "" Then
                sr = System.IO.File.OpenText(aktfilename)
                Using sr
                    serialPort1.ReceivedBytesThreshold = 10
                    serialPort1.ReadTimeout = 2500

                    s1 = sr.ReadLine() 'hole erste Zeile
                    tp = 0
                    flashfehler = 0
                    Do While Not s1 Is Nothing And readingdone = False
                        If s1.StartsWith(":") Then
                            If s1.Substring(7, 2) = "00" Then
                                'ermittle Wort-Nummer
                                'Datensätze mit Recordtyp 00 enthalten die Flashdaten...
                                i = "&h" & s1.Substring(1, 2)
                                adrlow = i - 1
                                i = "&h" & s1.Substring(3, 2)
                                recadr = i
                                ' The record address is big-endian: characters 3-4 are the high
                                ' byte and 5-6 the low byte.
                                recadr = recadr * 256
                                i = "&h" & s1.Substring(5, 2)
                                recadr = recadr + i
                                ' Eleven characters of a record are not data: the colon, length,
                                ' address, type and checksum. The record's own length field is not
                                ' used, so the count comes from the line length. Example: a
                                ' 43-character line holds 16 bytes.
                                For adrlow_i = 0 To (s1.Length - 11) / 2 - 1

                                    wert1 = s1.Substring(9 + adrlow_i * 2, 1)
                                    wert2 = s1.Substring(10 + adrlow_i * 2, 1)
                                    i = "&h" & wert1 & wert2
                                    'Array mit Flashdaten aktualisieren
                                    binarray(recadr) = i
                                    recadr = recadr + 1
                                    If recadr > highestadress Then
                                        highestadress = recadr
                                    End If
                                Next adrlow_i
                            Else
                                If s1.Substring(7, 2) = "01" Then 'Datenende erreicht
                                    readingdone = True 'beendet Leseloop
                                End If
                            End If

                        End If


                        s1 = sr.ReadLine() 'hole nächste Zeile
                    Loop
                    sr.Close()
                End Using
            End If
        Catch e As Exception
            writeln("Fehler " & e.Message)
            fehlercode = 1
        Finally
            If Not binary Is Nothing Then binary.Close()
            If highestadress = 0 Then fehlercode = 1 'keine Datenbytes, nichts zu flashen
            If fehlercode <> 0 Then GoTo Dateifehler

            ' After the loop, highestadress is one past the last data byte written, and the
            ' decrement turns it into the last address to program. Example: a single 16-byte
            ' record at 0000h leaves 10h, which becomes 0Fh.
            highestadress -= 1 ' Bug ? Korrektur

            'Code des Controllers vor dem Flashen löschen
            rs232_string = gethexword(highestadress)

            write("Clear Zielcontroller :")
            serialPort1.ReceivedBytesThreshold = 10
            serialPort1.ReadTimeout = 2500

            ' Command "1" clears the chip. The three DTime_hi waits (over 250 ms in all) give the
            ' erase time before the next command.
            rs232_string = "1"   '1. rs232-Zeile: Kommando zum clearen des Controllers senden
            serialPort1.Write(rs232_string.ToCharArray, 0, 1)
            delay(DTime_hi)
            delay(DTime_hi)
            delay(DTime_hi)
            writeln(" OK")
            'Zeitmessung starten
            flashzeit = Timer

            writeln("Flash bis Adr.       : " + Hex(highestadress) + "h")
            writeln("")
            write("Flash-Modus " & mcutyp)
            progressbar1.showscala()
            progressbar1.showvalue()
            tp = 0
            flashfehler = 0

            ' rs232_string Sende-Stringbufferinit..
            ' statusstring Status-String vom MC
            statusstring = ""
            rs232_string = ""
            progressbar1.maximum = highestadress

            flashzeit = Timer
            rs232_string = "3" 'rs232-Zeile: Endadresse senden
            serialPort1.Write(rs232_string.ToCharArray, 0, 1)

            ' gethexword gives four digits with the high byte first, so the pair at index 0 is the
            ' high-order byte. A last address of 07FFh goes out as "07", then "FF". Each pair
            ' comes back as a two-character echo that is read before the next pair is sent.
            rs232_string = gethexword(highestadress)

            'MC will Lo- , dann Hi-Adresse von highestadress
            serialPort1.Write(rs232_string.ToCharArray, 0, 2)
            i = serialPort1.ReadChar()
            i = serialPort1.ReadChar() 'echo lesen
            serialPort1.Write(rs232_string.ToCharArray, 2, 2) 'HI-Adr schieben
            i = serialPort1.ReadChar() 'echo lesen
            i = serialPort1.ReadChar() 'echo lesen

            'Startadresse der Daten schieben= 0000 hier
            rs232_string = "2" 'rs232-Zeile: Startadresse senden
            serialPort1.Write(rs232_string.ToCharArray, 0, 1)

            'Sende Startadr. NUR
            rs232_string = "0000"
            serialPort1.Write(rs232_string.Substring(0, 2)) ' Lo
            i = serialPort1.ReadChar() 'echo lesen
            i = serialPort1.ReadChar() 'echo lesen
            serialPort1.Write(rs232_string.Substring(2, 2))  'Hi
            i = serialPort1.ReadChar() 'echo lesen
            i = serialPort1.ReadChar() 'echo lesen
            ' From "6" on, every byte is sent as the two uppercase hex characters produced by
            ' dez2hex.
            rs232_string = "6" 'rs232-Zeile: flash transfer start
            serialPort1.Write(rs232_string.ToCharArray, 0, 1)

            For adr = 0 To highestadress
                ' At every 32-byte page boundary of an AT89S2051/4051 (64 bytes for an AT89S8253,
                ' below), the programmer needs time to write the previous page. Two waits of more
                ' than DTime_pagemode ms are inserted before the first byte of the next page.
                If adr Mod 32 = 0 AndAlso (mcuident = "23" Or mcuident = "43") Then 'Atmel muß seine Seite beschreiben --> Page-Mode
                    'hier zwei delays einfügen
                    delay(DTime_pagemode)
                    delay(DTime_pagemode)
                End If
                If adr Mod 64 = 0 And mcuident = "73" Then 'Atmel muß seine Seite beschreiben --> Page-Mode
                    'hier zwei delays einfügen
                    delay(DTime_pagemode)
                    delay(DTime_pagemode)
                End If

                wert1 = dez2hex(binarray(adr)).Substring(0, 1)
                serialPort1.Write(wert1)
                wert1 = dez2hex(binarray(adr)).Substring(1, 1)
                serialPort1.Write(wert1)
                serialPort1.DiscardOutBuffer()


                'recv buffer checken auf Error
                i = serialPort1.ReadChar()
                ' The programmer answers each byte with one character, and "E" marks a failed
                ' byte. With ReadTimeout at 2500, a missing answer throws TimeoutException, which
                ' leaves this Finally and ends in Main's error handler.
                If Chr(i) = "E" Then flashfehler = flashfehler + 1


                bytesgeflasht = bytesgeflasht + 1

                progressbar1.performstep()

            Next adr

            writeln(vbCrLf)

            writeln("MCU                  :  " & mcutyp)
            If mcuident = "69" Then
                writeln("Fehler gesamt        : " & Str(flashfehler))
            End If
            writeln("Geflashte Bytes      : " & Str(bytesgeflasht))

            progressbar1.value = 1
            flashzeit = Math.Round(((Timer - flashzeit) * 100)) / 100
            tdauer = Str(flashzeit)
            writeln("Dauer Flashvorgang   : " & tdauer & " sek")

            '---Starte das Testprogramm---
            'Durchzuführen, wenn keine Fehler aufgetreten sind oder der Controllertyp nicht AT89S51 / S52 ist
            If flashfehler = 0 Or mcuident <> "69" Then
                ' "4" is the same command ResetMC sends, so the target restarts with the new code.
                rs232_string = "4"
                serialPort1.Write(rs232_string.ToCharArray, 0, 1)
            End If

Dateifehler:
        End Try

    End Sub
    Private Sub ResetMC()
        ' schickt das Resetkommando 4
        serialPort1.ReceivedBytesThreshold = 1
        serialPort1.DiscardOutBuffer()
        Dim ser As String = "4"  'sende Reset
        serialPort1.Write(ser.ToCharArray(), 0, 1)

        delay(DTime_hi)
    End Sub
    Private Sub MiniTerminal()
        progressbar1.value = 100
        progressbar1.minimum = 1
        progressbar1.maximum = 100
        progressbar1.reset()
        progressbar1.showscala()
        progressbar1.showvalue()

        writeln("")
        serialPort1.Close()
        serialPort1.BaudRate = 115200
        ' PortName can only be changed on a closed port, hence the Close first.
        serialPort1.PortName = param(0).ToUpper
        serialPort1.Open()
        writeln(vbCrLf & "RS-232 geöffnet: " + param(0).ToUpper + " - " + baudstring + " Baud - 8 Bit - Parity none" + vbCrLf)
        i = 0
        Do
            ' PC READ
            If Console.KeyAvailable Then
                conkey = Console.ReadKey(True)
                ' ConsoleKey codes of letters equal their uppercase ASCII codes, so adding 32
                ' sends the lowercase character. Example: A (65) goes out as "a". Escape ends the
                ' loop and is not sent.
                ch = Chr(conkey.Key)
                If ch <> Chr(27) Then
                    If Asc(ch) > 64 Then
                        ch = Chr(Asc(ch) + 32)
                    End If
                    serialPort1.Write(ch)
                End If
            End If
            If serialPort1.BytesToRead > 0 Then
                b = serialPort1.ReadByte
                ' A line feed (10) from the target becomes a console line break.
                If b = 10 Then
                    writeln("")
                Else
                    write(ChrW(b))
                End If
            End If
            i = i + 1
        Loop Until conkey.Key = ConsoleKey.Escape
        serialPort1.Close()
    End Sub
    ''' <summary>
    ''' Pads to at least four digits, and callers use the first four characters as the high pair,
    ''' then the low pair. Example: 2047 gives "07FF".
    ''' </summary>
    Public Function gethexword(ByVal wert As Integer) As String
        'Funktion: wandelt den übergebenen wert (decimal) in einen vierstelligen HexString um
        Dim hexstring As String
        hexstring = Hex(wert)
        Do Until hexstring.Length >= 4
            hexstring = "0" + hexstring
        Loop
        Return hexstring
    End Function
    ''' <summary>
    ''' Reads the whole flash of the identified chip into chararray. MakeIntelHexString relies on
    ''' the readstartadress and bufferlength set here.
    ''' </summary>
    Private Sub readcontroller()
        'Aktion:    liest den Programmspeicher des Micros in chararray ein.

        Dim id1 As Byte
        Dim cpucodeanz As Integer
        Dim startadress As String
        Dim endadress As String
        ' The values set below are last flash addresses, not sizes; for example, AT89S51/S52 ends
        ' at 8191 (1FFFh). An unrecognised chip leaves 0, so only address 0 is read.
        Dim maxcodesize As Integer
        Dim ser As String 'string zum senden über rs-232

        GetAktController() ': kann Datentransfer stören.. :(

        'Anzahl der Opcodes bestimmen 
        If mcutyp = "AT89S51 / S52" Then maxcodesize = 8191 'Adress-Ranges aus Datasheets
        If mcutyp = "AT89S2051" Then maxcodesize = 2047
        If mcutyp = "AT89S4051" Then maxcodesize = 4095
        If mcutyp = "AT89S8253" Then maxcodesize = 12287

        writeln("------" & mcutyp)
        readstartadress = 0
        readendadress = maxcodesize
        bufferlength = maxcodesize
        bufferstartadr = readstartadress


        startadress = gethexword(readstartadress)
        endadress = gethexword(readendadress)
        writeln("Startadresse         : " & startadress + "h")
        writeln("Endadresse           : " & endadress + "h")
        writeln("Lese Microcontroller... " & vbCrLf)

        serialPort1.ReceivedBytesThreshold = 10
        serialPort1.ReadTimeout = 1000

        '-----------Lesedaten senden---------------------
        '1 startadresse lesen

        ser = "2"   'Kommando zum Lesen senden
        serialPort1.Write(ser.ToCharArray, 0, 1)
        delay(DTime_hi)
        'startadresse eintragen
        serialPort1.Write(startadress.Substring(0, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()   'echo
        id1 = serialPort1.ReadChar()
        serialPort1.Write(startadress.Substring(2, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()    'echo
        id1 = serialPort1.ReadChar()

        '2 Endadresse senden
        ser = "3"   'Kommando zum Lesen senden, Endadresse senden
        serialPort1.Write(ser.ToCharArray, 0, 1)
        delay(DTime_hi)
        'start- und endadresse eintragen
        serialPort1.Write(endadress.Substring(0, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()
        id1 = serialPort1.ReadChar()
        delay(DTime_med)
        serialPort1.Write(endadress.Substring(2, 2))
        id1 = serialPort1.ReadChar()
        id1 = serialPort1.ReadChar()
        delay(DTime_med)

        delay(DTime_med)

        'hier cli
        serialPort1.DiscardInBuffer()

        ' Drops the echoes left from the address exchange, so chararray starts with the first data
        ' character.
        ser = "7"   'start cli-Empfangsmodus
        delay(DTime_med)
        serialPort1.Write(ser.ToCharArray, 0, 1)
        ' From here on, maxcodesize is the byte count, one more than the last address.
        maxcodesize += 1
        progressbar1.minimum = 1
        progressbar1.maximum = maxcodesize * 2 ' *2 da 2 bytes pro Codewort
        progressbar1.value = 1
        progressbar1.showscala()
        ' BytesToRead does not use ReadTimeout, so the loop throws itself when no character
        ' arrives for ReadTimeout ms. It ends once maxcodesize * 2 characters are queued, two hex
        ' characters per flash byte. Example: an AT89S2051 has 2048 bytes, so the loop waits for
        ' 4096 characters.
        Dim empfangszeit As Long = Date.Now.Ticks
        Do While cpucodeanz < maxcodesize * 2

            If serialPort1.BytesToRead() > cpucodeanz Then empfangszeit = Date.Now.Ticks
            cpucodeanz = serialPort1.BytesToRead()
            If cpucodeanz > 0 Then
                progressbar1.value = cpucodeanz
                progressbar1.showvalue()
            End If
            If Date.Now.Ticks - empfangszeit > serialPort1.ReadTimeout * TimeSpan.TicksPerMillisecond Then Throw New TimeoutException()

        Loop

        serialPort1.Read(chararray, 0, cpucodeanz)

        writeln(vbCrLf & "Lesen MCU ... OK!")
        progressbar1.value = 1
        bufferempty = False 'Puffer Lesedaten als gefüllt kennzeichnen!
    End Sub
    ''' <summary>
    ''' Reads back addresses 0 to highestadress with commands 2, 3 and 7 and compares them with the
    ''' binarray filled by flashen.
    ''' </summary>
    Private Sub readcontroller_verifymode()
        'Aktion:    liest den Micro aus und vergleicht den Inhalt mit binarray.
        Dim adr_i As Integer
        Dim id1 As Byte
        Dim wert1 As Integer
        Dim cpucodeanz As Integer
        Dim mismatchadr As UInt32
        Dim verifyerror As Byte
        Dim rs232_string As String

        serialPort1.ReceivedBytesThreshold = 10
        serialPort1.ReadTimeout = 1000
        progressbar1.showscala()
        ' Only addresses 0 to highestadress are compared, which is the range flashen sent.
        For adr_i = 0 To highestadress
            binarray_verify(adr_i) = &HFF
        Next adr_i
        For adr_i = 0 To 2
            delay(DTime_hi)
        Next adr_i

        '-----------Lesedaten senden---------------------
        '1 startadresse lesen

        rs232_string = "2"   'Kommando zum Lesen senden
        serialPort1.Write(rs232_string.ToCharArray, 0, 1)
        delay(DTime_hi)
        rs232_string = "0000"
        'startadresse eintragen

        serialPort1.Write(rs232_string.Substring(0, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()   'echo
        id1 = serialPort1.ReadChar()
        serialPort1.Write(rs232_string.Substring(2, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()    'echo
        id1 = serialPort1.ReadChar()

        '2 Endadresse lesen

        rs232_string = "3"   'Kommando zum Lesen senden, Endadresse senden
        serialPort1.Write(rs232_string.ToCharArray, 0, 1)
        delay(DTime_hi)
        rs232_string = gethexword(highestadress)
        'start- und endadresse eintragen

        serialPort1.Write(rs232_string.Substring(0, 2))
        delay(DTime_med)
        id1 = serialPort1.ReadChar()
        id1 = serialPort1.ReadChar()
        delay(DTime_med)
        serialPort1.Write(rs232_string.Substring(2, 2))
        id1 = serialPort1.ReadChar()
        id1 = serialPort1.ReadChar()
        delay(DTime_med)

        delay(DTime_med)

        'hier Alle cli's
        serialPort1.DiscardInBuffer()

        ' As in readcontroller, the DiscardInBuffer before this command keeps address echoes out
        ' of chararray.
        rs232_string = "7"   'start...alle
        delay(DTime_med)
        serialPort1.Write(rs232_string.ToCharArray, 0, 1)
        delay(DTime_med)
        delay(DTime_med)
        progressbar1.reset()

        progressbar1.minimum = 1
        progressbar1.maximum = (highestadress + 1) * 2 ' *2 da 2 bytes pro Codewort
        progressbar1.value = 1
        ' This is the same wait as in readcontroller, for (highestadress + 1) * 2 characters.
        ' highestadress must therefore still hold the value flashen left in the same run.
        Dim empfangszeit As Long = Date.Now.Ticks
        Do While cpucodeanz < (highestadress + 1) * 2
            If serialPort1.BytesToRead() > cpucodeanz Then empfangszeit = Date.Now.Ticks
            cpucodeanz = serialPort1.BytesToRead()
            If cpucodeanz > 0 Then
                progressbar1.value = cpucodeanz
                progressbar1.showvalue()
            End If
            If Date.Now.Ticks - empfangszeit > serialPort1.ReadTimeout * TimeSpan.TicksPerMillisecond Then Throw New TimeoutException()
        Loop

        serialPort1.Read(chararray, 0, cpucodeanz)


        pufferstring = ""

        For adr_i = 0 To highestadress
            wert1 = Val("&h" & chararray(adr_i * 2) & chararray(adr_i * 2 + 1))
            binarray_verify(adr_i) = wert1

        Next adr_i
        verifyerror = 0

        For adr_i = 0 To highestadress
            ' Only the first differing address is kept and reported.
            If binarray(adr_i) <> binarray_verify(adr_i) And verifyerror = 0 Then
                mismatchadr = adr_i
                verifyerror = 1
            End If
        Next adr_i

        If verifyerror = 0 Then
            writeln(vbCrLf & "Verify OK")
        Else
            writeln(vbCrLf & "Verify-Fehler ab Adresse: " & Hex(mismatchadr))
        End If
        bufferempty = False 'Puffer Lesedaten als gefüllt kennzeichnen!
        serialPort1.DiscardInBuffer()
    End Sub
    Private Sub MakeIntelHexString()

        ' Funktion: erstellt einen Intel-HEX-String mit den Daten aus chararray
        '           chararray muss vorher mit gültigen werten aus dem Controller
        '           gefüllt worden sein.

        Dim firstadrstring As String 'String, der die Adresse des ersten Worts im Record enthält
        Dim anzzeichen As Integer 'anzahl bytes, die sich aktuell im output-string befinden
        Dim startadr As Integer 'Startadresse im mcu
        Dim akcharadr As Integer 'Aktuelle Adresse im chararray
        Dim w2 As String
        Dim h2 As Byte
        Dim h1 As Integer
        Dim rechcheck As String
        Dim i4 As Integer

        h2 = 0
        intelhexstring = ""

        Dim datastring As String
        Dim serial_rec_string As String = ""
        datastring = ""

        anzzeichen = 0

        startadr = readstartadress
        akcharadr = startadr ' variable, Adress-Indikator im array mit den daten..

        'aufbereitete firstadrstring wie folgt:

        firstadrstring = Hex(startadr)


        Do Until firstadrstring.Length >= 4 'Adressstring vierstellig machen
            firstadrstring = "0" + firstadrstring
        Loop

        ' The loop steps over two characters per byte from 0 to bufferlength*2 inclusive, which
        ' covers bufferlength+1 bytes, from address 0 to the last flash address. Example: an
        ' AT89S2051 gives 2048 bytes, i.e. 128 full records and no short one.
        h2 = 0

        ' datastring ist der Datenstring fertig aufgeteilt, ohne doppelte zeichen..
        For i4 = 0 To bufferlength * 2 Step 2 ' ' *2 da 2 bytes pro Codewort

            datastring = datastring + chararray(i4) + chararray(i4 + 1)

            ' kalkulier schon im ersten schritt die checksumme

            h1 = Val("&h" & chararray(i4) & chararray(i4 + 1))

            ' h1 aktuell, h2 akt. checksumme

            h2 = h1 + h2 And 255

            ' zähl:

            anzzeichen = anzzeichen + 1
            startadr = startadr + 1

            'ist record fertig?

            If anzzeichen = 16 Then ' ..ein neuer record soll kommen, der ist jetzt fertig....

                ' starte cycle mit checksumme
                w2 = Hex(anzzeichen) 'Länge einsetzen

                'string mit führenden 0 auffüllen
                Do Until w2.Length >= 2 'Längenstring zweistellig machen
                    w2 = "0" + w2
                Loop
                ' Adds the length and the low and high address bytes to the data sum. And binds
                ' weaker than +, so the And 255 applies to the whole sum, and type 00 adds
                ' nothing. Example: 16 bytes of FF at 0010h give a data sum of F0h; F0h + 10h +
                ' 10h = 110h, which masks to 10h; Not gives EFh, so the checksum is F0h.
                h2 = anzzeichen + akcharadr + (akcharadr \ 256) + h2 And 255
                ' akcharadr holds the start address of the record being filled, so it may move on
                ' only after that record's checksum is computed.
                akcharadr = startadr ' nextline..
                h2 = Not h2
                If h2 = 255 Then ' checksumme ermitteln
                    rechcheck = "00"
                Else
                    rechcheck = dez2hex(h2 + 1)
                End If

                serial_rec_string = ":" + w2 + firstadrstring + "00" + datastring + rechcheck + vbCrLf

                intelhexstring = intelhexstring + serial_rec_string

                serial_rec_string = ""
                datastring = ""
                firstadrstring = Hex(startadr)

                Do Until firstadrstring.Length >= 4 'Adressstring vierstellig machen
                    firstadrstring = "0" + firstadrstring
                Loop
                anzzeichen = 0
                h2 = 0

            End If


        Next i4

        ' noch nicht alles ausgegeben?
        ' Wenn ja, hier alle restlichen zeichen ausgeben, die nicht volle 16 zeichen enthalten...

        If datastring <> "" Then

            ' A last record shorter than 16 bytes still uses akcharadr as its start address.
            w2 = Hex(anzzeichen) 'Länge einsetzen
            'string mit führenden 0 auffüllen
            Do Until w2.Length >= 2 'Längenstring zweistellig machen
                w2 = "0" + w2
            Loop
            h2 = anzzeichen + akcharadr + (akcharadr \ 256) + h2 And 255
            h2 = Not h2
            If h2 = 255 Then ' checksumme ermitteln
                rechcheck = "00"
            Else
                rechcheck = dez2hex(h2 + 1)
            End If

            serial_rec_string = ":" + w2 + firstadrstring + "00" + datastring + rechcheck + vbCrLf

            intelhexstring = intelhexstring + serial_rec_string

        End If

        ' Endrecord anhängen: immer! 
        intelhexstring = intelhexstring + ":00000001FF"

    End Sub
    Private Sub writehexfile()
        'aus chararray intelhexstring erzeugen und abspeichern
        MakeIntelHexString() '
        ' CreateText overwrites an existing file of the same name.
        Using sw As System.IO.StreamWriter = System.IO.File.CreateText(aktfilename)
            ' WriteLine adds the line break after the end record, which MakeIntelHexString appends
            ' without one.
            sw.WriteLine(intelhexstring)
            sw.Close()
        End Using
    End Sub
    Function Main() As Integer
        'Hauptprogramm
        writeln("ISP PROG v0.3 115k Bd" & vbCrLf & "(c) 2011/2012 by R. Obnelia")
        writeln("---------------------------------------" & vbCrLf)

        checkverify = False ' im Normalfall checken wir nicht auf Verify

        ' die Parameterliste durchgehen
        param = GetCommandLineArgs()
        paramanz = 0
        ' Command() excludes the program name and is split on single spaces, so doubled spaces
        ' yield empty entries that still count as parameters.
        For Each s In param
            paramanz = paramanz + 1
        Next

        ' ohne parameter hilfe ausgeben
        If cmdzeil = "" Then
            writeln("Syntax:")
            writeln("ISP_console2c1 Schnittstelle Aktion Dateiname" & vbCrLf)
            writeln("Gültige Angaben sind für ")
            writeln("        Schnittstelle: COM1, COM2, .. COMx")
            writeln("        Aktion       : wr  = Hex-Datei schreiben")
            writeln("                       rd  = Hex-Datei lesen")
            writeln("                       res = Zielcontroller reseten")
            writeln("                       id  = Controller identifizieren")
            writeln("        Dateiname    : Datei in die oder von der geschrieben / gelesen wird" & vbCrLf)
            writeln("Beispiel: Datei TEST.HEX über COM5 in Controller schreiben" & vbCrLf)


            writeln("ISP_console2c1 com5 wr test.hex")

            Return 0
        End If
        ' Exceptions from any called procedure also land at Ende and give exit code 1.
        On Error GoTo Ende


        serialPort1.Close()
        ' ReadBufferSize can only be set while the port is closed, hence the Close first. 65536
        ' lets a whole flash dump queue in the driver: an AT89S8253 has 12288 bytes, which arrive
        ' as 24576 hex characters.
        serialPort1.ReadBufferSize = 65536
        serialPort1.BaudRate = 115200
        serialPort1.ReadTimeout = 1000 'sonst wartet ReadChar ohne Ende, wenn kein Programmer antwortet
        serialPort1.PortName = param(0).ToUpper
        serialPort1.Open()

        writeln("Schnittstelle        : " & param(0).ToUpper)
        writeln("Gefundener Controller: " & GetAktController())

        If paramanz < 2 Then 'kein Kommando wurde gefunden
            serialPort1.Close()
            Return 0
        End If

        ' verify checken? 
        If paramanz = 4 Then
            ' "+V" is honoured only as the fourth parameter and only matters for WR.
            If param(3).ToUpper = "+V" Then checkverify = True
        End If


        ' Wenn genau zwei Parameter --> Kommando ID |RES
        If paramanz = 2 Then
            If param(1).ToUpper = "ID" Then
                writeln(vbCrLf & GetAktController())
                serialPort1.Close()
                Return 0
            End If
            If param(1).ToUpper = "RES" Then
                write(vbCrLf & "Reset Zielcontroller")
                ResetMC()
                writeln(" ... OK")
                serialPort1.Close()
                Return 0

            End If
            ' Any other two-parameter command ends silently with 0.
            Return 0
        End If


        ' Wenn mehr als 2 argumente
        If paramanz > 2 Then

            aktfilename = param(2)
            writeln("Hex-Datei            : " & aktfilename)
            If param(1).ToUpper = "WR" Then
                flashen()
                If fehlercode <> 0 Then
                    writeln("Hex-Datei fehlerhaft oder ohne Daten: Controller nicht geflasht")
                    serialPort1.Close()
                    Return 1
                End If
                If checkverify = True Then
                    write(vbCrLf & "Verify")
                    readcontroller_verifymode()
                End If
            End If
            If param(1).ToUpper = "RD" Then
                readcontroller()
                write("Speichern Controllerinhalt als Hex-Datei")
                writeln(intelhexstring)
                writehexfile()
                writeln(" ...OK!")
                writeln("")
            End If
        End If
        serialPort1.Close()
        Return 0
Ende:
        writeln("unerwarteter Fehler ist aufgetreten" & vbCrLf & "gewählte Schnittstelle war: " & param(0))
        Return 1

    End Function
End Module
