<%@ Page Language="C#" AutoEventWireup="false" Inherits="test2.master_taskditail" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>作業区分マスタ</title></head>
<body>
<form id="form1" runat="server">
  <h3>作業区分マスタ</h3>
  <asp:GridView ID="gvTask" runat="server" DataSourceID="test" EnableViewState="false" />
  <asp:SqlDataSource ID="test" runat="server" ConnectionString="<%$ ConnectionStrings:a2zConnectionString %>"
      SelectCommand="SELECT Mz_id,MZ_Div FROM Mz_Div order by 1" />
  <p><asp:Button ID="cmdNew" runat="server" Text="新規" />
     <asp:Button ID="cmdBack" runat="server" Text="戻る" /></p>
</form>
</body>
</html>
