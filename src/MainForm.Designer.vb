<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ButtonStart = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox_scope = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ButtonStop = New System.Windows.Forms.Button()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox_display = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckBox_scope = New System.Windows.Forms.CheckBox()
        Me.TextBox_ComPort = New System.Windows.Forms.TextBox()
        Me.GroupBox_setup = New System.Windows.Forms.GroupBox()
        Me.RadioButton_highspeed = New System.Windows.Forms.RadioButton()
        Me.RadioButton_lowspeed = New System.Windows.Forms.RadioButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox_addr = New System.Windows.Forms.TextBox()
        Me.Button_info = New System.Windows.Forms.Button()
        Me.Button_catalog = New System.Windows.Forms.Button()
        Me.GroupBox_Ctrl = New System.Windows.Forms.GroupBox()
        Me.Button_mkimage = New System.Windows.Forms.Button()
        Me.Button_break = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox_setup.SuspendLayout()
        Me.GroupBox_Ctrl.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonStart
        '
        Me.ButtonStart.Location = New System.Drawing.Point(106, 22)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStart.TabIndex = 0
        Me.ButtonStart.Text = "Start"
        Me.ButtonStart.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(107, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 31)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ILvlif"
        '
        'TextBox_scope
        '
        Me.TextBox_scope.AcceptsReturn = True
        Me.TextBox_scope.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_scope.Location = New System.Drawing.Point(415, 143)
        Me.TextBox_scope.Multiline = True
        Me.TextBox_scope.Name = "TextBox_scope"
        Me.TextBox_scope.ReadOnly = True
        Me.TextBox_scope.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_scope.Size = New System.Drawing.Size(200, 160)
        Me.TextBox_scope.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 364)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(192, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Version 1.1    -   John Smith, 2009-2016"
        '
        'ButtonStop
        '
        Me.ButtonStop.Enabled = False
        Me.ButtonStop.Location = New System.Drawing.Point(106, 64)
        Me.ButtonStop.Name = "ButtonStop"
        Me.ButtonStop.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStop.TabIndex = 5
        Me.ButtonStop.Text = "Stop"
        Me.ButtonStop.UseVisualStyleBackColor = True
        '
        'SerialPort1
        '
        Me.SerialPort1.PortName = "COM4"
        Me.SerialPort1.ReadTimeout = 200
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(68, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(223, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "HP-IL LIF medium viewing tool"
        '
        'TextBox_display
        '
        Me.TextBox_display.AcceptsReturn = True
        Me.TextBox_display.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_display.Location = New System.Drawing.Point(5, 83)
        Me.TextBox_display.Multiline = True
        Me.TextBox_display.Name = "TextBox_display"
        Me.TextBox_display.ReadOnly = True
        Me.TextBox_display.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_display.Size = New System.Drawing.Size(400, 220)
        Me.TextBox_display.TabIndex = 7
        Me.TextBox_display.Text = resources.GetString("TextBox_display.Text")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(421, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "HP-IL Scope"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 67)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Trace"
        '
        'CheckBox_scope
        '
        Me.CheckBox_scope.AutoSize = True
        Me.CheckBox_scope.Location = New System.Drawing.Point(517, 126)
        Me.CheckBox_scope.Name = "CheckBox_scope"
        Me.CheckBox_scope.Size = New System.Drawing.Size(57, 17)
        Me.CheckBox_scope.TabIndex = 10
        Me.CheckBox_scope.Text = "Scope"
        Me.CheckBox_scope.UseVisualStyleBackColor = True
        '
        'TextBox_ComPort
        '
        Me.TextBox_ComPort.Location = New System.Drawing.Point(15, 25)
        Me.TextBox_ComPort.Name = "TextBox_ComPort"
        Me.TextBox_ComPort.Size = New System.Drawing.Size(76, 20)
        Me.TextBox_ComPort.TabIndex = 12
        Me.TextBox_ComPort.Text = "COM3"
        '
        'GroupBox_setup
        '
        Me.GroupBox_setup.Controls.Add(Me.RadioButton_highspeed)
        Me.GroupBox_setup.Controls.Add(Me.TextBox_ComPort)
        Me.GroupBox_setup.Controls.Add(Me.RadioButton_lowspeed)
        Me.GroupBox_setup.Controls.Add(Me.ButtonStop)
        Me.GroupBox_setup.Controls.Add(Me.ButtonStart)
        Me.GroupBox_setup.Location = New System.Drawing.Point(427, 12)
        Me.GroupBox_setup.Name = "GroupBox_setup"
        Me.GroupBox_setup.Size = New System.Drawing.Size(193, 103)
        Me.GroupBox_setup.TabIndex = 14
        Me.GroupBox_setup.TabStop = False
        Me.GroupBox_setup.Text = "PIL-Box Link"
        '
        'RadioButton_highspeed
        '
        Me.RadioButton_highspeed.AutoSize = True
        Me.RadioButton_highspeed.Location = New System.Drawing.Point(15, 70)
        Me.RadioButton_highspeed.Name = "RadioButton_highspeed"
        Me.RadioButton_highspeed.Size = New System.Drawing.Size(69, 17)
        Me.RadioButton_highspeed.TabIndex = 17
        Me.RadioButton_highspeed.Text = "230 kbps"
        Me.RadioButton_highspeed.UseVisualStyleBackColor = True
        '
        'RadioButton_lowspeed
        '
        Me.RadioButton_lowspeed.AutoSize = True
        Me.RadioButton_lowspeed.Checked = True
        Me.RadioButton_lowspeed.Location = New System.Drawing.Point(15, 51)
        Me.RadioButton_lowspeed.Name = "RadioButton_lowspeed"
        Me.RadioButton_lowspeed.Size = New System.Drawing.Size(69, 17)
        Me.RadioButton_lowspeed.TabIndex = 16
        Me.RadioButton_lowspeed.TabStop = True
        Me.RadioButton_lowspeed.Text = "115 kbps"
        Me.RadioButton_lowspeed.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Addr:"
        '
        'TextBox_addr
        '
        Me.TextBox_addr.Location = New System.Drawing.Point(57, 21)
        Me.TextBox_addr.Name = "TextBox_addr"
        Me.TextBox_addr.Size = New System.Drawing.Size(35, 20)
        Me.TextBox_addr.TabIndex = 19
        Me.TextBox_addr.Text = "1"
        '
        'Button_info
        '
        Me.Button_info.Location = New System.Drawing.Point(181, 19)
        Me.Button_info.Name = "Button_info"
        Me.Button_info.Size = New System.Drawing.Size(78, 23)
        Me.Button_info.TabIndex = 20
        Me.Button_info.Text = "Media info"
        Me.Button_info.UseVisualStyleBackColor = True
        '
        'Button_catalog
        '
        Me.Button_catalog.Location = New System.Drawing.Point(280, 19)
        Me.Button_catalog.Name = "Button_catalog"
        Me.Button_catalog.Size = New System.Drawing.Size(78, 23)
        Me.Button_catalog.TabIndex = 21
        Me.Button_catalog.Text = "Catalog"
        Me.Button_catalog.UseVisualStyleBackColor = True
        '
        'GroupBox_Ctrl
        '
        Me.GroupBox_Ctrl.Controls.Add(Me.Button_mkimage)
        Me.GroupBox_Ctrl.Controls.Add(Me.Button_break)
        Me.GroupBox_Ctrl.Controls.Add(Me.Button_catalog)
        Me.GroupBox_Ctrl.Controls.Add(Me.Button_info)
        Me.GroupBox_Ctrl.Controls.Add(Me.TextBox_addr)
        Me.GroupBox_Ctrl.Controls.Add(Me.Label7)
        Me.GroupBox_Ctrl.Enabled = False
        Me.GroupBox_Ctrl.Location = New System.Drawing.Point(5, 309)
        Me.GroupBox_Ctrl.Name = "GroupBox_Ctrl"
        Me.GroupBox_Ctrl.Size = New System.Drawing.Size(615, 52)
        Me.GroupBox_Ctrl.TabIndex = 15
        Me.GroupBox_Ctrl.TabStop = False
        '
        'Button_mkimage
        '
        Me.Button_mkimage.Location = New System.Drawing.Point(376, 19)
        Me.Button_mkimage.Name = "Button_mkimage"
        Me.Button_mkimage.Size = New System.Drawing.Size(78, 23)
        Me.Button_mkimage.TabIndex = 23
        Me.Button_mkimage.Text = "Make image"
        Me.Button_mkimage.UseVisualStyleBackColor = True
        '
        'Button_break
        '
        Me.Button_break.Location = New System.Drawing.Point(525, 19)
        Me.Button_break.Name = "Button_break"
        Me.Button_break.Size = New System.Drawing.Size(78, 23)
        Me.Button_break.TabIndex = 22
        Me.Button_break.Text = "Break"
        Me.Button_break.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(627, 381)
        Me.Controls.Add(Me.GroupBox_setup)
        Me.Controls.Add(Me.CheckBox_scope)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBox_display)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox_scope)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox_Ctrl)
        Me.Name = "MainForm"
        Me.Text = "ILvlif"
        Me.GroupBox_setup.ResumeLayout(False)
        Me.GroupBox_setup.PerformLayout()
        Me.GroupBox_Ctrl.ResumeLayout(False)
        Me.GroupBox_Ctrl.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonStart As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox_scope As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ButtonStop As System.Windows.Forms.Button
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox_display As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_scope As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_ComPort As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox_setup As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_lowspeed As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_highspeed As System.Windows.Forms.RadioButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox_addr As System.Windows.Forms.TextBox
    Friend WithEvents Button_info As System.Windows.Forms.Button
    Friend WithEvents Button_catalog As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Ctrl As System.Windows.Forms.GroupBox
    Friend WithEvents Button_break As System.Windows.Forms.Button
    Friend WithEvents Button_mkimage As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

End Class
