Imports System.Windows.Forms

Partial Friend Class FolderBrowserDlg
	Inherits System.Windows.Forms.Form

	Private OKButton As Button
	Private EscButton As Button
	Private WithEvents BrowseButton As Button
	Public Folder As TextBox

	Private Sub InitControls()
		Folder = New TextBox
		OKButton = New Button
		EscButton = New Button
		BrowseButton = New Button
		Me.SuspendLayout()
		OKButton.Name = "OKButton"
		OKButton.Text = "OK"
		OKButton.DialogResult = Windows.Forms.DialogResult.OK
		OKButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
		EscButton.Name = "EscButton"
		EscButton.Text = "Cancel"
		EscButton.DialogResult = Windows.Forms.DialogResult.Cancel
		EscButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
		BrowseButton.Name = "BrowseButton"
		BrowseButton.Text = "..."
		BrowseButton.DialogResult = Windows.Forms.DialogResult.None
		BrowseButton.Anchor = AnchorStyles.Left Or AnchorStyles.Top
		Folder.Text = ""
		Folder.Anchor = AnchorStyles.Left Or AnchorStyles.Top
		Folder.Location = New Drawing.Point(10, 10)
		Folder.Size = New Drawing.Size(300, 10)
		BrowseButton.Location = New Drawing.Point(310, 10)
		BrowseButton.Width = 30
		OKButton.Location = New Drawing.Point(50, 30)
		EscButton.Location = New Drawing.Point(150, 30)
		Me.Controls.AddRange(New Windows.Forms.Control() {Folder, BrowseButton, EscButton, OKButton})
		Me.AutoScaleBaseSize = New Drawing.Size(5, 13)
		Me.ClientSize = New Drawing.Size(380, 70)
		Me.ResumeLayout(False)
		Me.MinimumSize = New Drawing.Size(400, 80)
		Me.Name = "FolderBrowserDlg"
		Me.Text = "FolderBrowserDlg"
	End Sub
End Class
