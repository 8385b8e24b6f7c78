<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>メニュー</title></head>
<body>
  <h3>メニュー</h3>
  <ul>
    <li><a href="schedule_list.aspx">スケジュール一覧</a></li>
    <li><a href="master_task.aspx">タスクマスタ</a></li>
    <li><a href="master_taskditail.aspx">作業区分マスタ</a></li>
  </ul>
  <p><a href="login.aspx">サインイン（代替）</a></p>
</body>
</html>
