' The design host: a plain stand-in for the web designer that loads MyControls' design-time editors.
' It plays only the designer's part in calling an editor: the services it hands to EditValue.
Imports System.Configuration
Imports System.Drawing.Design
Imports System.IO
Imports System.Web.UI.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports MyControls

Module Program
    ' mono example/bin/DesignHost.exe files|folder [start value]: prints the value the editor returns.
    Function Main(args As String()) As Integer
        If args.Length = 0 OrElse (args(0) <> "files" AndAlso args(0) <> "folder") Then
            Console.Error.WriteLine("usage: mono DesignHost.exe files|folder [start value]")
            Return 2
        End If
        ' This program lies in the site's bin folder; the site is the folder above it.
        Dim site = Path.GetDirectoryName(Path.GetDirectoryName(GetType(Program).Assembly.Location)) & "/"
        Console.WriteLine(New Designer(site).Edit(args(0), If(args.Length > 1, args(1), "")))
        Return 0
    End Function
End Module

''' <summary>
''' The service provider that the editors are given: the editor service shows their dialogs
''' modally, and the site is the web application and its root project item.
''' </summary>
Public Class Designer
    Implements IWindowsFormsEditorService, IWebApplication, IProjectItem

    Private ReadOnly site As String

    Public Sub New(site As String)
        Me.site = site
    End Sub

    Public Function Edit(kind As String, value As String) As String
        Dim editor As UITypeEditor = If(kind = "files", New FileChooserEditor(), CType(New FolderEditor(), UITypeEditor))
        Return CStr(editor.EditValue(Nothing, Me, value))
    End Function

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(IWindowsFormsEditorService) OrElse serviceType Is GetType(IWebApplication) Then Return Me
        Return Nothing
    End Function

    Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
        Return dialog.ShowDialog()
    End Function

    ' The editors are modal: they never drop a control down.
    Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
        Throw New NotSupportedException()
    End Sub

    Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        Throw New NotSupportedException()
    End Sub

    Public ReadOnly Property RootProjectItem As IProjectItem Implements IWebApplication.RootProjectItem
        Get
            Return Me
        End Get
    End Property

    Public Function GetProjectItemFromUrl(appRelativeUrl As String) As IProjectItem Implements IWebApplication.GetProjectItemFromUrl
        Throw New NotSupportedException()
    End Function

    Public Function OpenWebConfiguration(isReadOnly As Boolean) As Configuration Implements IWebApplication.OpenWebConfiguration
        Throw New NotSupportedException()
    End Function

    Public ReadOnly Property AppRelativeUrl As String Implements IProjectItem.AppRelativeUrl
        Get
            Return "~/"
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IProjectItem.Name
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Parent As IProjectItem Implements IProjectItem.Parent
        Get
            Return Nothing
        End Get
    End Property

    ' The site's folder, with a trailing slash.
    Public ReadOnly Property PhysicalPath As String Implements IProjectItem.PhysicalPath
        Get
            Return site
        End Get
    End Property
End Class
