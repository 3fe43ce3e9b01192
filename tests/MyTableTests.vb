Imports System.Drawing
Imports System.Web.UI.WebControls
Imports Xunit

Public Class MyTableTests

    Private Shared Function NewTable() As MyTable
        ' One row with one cell, so the caption's place ahead of the first row can be checked.
        Dim table As New MyTable With {.ID = "t1", .Caption = "Prices"}
        Dim row As New TableRow
        row.Cells.Add(New TableCell With {.Text = "Tea"})
        table.Rows.Add(row)
        Return table
    End Function

    <Fact> Public Sub WritesTheFormattedCaptionFirst()
        Dim table = NewTable()
        table.CaptionAlign = TableCaptionAlign.Left
        table.CaptionFont.Name = "Arial"
        table.CaptionFont.Size = FontUnit.Parse("14pt")
        table.CaptionFont.Bold = True
        table.BorderStyle = BorderStyle.Solid
        table.BorderWidth = Unit.Parse("1px")
        ' Components 0x12, 0x34 and 0x56 are expected to render as #123456.
        table.BorderColor = Color.FromArgb(&H12, &H34, &H56)
        Dim output = ExpandablePanelTests.Html(table)
        ' The ^ anchor makes the table tag come first. The caption carries the font styles
        ' followed by the table's border width, style and color, and it comes before the first
        ' row.
        Assert.Matches("^<table id=""t1"" style=""border-color:#123456;border-width:1px;border-style:Solid;"">\s*" &
            "<caption align=""Left"" style=""font-family:Arial;font-size:14pt;font-weight:Bold;border-width:1px;border-style:Solid;border-color:#123456;"">\s*Prices\s*</caption>\s*" &
            "<tr>\s*<td>Tea</td>", output)
        ' Exactly one caption element: the caption must not be written a second time.
        Assert.Single(System.Text.RegularExpressions.Regex.Matches(output, "<caption"))
    End Sub

    <Fact> Public Sub WritesNoAlignOrBorderThatIsNotSet()
        Dim table = NewTable()
        table.CaptionFont.Italic = True
        table.CaptionFont.Strikeout = True
        ' When no align or border is set, neither element gets those attributes. Italic and
        ' Strikeout become font-style and text-decoration line-through.
        Assert.Matches("<table id=""t1"">\s*<caption style=""font-style:Italic;text-decoration:line-through;"">\s*Prices\s*</caption>", ExpandablePanelTests.Html(table))
    End Sub
End Class
