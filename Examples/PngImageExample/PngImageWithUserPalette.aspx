<%@ Page Inherits="PngImage_Example.PngImageWithUserPalette" %>
<html>
<body>
    <form id="form1" runat="server">
        <asp:Image ID="RasterizerOutput" runat="server" />
    </form>
</body>
</html>
