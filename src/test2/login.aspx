<%@ Page Language="C#" AutoEventWireup="false" Inherits="test2.login" %>
<%-- Stand-in for the sign-in (not part of this application): pick a member to work as. --%>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>サインイン（代替）</title></head>
<body>
<form id="form1" runat="server">
  <p>サインインの代替ページです。メンバーを選んでください。</p>
  <asp:DropDownList ID="lstMember" runat="server" />
  <asp:Button ID="cmdLogin" runat="server" Text="サインイン" />
</form>
</body>
</html>
