Imports System.ComponentModel
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xunit

Public Class ExpandablePanelTests

    ' Builds the panel as the page parser does: attributes first, then the nested markup child.
    Private Shared Function NewPanel(width As String) As ExpandablePanel
        ' ID "p1" prefixes the ids the tests look up later, such as "p1exbtn" and "p1_p1myheader".
        Dim panel As New ExpandablePanel With {.ID = "p1", .Caption = "Details", .HeaderWidth = New Unit(width),
            .HeaderHeight = New Unit("30px"), .ContentHeight = New Unit("100px")}
        ' The label is added after the properties are set, yet it is expected inside
        ' panel.mycontent.
        panel.Controls.Add(New Label With {.ID = "l1", .Text = "Inside the panel"})
        Return panel
    End Function

    Friend Shared Function Html(control As Control) As String
        Dim text As New StringWriter
        ' Renders with no page or request, and the table and slider tests use it too.
        control.RenderControl(New HtmlTextWriter(text))
        Return text.ToString()
    End Function

    Private Shared Sub ClickButton(panel As ExpandablePanel)
        ' Raises the button's postback event directly, as the page would after a click. The
        ' argument is empty.
        CType(panel.FindControl("p1exbtn"), IPostBackEventHandler).RaisePostBackEvent("")
    End Sub

    <Fact> Public Sub ShowsHeaderAndKeepsTheLabelHiddenWhileCollapsed()
        Dim panel = NewPanel("300px")
        Dim output = Html(panel)
        ' The header's height and width come from HeaderHeight 30px and HeaderWidth 300px.
        Assert.Matches("<div id=""p1_p1myheader"" class=""myheader"" style=""[^""]*height:30px;width:300px;", output)
        ' With a 300px header, the collapsed arrow is expected at left 250px and top 2px. With a
        ' 50px header, it is expected at left 30px and with no top.
        Assert.Matches("value=""▼""[^>]*style=""[^""]*top: 2px; left: 250px; position: absolute;""", output)
        Assert.Contains(">Details</span>", output)
        ' While collapsed, the content div is left out of the markup entirely, not just hidden.
        Assert.DoesNotContain("Inside the panel", output)
        Assert.DoesNotContain("p1mycontent", output)
        ' The label already sits in the content container even though that container is not
        ' rendered.
        Assert.Same(panel.mycontent, panel.FindControl("l1").Parent)
    End Sub

    <Fact> Public Sub ButtonExpandsAndCollapses()
        Dim panel = NewPanel("300px")
        ClickButton(panel)
        Dim output = Html(panel)
        Assert.Contains("value=""▲""", output)
        ' The designer writes the expanded state into the page's markup.
        Assert.True(TypeDescriptor.GetProperties(panel)("expanded").ShouldSerializeValue(panel))
        ' Once expanded, the content div takes ContentHeight 100px and scrolls its overflow.
        Assert.Matches("<div id=""p1_p1mycontent"" class=""mycontent"" style=""[^""]*height:100px;[^""]*overflow:auto;", output)
        Assert.Contains("Inside the panel", output)
        ' A second click toggles back to collapsed.
        ClickButton(panel)
        output = Html(panel)
        Assert.Contains("value=""▼""", output)
        Assert.DoesNotContain("Inside the panel", output)
    End Sub

    <Fact> Public Sub ButtonLeftOrNarrowHeaderWritesNoPositionStyle()
        Dim panel = NewPanel("300px")
        ' Putting the button on the left drops the absolute position altogether.
        panel.ShowButtonLeft = True
        Assert.DoesNotContain("position: absolute", Html(panel))
        Dim output = Html(NewPanel("50px"))
        Assert.DoesNotContain("left: 0px", output)
        Assert.DoesNotContain("top: 2px", output)
        Assert.Contains("left: 30px; position: absolute;", output)
    End Sub
End Class
