<%@ Page Language="C#" AutoEventWireup="false" Inherits="test2.master_task" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>タスクマスタ</title></head>
<body>
<form id="form1" runat="server">
  <h3>タスクマスタ</h3>
  <asp:GridView ID="gvTask" runat="server" DataSourceID="test" EnableViewState="false" />
  <asp:SqlDataSource ID="test" runat="server" ConnectionString="<%$ ConnectionStrings:a2zConnectionString %>"
      SelectCommand="SELECT MA_ID FROM Ma_Task order by 1" />
  <p><asp:Button ID="cmdNew" runat="server" Text="新規" />
     <asp:Button ID="cmdBack" runat="server" Text="戻る" /></p>
</form>
</body>
</html>
