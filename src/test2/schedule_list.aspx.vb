' Renders a one-month schedule table for the logged-in member, with one row per day. Each row
' holds the day number, the weekday name with a "新規" button, task links, member/time/memo details
' and statuses. Page_Load sends requests with no member id in session to the error page, sets the
' month to today on the first load, and rebuilds the table on every request. The rebuild on
' postback is needed so the dynamically created buttons and their Click handlers exist again and
' the click can be raised. The previous/next handlers shift the view-state date by one month and
' rebuild again. Each day's data comes from getScheduleData, and a "新規" click inserts a new
' schedule for that day and opens the edit page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data.SqlClient

Namespace test2
Public Class schedule_list
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on the form's Load and repeats the session check, so a request without a member id is
    ''' handed to the error page.
    ''' </summary>
    Private Sub form1_Load(sender As Object, e As EventArgs) Handles form1.Load
        If IsNothing(Session("MemberId")) Then
            Server.Transfer("err_msg.aspx")
        End If
    End Sub

    Private Sub schedule_list_Init(sender As Object, e As EventArgs) Handles Me.Init


    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(Session("MemberId")) Then
            Server.Transfer("err_msg.aspx")
            Exit Sub
        End If

        If IsPostBack = True Then
            WriteMonthList()
        Else
            ' Holds a full "yyyy/MM/dd" string rather than a Date. WriteMonthList and the month
            ' buttons convert it back implicitly, and only its year and month are used afterwards.
            ViewState("Currentmonth") = Now.ToString("yyyy/MM/dd")
            lblCurrentMonth1.Text = Now.ToString("yyyy/MM")
            lblCurrentMonth2.Text = Now.ToString("yyyy/MM")
            WriteMonthList()
        End If
    End Sub

    Protected Sub WriteMonthList()
        ' Implicit conversion of the stored view-state string to a DateTime.
        Dim CurrentMonth As DateTime = ViewState("Currentmonth")
        lblMemberName.Text = "　ログインメンバー : " & _
                        Server.HtmlEncode(getMemberName(Session("MemberId")))

        Dim dayCounter As Integer
        dayCounter = 1
        Dim EndDay As Integer
        ' Number of days in the month, which is the last dayCounter value the loop renders.
        EndDay = getEndDate(CurrentMonth)

        Dim StartWeek As Integer
        Dim StartDate As Date
        ' Builds the first day of the month as a string and converts it implicitly. DayOfWeek then
        ' gives 0 for Sunday through 6 for Saturday.
        StartDate = (CurrentMonth.Year & "/" & CurrentMonth.Month & "/1")
        StartWeek = StartDate.DayOfWeek

        Dim StartDateStr As String
        Dim weekNameStr As String
        Dim weekNo As Integer
        Dim tCell As TableCell

        Dim Lbl As Label
        Dim stxt As String

        tblScheduleList.Rows.Clear()
        While dayCounter <= EndDay

            Dim tr As New TableRow

            ' Maps each day to 1 = Sunday through 7 = Saturday, the numbering used by writeWeekTr,
            ' getWeekName and addTdCell. If the 1st is a Wednesday (StartWeek 3), day 1 gives
            ' ((1+2) Mod 7)+1 = 4, and day 5 gives (7 Mod 7)+1 = 1, which is Sunday.
            weekNo = ((dayCounter + (StartWeek - 1)) Mod 7) + 1

            writeWeekTr(weekNo, tr)
            weekNameStr = getWeekName(weekNo)
            ' Slot 0 is never filled. getScheduleData stores schedules from index 1, so
            ' UBound(schData) > 0 below means the day has at least one schedule.
            Dim schData(0) As ScheduleData
            StartDateStr = CurrentMonth.Year & "/" & _
                           CurrentMonth.Month & "/" & _
                           dayCounter.ToString
            ' An empty where string leaves the date as the only filter.
            getScheduleData(StartDateStr, "", schData)

            '日にちセル
            tCell = New TableCell
            addTdCell(tCell, 1, weekNo)
            Lbl = New Label
            Lbl.Text = dayCounter
            getScheuleListStile(Lbl, 1)
            tCell.Controls.Add(Lbl)
            tr.Cells.Add(tCell)
            tCell = Nothing : Lbl = Nothing

            '曜日セル
            tCell = New TableCell
            addTdCell(tCell, 2, weekNo)
            Lbl = New Label
            Lbl.Text = weekNameStr
            getScheuleListStile(Lbl, 2)
            tCell.Controls.Add(Lbl)
            Dim newButton As New Button
            ' The ID packs the enum value, year, month and day with underscores, such as
            ' "5_Y_M_D". btnScheduleAdd_Click splits it on "_" and reads positions 1 to 3. The ID
            ' must come out the same on every rebuild so the postback finds this button.
            newButton.ID = buttonType.スケジュール追加 & "_" & CurrentMonth.Year & "_" & _
                                  CurrentMonth.Month & "_" & _
                                  dayCounter.ToString
            newButton.Text = "新規"
            AddHandler newButton.Click, AddressOf btnScheduleAdd_Click
            tCell.Controls.Add(newButton)
            tr.Cells.Add(tCell)
            tCell = Nothing : Lbl = Nothing : newButton = Nothing

            tCell = New TableCell
            addTdCell(tCell, 3, weekNo)
            Lbl = New Label
            stxt = ""
            Dim mode As Integer = 0
            Dim i As Integer
            ' Each schedule is one HTML line in the label, looping from index 1 to match the array
            ' layout.
            If UBound(schData) > 0 Then
                For i = 1 To UBound(schData)
                    mode = getmode(scrIdx.スケジュール一覧)
                    stxt &= getNewModeLink(scrIdx.スケジュール一覧, _
                                            mode, _
                                            schData(i).taskName, _
                                            schData(i).ScheduleAccount, schData(i).ScheduleId) & "<br />"
                Next
                ' Drops the trailing "<br />", which is exactly 6 characters.
                Lbl.Text = stxt.Substring(0, stxt.Length - 6)
            Else
                ' Gives empty days a non-breaking space so the cell still renders its borders and
                ' height.
                Lbl.Text = "&nbsp"
            End If
            getScheuleListStile(Lbl, 3)
            tCell.Controls.Add(Lbl)
            tr.Cells.Add(tCell)
            tCell = Nothing : Lbl = Nothing

            tCell = New TableCell
            addTdCell(tCell, 4, weekNo)
            Lbl = New Label
            stxt = ""
            If UBound(schData) > 0 Then
                For i = 1 To UBound(schData)
                    ' One line per schedule in the same order as the links column, so the lines of
                    ' the two columns line up.
                    stxt &= "<b>" & Server.HtmlEncode(schData(i).MemberName) & "</b> " & schData(i).taskTime & " " & Server.HtmlEncode(schData(i).ScheduleMemo) & " " & Server.HtmlEncode(schData(i).taskDetail) & "<br />"
                Next
                stxt = stxt.Substring(0, stxt.Length - 6)
            Else
                stxt = "&nbsp"
            End If
            Lbl.Text = stxt
            getScheuleListStile(Lbl, 4)
            tCell.Controls.Add(Lbl)
            tr.Cells.Add(tCell)
            tCell = Nothing : Lbl = Nothing

            'ステータス
            tCell = New TableCell
            addTdCell(tCell, 5, weekNo)
            Lbl = New Label
            stxt = ""
            If UBound(schData) > 0 Then
                For i = 1 To UBound(schData)
                    ' Status text per schedule, in the same order as the other columns.
                    stxt &= getStatusName(schData(i).ScheduleStatus, scrIdx.スケジュール一覧) & "<br />"
                Next
                Lbl.Text = stxt.Substring(0, stxt.Length - 6)
            Else
                Lbl.Text = "&nbsp"
            End If
            getScheuleListStile(Lbl, 5)
            tCell.Controls.Add(Lbl)
            tr.Cells.Add(tCell)
            tCell = Nothing : Lbl = Nothing

            tblScheduleList.Rows.Add(tr)
            dayCounter += 1
        End While


    End Sub
    ''' <summary>
    ''' Styles a cell's label by column index 1–5. Index 6 and any other value get the same style as
    ''' column 1.
    ''' </summary>
    Private Sub getScheuleListStile(ByRef s As Label, ByRef idx As Integer)

        Select Case idx
            Case 1
                s.Style("text-align") = "left"
                s.Style("font-size") = "small"
            Case 2
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
            Case 3
                s.Style("text-align") = "right"
                s.Style("font-size") = "x-small"
            Case 4
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
            Case 5
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
            Case 6
                s.Style("text-align") = "left"
                s.Style("font-size") = "small"
            Case Else
                s.Style("text-align") = "left"
                s.Style("font-size") = "small"
        End Select
    End Sub
    ''' <summary>
    ''' Applies the shared cell look. Column 3 is right-aligned and the rest left. The background
    ''' follows weekNo: weekdays 2–6 White, Saturday (7) WhiteSmoke, Sunday (1) YellowGreen, and any
    ''' other value keeps the default.
    ''' </summary>
    Private Sub addTdCell(ByVal tCell As TableCell, ByVal idx As Integer, ByVal weekNo As Integer)
        tCell.Wrap = False
        getScheuleListTdStyle(tCell, idx)
        Select Case idx
            Case 3
                tCell.HorizontalAlign = HorizontalAlign.Right
            Case Else
                tCell.HorizontalAlign = HorizontalAlign.Left
        End Select
        tCell.BorderStyle = BorderStyle.Solid
        tCell.BorderWidth = 1
        tCell.BorderColor = System.Drawing.Color.Aqua

        Select Case weekNo
            Case 2 To 6
                tCell.BackColor = System.Drawing.Color.White
            Case 7
                tCell.BackColor = System.Drawing.Color.WhiteSmoke
            Case 1
                tCell.BackColor = System.Drawing.Color.YellowGreen
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Fixed widths for the five columns. Any other index gets width 1.
    ''' </summary>
    Private Sub getScheuleListTdStyle(ByRef tCell As TableCell, ByRef idx As Integer)

        Select Case idx
            Case 1  '日付
                tCell.Width = 16
            Case 2  '曜日
                tCell.Width = 60
            Case 3
                tCell.Width = 120
            Case 4
                tCell.Width = 500
            Case 5  'ステータス
                tCell.Width = 54
            Case Else
                tCell.Width = 1
        End Select
    End Sub
    ''' <summary>
    ''' One entry per row of the schedule query, so a schedule with several members yields several
    ''' entries.
    ''' </summary>
    Private Structure ScheduleData
        Dim taskName As String
        Dim taskDetail As String
        Dim taskTime As String
        Dim ScheduleId As Integer
        Dim ScheduleAccount As Integer
        Dim ScheduleMemo As String
        Dim ScheduleStatus As Integer
        Dim MemberName As String
    End Structure

    ''' <summary>
    ''' Fills schData from index 1 with the schedules dated scheduleDate, leaving slot 0 untouched.
    ''' It returns True on every path. On a database error it only shows a browser alert and keeps
    ''' whatever entries were filled before the failure.
    ''' </summary>
    Private Function getScheduleData(ByRef scheduleDate As String, ByRef where As String, ByRef schData() As ScheduleData) As Boolean
        getScheduleData = True
        Dim stxt As String = ""
        Dim cnt As Integer = 0
        Try

            'スケジュールメンバーに登録されているなまえも取得する
            stxt = "SELECT Tb_ScheduleMember.Tb_TiemFrom1, Tb_ScheduleMember.Tb_TimeTo1, Tb_ScheduleMember.Tb_TiemFrom2,  Tb_ScheduleMember.Tb_TimeTo2, Tb_ScheduleMember.Tb_TiemFrom3, Tb_ScheduleMember.Tb_TimeTo3,  Tb_ScheduleMember.Tb_Memo, Ta_Schedule.Ta_TaskId,  Tb_ScheduleMember.Tb_ScheduleAccount, Tb_ScheduleMember.Tb_ScheduleId,Ta_Schedule.Ta_Memo,Ta_Schedule.Ta_Status,  Tb_ScheduleMember.Tb_memberId " & _
               " FROM Ta_Schedule Right JOIN Tb_ScheduleMember ON  Ta_Schedule.Ta_Account = Tb_ScheduleMember.Tb_ScheduleAccount AND  Ta_Schedule.Ta_Id = Tb_ScheduleMember.Tb_ScheduleId "
            ' The date goes in as a parameter. The optional where text is appended as-is after an
            ' AND.
            stxt &= " Where Ta_Schedule.Ta_Date = @ScheduleDate "
            If where <> "" Then stxt &= " AND " & where

            Dim cn As New SqlConnection
            cn.ConnectionString = mdlCommon.ConnectionString
            cn.Open()
            Dim cmd As New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = stxt
            cmd.Parameters.AddWithValue("@ScheduleDate", scheduleDate)

            Dim dr As SqlDataReader = cmd.ExecuteReader
            ' Counting starts at 1 so the first row lands in slot 1.
            cnt = 1
            Do While dr.Read
                ' Grows the array by one per row and keeps the earlier entries.
                ReDim Preserve schData(cnt)
                With schData(cnt)
                    ' The appended "&nbsp" separates the task title in the rendered link text.
                    .taskName = getTaskSubTitle(Null2Int(dr("Ta_TaskId"))) & "&nbsp"
                    ' Line breaks become spaces so each schedule stays on one line in the details
                    ' column.
                    .taskDetail = Null2ZRS(dr("Tb_Memo")).Replace(vbCrLf, " ")
                    .taskTime = makeTimeWriten(dr("Tb_TiemFrom1"), dr("Tb_TimeTo1"), dr("Tb_TiemFrom2"), dr("Tb_TimeTo2"), dr("Tb_TiemFrom3"), dr("Tb_TimeTo3"))
                    .ScheduleAccount = Null2Int(dr("Tb_ScheduleAccount"))
                    .ScheduleId = Null2Int(dr("Tb_ScheduleId"))
                    .ScheduleMemo = Null2ZRS(dr("Ta_Memo")).Replace(vbCrLf, " ")
                    .ScheduleStatus = Null2Int(dr("Ta_Status"))
                    .MemberName = getMemberName(Null2Int(dr("Tb_memberId")))
                    cnt += 1
                End With
            Loop

            cmd.Dispose()
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' Single quotes are stripped from the exception text. JMsgBox strips them again before
            ' putting the text inside a JavaScript string.
            JMsgBox("データベースの値取得中にエラーが発しました。" & vbNewLine & ex.Message.Replace("'", ""))
        End Try

        getScheduleData = True
        Exit Function

    End Function

    ''' <summary>
    ''' Formats up to three time ranges as "H:mm～H:mm" joined with ";". A pair is included when
    ''' either end is non-empty. From 9:00 and To 17:30 with the other pairs empty gives
    ''' "9:00～17:30". Only f2 = 13:00 gives "13:00～". Values must be boxed Dates for the DirectCast
    ''' to succeed.
    ''' </summary>
    Private Function makeTimeWriten(ByRef f1 As Object, ByRef t1 As Object, ByRef f2 As Object, ByRef t2 As Object,
                                    ByRef f3 As Object, ByRef t3 As Object) As String

        makeTimeWriten = ""
        If Null2ZRS(f1) <> "" Or Null2ZRS(t1) <> "" Then
            If IsDate(f1) = True Then makeTimeWriten &= DirectCast(f1, Date).Hour & ":" & DirectCast(f1, Date).ToString("mm")
            makeTimeWriten &= "～"
            If IsDate(t1) = True Then makeTimeWriten &= DirectCast(t1, Date).Hour & ":" & DirectCast(t1, Date).ToString("mm")
        End If

        If Null2ZRS(f2) <> "" Or Null2ZRS(t2) <> "" Then
            ' The separator is added only when an earlier range was written.
            If makeTimeWriten <> "" Then makeTimeWriten &= ";"
            If IsDate(f2) = True Then makeTimeWriten &= DirectCast(f2, Date).Hour & ":" & DirectCast(f2, Date).ToString("mm")
            makeTimeWriten &= "～"
            If IsDate(t2) = True Then makeTimeWriten &= DirectCast(t2, Date).Hour & ":" & DirectCast(t2, Date).ToString("mm")
        End If

        If Null2ZRS(f3) <> "" Or Null2ZRS(t3) <> "" Then
            If makeTimeWriten <> "" Then makeTimeWriten &= ";"
            If IsDate(f3) = True Then makeTimeWriten &= DirectCast(f3, Date).Hour & ":" & DirectCast(f3, Date).ToString("mm")
            makeTimeWriten &= "～"
            If IsDate(t3) = True Then makeTimeWriten &= DirectCast(t3, Date).Hour & ":" & DirectCast(t3, Date).ToString("mm")
        End If

    End Function

    ''' <summary>
    ''' Goes to the first day of the next month and steps back one day. For February in a leap year
    ''' this gives 29.
    ''' </summary>
    Private Function getEndDate(ByRef CurrentMonth As Date) As Integer

        Dim sYear As Integer = CurrentMonth.Year
        Dim sMonth As Integer = CurrentMonth.Month
        '翌月の初日を取得
        Dim EndDay As Date = DateAdd(DateInterval.Month, 1, CDate(sYear.ToString & "/" & sMonth.ToString & "/1"))

        '今月の末日を取得
        EndDay = DateAdd(DateInterval.Day, -1, EndDay)

        getEndDate = EndDay.Day

    End Function
    ''' <summary>
    ''' Maps a three-letter English day name, in any case, to 1 = Sunday through 7 = Saturday, and
    ''' anything else to 0.
    ''' </summary>
    Private Function getWeekNomber(ByRef weekName As String) As Integer
        Select Case UCase(weekName)
            Case "SUN"
                Return 1
            Case "MON"
                Return 2
            Case "TUE"
                Return 3
            Case "WED"
                Return 4
            Case "THU"
                Return 5
            Case "FRI"
                Return 6
            Case "SAT"
                Return 7
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Picks a per-weekday CSS class for the row using the same 1–7 numbering. Any other value
    ''' clears the class.
    ''' </summary>
    Private Sub writeWeekTr(ByRef week As Long, ByRef tr As TableRow)

        Select Case week
            Case 1
                tr.CssClass = "monthTrSun"
            Case 2
                tr.CssClass = "monthTrMon"
            Case 3
                tr.CssClass = "monthTrTue"
            Case 4
                tr.CssClass = "monthTrWed"
            Case 5
                tr.CssClass = "monthTrThu"
            Case 6
                tr.CssClass = "monthTrFri"
            Case 7
                tr.CssClass = "monthTrSat"
            Case Else
                tr.CssClass = ""
        End Select
    End Sub
    ''' <summary>
    ''' Single-character Japanese weekday name for 1–7. Any other value returns an empty string.
    ''' </summary>
    Private Function getWeekName(ByRef WeekNo As Integer) As String

        getWeekName = ""

        Select Case WeekNo
            Case 1
                getWeekName = "日"
            Case 2
                getWeekName = "月"
            Case 3
                getWeekName = "火"
            Case 4
                getWeekName = "水"
            Case 5
                getWeekName = "木"
            Case 6
                getWeekName = "金"
            Case 7
                getWeekName = "土"
        End Select

    End Function

    Private Sub WriteHeader()
        ' Writes straight into the response stream, outside the page's controls.
        Response.Write("ログインメンバー:" & getMemberName(Null2Int(Session("MemberId").ToString)))
    End Sub

    ''' <summary>
    ''' Both previous buttons share this handler. Page_Load has already rebuilt the old month, so
    ''' WriteMonthList runs again here for the new month.
    ''' </summary>
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevious2.Click, cmdPrevious.Click
        ' DateAdd by month clamps to the month's last day, so a stored 31st becomes the 30th or
        ' earlier. Only year and month are read later, so this does not affect the table.
        ViewState("Currentmonth") = DateAdd("M", -1, ViewState("Currentmonth").ToString).ToString("yyyy/MM/dd")
        lblCurrentMonth1.Text = mdlCommon.DateFormat(ViewState("Currentmonth").ToString, "yyyy/MM")
        lblCurrentMonth2.Text = mdlCommon.DateFormat(ViewState("Currentmonth").ToString, "yyyy/MM")
        WriteMonthList()
    End Sub

    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext2.Click, cmdNext.Click
        ' Same month shift as the previous handler, forward by one.
        ViewState("Currentmonth") = DateAdd("M", 1, ViewState("Currentmonth").ToString).ToString("yyyy/MM/dd")
        lblCurrentMonth1.Text = mdlCommon.DateFormat(ViewState("Currentmonth").ToString, "yyyy/MM")
        lblCurrentMonth2.Text = mdlCommon.DateFormat(ViewState("Currentmonth").ToString, "yyyy/MM")
        WriteMonthList()
    End Sub

    ''' <summary>
    ''' Creates a schedule on the day encoded in the clicked button's ID and opens it in the edit
    ''' page.
    ''' </summary>
    Protected Sub btnScheduleAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Every schedule created here uses account 1, which is also passed on to the edit page.
        Dim account As Integer = 1
        '新しい管理番号を取得
        Dim id As Integer = getTaId(account)
        Dim startDate As String
        Dim memberId As Integer
        memberId = Null2Int(Session("MemberId").ToString)
        ' Parts 1 to 3 are year, month and day, following the ID format built in WriteMonthList.
        Dim ButtonID() As String = Split(CType(sender, Button).ID, "_")
        startDate = Null2Int(ButtonID(1)).ToString & "/" & _
            Null2Int(ButtonID(2)).ToString & "/" & _
            Null2Int(ButtonID(3)).ToString

        ' Two statements, run together by ExecuteSQL. The first creates the schedule with task 1
        ' and status 1, and the second adds the current member to it with no times or memo.
        Dim sql(1) As String
        sql(0) = "Insert into Ta_Schedule " & _
                 " ( Ta_Account ,Ta_Id, Ta_TaskId, Ta_Status, Ta_Date, Ta_MadeMemberId, Ta_MadeDate, Ta_UpdataMemberId, Ta_UpdateDate, Ta_Memo) " & _
                 "Values ( " & account.ToString & ", " & id.ToString & ", 1, 1, '" & startDate & "', " & memberId & ", '" & Now.ToString("yyyy/MM/dd") & "', " & Session("MemberId").ToString & ", '" & Now.ToString("yyyy/MM/dd") & "', Null)"
        sql(1) = "Insert into Tb_ScheduleMember (Tb_ScheduleAccount, Tb_ScheduleId, Tb_memberId , Tb_TiemFrom1, Tb_TimeTo1, Tb_TiemFrom2, Tb_TimeTo2, Tb_TiemFrom3, Tb_TimeTo3, Tb_Memo) " & _
                 " Values (" & account.ToString & ", " & id.ToString & ", " & memberId & ", Null, Null, Null, Null, Null, Null, Null)"

        ' The redirect happens only when ExecuteSQL reports success. Otherwise the page simply
        ' re-renders.
        If ExecuteSQL(sql, "") = True Then
            Response.Redirect("schedule_edit.aspx?mode=" & editMode.編集 & "&id=" & id & "&account=" & account)
        End If

    End Sub
    ''' <summary>
    ''' Only スケジュール追加 is used in this class, as the first part of the "新規" button IDs.
    ''' </summary>
    Private Enum buttonType
        スケジュール編集 = 1
        スケジュール更新 = 2
        スケジュールキャンセル = 3
        スケジュール削除 = 4
        スケジュール追加 = 5
    End Enum

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        ' Emits a script that closes the browser window after the response loads.
        Response.Write("<script language='javascript'> { window.close();}</script>")
    End Sub

    Sub JMsgBox(ByVal msg As String)
        Dim stxt As String

        stxt = "<script type='text/javascript' >"
        ' Single quotes and carriage returns are removed and line feeds become "\n". This keeps
        ' the message inside the single-quoted JavaScript string on one line.
        stxt &= "alert('" & msg.Replace("'", "").Replace(vbCr, "").Replace(vbLf, "\n") & "');"
        stxt &= "</script>"
        Response.Write(stxt)
    End Sub
End Class
End Namespace
