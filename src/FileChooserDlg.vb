' Design-time property editors that let a developer pick files or a folder and store them as
' app-relative web paths. Both editors are modal: the property grid calls EditValue, which gets
' the Windows Forms editor service from the provider and shows a dialog through it, returning
' Nothing when that service is absent. FileChooserEditor shows FileBrowserDlg, whose Browse button
' opens a multi-select file dialog. Each picked file is rewritten from a physical path under the
' project root to a "~/" path and appended to a semicolon-separated list. FolderEditor maps the
' folder text from its dialog the same way, and Cancel in either editor returns the value
' unchanged.
Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web.UI
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.ComponentModel
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web.UI.Design

''' <summary>
''' Editor for a string property holding a semicolon-separated list of files.
''' </summary>
Public Class FileChooserEditor
    Inherits UITypeEditor

    ' UITypeEditor Members
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' Modal makes the property grid offer an ellipsis button that calls EditValue.
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' The same provider is handed to the dialog, which later asks it for the web application
        ' service to map paths.
        Dim edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
        If edSvc Is Nothing Then
            Return Nothing
        End If


        Using form As FileBrowserDlg = New FileBrowserDlg(value, provider)
            ' On OK the result is SelectedFiles: the incoming value with the Browse picks appended;
            ' text typed into the box is not returned.
            If (edSvc.ShowDialog(form) = System.Windows.Forms.DialogResult.OK) Then
                Return form.SelectedFiles
            Else
                ' On Cancel the property keeps its previous value.
                Return value
            End If
        End Using

    End Function
End Class

''' <summary>
''' A dialog with a multiline text box showing the current list, a "..." Browse button and OK and
''' Cancel buttons.
''' </summary>
Class FileBrowserDlg
    Inherits Form

    Private OKButton As Button
    Private EscButton As Button
    Private WithEvents BrowseButton As Button
    Private CollectionView As TextBox
    ''' <summary>
    ''' Kept so ChangePath can request IWebApplication long after the constructor has returned.
    ''' </summary>
    Private prov As IServiceProvider
    ''' <summary>
    ''' Starts as the incoming value; each pick appends "path;", e.g. "~/a.aspx;~/img/b.png;".
    ''' </summary>
    Public SelectedFiles As String

    Public Sub New(ByVal value As Object, ByVal provider As IServiceProvider)
        prov = provider
        SelectedFiles = CStr(value)
        InitControls(value)
    End Sub

    Private Sub InitControls(ByVal value As Object)
        ' Init Controls
        CollectionView = New TextBox()
        OKButton = New Button()
        EscButton = New Button()
        BrowseButton = New Button()

        Me.SuspendLayout()

        ' CollectionBox
        CollectionView.Name = "DateiListe"
        CollectionView.ScrollBars = ScrollBars.Both

        ' OK Button
        OKButton.Name = "OKButton"
        OKButton.Text = "OK"
        ' A button with a DialogResult closes the form when clicked, and that result becomes the
        ' return value of edSvc.ShowDialog.
        OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        OKButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        ' Cancel Button
        EscButton.Name = "EscButton"
        EscButton.Text = "Cancel"
        EscButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        EscButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        ' Button to open filedialog
        BrowseButton.Name = "BrowseButton"
        BrowseButton.Text = "..."
        ' None keeps the dialog open after browsing, so several rounds of picks can accumulate
        ' before OK.
        BrowseButton.DialogResult = System.Windows.Forms.DialogResult.None
        BrowseButton.Anchor = AnchorStyles.Left Or AnchorStyles.Top

        ' Formularanpassung
        CollectionView.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        CollectionView.Location = New Point(10, 10)
        ' The box starts with the same text as SelectedFiles, and Browse appends to both in step.
        CollectionView.Text = CStr(value)
        CollectionView.Width = 300
        CollectionView.Height = 100
        CollectionView.Multiline = True
        CollectionView.WordWrap = True
        BrowseButton.Location = New Point(310, 10)
        BrowseButton.Width = 30
        OKButton.Location = New Point(50, 110)
        EscButton.Location = New Point(150, 110)

        ' Add all to collection
        Me.Controls.AddRange(New System.Windows.Forms.Control() {CollectionView, BrowseButton, EscButton, OKButton})

        ' resize and so on
        Me.AutoScaleBaseSize = New Size(5, 13)
        Me.ClientSize = New Size(380, 140)
        Me.ResumeLayout(False)

        Me.MinimumSize = New Size(400, 180)
        Me.Name = "FileChooserDlg"
        Me.Text = "Dateien auswählen"

    End Sub
    'Browse Button opens File Dialog
    Private Sub BrowseButton_OnClick(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click

        Dim MyFileDialog As OpenFileDialog = New OpenFileDialog()
        Dim dResult As DialogResult
        Dim cFile As String

        MyFileDialog.CheckFileExists = True
        MyFileDialog.CheckPathExists = True
        MyFileDialog.Title = "Dateiauswahl"
        ' With Multiselect, FileNames holds every chosen file, and the loop below visits each of
        ' them.
        MyFileDialog.Multiselect = True
        MyFileDialog.SupportMultiDottedExtensions = True
        dResult = MyFileDialog.ShowDialog()

        If (dResult = System.Windows.Forms.DialogResult.OK) Then
            For Each cFile In MyFileDialog.FileNames
                ' Picks accumulate: earlier selections are kept and the new ones are appended. A
                ' file outside the project root is left out.
                Dim webPath As String = ChangePath(cFile)
                If webPath.Length > 0 Then
                    Me.SelectedFiles = SelectedFiles + webPath + ";"
                    Me.CollectionView.Text += webPath + ";"
                End If
            Next
        End If
        ' The file dialog is released once its picks have been copied.
        MyFileDialog.Dispose()
    End Sub
    ' converts path to web-path
    Private Function ChangePath(ByVal value As String) As String
        Dim AppPath As String
        Dim OutPath As String = ""
        ' IWebApplication is a designer service that describes the web project; it comes from the
        ' provider passed to the constructor.
        Dim MyWebApp As IWebApplication = CType(prov.GetService(GetType(System.Web.UI.Design.IWebApplication)), IWebApplication)

        ' The project root's physical path is the prefix that a file must start with to be mapped.
        AppPath = MyWebApp.RootProjectItem.PhysicalPath
        ' With root C:\Site\, C:\Site\img\a.png becomes ~/img/a.png. A file outside the root gives
        ' "", and the caller leaves it out.
        If (value.StartsWith(AppPath, StringComparison.OrdinalIgnoreCase)) Then
            OutPath = "~/" & value.Substring(AppPath.Length)
            ' Windows separators become URL slashes for the "~/" form.
            OutPath = OutPath.Replace("\", "/")

        End If

        Return OutPath

    End Function
End Class


''' <summary>
''' Editor for a string property holding a single folder, stored as an app-relative path.
''' </summary>
Public Class FolderEditor
    Inherits UITypeEditor

    ' UITypeEditor Members
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
                                                                    ByVal provider As IServiceProvider, _
                                                                    ByVal value As Object) As Object
        Dim edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = _
            CType(provider.GetService(GetType( _
                System.Windows.Forms.Design.IWindowsFormsEditorService)),  _
                            System.Windows.Forms.Design.IWindowsFormsEditorService)
        If edSvc Is Nothing Then
            Return Nothing
        End If

        ' The current value is passed to the folder dialog as a string.
        Using fBox As FolderBrowserDlg = New FolderBrowserDlg(CStr(value))
            If (edSvc.ShowDialog(fBox) = System.Windows.Forms.DialogResult.OK) Then
                ' Only the dialog's Folder text is used, mapped through PreparePath.
                Return PreparePath(fBox.Folder.Text, provider)
            End If
            ' Cancel leaves the property unchanged.
            Return value
        End Using

    End Function

    ''' <summary>
    ''' Same mapping as ChangePath, with the root from the designer's web application service; a
    ''' folder outside that root gives "".
    ''' </summary>
    Private Function PreparePath(ByVal value As String, ByVal provider As IServiceProvider) As String
        Dim AppPath As String
        Dim OutPath As String = ""

        ' The root comes from the designer's web application service, just as in ChangePath.
        AppPath = CType(provider.GetService(GetType(IWebApplication)), IWebApplication).RootProjectItem.PhysicalPath
        If (value.StartsWith(AppPath, StringComparison.OrdinalIgnoreCase)) Then
            OutPath = "~/" & value.Substring(AppPath.Length)
            OutPath = OutPath.Replace("\", "/")
        End If
        Return OutPath
    End Function


End Class
