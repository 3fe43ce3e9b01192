' Lets the user pick a folder: the text box starts with the constructor's value and is replaced by
' the selected path only when the browser closes with OK.
Imports System.Windows.Forms

Partial Friend Class FolderBrowserDlg

	Public Sub New(Value As String)
		InitControls()
		Folder.Text = Value
	End Sub

	Private Sub BrowseButton_OnClick(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click
		Dim result As DialogResult
		Dim FBrowse As New System.Windows.Forms.FolderBrowserDialog
		FBrowse.ShowNewFolderButton = False
		FBrowse.Description = "Select Imagefolder"
		result = FBrowse.ShowDialog()
		If result = Windows.Forms.DialogResult.OK Then
			Me.Folder.Text = FBrowse.SelectedPath
		End If
	End Sub
End Class
