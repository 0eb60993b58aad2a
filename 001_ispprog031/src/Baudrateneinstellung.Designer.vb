<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Baudrateneinstellung
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BdLabel = New System.Windows.Forms.Label()
        Me.BdBox = New System.Windows.Forms.ComboBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.AbbrechenButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BdLabel
        '
        Me.BdLabel.Location = New System.Drawing.Point(12, 15)
        Me.BdLabel.Name = "BdLabel"
        Me.BdLabel.Size = New System.Drawing.Size(80, 16)
        Me.BdLabel.Text = "Baudrate:"
        '
        'BdBox
        '
        Me.BdBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BdBox.Items.AddRange(New Object() {9600, 14400, 19200, 38400, 57600, 115200})
        Me.BdBox.Location = New System.Drawing.Point(100, 12)
        Me.BdBox.Name = "BdBox"
        Me.BdBox.Size = New System.Drawing.Size(100, 21)
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(12, 48)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(90, 24)
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'AbbrechenButton
        '
        Me.AbbrechenButton.Location = New System.Drawing.Point(110, 48)
        Me.AbbrechenButton.Name = "AbbrechenButton"
        Me.AbbrechenButton.Size = New System.Drawing.Size(90, 24)
        Me.AbbrechenButton.Text = "Abbrechen"
        Me.AbbrechenButton.UseVisualStyleBackColor = True
        '
        'Baudrateneinstellung
        '
        Me.AcceptButton = Me.OKButton
        Me.CancelButton = Me.AbbrechenButton
        Me.ClientSize = New System.Drawing.Size(214, 84)
        Me.Controls.Add(Me.BdLabel)
        Me.Controls.Add(Me.BdBox)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.AbbrechenButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Baudrateneinstellung"
        Me.Text = "Baudrateneinstellung"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BdLabel As System.Windows.Forms.Label
    Friend WithEvents BdBox As System.Windows.Forms.ComboBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents AbbrechenButton As System.Windows.Forms.Button
End Class
