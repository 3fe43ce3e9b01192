Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Xunit

Public Class EditorTests

    ''' <summary>
    ''' The test's own editor service: shows the editor's dialog, types into its text box when given
    ''' a text, and clicks the named button.
    ''' </summary>
    Private Class ClosingEditorService
        Implements IServiceProvider, IWindowsFormsEditorService

        Private ReadOnly button As String, typed As String

        Public Sub New(button As String, Optional typed As String = Nothing)
            Me.button = button
            Me.typed = typed
        End Sub

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function

        Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            AddHandler dialog.Shown,
                Sub()
                    If typed IsNot Nothing Then dialog.Controls.OfType(Of TextBox)().Single().Text = typed
                    CType(dialog.Controls(button), Windows.Forms.Button).PerformClick()
                End Sub
            Return dialog.ShowDialog()
        End Function

        Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
        End Sub

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub
    End Class

    <Fact> Public Sub NoEditorServiceGivesNothingAndCancelGivesTheValueBack()
        For Each editor As UITypeEditor In {New FileChooserEditor(), New FolderEditor()}
            Assert.Null(editor.EditValue(Nothing, New ServiceContainer(), "~/img/a.jpg;"))
            Assert.Equal("~/img/a.jpg;", editor.EditValue(Nothing, New ClosingEditorService("EscButton"), "~/img/a.jpg;"))
        Next
    End Sub

    <Fact> Public Sub FileChooserOkWithoutPickGivesEmpty()
        Assert.Equal("", New FileChooserEditor().EditValue(Nothing, New ClosingEditorService("OKButton"), "~/img/a.jpg;"))
    End Sub

    <Fact> Public Sub FolderEditorMapsFoldersUnderTheSite()
        Assert.Equal({"~/img", ""}, SiteDomain.Run(AddressOf EditFolders))
    End Sub

    ' Runs in the site's domain, as the design host calls the editor.
    Private Shared Function EditFolders() As String()
        Return {HttpRuntime.AppDomainAppPath & "img", IO.Path.GetTempPath()}.Select(
            Function(folder) CStr(New FolderEditor().EditValue(Nothing, New ClosingEditorService("OKButton", folder), "~/start"))).ToArray()
    End Function

    <Fact> Public Sub ToolboxBitmapsAreEmbedded()
        For Each control In {GetType(ExpandablePanel), GetType(ImageSlider), GetType(MyImageSlider), GetType(MyTable)}
            Dim bitmap = CType(Attribute.GetCustomAttribute(control, GetType(ToolboxBitmapAttribute)), ToolboxBitmapAttribute)
            Assert.NotNull(bitmap.GetImage(control))
        Next
    End Sub
End Class
