<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Atmel_ISP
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Atmel_ISP))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripCOM = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.COM1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM7ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Com9ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Com10ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Startbutton = New System.Windows.Forms.Button()
        Me.ComStatus = New System.Windows.Forms.TextBox()
        Me.FlashButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Adressbutton = New System.Windows.Forms.Button()
        Me.writehexfilebutton = New System.Windows.Forms.Button()
        Me.mcuread = New System.Windows.Forms.Button()
        Me.BufferActiveButton = New System.Windows.Forms.RadioButton()
        Me.StatusActiveButton = New System.Windows.Forms.RadioButton()
        Me.BufferBox = New System.Windows.Forms.TextBox()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.AktDatNam = New System.Windows.Forms.TextBox()
        Me.Dateinam = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FileButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.HexBytes = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ispupload = New System.Windows.Forms.GroupBox()
        Me.isplabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TestByteBox = New System.Windows.Forms.GroupBox()
        Me.BoxTestBye = New System.Windows.Forms.TextBox()
        Me.mcucheck = New System.Windows.Forms.Button()
        Me.MCU_Check_Box = New System.Windows.Forms.GroupBox()
        Me.RealMCUTyp = New System.Windows.Forms.TextBox()
        Me.isplogo = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Bd_Button = New System.Windows.Forms.Button()
        Me.VerifyCheck = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ICEemulation = New System.Windows.Forms.RadioButton()
        Me.EmuButton = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ispupload.SuspendLayout()
        Me.TestByteBox.SuspendLayout()
        Me.MCU_Check_Box.SuspendLayout()
        CType(Me.isplogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripCOM, Me.ToolStripDropDownButton1})
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripCOM
        '
        Me.ToolStripCOM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripCOM.Name = "ToolStripCOM"
        resources.ApplyResources(Me.ToolStripCOM, "ToolStripCOM")
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.COM1ToolStripMenuItem, Me.COM2ToolStripMenuItem, Me.COM3ToolStripMenuItem, Me.COM4ToolStripMenuItem, Me.COM5ToolStripMenuItem, Me.COM6ToolStripMenuItem, Me.COM7ToolStripMenuItem, Me.COM8ToolStripMenuItem, Me.Com9ToolStripMenuItem, Me.Com10ToolStripMenuItem, Me.TrennenToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripDropDownButton1, "ToolStripDropDownButton1")
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        '
        'COM1ToolStripMenuItem
        '
        Me.COM1ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM1ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM1ToolStripMenuItem.Name = "COM1ToolStripMenuItem"
        resources.ApplyResources(Me.COM1ToolStripMenuItem, "COM1ToolStripMenuItem")
        '
        'COM2ToolStripMenuItem
        '
        Me.COM2ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM2ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM2ToolStripMenuItem.Name = "COM2ToolStripMenuItem"
        resources.ApplyResources(Me.COM2ToolStripMenuItem, "COM2ToolStripMenuItem")
        '
        'COM3ToolStripMenuItem
        '
        Me.COM3ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM3ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM3ToolStripMenuItem.Name = "COM3ToolStripMenuItem"
        resources.ApplyResources(Me.COM3ToolStripMenuItem, "COM3ToolStripMenuItem")
        '
        'COM4ToolStripMenuItem
        '
        Me.COM4ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM4ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM4ToolStripMenuItem.Name = "COM4ToolStripMenuItem"
        resources.ApplyResources(Me.COM4ToolStripMenuItem, "COM4ToolStripMenuItem")
        '
        'COM5ToolStripMenuItem
        '
        Me.COM5ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM5ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM5ToolStripMenuItem.Name = "COM5ToolStripMenuItem"
        resources.ApplyResources(Me.COM5ToolStripMenuItem, "COM5ToolStripMenuItem")
        '
        'COM6ToolStripMenuItem
        '
        Me.COM6ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM6ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM6ToolStripMenuItem.Name = "COM6ToolStripMenuItem"
        resources.ApplyResources(Me.COM6ToolStripMenuItem, "COM6ToolStripMenuItem")
        '
        'COM7ToolStripMenuItem
        '
        Me.COM7ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM7ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM7ToolStripMenuItem.Name = "COM7ToolStripMenuItem"
        resources.ApplyResources(Me.COM7ToolStripMenuItem, "COM7ToolStripMenuItem")
        '
        'COM8ToolStripMenuItem
        '
        Me.COM8ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.COM8ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.COM8ToolStripMenuItem.Name = "COM8ToolStripMenuItem"
        resources.ApplyResources(Me.COM8ToolStripMenuItem, "COM8ToolStripMenuItem")
        '
        'Com9ToolStripMenuItem
        '
        Me.Com9ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Com9ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Com9ToolStripMenuItem.Name = "Com9ToolStripMenuItem"
        resources.ApplyResources(Me.Com9ToolStripMenuItem, "Com9ToolStripMenuItem")
        '
        'Com10ToolStripMenuItem
        '
        Me.Com10ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Com10ToolStripMenuItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Com10ToolStripMenuItem.Name = "Com10ToolStripMenuItem"
        resources.ApplyResources(Me.Com10ToolStripMenuItem, "Com10ToolStripMenuItem")
        '
        'TrennenToolStripMenuItem
        '
        Me.TrennenToolStripMenuItem.Name = "TrennenToolStripMenuItem"
        resources.ApplyResources(Me.TrennenToolStripMenuItem, "TrennenToolStripMenuItem")
        '
        'SerialPort1
        '
        Me.SerialPort1.ReadBufferSize = 65536
        '
        'Startbutton
        '
        resources.ApplyResources(Me.Startbutton, "Startbutton")
        Me.Startbutton.Name = "Startbutton"
        Me.Startbutton.UseVisualStyleBackColor = True
        '
        'ComStatus
        '
        Me.ComStatus.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ComStatus.CausesValidation = False
        resources.ApplyResources(Me.ComStatus, "ComStatus")
        Me.ComStatus.Name = "ComStatus"
        '
        'FlashButton
        '
        resources.ApplyResources(Me.FlashButton, "FlashButton")
        Me.FlashButton.Name = "FlashButton"
        Me.FlashButton.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Adressbutton)
        Me.GroupBox1.Controls.Add(Me.writehexfilebutton)
        Me.GroupBox1.Controls.Add(Me.mcuread)
        Me.GroupBox1.Controls.Add(Me.BufferActiveButton)
        Me.GroupBox1.Controls.Add(Me.StatusActiveButton)
        Me.GroupBox1.Controls.Add(Me.BufferBox)
        Me.GroupBox1.Controls.Add(Me.ClearButton)
        Me.GroupBox1.Controls.Add(Me.AktDatNam)
        Me.GroupBox1.Controls.Add(Me.Dateinam)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.FileButton)
        Me.GroupBox1.Controls.Add(Me.ResetButton)
        Me.GroupBox1.Controls.Add(Me.FlashButton)
        Me.GroupBox1.Controls.Add(Me.HexBytes)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Adressbutton
        '
        resources.ApplyResources(Me.Adressbutton, "Adressbutton")
        Me.Adressbutton.Name = "Adressbutton"
        Me.Adressbutton.UseVisualStyleBackColor = True
        '
        'writehexfilebutton
        '
        resources.ApplyResources(Me.writehexfilebutton, "writehexfilebutton")
        Me.writehexfilebutton.Name = "writehexfilebutton"
        Me.writehexfilebutton.UseVisualStyleBackColor = True
        '
        'mcuread
        '
        resources.ApplyResources(Me.mcuread, "mcuread")
        Me.mcuread.Name = "mcuread"
        Me.mcuread.UseVisualStyleBackColor = True
        '
        'BufferActiveButton
        '
        resources.ApplyResources(Me.BufferActiveButton, "BufferActiveButton")
        Me.BufferActiveButton.Name = "BufferActiveButton"
        Me.BufferActiveButton.UseVisualStyleBackColor = True
        '
        'StatusActiveButton
        '
        resources.ApplyResources(Me.StatusActiveButton, "StatusActiveButton")
        Me.StatusActiveButton.Checked = True
        Me.StatusActiveButton.Name = "StatusActiveButton"
        Me.StatusActiveButton.TabStop = True
        Me.StatusActiveButton.UseVisualStyleBackColor = True
        '
        'BufferBox
        '
        Me.BufferBox.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.BufferBox, "BufferBox")
        Me.BufferBox.Name = "BufferBox"
        Me.BufferBox.ReadOnly = True
        '
        'ClearButton
        '
        resources.ApplyResources(Me.ClearButton, "ClearButton")
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'AktDatNam
        '
        Me.AktDatNam.BackColor = System.Drawing.SystemColors.InactiveBorder
        resources.ApplyResources(Me.AktDatNam, "AktDatNam")
        Me.AktDatNam.Name = "AktDatNam"
        '
        'Dateinam
        '
        resources.ApplyResources(Me.Dateinam, "Dateinam")
        Me.Dateinam.Name = "Dateinam"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'FileButton
        '
        resources.ApplyResources(Me.FileButton, "FileButton")
        Me.FileButton.Name = "FileButton"
        Me.FileButton.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        resources.ApplyResources(Me.ResetButton, "ResetButton")
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'HexBytes
        '
        resources.ApplyResources(Me.HexBytes, "HexBytes")
        Me.HexBytes.BackColor = System.Drawing.Color.White
        Me.HexBytes.CausesValidation = False
        Me.HexBytes.Name = "HexBytes"
        Me.HexBytes.ReadOnly = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Minimum = 1
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Value = 1
        '
        'ispupload
        '
        Me.ispupload.Controls.Add(Me.ProgressBar1)
        resources.ApplyResources(Me.ispupload, "ispupload")
        Me.ispupload.Name = "ispupload"
        Me.ispupload.TabStop = False
        '
        'isplabel
        '
        resources.ApplyResources(Me.isplabel, "isplabel")
        Me.isplabel.Name = "isplabel"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'TestByteBox
        '
        Me.TestByteBox.Controls.Add(Me.BoxTestBye)
        Me.TestByteBox.Controls.Add(Me.Startbutton)
        resources.ApplyResources(Me.TestByteBox, "TestByteBox")
        Me.TestByteBox.Name = "TestByteBox"
        Me.TestByteBox.TabStop = False
        '
        'BoxTestBye
        '
        resources.ApplyResources(Me.BoxTestBye, "BoxTestBye")
        Me.BoxTestBye.Name = "BoxTestBye"
        '
        'mcucheck
        '
        resources.ApplyResources(Me.mcucheck, "mcucheck")
        Me.mcucheck.Name = "mcucheck"
        Me.mcucheck.UseVisualStyleBackColor = True
        '
        'MCU_Check_Box
        '
        Me.MCU_Check_Box.Controls.Add(Me.RealMCUTyp)
        Me.MCU_Check_Box.Controls.Add(Me.mcucheck)
        resources.ApplyResources(Me.MCU_Check_Box, "MCU_Check_Box")
        Me.MCU_Check_Box.Name = "MCU_Check_Box"
        Me.MCU_Check_Box.TabStop = False
        '
        'RealMCUTyp
        '
        Me.RealMCUTyp.BackColor = System.Drawing.SystemColors.ButtonHighlight
        resources.ApplyResources(Me.RealMCUTyp, "RealMCUTyp")
        Me.RealMCUTyp.ForeColor = System.Drawing.Color.Navy
        Me.RealMCUTyp.Name = "RealMCUTyp"
        Me.RealMCUTyp.ReadOnly = True
        '
        'isplogo
        '
        Me.isplogo.Image = My.Resources.Resources.isp_logo2_gif
        resources.ApplyResources(Me.isplogo, "isplogo")
        Me.isplogo.Name = "isplogo"
        Me.isplogo.TabStop = False
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'Bd_Button
        '
        resources.ApplyResources(Me.Bd_Button, "Bd_Button")
        Me.Bd_Button.Name = "Bd_Button"
        Me.Bd_Button.UseVisualStyleBackColor = True
        '
        'VerifyCheck
        '
        resources.ApplyResources(Me.VerifyCheck, "VerifyCheck")
        Me.VerifyCheck.Checked = True
        Me.VerifyCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.VerifyCheck.Name = "VerifyCheck"
        Me.VerifyCheck.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ICEemulation)
        Me.GroupBox2.Controls.Add(Me.EmuButton)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'ICEemulation
        '
        Me.ICEemulation.AutoCheck = False
        resources.ApplyResources(Me.ICEemulation, "ICEemulation")
        Me.ICEemulation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ICEemulation.Name = "ICEemulation"
        Me.ICEemulation.UseVisualStyleBackColor = True
        '
        'EmuButton
        '
        resources.ApplyResources(Me.EmuButton, "EmuButton")
        Me.EmuButton.Name = "EmuButton"
        Me.EmuButton.UseVisualStyleBackColor = True
        '
        'Atmel_ISP
        '
        Me.AllowDrop = True
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.TestByteBox)
        Me.Controls.Add(Me.VerifyCheck)
        Me.Controls.Add(Me.Bd_Button)
        Me.Controls.Add(Me.MCU_Check_Box)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.isplogo)
        Me.Controls.Add(Me.isplabel)
        Me.Controls.Add(Me.ispupload)
        Me.Controls.Add(Me.ComStatus)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "Atmel_ISP"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ispupload.ResumeLayout(False)
        Me.TestByteBox.ResumeLayout(False)
        Me.TestByteBox.PerformLayout()
        Me.MCU_Check_Box.ResumeLayout(False)
        Me.MCU_Check_Box.PerformLayout()
        CType(Me.isplogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripCOM As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents COM4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Startbutton As System.Windows.Forms.Button
    Friend WithEvents ComStatus As System.Windows.Forms.TextBox
    Friend WithEvents FlashButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents PictureBox2 As System.Windows.Forms.PictureBox

    Public WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FileButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents COM5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktDatNam As System.Windows.Forms.TextBox
    Friend WithEvents Dateinam As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HexBytes As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ispupload As System.Windows.Forms.GroupBox
    Friend WithEvents isplabel As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents TestByteBox As System.Windows.Forms.GroupBox
    Friend WithEvents BoxTestBye As System.Windows.Forms.TextBox
    Friend WithEvents TrennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents isplogo As System.Windows.Forms.PictureBox
    Friend WithEvents mcucheck As System.Windows.Forms.Button
    Friend WithEvents BufferBox As System.Windows.Forms.TextBox
    Friend WithEvents BufferActiveButton As System.Windows.Forms.RadioButton
    Friend WithEvents StatusActiveButton As System.Windows.Forms.RadioButton
    Friend WithEvents MCU_Check_Box As System.Windows.Forms.GroupBox
    Friend WithEvents RealMCUTyp As System.Windows.Forms.TextBox
    Friend WithEvents writehexfilebutton As System.Windows.Forms.Button
    Friend WithEvents mcuread As System.Windows.Forms.Button
    Friend WithEvents Adressbutton As System.Windows.Forms.Button
    Friend WithEvents Bd_Button As System.Windows.Forms.Button
    Friend WithEvents Com9ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Com10ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VerifyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents EmuButton As System.Windows.Forms.Button
    Friend WithEvents ICEemulation As System.Windows.Forms.RadioButton

End Class
