''' <summary>
''' Fortschrittsbalken in Textform für die Konsole: eine Skala und darunter Marken "#",
''' die mit value von minimum bis maximum bis zur vollen Breite wachsen.
''' </summary>
Public Class textbargraph
    Public minimum As Integer = 0
    Public maximum As Integer = 100
    Public value As Integer = 0

    Const breite As Integer = 50 'Anzahl der Marken für den vollen Balken
    Dim marken As Integer = 0 'schon geschriebene Marken

    Public Sub reset()
        'Marken wieder von vorn beginnen
        marken = 0
    End Sub

    Public Sub showscala()
        'Skala ausgeben, die der Balken füllt
        Console.WriteLine()
        Console.WriteLine("0%" & Space(breite - 6) & "100%")
        Console.WriteLine("|" & New String("-"c, breite - 2) & "|")
    End Sub

    Public Sub showvalue()
        'Marken ausgeben, die value seit den schon geschriebenen erreicht hat
        Dim soll As Integer = 0
        If maximum > minimum Then soll = Math.Min(breite, (value - minimum) * breite \ (maximum - minimum))
        Do While marken < soll
            Console.Write("#")
            marken += 1
        Loop
    End Sub

    Public Sub performstep()
        value += 1
        showvalue()
    End Sub
End Class
