' Shows one image between a left and a right button and steps through a list of image URLs on
' postback. ImageListe text is parsed into a Collection when the property is set, while the
' current position lives in ViewState so it survives postbacks. The click handlers move and clamp
' that position and set which buttons are enabled, and Render then picks the URL for the current
' position. The parsed list is not kept in ViewState, so it only has items on a request where
' ImageListe is assigned.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


<DefaultProperty("ImageListe"), ToolboxData("<{0}:ImageSlider runat=""server""></{0}:ImageSlider>"), _
Description("Zeigt auswählbare Bilddateien"), ParseChildren(True, "ImageListe"), _
 ToolboxBitmap(GetType(ImageSlider), "ImageSlider.bmp")> _
Public Class ImageSlider
    Inherits CompositeControl
    Implements INamingContainer

	Dim myimglist As New Collection
	Protected img As New Web.UI.WebControls.Image
	Protected WithEvents btnleft As New Button
	Protected WithEvents btnright As New Button
	Dim imglist As String

	Public Sub New()
		ToolTip = ""
		CssClass = "ImageSlider"
		index = 1
	End Sub

	<Bindable(True), DefaultValue(""), Description("List of images"), Category("Data"), Browsable(True), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(GetType(FileChooserEditor), GetType(UITypeEditor))> _
	Public Property ImageListe() As String
		Get
			Return imglist
		End Get
		Set(ByVal value As String)
			' Parse before storing the raw text; the parsed Collection is what the buttons and
			' Render read.
			myimglist = SetImageList(value)
			imglist = value
		End Set
	End Property

	<Bindable(True), Category("Layout"), DefaultValue("400px"), Description("Width"), Browsable(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
	Public Overrides Property Width() As UI.WebControls.Unit
		Get
			Return MyBase.Width
		End Get
		Set(ByVal value As Unit)
			MyBase.Width = value
			' Each button is 20 wide, so 40 is left for the two of them. The unit is kept: 400px gives
			' an image 360px wide, 100% gives 60%.
			If value.Value > 40 Then
				img.Width = New Unit(value.Value - 40, value.Type)
			End If
		End Set
	End Property

	<Bindable(True), Category("Layout"), DefaultValue("400px"), Description("Height"), Browsable(True), PersistenceMode(PersistenceMode.Attribute), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
	Public Overrides Property Height() As UI.WebControls.Unit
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
	''' Current position in myimglist, a VB Collection whose items are numbered from 1, which is why
	''' the constructor starts it at 1; CInt turns a missing ViewState entry into 0.
	''' </summary>
	Private Property index() As Integer
		Get
			Return CInt(ViewState("index"))
		End Get
		Set(ByVal Value As Integer)
			Me.ViewState("index") = Value
		End Set
	End Property

	''' <summary>
	''' Child IDs are prefixed with this control's ID. The left button starts disabled because the
	''' view starts at the first image, and the click handlers recompute both buttons' enabled state
	''' afterwards.
	''' </summary>
	Protected Overrides Sub CreateChildControls()
		Controls.Clear()
		btnleft.Text = "◄"
		btnleft.ID = Me.ID & "btnleft"
		btnleft.CssClass = "btnleft"
		btnleft.BackColor = Color.Transparent
		btnleft.BorderStyle = UI.WebControls.BorderStyle.None
		btnleft.Width = 20
		btnleft.Height = Me.Height
		btnleft.Enabled = False
		btnright.Text = "►"
		btnright.ID = Me.ID & "btnright"
		btnright.CssClass = "btnright"
		btnright.BackColor = Color.Transparent
		btnright.BorderStyle = UI.WebControls.BorderStyle.None
		btnright.Width = 20
		btnright.Height = Me.Height
		img.ID = Me.ID & "img"
		img.CssClass = "img"
		img.AlternateText = ""
		If Width.Value > 40 Then img.Width = New Unit(Width.Value - 40, Width.Type)
		img.Height = Me.Height
		img.Attributes.Add("Style", "float: none;vertical-align:bottom;")
		Me.Attributes.Add("Style", "display: inline;float: none;")
		Controls.Add(btnleft)
		Controls.Add(img)
		Controls.Add(btnright)
	End Sub

	''' <summary>
	''' Builds the list in two passes: lines are split at CR, stripped of LF and leading spaces, and
	''' joined with no separator; the joined text is then split at ';' and empty pieces are dropped.
	''' Each entry must therefore end with ';': "a.jpg;" CR LF "  b.jpg;" gives a.jpg and b.jpg, but
	''' "a.jpg" CR LF "b.jpg" gives the single entry a.jpgb.jpg.
	''' </summary>
	Private Function SetImageList(ByVal inlist As String) As Collection
		Dim tmplist As New Collection
		Dim Lines As String()
		Lines = inlist.Split(ControlChars.Cr)
		'Entfernt alle Leerzeichen am Zeilenanfang
		Dim tmpline As String = ""
		Dim tmpcode As String = ""
		Dim c As Integer = 0
		For c = 0 To Lines.Count - 1
			tmpline = Lines(c).Replace(ControlChars.Lf, "")
			tmpline = tmpline.TrimStart(" "c)
			tmpcode &= tmpline
		Next
		'List werden mit ; getrennt
		Lines = tmpcode.Split(";"c)
		For Each Item As String In Lines
			If Item.Length > 0 Then
				tmplist.Add(Item)
			End If
		Next
		Return tmplist
	End Function

	Private Sub btnleft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnleft.Click
		EnsureChildControls()
		Try
			' Moving before the first image asks for item 0, which the Collection rejects with an
			' exception; the catch then pins the view to item 1 and left becomes disabled.
			index -= 1
			img.ImageUrl = CStr(myimglist.Item(index))
		Catch ex As Exception
			img.ImageUrl = CStr(myimglist.Item(1))
			index = 1
		End Try
		btnleft.Enabled = index > 1
		btnright.Enabled = index < myimglist.Count
	End Sub

	Private Sub btnright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnright.Click
		EnsureChildControls()
		Try
			' Stepping past the end throws, and the catch pins the view to the last item: with 3
			' images, index 3 stays 3 and right is disabled. An empty list leaves index at 0.
			index += 1
			img.ImageUrl = CStr(myimglist.Item(index))
		Catch ex As Exception
			If myimglist.Count > 0 Then img.ImageUrl = CStr(myimglist.Item(Me.myimglist.Count))
			index = Me.myimglist.Count
		End Try
		btnleft.Enabled = index > 1
		btnright.Enabled = index < myimglist.Count
	End Sub

	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
		' Runs after the click handlers, so the URL chosen here from the current index replaces
		' theirs, with "~/" removed from it.
		If myimglist.Count > 0 Then img.ImageUrl = myimglist.Item(index).ToString.Replace("~/", "")
		MyBase.Render(writer)
	End Sub
End Class
