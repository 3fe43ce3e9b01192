Imports System.IO
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Runs a Shared function inside an ASP.NET application domain for a new site folder, with a current
''' request, as the site's server runs the controls.
''' </summary>
Public Class SiteDomain
    Inherits MarshalByRefObject

    Public Shared Function Run(work As Func(Of String())) As String()
        Dim site = Path.Combine(Path.GetTempPath(), "site" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(site & "bin")
        Try
            For Each dll In {GetType(SiteDomain).Assembly.Location, GetType(MyTable).Assembly.Location}
                File.Copy(dll, site & "bin/" & Path.GetFileName(dll))
            Next
            Return CType(ApplicationHost.CreateApplicationHost(GetType(SiteDomain), "/", site), SiteDomain).Call(work)
        Finally
            Directory.Delete(site, True)
        End Try
    End Function

    Public Function [Call](work As Func(Of String())) As String()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("Default.aspx", "", TextWriter.Null))
        Return work()
    End Function
End Class
