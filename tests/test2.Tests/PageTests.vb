Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit
Imports test2

' The jobs of the schedule web app, through the pages as nginx and fastcgi-mono-server4 serve them
' (started by .ci/run with the seed data of src/test2/db/schema.sql).
Public Class PageTests
    Implements IDisposable

    Private Shared ReadOnly Today As Date = Date.Today
    ' What each test added, removed after it: a statement and its @id.
    Private ReadOnly added As New List(Of KeyValuePair(Of String, Integer))

    Public Sub Dispose() Implements IDisposable.Dispose
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            For Each kv In added
                Using cmd As New SqlCommand(kv.Key, cn)
                    cmd.Parameters.AddWithValue("@id", kv.Value.ToString)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ' Opens the list, presses the day's 新規 and returns the new schedule's id (the edit page is open).
    Private Function NewSchedule(ByVal s As WebSession, ByVal day As Integer) As Integer
        s.Open("schedule_list.aspx")
        s.Click("5_" & Today.Year & "_" & Today.Month & "_" & day)
        Dim m = Regex.Match(s.Url.Query, "mode=3&id=(\d+)&account=1$")
        Assert.True(m.Success, s.Url.ToString)
        Dim id = CInt(m.Groups(1).Value)
        For Each statement In {"Delete From Ta_Schedule Where Ta_Account = 1 And Ta_Id = @id",
                         "Delete From Tb_ScheduleMember Where Tb_ScheduleAccount = 1 And Tb_ScheduleId = @id",
                         "Delete From Tc_ScheduleDetail Where Tc_ScheduleAccount = 1 And Tc_ScheduleId = @id"}
            added.Add(New KeyValuePair(Of String, Integer)(statement, id))
        Next
        Return id
    End Function

    ' The list's row of a day of this month.
    Private Shared Function DayRow(ByVal s As WebSession, ByVal day As Integer) As String
        Dim button = "name=""5_" & Today.Year & "_" & Today.Month & "_" & day & """"
        Return WebUtility.HtmlDecode(Regex.Match(s.Html, "<tr[^>]*>(?:(?!</tr>).)*" & button & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value)
    End Function

    Private Shared Function EditUrl(ByVal id As Integer) As String
        Return "schedule_edit.aspx?mode=3&id=" & id & "&account=1"
    End Function

    <Theory>
    <InlineData("schedule_list.aspx")>
    <InlineData("schedule_edit.aspx?mode=3&id=1&account=1")>
    <InlineData("master_task.aspx")>
    <InlineData("master_taskditail.aspx")>
    Public Sub WithoutSessionEveryPageShowsTheErrorPage(ByVal page As String)
        Dim html = New WebSession().Open(page)
        Assert.Contains("<title>エラー</title>", html)
        Assert.Contains("href=""login.aspx""", html)
    End Sub

    ' One row per day with its weekday (1 = Sunday ... 7 = Saturday, shown as 日 ... 土).
    Private Shared Sub AssertMonth(ByVal s As WebSession, ByVal month As Date)
        Assert.Equal(month.ToString("yyyy/MM"), s.Label("lblCurrentMonth1"))
        Assert.Equal(month.ToString("yyyy/MM"), s.Label("lblCurrentMonth2"))
        Dim rows = Regex.Matches(s.Html, "<span[^>]*>(.)</span><input type=""submit"" name=""5_(\d+)_(\d+)_(\d+)""")
        Assert.Equal(Date.DaysInMonth(month.Year, month.Month), rows.Count)
        For Each r As Match In rows
            Dim d As New Date(CInt(r.Groups(2).Value), CInt(r.Groups(3).Value), CInt(r.Groups(4).Value))
            Assert.Equal(month.Month, d.Month)
            Assert.Equal("日月火水木金土"(d.DayOfWeek), r.Groups(1).Value(0))
        Next
    End Sub

    <Fact>
    Public Sub ScheduleListShowsTheMonthDayByDayAndMovesBetweenMonths()
        Dim s = WebSession.SignedIn(1)
        s.Open("schedule_list.aspx")
        Assert.StartsWith("<!DOCTYPE html>", s.Html.TrimStart())
        Assert.Contains("山田 太郎", s.Label("lblMemberName"))
        AssertMonth(s, Today)
        s.Click("cmdNext")
        AssertMonth(s, Today.AddMonths(1))
        s.Click("cmdPrevious2")
        s.Click("cmdPrevious")
        AssertMonth(s, Today.AddMonths(-1))
        s.Click("cmdClose")
        Assert.Contains("window.close()", s.Html)
    End Sub

    <Fact>
    Public Sub NewOnADayCreatesTheScheduleWithItsMemberAndOpensTheEditPage()
        Dim s = WebSession.SignedIn(1)
        Dim id = NewSchedule(s, 10)
        Assert.Equal(New Date(Today.Year, Today.Month, 10).ToString("yyyy/MM/dd"), s.Field("txtDate"))
        Assert.Equal("仮登録", s.Label("lblStatus"))
        Assert.True(s.HasButton("リスト編集_1"))
        s.Open("schedule_list.aspx")
        Assert.Contains("href='" & EditUrl(id) & "'", s.Html)
    End Sub

    <Fact>
    Public Sub MemberRowsEditUpdateCancelAddAndDeleteButNeverTheLast()
        Dim s = WebSession.SignedIn(1)
        Dim id = NewSchedule(s, 11)
        s.Click("リスト編集_1")
        s.Click("リスト更新_1", "txtListTF_1", "9:30", "txtListTT_1", "12:00", "txtListTF_2", "13:15", "txtListTT_2", "15:30", "txtListMemo_1", "打合せ")
        Assert.Contains(">9:30<", s.Html)
        Assert.Contains(">12:00<", s.Html)
        Assert.Contains(">打合せ<", s.Html)
        s.Click("リスト編集_1")
        Assert.Equal("9:30", s.Field("txtListTF_1"))
        Assert.Equal("13:15", s.Field("txtListTF_2"))
        s.Click("リストキャンセル_1")
        s.Open("schedule_list.aspx")
        Dim row = DayRow(s, 11)
        For Each shown In {"会議", "<b>山田 太郎</b> 9:30～12:00;13:15～15:30", "打合せ", "仮登録"}
            Assert.Contains(shown, row)
        Next
        s.Open(EditUrl(id))
        Assert.False(s.HasButton("リスト更新_1"))

        s.Click("リスト編集_1")
        s.Click("リスト削除_1")
        Assert.Contains("alert('予定表にはメンバーデータが一行以上必要です。')", s.Html)
        Assert.True(s.HasButton("リスト編集_1"))

        s.Click("5", "lstListMember_1", "2", "txtListTF_1", "13:00", "txtListMemo_1", "応援")
        Assert.True(s.HasButton("リスト編集_2"))
        Assert.Contains(">応援<", s.Html)
        s.Click("リスト編集_1")
        s.Click("リスト削除_1")
        Assert.False(s.HasButton("リスト編集_1"))
        Assert.True(s.HasButton("リスト編集_2"))

        s.Click("5", "lstListMember_1", "3", "txtDate", "")
        Assert.Contains("alert('スケジュールデータのインサート中にエラーが発生しました。\nスケジュールの日付を入力して下さい。')", s.Html)
    End Sub

    <Fact>
    Public Sub DetailRowsAddEditUpdateCancelAndDelete()
        Dim s = WebSession.SignedIn(1)
        NewSchedule(s, 12)
        ' Only the schedule's own members can be chosen.
        Dim members = Regex.Match(s.Html, "<select[^>]*name=""lstDitailMember_1"".*?</select>", RegexOptions.Singleline).Value
        Assert.Equal({"1"}, Regex.Matches(members, "value=""(\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        s.Click("明細追加", "lstDitailMember_1", "1", "lstDitailAct_1", "2", "txtDitail_1", "資料作成", "txtDitail_2", "1500")
        Assert.Contains(">作業<", s.Html)
        Assert.Contains(">資料作成<", s.Html)
        Assert.Contains(">1,500<", s.Html)
        s.Click("明細編集_1_1")
        Assert.Equal("2", s.Field("lstDitailAct_1"))
        s.Click("明細更新_1_1", "lstDitailAct_1", "3", "txtDitail_1", "資料修正", "txtDitail_2", "20")
        Assert.Contains(">報告<", s.Html)
        Assert.Contains(">資料修正<", s.Html)
        Assert.Contains(">20<", s.Html)
        s.Click("明細編集_1_1")
        s.Click("明細キャンセル")
        Assert.False(s.HasButton("明細更新_1_1"))
        s.Click("明細編集_1_1")
        s.Click("明細削除_1_1")
        Assert.False(s.HasButton("明細編集_1_1"))
        Assert.DoesNotContain(">資料修正<", s.Html)
    End Sub

    <Fact>
    Public Sub HeaderTemporaryAndFinalRegistrationDeleteAndBack()
        Dim s = WebSession.SignedIn(1)
        Dim id = NewSchedule(s, 13)
        s.Change("lstTask", "2")
        Assert.Equal("客先訪問", s.Label("lblTaskSubTitle"))
        s.Click("cmdTmp", "txtMemo", "客先へ", "txtDate", New Date(Today.Year, Today.Month, 14).ToString("yyyy/MM/dd"))
        Assert.Contains("alert('仮登録が完了しました')", s.Html)
        s.Open(EditUrl(id))
        Assert.Equal("客先訪問", s.Label("lblTaskSubTitle"))
        Assert.Equal("仮登録", s.Label("lblStatus"))
        Assert.Equal("2", s.Field("lstTask"))
        Assert.Equal("客先へ", s.Field("txtMemo"))
        s.Click("cmdUpdate")
        Assert.Contains("alert('登録が完了しました')", s.Html)
        s.Open(EditUrl(id))
        Assert.Equal("登録", s.Label("lblStatus"))
        s.Click("cmdBack")
        Assert.EndsWith("/schedule_list.aspx", s.Url.AbsolutePath)
        Assert.Contains("href='" & EditUrl(id) & "'", DayRow(s, 14))

        s.Open(EditUrl(id))
        s.Click("cmdDel")
        Assert.Contains("tblScheduleList", s.Html)
        Assert.DoesNotContain("href='" & EditUrl(id) & "'", s.Html)
        s.Open(EditUrl(id))
        Assert.False(s.HasButton("リスト編集_1"))
    End Sub

    <Theory>
    <InlineData("master_task.aspx", "Delete From Ma_Task Where Ma_Id = @id")>
    <InlineData("master_taskditail.aspx", "Delete From Mz_Div Where Mz_Div = 1 And Mz_Id = @id")>
    Public Sub MasterNewAddsTheNextIdAndBackGoesToTheMenu(ByVal page As String, ByVal removeNew As String)
        Dim s = WebSession.SignedIn(1)
        s.Open(page)
        Dim ids = Function() Regex.Matches(s.Html, "<tr>\s*<td>(\d+)</td>").Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).ToList()
        Dim before = ids()
        Assert.NotEmpty(before)
        added.Add(New KeyValuePair(Of String, Integer)(removeNew, before.Max() + 1))
        s.Click("cmdNew")
        Assert.Equal(before.Concat({before.Max() + 1}), ids())
        s.Click("cmdBack")
        Assert.EndsWith("/master_menu.aspx", s.Url.AbsolutePath)
    End Sub
End Class
