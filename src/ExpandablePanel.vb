' A collapsible web panel: a header holding a toggle button and a caption sits above a content
' panel, and that content panel receives every child declared between the control's tags.
' CreateChildControls builds the header and content once child controls are needed. AddedControl
' moves foreign children into the content panel. MyClick flips the expanded flag kept in ViewState
' on each button postback, and Render writes the header always and the content only while
' expanded. Border settings are copied to the header, colors live only on the header, and the
' width set through HeaderWidth is shared by the header, the content and the outer panel.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' ParseChildren(False) makes inner markup parse as child controls rather than as properties, so
''' those controls reach AddedControl and can be moved into the content panel.
''' </summary>
<ParseChildren(False)> _
<DefaultProperty("Caption")> _
<ToolboxBitmap(GetType(ExpandablePanel), "ExpandablePanel.bmp")> _
<ToolboxData("<{0}:ExpandablePanel runat=""server""></{0}:ExpandablePanel>")> _
<DefaultValue("ExpandablePanel")> _
<PersistChildren(True)> _
<Description("Ausklappbares Panel")> _
Public Class ExpandablePanel
    Inherits System.Web.UI.WebControls.Panel
    Implements INamingContainer

    ' Fields with WebForms events
    Protected myheader As New Panel
    Protected mycaption As New Label
    ''' <summary>
    ''' WithEvents is declared, but the click is wired with AddHandler in CreateChildControls.
    ''' </summary>
    Protected WithEvents exbutton As New Button

    ' Fields for self-made properties (because the original ones are not visible)
    Private fHeaderHeight As Unit
    ''' <summary>
    ''' These widths and heights are plain fields, not ViewState, so they hold only what was set
    ''' during the current request, for example from markup attributes.
    ''' </summary>
    Private fHeaderWidth As Unit
    Private fLeft As Boolean
    Private fCaption As String
    Private fContentHeight As Unit

    ''' <summary>
    ''' Public so page code can reach the content panel directly; AddedControl also places declared
    ''' children here.
    ''' </summary>
    Public mycontent As New Panel

    ' overloading the original properties to hide them in the designer
    <Browsable(False), Bindable(True), Category("Layout"), Description("Width"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Overrides Property Width As Unit
    <Browsable(False), Bindable(True), Category("Layout"), Description("Height"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Overrides Property Height As Unit
    <Browsable(False), Bindable(True), Category("Layout"), Description("Scrollbars"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Overrides Property ScrollBars As ScrollBars

    ' overloading original properties but giving self-made properties
    <Browsable(True), Bindable(True), DefaultValue("Black"), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("BorderColor")> _
    Public Overrides Property BorderColor As System.Drawing.Color
        Get
            Return MyBase.BorderColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BorderColor = value
            ' Mirrored onto the header so that the header and the outer panel share one border;
            ' the getter reads only the base value.
            Me.myheader.BorderColor = value
        End Set
    End Property
    <Browsable(True), Bindable(True), DefaultValue("Solid"), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("BorderStyle")> _
    Public Overrides Property BorderStyle As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            MyBase.BorderStyle = value
            Me.myheader.BorderStyle = value
        End Set
    End Property
    <Browsable(True), Bindable(True), DefaultValue(GetType(Unit), "1px"), Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("BorderWith")> _
    Public Overrides Property BorderWidth As Unit
        Get
            Return MyBase.BorderWidth
        End Get
        Set(ByVal value As Unit)
            MyBase.BorderWidth = value
            Me.myheader.BorderWidth = value
        End Set
    End Property

    ' Self-made properties
    ' Display-Properties
    <DescriptionAttribute("ShowButtonLeft"), BrowsableAttribute(True), DefaultValue(False), BindableAttribute(True), CategoryAttribute("Layout"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property ShowButtonLeft As Boolean
        Get
            ' An absent entry converts to False, so Render positions the button and caption
            ' absolutely unless this is set to True.
            Return CBool(Me.ViewState.Item("fLeft"))
        End Get
        Set(ByVal value As Boolean)
            Me.ViewState.Item("fLeft") = value
        End Set
    End Property
    <DescriptionAttribute("Expanded"), BrowsableAttribute(True), DefaultValue(False), BindableAttribute(True), CategoryAttribute("Layout"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property expanded As Boolean
        Get
            ' An unset entry converts to False, so the panel reads as collapsed until expanded is
            ' assigned, as DefaultValue(False) tells the designer.
            Return CType(ViewState.Item("expanded"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ViewState.Item("expanded") = value
        End Set
    End Property
    <DescriptionAttribute("Height"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Layout"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue(GetType(Unit), "30px"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property HeaderHeight As Unit
        Get
            Return Me.fHeaderHeight
        End Get
        Set(ByVal value As Unit)
            Me.fHeaderHeight = value
            ' MyClick reads myheader.Height, so the collapsed height and the expanded total both
            ' follow this value.
            Me.myheader.Height = value
        End Set
    End Property
    <DescriptionAttribute("Width"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Layout"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue(GetType(Unit), "500px"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property HeaderWidth As Unit
        Get
            Return Me.fHeaderWidth
        End Get
        Set(ByVal value As Unit)
            ' One width drives content, header and outer panel; fHeaderWidth also positions the button
            ' in Render.
            Me.mycontent.Width = value
            Me.myheader.Width = value
            Me.Width = value
            Me.fHeaderWidth = value
        End Set
    End Property
    <DescriptionAttribute("Height"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Layout"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue(GetType(Unit), "100px"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property ContentHeight As Unit
        Get
            Return Me.fContentHeight
        End Get
        Set(ByVal value As Unit)
            ' MyClick adds fContentHeight to the header height when expanding.
            Me.mycontent.Height = value
            Me.fContentHeight = value
        End Set
    End Property

    ' Content-Properties
    <DescriptionAttribute("Caption"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Appearance"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue("Expandable Panel"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Property Caption As String
        Get
            ' No field backs the caption; the label's Text is its only store.
            Return Me.mycaption.Text
        End Get
        Set(ByVal value As String)
            Me.mycaption.Text = value
        End Set
    End Property

    ' Color-properties
    <DescriptionAttribute("BackColor"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Appearance"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue("White"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Overrides Property BackColor As System.Drawing.Color
        Get
            ' BackColor and ForeColor go to the header alone, so the outer panel's own colors are
            ' not set through these properties.
            Return Me.myheader.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.myheader.BackColor = value
        End Set
    End Property
    <DescriptionAttribute("ForeColor"), BrowsableAttribute(True), BindableAttribute(True), CategoryAttribute("Appearance"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), DefaultValue("Black"), PersistenceModeAttribute(PersistenceMode.Attribute)> _
    Public Overrides Property ForeColor As System.Drawing.Color
        Get
            Return Me.myheader.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.myheader.ForeColor = value
        End Set
    End Property

    Public Overrides ReadOnly Property Controls As ControlCollection
        Get
            ' Building the child controls before handing out the collection ensures the header and
            ' content exist before markup or page code adds or reads children.
            Me.EnsureChildControls()
            Return MyBase.Controls
        End Get
    End Property

    ' creating child-controls
    Protected Overrides Sub CreateChildControls()
        ' Clearing first means a repeated call does not leave a second header and content pair in
        ' the outer collection.
        Controls.Clear()

        ' IDs are derived from the panel ID, e.g. ID "p1" gives "p1exbtn". AddedControl compares
        ' against these IDs to decide which children stay at the top level.
        exbutton.ID = Me.ID + "exbtn"
        exbutton.CssClass = "exbtn"
        exbutton.Height = New Unit("25px")
        exbutton.Width = New Unit("25px")
        ' The initial arrow matches the restored state; MyClick updates it after each toggle.
        If Not expanded Then
            exbutton.Text = "▼"
        Else
            exbutton.Text = "▲"
        End If

        AddHandler exbutton.Click, AddressOf MyClick

        mycaption.ID = Me.ID + "mycaption"
        mycaption.CssClass = "mycaption"

        myheader.ID = Me.ID + "myheader"
        myheader.CssClass = "myheader"
        myheader.ScrollBars = ScrollBars.None
        myheader.Controls.Add(exbutton)
        myheader.Controls.Add(mycaption)

        mycontent.ID = Me.ID + "mycontent"
        mycontent.CssClass = "mycontent"
        mycontent.ScrollBars = ScrollBars.Auto

        Controls.Add(myheader)
        Controls.Add(mycontent)
        ' expanded and ShowButtonLeft live in ViewState, so view state must be on for them to
        ' survive postbacks.
        Me.EnableViewState = True
    End Sub

    Public Sub MyClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs during the button's postback after ViewState is restored, so expanded still holds
        ' the state from the previous request.
        If expanded Then
            ' Collapsing shrinks the outer height to just the header.
            Me.Height = myheader.Height
            Me.mycontent.Visible = False
            exbutton.Text = "▼"
            expanded = False
        Else
            ' Only the numeric values are added and the result is in pixels, e.g. content 100 and
            ' header 30 give 130px.
            Me.Height = New Unit(fContentHeight.Value + myheader.Height.Value)
            Me.mycontent.Visible = True
            exbutton.Text = "▲"
            expanded = True
        End If
    End Sub

    ' rendering and adding controls
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim buttonPos As String = ""
        Dim buttonLeft As Double = 0

        ' Example: HeaderWidth 500px and the 25px button give 500 - 25 - 25 = 450, so the style
        ' becomes "top: 2px; left: 450px; position: absolute;". If HeaderWidth was never set, its
        ' value is 0, the result is negative and buttonPos stays "".
        buttonLeft = fHeaderWidth.Value - exbutton.Width.Value - 25

        If buttonLeft > 0 Then
            buttonPos = "top: 2px; left: " + buttonLeft.ToString + "px; position: absolute;"
        End If

        ' When ShowButtonLeft is True, no style is added, so the button and caption keep the order
        ' they were added in: button first, then caption.
        If ShowButtonLeft = False Then
            exbutton.Attributes.Add("Style", buttonPos)
            mycaption.Attributes.Add("Style", "left: 30px; position: absolute;")
        End If

        ' Only the children are written here, without the base rendering: the header always, and
        ' the content only when expanded is True, whatever mycontent.Visible says.
        myheader.RenderControl(writer)
        If expanded = True Then
            mycontent.RenderControl(writer)
        End If
    End Sub
    Protected Overrides Sub AddedControl(ByVal control As System.Web.UI.Control, ByVal index As Integer)
        ' Called for every control added to the outer collection, including those the page parser
        ' adds from markup.
        Select Case control.ID
            Case myheader.ID, mycontent.ID, exbutton.ID, mycaption.ID
                MyBase.AddedControl(control, index)

            Case Else
                ' Any other control is moved into the content panel, so markup between the tags
                ' collapses along with it.
                MyBase.Controls.Remove(control)
                Me.mycontent.Controls.Add(control)

        End Select
    End Sub

End Class
