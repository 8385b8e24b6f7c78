<%@ Page Language="C#" AutoEventWireup="false" Inherits="test2.schedule_list" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>スケジュール一覧</title></head>
<body>
<form id="form1" runat="server">
  <div>
    <asp:Button ID="cmdPrevious" runat="server" Text="&lt;&lt; 前月" />
    <asp:Label ID="lblCurrentMonth1" runat="server" />
    <asp:Button ID="cmdNext" runat="server" Text="翌月 &gt;&gt;" />
    <asp:Label ID="lblMemberName" runat="server" />
  </div>
  <asp:Table ID="tblScheduleList" runat="server" CellSpacing="0" />
  <div>
    <asp:DropDownList ID="DropDownList1" runat="server" />
    <asp:TextBox ID="TextBox1" runat="server" />
  </div>
  <div>
    <asp:Button ID="cmdPrevious2" runat="server" Text="&lt;&lt; 前月" />
    <asp:Label ID="lblCurrentMonth2" runat="server" />
    <asp:Button ID="cmdNext2" runat="server" Text="翌月 &gt;&gt;" />
    <asp:Button ID="cmdClose" runat="server" Text="閉じる" />
  </div>
</form>
</body>
</html>
