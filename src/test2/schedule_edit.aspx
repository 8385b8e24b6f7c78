<%@ Page Language="C#" AutoEventWireup="false" Inherits="test2.schedule_edit" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>スケジュール編集</title>
<script type="text/javascript">
// Time boxes take h:mm (0:00 to 23:59) or nothing.
function checkTimeInput(txt) {
  var m = /^(\d{1,2}):(\d{1,2})$/.exec(txt.value);
  if (txt.value == "" || (m && m[1] < 24 && m[2] < 60)) return true;
  alert("時刻は 9:30 のように入力して下さい。");
  txt.value = "";
  txt.focus();
  return false;
}
// Number boxes take a whole number or nothing.
function checkIntInput(txt) {
  if (txt.value == "" || /^-?\d+$/.test(txt.value)) return true;
  alert("整数を入力して下さい。");
  txt.value = "";
  txt.focus();
  return false;
}
</script>
</head>
<body>
<form id="form1" runat="server">
  <table>
    <tr><td>タスク</td>
        <td><asp:DropDownList ID="lstTask" runat="server" AutoPostBack="true" DataSourceID="SqlDataSource1"
                DataTextField="Ma_ShortTitle" DataValueField="Ma_Id" />
            <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:a2zConnectionString %>"
                SelectCommand="SELECT Ma_Id, Ma_ShortTitle FROM Ma_Task ORDER BY Ma_Id" />
            <asp:Label ID="lblTaskSubTitle" runat="server" /></td></tr>
    <tr><td>日付</td><td><asp:TextBox ID="txtDate" runat="server" /></td></tr>
    <tr><td>メモ</td><td><asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" Rows="2" Columns="50" /></td></tr>
    <tr><td>状態</td><td><asp:Label ID="lblStatus" runat="server" /> <asp:Label ID="lblApploval" runat="server" />
        <asp:Label ID="lblResults" runat="server" /></td></tr>
  </table>
  <asp:Table ID="tblSchedule" runat="server" CellSpacing="0" />
  <br />
  <asp:Table ID="tblScheduleDitail" runat="server" CellSpacing="0" />
  <p>
    <asp:Button ID="cmdDel" runat="server" Text="削除" />
    <asp:Button ID="cmdTmp" runat="server" Text="仮登録" />
    <asp:Button ID="cmdPrint" runat="server" Text="印刷" />
    <asp:Button ID="cmdTakeBack" runat="server" Text="取戻し" />
    <asp:Button ID="cmdUpdate" runat="server" Text="登録" />
    <asp:Button ID="cmdBack" runat="server" Text="戻る" />
  </p>
</form>
</body>
</html>
