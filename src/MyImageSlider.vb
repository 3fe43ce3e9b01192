' Shows one image at a time between a left and a right button, taking the images from a folder on
' disk. Setting ImageURL maps the app-relative path to a physical directory, lists the files
' matching each pattern in searchpattern, turns them back into "~/" URLs and shows the first one.
' The 0-based position lives in ViewState, while the file list is rebuilt only when ImageURL is
' set; the click handlers move and clamp the position and set which buttons are enabled.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.Web.UI.WebControls

<DefaultProperty("ImageURL"), _
Description("Zeigt Bilder eines Ordners"),
ToolboxBitmap(GetType(MyImageSlider), "MyImageSlider.bmp"),
ToolboxData("<{0}:MyImageSlider runat=""server""></{0}:MyImageSlider>"), _
ParseChildren(True, "ImageURL")> _
Public Class MyImageSlider
	Inherits CompositeControl
	Implements INamingContainer

	Private imagelist As New List(Of String)
	Dim imgurl As String
	Protected img As New Web.UI.WebControls.Image
	Protected WithEvents btnleft As New Button
	Protected WithEvents btnright As New Button

	Public Sub New()
		ToolTip = ""
		CssClass = "MyImageSlider"
		' ViewState returns Nothing until a value is stored, so this sets the default pattern.
		If searchpattern Is Nothing Then searchpattern = "*.jpg"
		If Not String.IsNullOrEmpty(ImageURL) Then GetFolder()
	End Sub

	<Bindable(True), Category("Data"), DefaultValue(""), Description("Folder with images"), Browsable(True), UrlProperty(), PersistenceMode(PersistenceMode.InnerDefaultProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(GetType(UrlEditor), GetType(UITypeEditor))> _
	Public Property ImageURL() As String
		Get
			Return imgurl
		End Get
		Set(ByVal value As String)
			' The list is built here from searchpattern as it is at this moment, so a pattern set
			' after ImageURL has no effect on it. Failures, such as First on an empty list in
			' FolderURLChanged, are swallowed and leave the previous image URL in place.
			imgurl = value
			Try
				FolderURLChanged()
			Catch ex As Exception
			End Try
		End Set
	End Property

	Public Overrides ReadOnly Property Controls() As ControlCollection
		Get
			' Builds the buttons and image before the collection is handed out, so code reading
			' Controls finds them.
			EnsureChildControls()
			Return MyBase.Controls
		End Get
	End Property

	<Category("Data"), Bindable(True), DefaultValue("*.jpg"), Description("Type of images"), Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(GetType(System.ComponentModel.Design.MultilineStringEditor), GetType(UITypeEditor))> _
	Public Property searchpattern() As String
		Get
			Return CStr(Me.ViewState("searchpattern"))
		End Get
		Set(ByVal Value As String)
			Me.ViewState("searchpattern") = Value
		End Set
	End Property

	<Bindable(True), Category("Layout"), Browsable(True), DefaultValue("400px"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("Width")> _
	Public Overrides Property Width() As Unit
		Get
			Return MyBase.Width
		End Get
		Set(ByVal value As Unit)
			MyBase.Width = value
			If value.Value > 40 Then
				' This leaves 20 for each button: 400px gives an image 360px wide. The unit is kept, so 100%
				' gives 60%.
				img.Width = New Unit(value.Value - 40, value.Type)
			End If
		End Set
	End Property

	<Bindable(True), Category("Layout"), Browsable(True), DefaultValue("400px"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("Height")> _
	Public Overrides Property Height() As Unit
		Get
			Return MyBase.Height
		End Get
		Set(ByVal value As Unit)
			MyBase.Height = value
			btnleft.Height = value
			btnright.Height = value
			img.Height = value
		End Set
	End Property

	''' <summary>
	''' 0-based position in imagelist; a missing ViewState entry reads as 0, the first file.
	''' </summary>
	Private Property index() As Integer
		Get
			Return CInt(ViewState("index"))
		End Get
		Set(ByVal Value As Integer)
			Me.ViewState("index") = Value
		End Set
	End Property

	Protected Overrides Sub CreateChildControls()
		Controls.Clear()
		btnleft.Text = "◄"
		btnleft.ID = Me.ID & "btnleft"
		btnleft.CssClass = "btnleft"
		btnleft.BackColor = Color.Transparent
		btnleft.BorderStyle = BorderStyle.None
		btnleft.Width = 20
		btnleft.Height = Me.Height
		btnleft.Enabled = False
		btnright.Text = "►"
		btnright.ID = Me.ID & "btnright"
		btnright.CssClass = "btnright"
		btnright.BackColor = Color.Transparent
		btnright.BorderStyle = BorderStyle.None
		btnright.Width = 20
		btnright.Height = Me.Height
		img.ID = Me.ID & "img"
		img.CssClass = "img"
		img.AlternateText = ""
		If Me.Width.Value > 40 Then img.Width = New Unit(Me.Width.Value - 40, Me.Width.Type)
		img.Height = Me.Height
		img.Attributes.Add("Style", "float: none;vertical-align:bottom;")
		Me.Attributes.Add("Style", "display: inline;float: none;")
		Controls.Add(btnleft)
		Controls.Add(img)
		Controls.Add(btnright)
	End Sub

	Private Sub btnleft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnleft.Click
		EnsureChildControls()
		Try
			' Item(-1) throws, and the catch puts the view back on the first image with left
			' disabled.
			index -= 1
			img.ImageUrl = imagelist.Item(index)
		Catch ex As Exception
			img.ImageUrl = imagelist.First
			index = 0
		End Try
		btnleft.Enabled = index > 0
		btnright.Enabled = index < (imagelist.Count - 1)
	End Sub

	Private Sub btnright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnright.Click
		EnsureChildControls()
		Try
			' Stepping past the end throws, and the catch clamps to the last file: with 3 files,
			' index 2 stays 2 and right is disabled. With no files the index becomes -1.
			index += 1
			img.ImageUrl = imagelist.Item(index)
		Catch ex As Exception
			img.ImageUrl = imagelist.LastOrDefault
			index = imagelist.Count - 1
		End Try
		btnleft.Enabled = index > 0
		btnright.Enabled = index < (imagelist.Count - 1)
	End Sub

	''' <summary>
	''' Turns a physical path under the application base into an app-relative URL: with a base of
	''' C:\site\, C:\site\img\a.jpg becomes ~/img/a.jpg. Paths outside the base give an empty
	''' string.
	''' </summary>
	Private Function PreparePath(ByVal value As String) As String
		Dim outstring As String = ""
		Dim appPath As String
		appPath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
		If value.StartsWith(appPath, StringComparison.OrdinalIgnoreCase) Then
			outstring = value.Replace(appPath, "~/")
			outstring = outstring.Replace("\", "/")
		End If
		Return outstring
	End Function

	''' <summary>
	''' The folder searched is the directory part of the mapped path, so "~/img/" or "~/img/a.jpg"
	''' searches img while "~/img" searches the application base. Each ';'-separated pattern appends
	''' its matches in turn to the cleared list, and a pattern that fails is skipped.
	''' </summary>
	Private Sub GetFolder()
		Dim appPath As String
		Dim searches() As String = searchpattern.Split(";"c)
		imagelist.Clear()
		appPath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
		appPath &= ImageURL.Replace("~/", "")
		appPath = appPath.Replace("/", "\")
		Dim tmpinfo As New FileInfo(appPath)
		Dim tmpdirinfo As New DirectoryInfo(tmpinfo.DirectoryName)
		Dim tmpfiles() As FileInfo
		For Each search As String In searches
			Try
				tmpfiles = tmpdirinfo.GetFiles(search)
				For Each item As FileInfo In tmpfiles
					imagelist.Add(PreparePath(item.FullName))
				Next
			Catch ex As Exception
			End Try
		Next
	End Sub

	Private Sub FolderURLChanged()
		GetFolder()
		img.ImageUrl = imagelist.First
	End Sub

	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
		' Adds nothing: the image URL is the one set by FolderURLChanged or a click handler, still
		' in "~/" form.
		MyBase.Render(writer)
	End Sub
End Class
