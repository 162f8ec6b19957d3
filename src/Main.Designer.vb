<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents LoginButton As System.Windows.Forms.Button
    Public WithEvents FTPSetupButton As System.Windows.Forms.Button
    Public WithEvents TidyButton As System.Windows.Forms.Button
    Public WithEvents StatusText As System.Windows.Forms.TextBox
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents SendButton As System.Windows.Forms.Button
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents RetrieveButton As System.Windows.Forms.Button
    Public WithEvents QuitButton As System.Windows.Forms.Button
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    Public WithEvents OutName As System.Windows.Forms.Label
    Public WithEvents OutletLabel As System.Windows.Forms.Label
    Public WithEvents OutProgress As System.Windows.Forms.Label
    Public WithEvents outid As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BluetoothComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ButtonConnect As System.Windows.Forms.Button
    Public WithEvents ViewLogButton As System.Windows.Forms.Button
    Public WithEvents DownloadButton As System.Windows.Forms.Button
    Public WithEvents AuthoriseButton As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.LoginButton = New System.Windows.Forms.Button()
        Me.FTPSetupButton = New System.Windows.Forms.Button()
        Me.TidyButton = New System.Windows.Forms.Button()
        Me.StatusText = New System.Windows.Forms.TextBox()
        Me.SendButton = New System.Windows.Forms.Button()
        Me.RetrieveButton = New System.Windows.Forms.Button()
        Me.QuitButton = New System.Windows.Forms.Button()
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.OutName = New System.Windows.Forms.Label()
        Me.OutletLabel = New System.Windows.Forms.Label()
        Me.OutProgress = New System.Windows.Forms.Label()
        Me.outid = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BluetoothComboBox = New System.Windows.Forms.ComboBox()
        Me.ButtonConnect = New System.Windows.Forms.Button()
        Me.ViewLogButton = New System.Windows.Forms.Button()
        Me.DownloadButton = New System.Windows.Forms.Button()
        Me.AuthoriseButton = New System.Windows.Forms.Button()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Window
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(19, 10)
        Me.Picture1.Margin = New System.Windows.Forms.Padding(4)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(50, 50)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 2
        Me.Picture1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Picture1, "EPOC32")
        '
        'LoginButton
        '
        Me.LoginButton.BackColor = System.Drawing.SystemColors.Control
        Me.LoginButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.LoginButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LoginButton.Location = New System.Drawing.Point(416, 20)
        Me.LoginButton.Margin = New System.Windows.Forms.Padding(4)
        Me.LoginButton.Name = "LoginButton"
        Me.LoginButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LoginButton.Size = New System.Drawing.Size(33, 33)
        Me.LoginButton.TabIndex = 14
        Me.LoginButton.Text = "L"
        Me.LoginButton.UseVisualStyleBackColor = False
        Me.LoginButton.Visible = False
        '
        'FTPSetupButton
        '
        Me.FTPSetupButton.BackColor = System.Drawing.SystemColors.Control
        Me.FTPSetupButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.FTPSetupButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FTPSetupButton.Location = New System.Drawing.Point(19, 374)
        Me.FTPSetupButton.Margin = New System.Windows.Forms.Padding(4)
        Me.FTPSetupButton.Name = "FTPSetupButton"
        Me.FTPSetupButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FTPSetupButton.Size = New System.Drawing.Size(80, 53)
        Me.FTPSetupButton.TabIndex = 13
        Me.FTPSetupButton.Text = "Setup"
        Me.FTPSetupButton.UseVisualStyleBackColor = False
        '
        'TidyButton
        '
        Me.TidyButton.BackColor = System.Drawing.SystemColors.Control
        Me.TidyButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.TidyButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TidyButton.Location = New System.Drawing.Point(164, 374)
        Me.TidyButton.Margin = New System.Windows.Forms.Padding(4)
        Me.TidyButton.Name = "TidyButton"
        Me.TidyButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TidyButton.Size = New System.Drawing.Size(80, 53)
        Me.TidyButton.TabIndex = 8
        Me.TidyButton.Text = "Tidy" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Data"
        Me.TidyButton.UseVisualStyleBackColor = False
        '
        'StatusText
        '
        Me.StatusText.AcceptsReturn = True
        Me.StatusText.BackColor = System.Drawing.SystemColors.Window
        Me.StatusText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.StatusText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.StatusText.Location = New System.Drawing.Point(19, 98)
        Me.StatusText.Margin = New System.Windows.Forms.Padding(4)
        Me.StatusText.MaxLength = 0
        Me.StatusText.Multiline = True
        Me.StatusText.Name = "StatusText"
        Me.StatusText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.StatusText.Size = New System.Drawing.Size(507, 191)
        Me.StatusText.TabIndex = 6
        '
        'SendButton
        '
        Me.SendButton.BackColor = System.Drawing.SystemColors.Control
        Me.SendButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.SendButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SendButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SendButton.Location = New System.Drawing.Point(19, 305)
        Me.SendButton.Margin = New System.Windows.Forms.Padding(4)
        Me.SendButton.Name = "SendButton"
        Me.SendButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SendButton.Size = New System.Drawing.Size(247, 53)
        Me.SendButton.TabIndex = 3
        Me.SendButton.Text = "Send Products"
        Me.SendButton.UseVisualStyleBackColor = False
        '
        'RetrieveButton
        '
        Me.RetrieveButton.BackColor = System.Drawing.SystemColors.Control
        Me.RetrieveButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.RetrieveButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RetrieveButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RetrieveButton.Location = New System.Drawing.Point(280, 305)
        Me.RetrieveButton.Margin = New System.Windows.Forms.Padding(4)
        Me.RetrieveButton.Name = "RetrieveButton"
        Me.RetrieveButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RetrieveButton.Size = New System.Drawing.Size(247, 53)
        Me.RetrieveButton.TabIndex = 1
        Me.RetrieveButton.Text = "Retrieve Count"
        Me.RetrieveButton.UseVisualStyleBackColor = False
        '
        'QuitButton
        '
        Me.QuitButton.BackColor = System.Drawing.SystemColors.Control
        Me.QuitButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.QuitButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.QuitButton.Location = New System.Drawing.Point(445, 373)
        Me.QuitButton.Margin = New System.Windows.Forms.Padding(4)
        Me.QuitButton.Name = "QuitButton"
        Me.QuitButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QuitButton.Size = New System.Drawing.Size(80, 53)
        Me.QuitButton.TabIndex = 0
        Me.QuitButton.Text = "Quit"
        Me.QuitButton.UseVisualStyleBackColor = False
        '
        'Image1
        '
        Me.Image1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Image = CType(resources.GetObject("Image1.Image"), System.Drawing.Image)
        Me.Image1.Location = New System.Drawing.Point(459, 10)
        Me.Image1.Margin = New System.Windows.Forms.Padding(4)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(66, 61)
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Image1.TabIndex = 16
        Me.Image1.TabStop = False
        '
        'OutName
        '
        Me.OutName.BackColor = System.Drawing.SystemColors.Control
        Me.OutName.Cursor = System.Windows.Forms.Cursors.Default
        Me.OutName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OutName.Location = New System.Drawing.Point(103, 78)
        Me.OutName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.OutName.Name = "OutName"
        Me.OutName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OutName.Size = New System.Drawing.Size(192, 17)
        Me.OutName.TabIndex = 12
        '
        'OutletLabel
        '
        Me.OutletLabel.BackColor = System.Drawing.SystemColors.Control
        Me.OutletLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.OutletLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OutletLabel.Location = New System.Drawing.Point(384, 79)
        Me.OutletLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.OutletLabel.Name = "OutletLabel"
        Me.OutletLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OutletLabel.Size = New System.Drawing.Size(53, 17)
        Me.OutletLabel.TabIndex = 11
        Me.OutletLabel.Text = "Outlet"
        Me.OutletLabel.Visible = False
        '
        'OutProgress
        '
        Me.OutProgress.BackColor = System.Drawing.SystemColors.Control
        Me.OutProgress.Cursor = System.Windows.Forms.Cursors.Default
        Me.OutProgress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OutProgress.Location = New System.Drawing.Point(437, 79)
        Me.OutProgress.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.OutProgress.Name = "OutProgress"
        Me.OutProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OutProgress.Size = New System.Drawing.Size(65, 18)
        Me.OutProgress.TabIndex = 10
        Me.OutProgress.Visible = False
        '
        'outid
        '
        Me.outid.BackColor = System.Drawing.SystemColors.Control
        Me.outid.Cursor = System.Windows.Forms.Cursors.Default
        Me.outid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.outid.Location = New System.Drawing.Point(19, 78)
        Me.outid.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.outid.Name = "outid"
        Me.outid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.outid.Size = New System.Drawing.Size(48, 18)
        Me.outid.TabIndex = 7
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'BluetoothComboBox
        '
        Me.BluetoothComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BluetoothComboBox.FormattingEnabled = True
        Me.BluetoothComboBox.Location = New System.Drawing.Point(128, 10)
        Me.BluetoothComboBox.Margin = New System.Windows.Forms.Padding(4)
        Me.BluetoothComboBox.Name = "BluetoothComboBox"
        Me.BluetoothComboBox.Size = New System.Drawing.Size(283, 24)
        Me.BluetoothComboBox.TabIndex = 17
        Me.BluetoothComboBox.Visible = False
        '
        'ButtonConnect
        '
        Me.ButtonConnect.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonConnect.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonConnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonConnect.Location = New System.Drawing.Point(232, 47)
        Me.ButtonConnect.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonConnect.Name = "ButtonConnect"
        Me.ButtonConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonConnect.Size = New System.Drawing.Size(91, 24)
        Me.ButtonConnect.TabIndex = 18
        Me.ButtonConnect.Text = "Connect"
        Me.ButtonConnect.UseVisualStyleBackColor = False
        Me.ButtonConnect.Visible = False
        '
        'ViewLogButton
        '
        Me.ViewLogButton.BackColor = System.Drawing.SystemColors.Control
        Me.ViewLogButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ViewLogButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ViewLogButton.Location = New System.Drawing.Point(305, 374)
        Me.ViewLogButton.Margin = New System.Windows.Forms.Padding(4)
        Me.ViewLogButton.Name = "ViewLogButton"
        Me.ViewLogButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ViewLogButton.Size = New System.Drawing.Size(80, 53)
        Me.ViewLogButton.TabIndex = 20
        Me.ViewLogButton.Text = "View" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Log"
        Me.ViewLogButton.UseVisualStyleBackColor = False
        '
        'DownloadButton
        '
        Me.DownloadButton.BackColor = System.Drawing.SystemColors.Control
        Me.DownloadButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.DownloadButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DownloadButton.Location = New System.Drawing.Point(19, 441)
        Me.DownloadButton.Margin = New System.Windows.Forms.Padding(4)
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DownloadButton.Size = New System.Drawing.Size(80, 53)
        Me.DownloadButton.TabIndex = 21
        Me.DownloadButton.Text = "Send" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "App"
        Me.DownloadButton.UseVisualStyleBackColor = False
        '
        'AuthoriseButton
        '
        Me.AuthoriseButton.BackColor = System.Drawing.SystemColors.Control
        Me.AuthoriseButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.AuthoriseButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AuthoriseButton.Location = New System.Drawing.Point(164, 441)
        Me.AuthoriseButton.Margin = New System.Windows.Forms.Padding(4)
        Me.AuthoriseButton.Name = "AuthoriseButton"
        Me.AuthoriseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AuthoriseButton.Size = New System.Drawing.Size(80, 53)
        Me.AuthoriseButton.TabIndex = 22
        Me.AuthoriseButton.Text = "Authorise"
        Me.AuthoriseButton.UseVisualStyleBackColor = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(547, 510)
        Me.Controls.Add(Me.DownloadButton)
        Me.Controls.Add(Me.AuthoriseButton)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.ViewLogButton)
        Me.Controls.Add(Me.ButtonConnect)
        Me.Controls.Add(Me.BluetoothComboBox)
        Me.Controls.Add(Me.LoginButton)
        Me.Controls.Add(Me.FTPSetupButton)
        Me.Controls.Add(Me.TidyButton)
        Me.Controls.Add(Me.StatusText)
        Me.Controls.Add(Me.SendButton)
        Me.Controls.Add(Me.RetrieveButton)
        Me.Controls.Add(Me.QuitButton)
        Me.Controls.Add(Me.Image1)
        Me.Controls.Add(Me.OutName)
        Me.Controls.Add(Me.OutletLabel)
        Me.Controls.Add(Me.OutProgress)
        Me.Controls.Add(Me.outid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Main"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "StockMate File Transfer"
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
