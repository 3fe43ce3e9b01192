Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Xunit

Public Class EditorTests

    ''' <summary>
    ''' The design host's service provider, with the site at /site/, whose editor service shows the
    ''' editor's dialog, types into its text box when given a text, and clicks the named button.
    ''' </summary>
    Private Class ClosingEditorService
        Inherits DesignHost.Designer
        Implements IWindowsFormsEditorService

        ''' <summary>
        ''' button is the Name of the dialog control to click, found among the dialog's own
        ''' controls; typed stays Nothing when the test enters no text.
        ''' </summary>
        Private ReadOnly button As String, typed As String

        Public Sub New(button As String, Optional typed As String = Nothing)
            MyBase.New("/site/")
            Me.button = button
            Me.typed = typed
        End Sub

        ''' <summary>
        ''' Implementing ShowDialog again makes the editor's call land here rather than in Designer,
        ''' since GetService hands out Me. The Shown handler is attached before the modal call, so
        ''' the click happens once the form is up, and that click ends ShowDialog.
        ''' </summary>
        Private Function ClickThrough(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            AddHandler dialog.Shown,
                Sub()
                    ' Single throws unless the dialog holds exactly one top-level text box.
                    If typed IsNot Nothing Then dialog.Controls.OfType(Of TextBox)().Single().Text = typed
                    ' A name that matches no control gives Nothing, and the click then throws,
                    ' failing the test.
                    CType(dialog.Controls(button), Windows.Forms.Button).PerformClick()
                End Sub
            Return dialog.ShowDialog()
        End Function
    End Class

    <Fact> Public Sub NoEditorServiceGivesNothingAndCancelGivesTheValueBack()
        For Each editor As UITypeEditor In {New FileChooserEditor(), New FolderEditor()}
            ' A bare ServiceContainer offers no editor service, and each editor is expected to
            ' return Nothing, not the start value.
            Assert.Null(editor.EditValue(Nothing, New ServiceContainer(), "~/img/a.jpg;"))
            Assert.Equal("~/img/a.jpg;", editor.EditValue(Nothing, New ClosingEditorService("EscButton"), "~/img/a.jpg;"))
        Next
    End Sub

    <Fact> Public Sub FileChooserOkWithoutPickKeepsTheValue()
        ' OK with no file picked must return the start value unchanged.
        Assert.Equal("~/img/a.jpg;", New FileChooserEditor().EditValue(Nothing, New ClosingEditorService("OKButton"), "~/img/a.jpg;"))
    End Sub

    ' As in the designer, there is no current request.
    <Fact> Public Sub FolderEditorMapsFoldersUnderTheSite()
        ' With the site at "/site/", the folder "/site/img" is expected as "~/img". "/tmp" lies
        ' outside the site, so the expected result is "".
        Assert.Equal("~/img", New FolderEditor().EditValue(Nothing, New ClosingEditorService("OKButton", "/site/img"), "~/start"))
        Assert.Equal("", New FolderEditor().EditValue(Nothing, New ClosingEditorService("OKButton", "/tmp"), "~/start"))
    End Sub

    <Fact> Public Sub ToolboxBitmapsAreEmbedded()
        For Each control In {GetType(ExpandablePanel), GetType(ImageSlider), GetType(MyImageSlider), GetType(MyTable)}
            ' A type without the attribute gives Nothing here, and GetImage then throws; each of
            ' the four controls must yield an image.
            Dim bitmap = CType(Attribute.GetCustomAttribute(control, GetType(ToolboxBitmapAttribute)), ToolboxBitmapAttribute)
            Assert.NotNull(bitmap.GetImage(control))
        Next
    End Sub
End Class
