''' <summary>
''' Fragt Start- und Endadresse für das Lesen des Controllers ab (je vier Hex-Ziffern).
''' </summary>
Public Class GetAdresses

    Private Sub GetAdresses_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The chip code picks the default end address, which is the last byte of that chip's
        ' flash. For example, "23" gives 07FF, byte 2047 of 2048. Any other code keeps 0000.
        Dim mcutyp As String = Atmel_ISP.getmcutyp()
        Dim endadresse As String = "0000"
        'letzte Flash-Adresse des erkannten Controllers
        If mcutyp = "69" Then endadresse = "1FFF"
        If mcutyp = "23" Then endadresse = "07FF"
        If mcutyp = "43" Then endadresse = "0FFF"
        If mcutyp = "73" Then endadresse = "2FFF"
        StartBox.Text = "0000"
        EndBox.Text = endadresse
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' The &H prefix makes CInt read the boxes as hex, so "07FF" becomes 2047. The flag is set
        ' only after both addresses are stored.
        Atmel_ISP.setreadstartadress(CInt("&H" & StartBox.Text))
        Atmel_ISP.setreadendadress(CInt("&H" & EndBox.Text))
        Atmel_ISP.setreadisdone(True)
        Close()
    End Sub

    Private Sub GetAdresses_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' This runs after OK and after Abbrechen alike, so Adressbutton, which stays disabled
        ' while the dialog is open, is enabled again either way.
        Atmel_ISP.Adressbutton.Enabled = True
    End Sub

    Private Sub AbbrechenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbbrechenButton.Click
        Close()
    End Sub
End Class
