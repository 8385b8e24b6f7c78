<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>エラー</title></head>
<body>
  <p>ログインされていないか、セッションが切れました。または、ページの指定が正しくありません。</p>
  <p><a href="login.aspx">サインインへ</a></p>
</body>
</html>
