<%@ Page %>
<%@ Register TagPrefix="cc" Namespace="自定义按钮" Assembly="part" %>
<html>
<body>
<form runat="server">
<cc:OpenWeb ID="OpenWeb1" runat="server" Text="Open" NavigateUrl="Default.aspx" WWidth="300" WHeight="200" WLeft="150" WTop="120" />
<cc:OpenWeb ID="OpenWeb2" runat="server" Text="No URL" />
</form>
</body>
</html>
