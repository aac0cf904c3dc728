<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lbl_JoyID = New System.Windows.Forms.Label()
        Me.num_JoyID = New System.Windows.Forms.NumericUpDown()
        Me.lbl_FirstSlot = New System.Windows.Forms.Label()
        Me.num_FirstSlot = New System.Windows.Forms.NumericUpDown()
        Me.txt_Info = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        '
        'lbl_JoyID
        '
        Me.lbl_JoyID.AutoSize = True
        Me.lbl_JoyID.Location = New System.Drawing.Point(12, 14)
        Me.lbl_JoyID.Text = "vJoy device ID"
        '
        'num_JoyID: 0 and IDs above 16 go through to ConnectJoystick, which reports them.
        '
        Me.num_JoyID.Location = New System.Drawing.Point(110, 12)
        Me.num_JoyID.Maximum = 255
        Me.num_JoyID.Size = New System.Drawing.Size(60, 20)
        Me.num_JoyID.Value = 1
        '
        'lbl_FirstSlot
        '
        Me.lbl_FirstSlot.AutoSize = True
        Me.lbl_FirstSlot.Location = New System.Drawing.Point(190, 14)
        Me.lbl_FirstSlot.Text = "First slot"
        '
        'num_FirstSlot: a device uses at most 8 axes, 4 POVs and 128 buttons, so 860 keeps all
        'of them inside slots 0 to 999.
        '
        Me.num_FirstSlot.Location = New System.Drawing.Point(250, 12)
        Me.num_FirstSlot.Maximum = 860
        Me.num_FirstSlot.Size = New System.Drawing.Size(60, 20)
        Me.num_FirstSlot.Value = 1
        '
        'txt_Info
        '
        Me.txt_Info.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!)
        Me.txt_Info.Location = New System.Drawing.Point(12, 40)
        Me.txt_Info.Multiline = True
        Me.txt_Info.ReadOnly = True
        Me.txt_Info.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt_Info.Size = New System.Drawing.Size(400, 500)
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 20
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(424, 552)
        Me.Controls.Add(Me.lbl_JoyID)
        Me.Controls.Add(Me.num_JoyID)
        Me.Controls.Add(Me.lbl_FirstSlot)
        Me.Controls.Add(Me.num_FirstSlot)
        Me.Controls.Add(Me.txt_Info)
        Me.Text = "TaltaNia"
    End Sub

    Friend WithEvents lbl_JoyID As System.Windows.Forms.Label
    Friend WithEvents num_JoyID As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_FirstSlot As System.Windows.Forms.Label
    Friend WithEvents num_FirstSlot As System.Windows.Forms.NumericUpDown
    Friend WithEvents txt_Info As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
