Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnToggle As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblStatus1 As System.Windows.Forms.Label
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents btnTurnOff As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents btnTurnOn As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.btnToggle = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.lblStatus1 = New System.Windows.Forms.Label
        Me.lblStatus2 = New System.Windows.Forms.Label
        Me.btnTurnOff = New System.Windows.Forms.Button
        Me.btnTurnOn = New System.Windows.Forms.Button
        Me.btnAbout = New System.Windows.Forms.Button
        '
        'btnToggle
        '
        Me.btnToggle.Location = New System.Drawing.Point(8, 64)
        Me.btnToggle.Size = New System.Drawing.Size(224, 24)
        Me.btnToggle.Text = "Toggle Button Hold Functionality"
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(176, 232)
        Me.btnExit.Size = New System.Drawing.Size(56, 24)
        Me.btnExit.Text = "Exit"
        '
        'btnReset
        '
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnReset.Location = New System.Drawing.Point(64, 232)
        Me.btnReset.Size = New System.Drawing.Size(104, 24)
        Me.btnReset.Text = "Soft Reset"
        '
        'lblStatus1
        '
        Me.lblStatus1.ForeColor = System.Drawing.Color.FromArgb(CType(192, Byte), CType(0, Byte), CType(0, Byte))
        Me.lblStatus1.Location = New System.Drawing.Point(8, 8)
        Me.lblStatus1.Size = New System.Drawing.Size(224, 16)
        '
        'lblStatus2
        '
        Me.lblStatus2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblStatus2.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(192, Byte))
        Me.lblStatus2.Location = New System.Drawing.Point(8, 32)
        Me.lblStatus2.Size = New System.Drawing.Size(224, 16)
        Me.lblStatus2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnTurnOff
        '
        Me.btnTurnOff.Location = New System.Drawing.Point(8, 104)
        Me.btnTurnOff.Size = New System.Drawing.Size(224, 40)
        Me.btnTurnOff.Text = "Turn Button Hold *OFF*"
        '
        'btnTurnOn
        '
        Me.btnTurnOn.Location = New System.Drawing.Point(8, 152)
        Me.btnTurnOn.Size = New System.Drawing.Size(224, 40)
        Me.btnTurnOn.Text = "Turn Button Hold *ON*"
        '
        'btnAbout
        '
        Me.btnAbout.Location = New System.Drawing.Point(8, 232)
        Me.btnAbout.Size = New System.Drawing.Size(48, 24)
        Me.btnAbout.Text = "About"
        '
        'Form1
        '
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnTurnOn)
        Me.Controls.Add(Me.btnTurnOff)
        Me.Controls.Add(Me.lblStatus2)
        Me.Controls.Add(Me.lblStatus1)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnToggle)
        Me.Menu = Me.MainMenu1
        Me.Text = "Lx720 ButtonHold Switcher"

    End Sub

End Class
