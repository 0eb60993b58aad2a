''' <summary>
''' Auswahl der Baudrate für die Schnittstelle; OK übergibt sie an Atmel_ISP.setnewbd.
''' </summary>
Public Class Baudrateneinstellung

    ''' <summary>
    ''' Preselects the port's present rate, so the dialog opens on the rate in use, which is 115200
    ''' in the form tests.
    ''' </summary>
    Private Sub Baudrateneinstellung_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BdBox.SelectedItem = Atmel_ISP.SerialPort1.BaudRate
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' With no rate selected, OK closes like Abbrechen. Otherwise setnewbd gets the item as
        ' Integer, and the form test finds the new rate on SerialPort1 at once.
        If BdBox.SelectedItem IsNot Nothing Then Atmel_ISP.setnewbd(CInt(BdBox.SelectedItem))
        Close()
    End Sub

    Private Sub AbbrechenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbbrechenButton.Click
        Close()
    End Sub
End Class
