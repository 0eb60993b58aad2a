<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GetAdresses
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
        Me.StartLabel = New System.Windows.Forms.Label()
        Me.StartBox = New System.Windows.Forms.TextBox()
        Me.EndLabel = New System.Windows.Forms.Label()
        Me.EndBox = New System.Windows.Forms.TextBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.AbbrechenButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'StartLabel
        '
        Me.StartLabel.Location = New System.Drawing.Point(12, 15)
        Me.StartLabel.Name = "StartLabel"
        Me.StartLabel.Size = New System.Drawing.Size(120, 16)
        Me.StartLabel.Text = "Startadresse (hex):"
        '
        'StartBox
        '
        Me.StartBox.Location = New System.Drawing.Point(140, 12)
        Me.StartBox.MaxLength = 4
        Me.StartBox.Name = "StartBox"
        Me.StartBox.Size = New System.Drawing.Size(60, 20)
        '
        'EndLabel
        '
        Me.EndLabel.Location = New System.Drawing.Point(12, 45)
        Me.EndLabel.Name = "EndLabel"
        Me.EndLabel.Size = New System.Drawing.Size(120, 16)
        Me.EndLabel.Text = "Endadresse (hex):"
        '
        'EndBox
        '
        Me.EndBox.Location = New System.Drawing.Point(140, 42)
        Me.EndBox.MaxLength = 4
        Me.EndBox.Name = "EndBox"
        Me.EndBox.Size = New System.Drawing.Size(60, 20)
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(12, 78)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(90, 24)
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'AbbrechenButton
        '
        Me.AbbrechenButton.Location = New System.Drawing.Point(110, 78)
        Me.AbbrechenButton.Name = "AbbrechenButton"
        Me.AbbrechenButton.Size = New System.Drawing.Size(90, 24)
        Me.AbbrechenButton.Text = "Abbrechen"
        Me.AbbrechenButton.UseVisualStyleBackColor = True
        '
        'GetAdresses
        '
        Me.AcceptButton = Me.OKButton
        Me.CancelButton = Me.AbbrechenButton
        Me.ClientSize = New System.Drawing.Size(214, 114)
        Me.Controls.Add(Me.StartLabel)
        Me.Controls.Add(Me.StartBox)
        Me.Controls.Add(Me.EndLabel)
        Me.Controls.Add(Me.EndBox)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.AbbrechenButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GetAdresses"
        Me.Text = "Adressbereich lesen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StartLabel As System.Windows.Forms.Label
    Friend WithEvents StartBox As System.Windows.Forms.TextBox
    Friend WithEvents EndLabel As System.Windows.Forms.Label
    Friend WithEvents EndBox As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents AbbrechenButton As System.Windows.Forms.Button
End Class
