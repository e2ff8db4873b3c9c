Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer Generated Code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'This call is required by the Windows Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.TlogPathTextBox = New System.Windows.Forms.TextBox
		Me.OutputTextBox = New System.Windows.Forms.TextBox
		Me.ValidateButton = New System.Windows.Forms.Button
		Me.TlogPathLabel = New System.Windows.Forms.Label
		Me.OutputLabel = New System.Windows.Forms.Label
		Me.TlogFolderBrowser = New System.Windows.Forms.FolderBrowserDialog
		Me.TlogBrowseButton = New System.Windows.Forms.Button
		Me.FormatComboBox = New System.Windows.Forms.ComboBox
		Me.FormatLabel = New System.Windows.Forms.Label
		Me.ExitButton = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'TlogPathTextBox
		'
		Me.TlogPathTextBox.Location = New System.Drawing.Point(64, 16)
		Me.TlogPathTextBox.Name = "TlogPathTextBox"
		Me.TlogPathTextBox.Size = New System.Drawing.Size(208, 20)
		Me.TlogPathTextBox.TabIndex = 1
		Me.TlogPathTextBox.Text = "Tlog*.*"
		'
		'OutputTextBox
		'
		Me.OutputTextBox.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
		Me.OutputTextBox.Location = New System.Drawing.Point(8, 120)
		Me.OutputTextBox.Multiline = True
		Me.OutputTextBox.Name = "OutputTextBox"
		Me.OutputTextBox.ReadOnly = True
		Me.OutputTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.OutputTextBox.Size = New System.Drawing.Size(344, 144)
		Me.OutputTextBox.TabIndex = 8
		Me.OutputTextBox.Text = ""
		'
		'ValidateButton
		'
		Me.ValidateButton.Location = New System.Drawing.Point(280, 48)
		Me.ValidateButton.Name = "ValidateButton"
		Me.ValidateButton.Size = New System.Drawing.Size(72, 24)
		Me.ValidateButton.TabIndex = 5
		Me.ValidateButton.Text = "&Validate"
		'
		'TlogPathLabel
		'
		Me.TlogPathLabel.Location = New System.Drawing.Point(8, 16)
		Me.TlogPathLabel.Name = "TlogPathLabel"
		Me.TlogPathLabel.Size = New System.Drawing.Size(56, 24)
		Me.TlogPathLabel.TabIndex = 0
		Me.TlogPathLabel.Text = "Tlog Path:"
		Me.TlogPathLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'OutputLabel
		'
		Me.OutputLabel.Location = New System.Drawing.Point(8, 104)
		Me.OutputLabel.Name = "OutputLabel"
		Me.OutputLabel.Size = New System.Drawing.Size(80, 16)
		Me.OutputLabel.TabIndex = 7
		Me.OutputLabel.Text = "Output:"
		'
		'TlogFolderBrowser
		'
		Me.TlogFolderBrowser.ShowNewFolderButton = False
		'
		'TlogBrowseButton
		'
		Me.TlogBrowseButton.Location = New System.Drawing.Point(280, 16)
		Me.TlogBrowseButton.Name = "TlogBrowseButton"
		Me.TlogBrowseButton.Size = New System.Drawing.Size(72, 24)
		Me.TlogBrowseButton.TabIndex = 2
		Me.TlogBrowseButton.Text = "&Browse..."
		'
		'FormatComboBox
		'
		Me.FormatComboBox.Location = New System.Drawing.Point(64, 48)
		Me.FormatComboBox.Name = "FormatComboBox"
		Me.FormatComboBox.Size = New System.Drawing.Size(136, 21)
		Me.FormatComboBox.TabIndex = 4
		'
		'FormatLabel
		'
		Me.FormatLabel.Location = New System.Drawing.Point(8, 48)
		Me.FormatLabel.Name = "FormatLabel"
		Me.FormatLabel.Size = New System.Drawing.Size(56, 24)
		Me.FormatLabel.TabIndex = 3
		Me.FormatLabel.Text = "Format:"
		Me.FormatLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ExitButton
		'
		Me.ExitButton.Location = New System.Drawing.Point(280, 80)
		Me.ExitButton.Name = "ExitButton"
		Me.ExitButton.Size = New System.Drawing.Size(72, 24)
		Me.ExitButton.TabIndex = 6
		Me.ExitButton.Text = "E&xit"
		'
		'MainForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(360, 269)
		Me.Controls.Add(Me.ExitButton)
		Me.Controls.Add(Me.FormatLabel)
		Me.Controls.Add(Me.FormatComboBox)
		Me.Controls.Add(Me.TlogBrowseButton)
		Me.Controls.Add(Me.OutputLabel)
		Me.Controls.Add(Me.TlogPathLabel)
		Me.Controls.Add(Me.ValidateButton)
		Me.Controls.Add(Me.OutputTextBox)
		Me.Controls.Add(Me.TlogPathTextBox)
		Me.Name = "MainForm"
		Me.Text = "Validate Tlogs"
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents TlogPathTextBox As System.Windows.Forms.TextBox
	Friend WithEvents OutputTextBox As System.Windows.Forms.TextBox
	Friend WithEvents ValidateButton As System.Windows.Forms.Button
	Friend WithEvents TlogPathLabel As System.Windows.Forms.Label
	Friend WithEvents OutputLabel As System.Windows.Forms.Label
	Friend WithEvents TlogFolderBrowser As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents TlogBrowseButton As System.Windows.Forms.Button
	Friend WithEvents FormatComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents FormatLabel As System.Windows.Forms.Label
	Friend WithEvents ExitButton As System.Windows.Forms.Button

#End Region

End Class
