Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xunit

Public Class SliderTests

    ''' <summary>
    ''' Raises the named button's postback event, as a page would after a click.
    ''' </summary>
    Private Shared Sub Click(slider As Control, id As String)
        CType(slider.FindControl(id), IPostBackEventHandler).RaisePostBackEvent("")
    End Sub

    Private Shared Function Enabled(slider As Control, id As String) As Boolean
        Return CType(slider.FindControl(id), Button).Enabled
    End Function

    Private Shared Function NewImageSlider(list As String) As ImageSlider
        Dim slider As New ImageSlider With {.ID = "s1", .Width = New Unit("400px"), .Height = New Unit("200px"), .ImageListe = list}
        ' The two buttons and the image already exist once the properties are set, before any
        ' render.
        Assert.Equal(3, slider.Controls.Count)
        Return slider
    End Function

    <Fact> Public Sub ImageSliderShowsTheFirstPicture()
        Dim output = ExpandablePanelTests.Html(NewImageSlider("~/img/a.jpg;~/img/b.jpg;~/img/c.jpg"))
        ' On the first picture, the left button is rendered disabled.
        Assert.Matches("value=""◄""[^>]*disabled=""disabled""", output)
        ' "~/img/a.jpg" is expected as "img/a.jpg". The 400px slider gives a 360px image, 40px
        ' narrower.
        Assert.Matches("<img [^>]*src=""img/a.jpg""[^>]*style=""height:200px;width:360px;", output)
        Assert.Contains("value=""►""", output)
        output = ExpandablePanelTests.Html(New ImageSlider With {.ID = "s1", .Width = Unit.Percentage(100), .ImageListe = "a.jpg"})
        ' A 100% wide slider is expected to give a 60% wide image.
        Assert.Matches("<img [^>]*style=""width:60%;", output)
    End Sub

    <Fact> Public Sub ImageSliderPagesThroughItsList()
        Dim slider = NewImageSlider("~/img/a.jpg;~/img/b.jpg;~/img/c.jpg")
        Click(slider, "s1btnright")
        Assert.Contains("src=""img/b.jpg""", ExpandablePanelTests.Html(slider))
        Click(slider, "s1btnright")
        Assert.Contains("src=""img/c.jpg""", ExpandablePanelTests.Html(slider))
        ' On the last of three pictures, the right button is disabled.
        Assert.False(Enabled(slider, "s1btnright"))
        Click(slider, "s1btnleft")
        Assert.Contains("src=""img/b.jpg""", ExpandablePanelTests.Html(slider))
        ' One step back from the end, both buttons are enabled again.
        Assert.True(Enabled(slider, "s1btnleft") And Enabled(slider, "s1btnright"))
    End Sub

    <Fact> Public Sub ImageSliderStaysOnTheLastPicture()
        Dim slider = NewImageSlider("~/img/a.jpg")
        Click(slider, "s1btnright")
        ' With a single picture, clicking right stays on it.
        Assert.Contains("src=""img/a.jpg""", ExpandablePanelTests.Html(slider))
        Assert.False(Enabled(slider, "s1btnright"))
        Dim empty = NewImageSlider("")
        ' An empty list takes the click without failing and leaves the right button disabled.
        Click(empty, "s1btnright")
        Assert.False(Enabled(empty, "s1btnright"))
    End Sub

    <Fact> Public Sub ImageSliderListDropsLineBreaksLeadingSpacesAndEmptyEntries()
        ' Entries split on ";". The CR LF and the leading spaces are dropped and the empty entries
        ' skipped, leaving two pictures.
        Dim slider = NewImageSlider("a.jpg;" & vbCrLf & "  b.jpg;;")
        Assert.Contains("src=""a.jpg""", ExpandablePanelTests.Html(slider))
        Click(slider, "s1btnright")
        Assert.Contains("src=""b.jpg""", ExpandablePanelTests.Html(slider))
        Assert.False(Enabled(slider, "s1btnright"))
    End Sub

    <Fact> Public Sub MyImageSliderPagesThroughAFolder()
        ' The expected values pair with the order of seen: URL and width, then URL and
        ' right-enabled after right, URL and left-enabled after left, then the empty slider's URL
        ' and right-enabled.
        Assert.Equal({"~/img/a.jpg", "60%", "~/img/b.png", "False", "~/img/a.jpg", "False", "", "False"}, SiteDomain.Run(AddressOf PageThroughFolder))
    End Sub

    ' Runs in the site's domain: its img folder holds two pictures and a text file.
    Private Shared Function PageThroughFolder() As String()
        ' AppDomainAppPath is the temporary site folder that SiteDomain.Run creates and deletes
        ' afterwards. The files are empty, since only their names are read.
        Directory.CreateDirectory(HttpRuntime.AppDomainAppPath & "img")
        For Each file In {"a.jpg", "b.png", "c.txt"}
            IO.File.WriteAllText(HttpRuntime.AppDomainAppPath & "img/" & file, "")
        Next
        ' Two ";"-separated patterns match a.jpg and b.png but not c.txt, and a.jpg is expected
        ' first.
        Dim slider As New MyImageSlider With {.ID = "s2", .Width = Unit.Percentage(100), .searchpattern = "*.jpg;*.png", .ImageURL = "~/img/"}
        Dim image = CType(slider.FindControl("s2img"), WebControls.Image)
        Dim seen As New List(Of String) From {image.ImageUrl, image.Width.ToString()}
        Click(slider, "s2btnright")
        ' With two pictures, one step right reaches the last, so the right button is disabled.
        seen.AddRange({image.ImageUrl, Enabled(slider, "s2btnright").ToString()})
        Click(slider, "s2btnleft")
        seen.AddRange({image.ImageUrl, Enabled(slider, "s2btnleft").ToString()})
        Dim empty As New MyImageSlider With {.ID = "s3", .searchpattern = "*.gif", .ImageURL = "~/img/"}
        ' "*.gif" matches nothing in the folder, so an empty image URL is expected.
        seen.Add(CType(empty.FindControl("s3img"), WebControls.Image).ImageUrl)
        Click(empty, "s3btnright")
        seen.Add(Enabled(empty, "s3btnright").ToString())
        Return seen.ToArray()
    End Function
End Class
