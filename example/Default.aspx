<%@ Page Language="C#" %>
<%@ Register Assembly="MyControls" Namespace="MyControls" TagPrefix="mc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>MyControls example</title>
</head>
<body>
    <form id="form1" runat="server">
        <mc:ExpandablePanel ID="p1" runat="server" Caption="Details" HeaderWidth="300px" HeaderHeight="30px" ContentHeight="100px">
            <asp:Label ID="l1" runat="server" Text="Inside the panel" />
        </mc:ExpandablePanel>
        <p>
            <mc:ImageSlider ID="s1" runat="server" Width="400px" Height="200px">~/img/a.jpg;~/img/b.jpg;~/img/c.jpg</mc:ImageSlider>
        </p>
        <p>
            <mc:MyImageSlider ID="s2" runat="server" Width="400px" Height="200px">~/img/</mc:MyImageSlider>
        </p>
        <mc:MyTable ID="t1" runat="server" Caption="Prices" CaptionAlign="Left" CaptionFont-Name="Arial" CaptionFont-Size="14pt" CaptionFont-Bold="true" BorderStyle="Solid" BorderWidth="1px" BorderColor="Red">
            <asp:TableRow><asp:TableCell>Tea</asp:TableCell><asp:TableCell>2.50</asp:TableCell></asp:TableRow>
            <asp:TableRow><asp:TableCell>Coffee</asp:TableCell><asp:TableCell>3.00</asp:TableCell></asp:TableRow>
        </mc:MyTable>
    </form>
</body>
</html>
