' Renders a Table whose caption has its own font settings and copies the table's border styling.
' RenderBeginTag clears Caption while the base class opens the table tag, then restores it and
' calls RenderCaption. RenderCaption reads the font held by a private Style, whose FontInfo is
' exposed through CaptionFont, and writes the caption element itself.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

<SupportsEventValidation> _
<ToolboxBitmap(GetType(MyTable), "MyTable.bmp")> _
<DefaultProperty("Rows")> _
<Designer("System.Web.UI.Design.WebControls.TableDesigner, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> _
<ParseChildren(True, "Rows")> _
<Description("Tabelle mit formatierbarer Überschrift")> _
<AspNetHostingPermission(SecurityAction.LinkDemand, Level:=AspNetHostingPermissionLevel.Minimal), _
 AspNetHostingPermission(SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal)> _
Public Class MyTable : Inherits Table : Implements INamingContainer

  Dim mystyle As Style = New Style
  ''' <summary>
  ''' The font is taken once from mystyle, so settings changed through CaptionFont are the ones
  ''' RenderCaption later reads.
  ''' </summary>
  Dim fFont As System.Web.UI.WebControls.FontInfo = mystyle.Font

  <NotifyParentProperty(True), Editor(GetType(System.Web.UI.Design.WebControls.StyleCollectionEditor), GetType(System.ComponentModel.Design.CollectionEditor)), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Bindable(True)> _
  <Description("WebControl_Font")> _
  <Category("Barrierefreiheit")> _
  <TypeConverter(GetType(ExpandableObjectConverter))> _
  Public ReadOnly Property CaptionFont() As System.Web.UI.WebControls.FontInfo
    Get
      Return fFont
    End Get
  End Property

  Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
    Dim mycaption As String
    mycaption = Me.Caption
    ' With Caption blank, the base class writes no caption of its own, so only one caption element
    ' appears. The Finally block restores the text even if the base call throws.
    Me.Caption = ""
    Try
      MyBase.RenderBeginTag(writer)
    Finally
      Me.Caption = mycaption
    End Try
    ' The caption is written right after the table's opening tag, which places it as the table's
    ' first child.
    RenderCaption(writer)
  End Sub

  Protected Sub RenderCaption(ByVal writer As System.Web.UI.HtmlTextWriter)
    Dim text As String = Me.Caption
    ' An empty caption writes nothing at all, including no style attributes.
    If text.Length > 0 Then
      Dim alignString As String

      Dim align As TableCaptionAlign = Me.CaptionAlign
      If align <> TableCaptionAlign.NotSet Then
        ' Right is the fallback for any value the Select does not name. For example, Left gives
        ' align="Left", while Right keeps "Right".
        alignString = "Right"
        Select Case align
          Case TableCaptionAlign.Top : alignString = "Top"
          Case TableCaptionAlign.Bottom : alignString = "Bottom"
          Case TableCaptionAlign.Left : alignString = "Left"
        End Select
        writer.AddAttribute(HtmlTextWriterAttribute.Align, alignString)
      End If
      Dim fName As String = fFont.Name
      If Not String.IsNullOrEmpty(fName) Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontFamily, fName)
      Dim fSize As FontUnit = fFont.Size
      If Not fSize.IsEmpty Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, fSize.ToString())
      If fFont.Bold Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "Bold")
      If fFont.Italic Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontStyle, "Italic")
      If fFont.Overline Then writer.AddStyleAttribute(HtmlTextWriterStyle.TextDecoration, "Overline")
      If fFont.Underline Then writer.AddStyleAttribute(HtmlTextWriterStyle.TextDecoration, "Underline")
      If fFont.Strikeout Then writer.AddStyleAttribute(HtmlTextWriterStyle.TextDecoration, "line-through")
      ' Border styles are copied only when the table sets a BorderStyle. For example, Solid, 1px
      ' and Red give border-width:1px;border-style:Solid;border-color:Red.
      If Me.BorderStyle <> BorderStyle.NotSet Then
        writer.AddStyleAttribute(HtmlTextWriterStyle.BorderWidth, Me.BorderWidth.ToString())
        writer.AddStyleAttribute(HtmlTextWriterStyle.BorderStyle, Me.BorderStyle.ToString())
        writer.AddStyleAttribute(HtmlTextWriterStyle.BorderColor, ColorTranslator.ToHtml(Me.BorderColor))
      End If
      ' All attributes added above attach to this caption tag.
      writer.RenderBeginTag(HtmlTextWriterTag.Caption)
      writer.Write(text)
      writer.RenderEndTag()
    End If
  End Sub

End Class
