<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FTPSetup
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents FTPPort As System.Windows.Forms.TextBox
    Public WithEvents FTPPassword As System.Windows.Forms.TextBox
    Public WithEvents FTPUsername As System.Windows.Forms.TextBox
    Public WithEvents CloseButton As System.Windows.Forms.Button
    Public WithEvents FTPAddress As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FTPSetup))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.FTPPort = New System.Windows.Forms.TextBox
        Me.FTPPassword = New System.Windows.Forms.TextBox
        Me.FTPUsername = New System.Windows.Forms.TextBox
        Me.CloseButton = New System.Windows.Forms.Button
        Me.FTPAddress = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.BluetoothCheckBox = New System.Windows.Forms.CheckBox()
        Me.PairingComboBox = New System.Windows.Forms.ComboBox()
        Me.ButtonRemove = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DiscoverButton = New System.Windows.Forms.Button()
        Me.ButtonPair = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BluetoothComboBox = New System.Windows.Forms.ComboBox()
        Me.RestoreButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FTPPort
        '
        Me.FTPPort.AcceptsReturn = True
        Me.FTPPort.BackColor = System.Drawing.SystemColors.Window
        Me.FTPPort.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FTPPort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FTPPort.Location = New System.Drawing.Point(566, 84)
        Me.FTPPort.Margin = New System.Windows.Forms.Padding(4)
        Me.FTPPort.MaxLength = 0
        Me.FTPPort.Name = "FTPPort"
        Me.FTPPort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FTPPort.Size = New System.Drawing.Size(336, 22)
        Me.FTPPort.TabIndex = 1
        Me.FTPPort.Visible = False
        '
        'FTPPassword
        '
        Me.FTPPassword.AcceptsReturn = True
        Me.FTPPassword.BackColor = System.Drawing.SystemColors.Window
        Me.FTPPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FTPPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FTPPassword.Location = New System.Drawing.Point(566, 167)
        Me.FTPPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.FTPPassword.MaxLength = 0
        Me.FTPPassword.Name = "FTPPassword"
        Me.FTPPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FTPPassword.Size = New System.Drawing.Size(336, 22)
        Me.FTPPassword.TabIndex = 3
        Me.FTPPassword.Visible = False
        '
        'FTPUsername
        '
        Me.FTPUsername.AcceptsReturn = True
        Me.FTPUsername.BackColor = System.Drawing.SystemColors.Window
        Me.FTPUsername.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FTPUsername.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FTPUsername.Location = New System.Drawing.Point(566, 125)
        Me.FTPUsername.Margin = New System.Windows.Forms.Padding(4)
        Me.FTPUsername.MaxLength = 0
        Me.FTPUsername.Name = "FTPUsername"
        Me.FTPUsername.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FTPUsername.Size = New System.Drawing.Size(336, 22)
        Me.FTPUsername.TabIndex = 2
        Me.FTPUsername.Visible = False
        '
        'CloseButton
        '
        Me.CloseButton.BackColor = System.Drawing.SystemColors.Control
        Me.CloseButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseButton.Location = New System.Drawing.Point(206, 202)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(4)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseButton.Size = New System.Drawing.Size(100, 49)
        Me.CloseButton.TabIndex = 5
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = False
        '
        'FTPAddress
        '
        Me.FTPAddress.AcceptsReturn = True
        Me.FTPAddress.BackColor = System.Drawing.SystemColors.Window
        Me.FTPAddress.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FTPAddress.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FTPAddress.Location = New System.Drawing.Point(566, 44)
        Me.FTPAddress.Margin = New System.Windows.Forms.Padding(4)
        Me.FTPAddress.MaxLength = 0
        Me.FTPAddress.Name = "FTPAddress"
        Me.FTPAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FTPAddress.Size = New System.Drawing.Size(336, 22)
        Me.FTPAddress.TabIndex = 0
        Me.FTPAddress.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(488, 88)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(244, 26)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Port"
        Me.Label4.Visible = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(488, 170)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(247, 31)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Password"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(488, 128)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(244, 26)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Username"
        Me.Label2.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(485, 47)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(244, 26)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Address"
        Me.Label1.Visible = False
        '
        'BluetoothCheckBox
        '
        Me.BluetoothCheckBox.AutoSize = True
        Me.BluetoothCheckBox.Location = New System.Drawing.Point(492, 217)
        Me.BluetoothCheckBox.Margin = New System.Windows.Forms.Padding(4)
        Me.BluetoothCheckBox.Name = "BluetoothCheckBox"
        Me.BluetoothCheckBox.Size = New System.Drawing.Size(113, 20)
        Me.BluetoothCheckBox.TabIndex = 11
        Me.BluetoothCheckBox.Text = "Use Bluetooth"
        Me.BluetoothCheckBox.UseVisualStyleBackColor = True
        Me.BluetoothCheckBox.Visible = False
        '
        'PairingComboBox
        '
        Me.PairingComboBox.FormattingEnabled = True
        Me.PairingComboBox.Location = New System.Drawing.Point(81, 85)
        Me.PairingComboBox.Margin = New System.Windows.Forms.Padding(4)
        Me.PairingComboBox.Name = "PairingComboBox"
        Me.PairingComboBox.Size = New System.Drawing.Size(259, 24)
        Me.PairingComboBox.TabIndex = 12
        '
        'ButtonRemove
        '
        Me.ButtonRemove.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonRemove.Location = New System.Drawing.Point(353, 147)
        Me.ButtonRemove.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonRemove.Name = "ButtonRemove"
        Me.ButtonRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonRemove.Size = New System.Drawing.Size(91, 24)
        Me.ButtonRemove.TabIndex = 20
        Me.ButtonRemove.Text = "Remove"
        Me.ButtonRemove.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(118, 9)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(262, 26)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Discovery and Pairing"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DiscoverButton
        '
        Me.DiscoverButton.BackColor = System.Drawing.SystemColors.Control
        Me.DiscoverButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.DiscoverButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DiscoverButton.Location = New System.Drawing.Point(145, 43)
        Me.DiscoverButton.Margin = New System.Windows.Forms.Padding(4)
        Me.DiscoverButton.Name = "DiscoverButton"
        Me.DiscoverButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DiscoverButton.Size = New System.Drawing.Size(195, 24)
        Me.DiscoverButton.TabIndex = 22
        Me.DiscoverButton.Text = "Discover"
        Me.DiscoverButton.UseVisualStyleBackColor = False
        '
        'ButtonPair
        '
        Me.ButtonPair.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPair.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonPair.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonPair.Location = New System.Drawing.Point(353, 84)
        Me.ButtonPair.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonPair.Name = "ButtonPair"
        Me.ButtonPair.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonPair.Size = New System.Drawing.Size(91, 24)
        Me.ButtonPair.TabIndex = 23
        Me.ButtonPair.Text = "Pair "
        Me.ButtonPair.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(118, 117)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(262, 26)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Active devices"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BluetoothComboBox
        '
        Me.BluetoothComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BluetoothComboBox.FormattingEnabled = True
        Me.BluetoothComboBox.Location = New System.Drawing.Point(81, 147)
        Me.BluetoothComboBox.Margin = New System.Windows.Forms.Padding(4)
        Me.BluetoothComboBox.Name = "BluetoothComboBox"
        Me.BluetoothComboBox.Size = New System.Drawing.Size(259, 24)
        Me.BluetoothComboBox.TabIndex = 25
        '
        'RestoreButton
        '
        Me.RestoreButton.BackColor = System.Drawing.SystemColors.Control
        Me.RestoreButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.RestoreButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RestoreButton.Location = New System.Drawing.Point(331, 202)
        Me.RestoreButton.Margin = New System.Windows.Forms.Padding(4)
        Me.RestoreButton.Name = "RestoreButton"
        Me.RestoreButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RestoreButton.Size = New System.Drawing.Size(100, 49)
        Me.RestoreButton.TabIndex = 26
        Me.RestoreButton.Text = "Restore"
        Me.RestoreButton.UseVisualStyleBackColor = False
        '
        'FTPSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8, 16)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(497, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.RestoreButton)
        Me.Controls.Add(Me.BluetoothComboBox)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ButtonPair)
        Me.Controls.Add(Me.DiscoverButton)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ButtonRemove)
        Me.Controls.Add(Me.PairingComboBox)
        Me.Controls.Add(Me.BluetoothCheckBox)
        Me.Controls.Add(Me.FTPPort)
        Me.Controls.Add(Me.FTPPassword)
        Me.Controls.Add(Me.FTPUsername)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.FTPAddress)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FTPSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BluetoothCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PairingComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ButtonRemove As System.Windows.Forms.Button
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents DiscoverButton As System.Windows.Forms.Button
    Public WithEvents ButtonPair As System.Windows.Forms.Button
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BluetoothComboBox As System.Windows.Forms.ComboBox
    Public WithEvents RestoreButton As System.Windows.Forms.Button
#End Region

End Class
