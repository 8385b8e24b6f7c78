Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Web.UI.Control
Imports System.Web.UI.WebControls
Imports System.Data.Common

Namespace test2
Partial Public Class schedule_edit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Button IDs for the dynamic table rows are built from these members. ToString gives the
    ''' member name, not the number, so an ID looks like the name followed by "_memberId" (list
    ''' rows) or "_memberId_subId" (detail rows). Handlers split the ID on "_" and read parts 1 and
    ''' 2. Values 1-5 are for the member list table and 11-15 for the detail table.
    ''' </summary>
    Private Enum buttonType
        リスト編集 = 1
        リスト更新 = 2
        リストキャンセル = 3
        リスト削除 = 4
        リスト追加 = 5
        明細編集 = 11
        明細更新 = 12
        明細キャンセル = 13
        明細削除 = 14
        明細追加 = 15
    End Enum

    Private Sub form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles form1.Load
        ' 削除でポップアップメッセージ
        cmdDel.Attributes.Add("onClick", "return confirm('このページのデータを削除しますか?')")

        ' On a postback both tables are rebuilt here, before any Click handler runs. ASP.NET only
        ' raises Click for dynamically added buttons, and FindControl only sees their posted
        ' values, if the controls exist again with the same IDs. The handlers then change the edit
        ' state in ViewState and rebuild the tables a second time.
        If IsPostBack Then
            makeScheduleList()
            makeScheduleDitailList()
        Else
            ' On the first request the page needs all three query values and a logged-in member.
            ' If any is missing, it transfers to the error page and builds nothing.
            If IsNothing(Request.QueryString("mode")) OrElse IsNothing(Request.QueryString("account")) OrElse IsNothing(Request.QueryString("id")) Then
                Server.Transfer("err_msg.aspx")
                Exit Sub
            End If
            If IsNothing(Session("MemberId")) Then
                Server.Transfer("err_msg.aspx")
                Exit Sub
            End If
            ' The values are copied into ViewState so later postbacks can read them. Some handlers
            ' still read account and id from Request.QueryString, which works only while the
            ' posted URL still carries the query string.
            ViewState("mode") = getScrMode(1, Null2Int(Session("MemberId").ToString), Null2Int(Request.QueryString("mode").ToString))
            ViewState("account") = Null2Int(Request.QueryString("account").ToString)
            ViewState("scheduleId") = Null2Int(Request.QueryString("id").ToString)
            ' The header is read only on the first request. After that, txtDate, txtMemo and
            ' lstTask keep their values through their own posted state.
            Call getHeaderData()
            makeScheduleList()
            makeScheduleDitailList()
            setMode()
        End If
    End Sub
    Private Sub setMode()
    End Sub

    '予定明細のテーブル作成
    Private Sub makeScheduleDitailList()
        ' Builds the detail table from Tc_ScheduleDetail for the current schedule and account. The
        ' row whose Tc_MemberId and Tc_SubId match ViewState listmemberId/listSubId gets editable
        ' controls, and every other row is read-only. If no row matched, a blank add row is
        ' appended, so each render shows either one edit row or the add row. Both use the same
        ' control IDs, and that is how the update and add handlers find them. Example:
        ' listmemberId "0" and listSubId "0" after a cancel give read-only rows plus the add row.
        Try
            Dim rs As SqlDataReader
            Dim cmd As SqlCommand
            Dim cn As SqlConnection
            Dim sSel As String
            Dim mode As Integer
            Dim memberId As Integer
            Dim subId As Integer
            Dim flg As Boolean
            Dim idx As Integer
            Dim tRow As TableRow


            sSel = ""
            sSel = "SELECT * FROM Tc_ScheduleDetail " & _
                   " Where Tc_ScheduleId = " & ViewState("scheduleId").ToString & _
                   " And Tc_ScheduleAccount = " & ViewState("account").ToString
            cn = New SqlConnection
            cn.ConnectionString = ConnectionString
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sSel
            rs = cmd.ExecuteReader()

            ' These are Null2Int results, compared with each record's member and sub id. Before
            ' any detail edit button is pressed, both ViewState entries are unset.
            mode = Null2Int(ViewState("mode"))
            memberId = Null2Int(ViewState("listmemberId"))
            subId = Null2Int(ViewState("listSubId"))
            flg = True
            idx = 0
            ' Clearing first matters because this method runs more than once per postback: once
            ' from Load and again from the handler.
            tblScheduleDitail.Rows.Clear()
            tRow = New TableRow
            Call makeScheduleDitailListTitle(tRow)
            tblScheduleDitail.Rows.Add(tRow)
            tRow = Nothing
            Do While (rs.Read())
                idx = idx + 1
                tRow = New TableRow
                If Null2Int(rs("Tc_MemberId")) = memberId AndAlso _
                   subId = Null2Int(rs("Tc_SubId")) Then
                    Call makeScheduleDitailListEdit(tRow, rs)
                    flg = False
                Else
                    Call makeScheduleDitailListView(tRow, rs)
                End If
                tblScheduleDitail.Rows.Add(tRow)
                tRow = Nothing
            Loop
            ' flg stays True only when the loop made no edit row. Records outside the schedule
            ' never reach here because the query filters them out.
            If flg Then
                tRow = New TableRow
                makeScheduleDitailListNew(tRow)
                tblScheduleDitail.Rows.Add(tRow)
                tRow = Nothing
            End If
            ' The reader is not closed on its own. Closing the connection ends it. None of this
            ' runs if an exception skips to the Catch, so a failure in row building leaves the
            ' connection to the Catch path.
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        Catch ex As Exception
            ' Apostrophes are removed from the exception text before it goes to JMsgBox, which
            ' puts the message inside a single-quoted JavaScript string.
            JMsgBox("予定明細リスト作成中にエラーが発生しました。" & vbCrLf & _
                    ex.Message.Replace("'", ""))
        End Try
    End Sub


    ''' <summary>
    ''' Header row for the detail table: five cells. The first is an empty label above the
    ''' edit-button column. Data rows in edit or add mode have a sixth cell for buttons, which has
    ''' no header cell.
    ''' </summary>
    Private Sub makeScheduleDitailListTitle(ByRef tRow As TableRow)
        Dim tCell As TableCell
        Dim x As Label

        tCell = New TableCell
        Call getScheuleDetailTHStyle(tCell, 1)   ' "No.
        x = New Label
        x.Text = ""
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        tCell = Nothing
        x = Nothing

        tCell = New TableCell
        Call getScheuleDetailTHStyle(tCell, 2)   ' "メンバー名
        x = New Label
        x.Text = "メンバー名"
        Call getScheuleDetileTitleStile(x, 2)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTHStyle(tCell, 3)   ' "明細タスク名
        x = New Label
        x.Text = "明細タスク名"
        Call getScheuleDetileTitleStile(x, 3)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTHStyle(tCell, 4)   ' 備考
        x = New Label
        x.Text = "備考"
        Call getScheuleDetileTitleStile(x, 4)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTHStyle(tCell, 5)   ' 数値欄
        x = New Label
        x.Text = "数値欄"
        Call getScheuleDetileTitleStile(x, 5)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Read-only detail row. Its edit button carries member and sub id in its ID, for example
    ''' "明細編集_5_3". ListDitailEditButton_Click splits that ID to choose the row to edit on the next
    ''' render.
    ''' </summary>
    Private Sub makeScheduleDitailListView(ByRef tRow As TableRow, ByRef rs As SqlDataReader)
        Dim tCell As TableCell
        Dim dBtn As Button
        Dim x As Label

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 1)   ' 編集
        dBtn = New Button
        dBtn.ID = buttonType.明細編集.ToString & "_" & Null2Int(rs("Tc_MemberId")).ToString & "_" & Null2Int(rs("Tc_SubId")).ToString
        dBtn.Text = "編集"
        AddHandler dBtn.Click, AddressOf ListDitailEditButton_Click
        tCell.Controls.Add(dBtn)
        tRow.Cells.Add(tCell)
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 2)      ' メンバー名
        x = New Label
        ' CInt converts the raw field here, while the button ID above goes through Null2Int. An
        ' exception from this conversion is caught by makeScheduleDitailList's Catch.
        x.Text = getMemberName(CInt(rs("Tc_MemberId")))
        Call getScheuleDetileStile(x, 2)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 3)      ' 作業区分
        x = New Label
        x.Text = getActDivName(CInt(rs("Tc_ActDiv")))
        Call getScheuleDetileStile(x, 3)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 4)      ' 備考
        x = New Label
        ' View cells pass "&nbsp" as the second argument where edit cells pass "", so an empty
        ' field still puts markup in the read-only cell.
        x.Text = Null2ZRS(rs("Tc_AtcText"), "&nbsp")
        Call getScheuleDetileStile(x, 4)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 5)      ' 数値欄
        x = New Label
        x.Text = Null2Cur(rs("Tc_ActDec"), "&nbsp")
        Call getScheuleDetileStile(x, 5)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Editable detail row, built from the current record. The delete and update buttons encode
    ''' member and sub id the same way as the view row. The input controls use fixed IDs ending in
    ''' "_1"/"_2", which the update handler reads back with FindControl. The cancel button's ID is
    ''' just the enum name, since its handler needs no key.
    ''' </summary>
    Private Sub makeScheduleDitailListEdit(ByRef tRow As TableRow, ByRef rs As SqlDataReader)
        Dim tCell As TableCell
        Dim dList As DropDownList
        Dim dBtn1 As Button
        Dim dBtn2 As Button
        Dim dTxt As TextBox

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 1)      ' 編集
        dBtn1 = New Button
        dBtn1.ID = buttonType.明細削除.ToString & "_" & Null2Int(rs("Tc_MemberId")).ToString & "_" & Null2Int(rs("Tc_SubId")).ToString
        dBtn1.Text = "削除"
        AddHandler dBtn1.Click, AddressOf ListDitailDeleteButton_Click
        ' When the browser's confirm dialog returns false, the click script cancels the postback,
        ' so the server handler only runs after confirmation.
        dBtn1.OnClientClick = "return confirm('この行の削除を行いますか？');"
        tCell.Controls.Add(dBtn1)
        tRow.Cells.Add(tCell)
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 2)      ' メンバー名
        dList = New DropDownList
        dList.ID = "lstDitailMember_1"
        ' The four-argument call passes the row's own account, schedule and member. The add row
        ' uses the three-argument form with no current member.
        getScheduleMemberName2CMB(dList, Null2Int(rs("Tc_ScheduleAccount")), Null2Int(rs("Tc_ScheduleId")), Null2Int(rs("Tc_MemberId")))
        Call getScheuleDetileStile(dList, 2)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 3)      ' 作業区分
        dList = New DropDownList
        dList.ID = "lstDitailAct_1"
        getActName2CMB(dList, Null2Int(rs("Tc_ActDiv")))
        Call getScheuleDetileStile(dList, 3)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 4)      ' 　内容
        dTxt = New TextBox
        dTxt.ID = "txtDitail_1"
        dTxt.Text = Null2ZRS(rs("Tc_AtcText"), "")
        Call getScheuleDetileStile(dTxt, 4)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 5)      '  数値欄
        dTxt = New TextBox
        dTxt.ID = "txtDitail_2"
        ' Null2Int here means a null Tc_ActDec shows as the integer conversion result in the text
        ' box. The view row uses Null2Cur for the same field.
        dTxt.Text = Null2Int(rs("Tc_ActDec"))
        ' The client script gets the element by its form path, so it depends on the ID staying
        ' "txtDitail_2".
        dTxt.Attributes.Add("onChange", "checkIntInput(document.form1.txtDitail_2)")
        Call getScheuleDetileStile(dTxt, 5)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 6)      ' 更新,キャンセル
        dBtn1 = New Button
        dBtn2 = New Button
        dBtn1.ID = buttonType.明細更新.ToString & "_" & Null2Int(rs("Tc_MemberId")).ToString & "_" & Null2Int(rs("Tc_SubId")).ToString
        dBtn1.Text = "更新"
        dBtn2.ID = buttonType.明細キャンセル.ToString
        dBtn2.Text = "ｷｬﾝｾﾙ"
        AddHandler dBtn1.Click, AddressOf ListDitailUpdateButton_Click
        AddHandler dBtn2.Click, AddressOf ListDitailCancelButton_Click
        tCell.Controls.Add(dBtn1)
        tCell.Controls.Add(dBtn2)
        tRow.Cells.Add(tCell)
        dBtn1 = Nothing
        dBtn2 = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Blank add row for the detail table. It is used only when no record is in edit mode, because
    ''' it shares IDs with the edit row. The first cell holds an empty label instead of a button.
    ''' The last cell holds the add button, which posts to ListDitailNewButton_Click.
    ''' </summary>
    Private Sub makeScheduleDitailListNew(ByRef tRow As TableRow)
        Dim tCell As TableCell
        Dim dList As DropDownList
        Dim dBtn As Button
        Dim x As Label
        Dim dTxt As TextBox
        Dim memberId As Integer

        ' 追加の新規行

        tCell = New TableCell
        x = New Label
        Call getScheuleDetailTdStyle(tCell, 1)      ' 編集
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 2)      ' メンバー名
        dList = New DropDownList
        dList.ID = "lstDitailMember_1"
        ' Account and schedule come from ViewState here, because there is no record to take them
        ' from.
        Call getScheduleMemberName2CMB(dList, Null2Int(ViewState("account").ToString), Null2Int(ViewState("scheduleId").ToString))
        Call getScheuleDetileStile(dList, 2)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 3)      ' 作業区分
        dList = New DropDownList
        dList.ID = "lstDitailAct_1"
        Call getActName2CMB(dList)
        Call getScheuleDetileStile(dList, 3)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 4)      ' 　内容
        dTxt = New TextBox
        dTxt.ID = "txtDitail_1"
        dTxt.Text = ""
        Call getScheuleDetileStile(dTxt, 4)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 5)      '  数値欄
        dTxt = New TextBox
        dTxt.ID = "txtDitail_2"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkIntInput(document.form1.txtDitail_2)")
        Call getScheuleDetileStile(dTxt, 5)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleDetailTdStyle(tCell, 6)      ' 追加
        dBtn = New Button
        dBtn.ID = buttonType.明細追加.ToString
        dBtn.Text = "追加"
        AddHandler dBtn.Click, AddressOf ListDitailNewButton_Click
        tCell.Controls.Add(dBtn)
        tRow.Cells.Add(tCell)
        dBtn = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Builds the member time table from Tb_ScheduleMember, ordered by the first start time and
    ''' then member id. The row whose Tb_MemberId equals ViewState("memberId") becomes editable. If
    ''' none matches, a blank add row is appended. The edit row and add row share control IDs such
    ''' as "lstListMember_1" and "txtListTF_1", and ListUpdateButton_Click and ListNewButton_Click
    ''' read those IDs back. Example: after ListEditButton_Click stores "7", member 7's row renders
    ''' with text boxes and the other rows as labels.
    ''' </summary>
    Private Sub makeScheduleList()
        Dim memberid As Integer = 0
        Dim sDelMemberid As String = ""
        Dim delMember As Integer = 0
        Try
            Dim rs As SqlDataReader
            Dim cmd As SqlCommand
            Dim cn As SqlConnection
            Dim sSel As String
            Dim mode As Integer
            Dim flg As Boolean
            Dim idx As Integer
            Dim tRow As TableRow

            sSel = ""
            sSel = "SELECT * FROM Tb_ScheduleMember " & _
                   " Where Tb_ScheduleId = " & ViewState("scheduleId").ToString & _
                   " And Tb_ScheduleAccount = " & ViewState("account").ToString & _
                   " Order by Tb_TiemFrom1,Tb_memberId "
            cn = New SqlConnection
            cn.ConnectionString = ConnectionString
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sSel
            rs = cmd.ExecuteReader()
            mode = Null2Int(ViewState("mode"))
            memberid = Null2Int(ViewState("memberId"))

            flg = True
            idx = 0
            ' Cleared before each build because Load and the Click handler both call this method
            ' in one postback.
            tblSchedule.Rows.Clear()
            tRow = New TableRow
            Call makeScheduleListTitle(tRow)
            tblSchedule.Rows.Add(tRow)
            tRow = Nothing
            Do While (rs.Read())
                idx = idx + 1
                tRow = New TableRow
                If Null2Int(rs("Tb_MemberId")) = memberid Then
                    Call makeScheduleListEdit(tRow, rs)
                    flg = False
                Else
                    Call makeScheduleListView(tRow, rs)
                End If
                tblSchedule.Rows.Add(tRow)
                tRow = Nothing
            Loop
            ' In a single-line If, every statement after Then, separated by colons, is
            ' conditional. So the row is created and added only when flg is True.
            If flg Then tRow = New TableRow : makeScheduleListNew(tRow) : tblSchedule.Rows.Add(tRow)
            cmd.Dispose()
            cn.Close()
            cn.Dispose()


        Catch ex As Exception
            ' Unlike the detail builder, this message passes the raw exception text. JMsgBox still
            ' strips apostrophes itself.
            JMsgBox("予定リスト作成中にエラーが発生しました。" & vbCrLf & _
                ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Editable member row. The delete, update and cancel buttons all carry the member id in their
    ''' IDs, for example "リスト更新_7". The seven text boxes hold three start/end time pairs and a memo.
    ''' The update handler locates them by their fixed IDs.
    ''' </summary>
    Private Sub makeScheduleListEdit(ByRef tRow As TableRow, ByRef rs As SqlDataReader)
        Dim tCell As TableCell
        Dim dList As DropDownList
        Dim dBtn1 As Button
        Dim dBtn2 As Button
        Dim dTxt As TextBox

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 1)
        dBtn1 = New Button
        dBtn1.ID = buttonType.リスト削除.ToString & "_" & Null2Int(rs("Tb_memberId")).ToString
        dBtn1.Text = "削除"
        AddHandler dBtn1.Click, AddressOf ListDeleteButton_Click
        dBtn1.OnClientClick = "return confirm('この行の削除を行いますか？');"
        tCell.Controls.Add(dBtn1)
        tRow.Cells.Add(tCell)
        tCell = Nothing
        dBtn1 = Nothing

        ' メンバー名
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 2)
        dList = New DropDownList
        dList.ID = "lstListMember_1"
        ' The member dropdown starts on this row's member. Choosing another member and pressing
        ' update rewrites Tb_memberId on this row.
        Call getMemberName2CMB(dList, Null2Int(rs("Tb_MemberId")))
        Call getScheuleStile(dList, 2)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        ' Tb_TiemFrom1
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 3)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_1"
        ' Edit cells pass an empty string as the last argument to Null2Time, and the view row
        ' passes "&nbsp". MaxLength 5, set in getScheuleStile, limits each box to five characters.
        dTxt.Text = Null2Time(rs("Tb_TiemFrom1"), "", "")
        Call getScheuleStile(dTxt, 3)
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_1)")
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        '  Tb_TimeTo1
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 4)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_1"
        dTxt.Text = Null2Time(rs("Tb_TimeTo1"), "", "")
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_1)")
        Call getScheuleStile(dTxt, 4)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        ' Tb_TiemFrom2
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 5)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_2"
        dTxt.Text = Null2Time(rs("Tb_TiemFrom2"), "", "")
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_2)")
        Call getScheuleStile(dTxt, 5)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        '  Tb_TimeTo2
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 6)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_2"
        dTxt.Text = Null2Time(rs("Tb_TimeTo2"), "", "")
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_2)")
        Call getScheuleStile(dTxt, 6)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        ' Tb_TiemFrom3
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 7)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_3"
        dTxt.Text = Null2Time(rs("Tb_TiemFrom3"), "", "")
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_3)")
        Call getScheuleStile(dTxt, 7)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        '  Tb_TimeTo3
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 8)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_3"
        dTxt.Text = Null2Time(rs("Tb_TimeTo3"), "", "")
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_3)")
        Call getScheuleStile(dTxt, 8)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        ' 備考
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 9)
        dTxt = New TextBox
        dTxt.ID = "txtListMemo_1"
        dTxt.Text = Null2ZRS(rs("Tb_Memo"), "")
        Call getScheuleStile(dTxt, 9)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing
        ' 更新,キャンセル
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 10)
        dBtn1 = New Button
        dBtn2 = New Button
        dBtn1.ID = buttonType.リスト更新.ToString & "_" & Null2Int(rs("Tb_memberId")).ToString
        dBtn1.Text = "更新"
        dBtn2.ID = buttonType.リストキャンセル.ToString & "_" & Null2Int(rs("Tb_memberId")).ToString
        dBtn2.Text = "ｷｬﾝｾﾙ"
        AddHandler dBtn1.Click, AddressOf ListUpdateButton_Click
        AddHandler dBtn2.Click, AddressOf ListCancelButton_Click
        tCell.Controls.Add(dBtn1)
        tCell.Controls.Add(dBtn2)
        tRow.Cells.Add(tCell)
        dBtn1 = Nothing
        dBtn2 = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Header row for the member table: ten cells. They follow the data column order of button,
    ''' member, three start/end pairs, memo and action. The first cell has no label. Each label is
    ''' centred after getScheuleStile has set its other styles.
    ''' </summary>
    Private Sub makeScheduleListTitle(ByVal tRow)
        Dim tCell As TableCell
        Dim x As Label

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 1)   ' "No.
        tRow.Cells.Add(tCell)

        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 2)   ' "メンバー名
        x = New Label
        x.Text = "メンバー名"
        Call getScheuleStile(x, 2)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 3)   ' 開始
        x = New Label
        x.Text = "開始"
        Call getScheuleStile(x, 3)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 4)   ' 終了
        x = New Label
        x.Text = "終了"
        Call getScheuleStile(x, 4)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 5)   ' 開始
        x = New Label
        x.Text = "開始"
        Call getScheuleStile(x, 5)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 6)   ' 終了
        x = New Label
        x.Text = "終了"
        Call getScheuleStile(x, 6)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 7)   ' 開始
        x = New Label
        x.Text = "開始"
        Call getScheuleStile(x, 7)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 8)   ' 終了
        x = New Label
        x.Text = "終了"
        Call getScheuleStile(x, 8)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 9)   ' 備考
        x = New Label
        x.Text = "備考"
        Call getScheuleStile(x, 9)
        x.Style("text-align") = "Center"
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTHStyle(tCell, 10)   ' 修正欄
        x = New Label
        x.Text = ""
        Call getScheuleStile(x, 10)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

    End Sub

    ''' <summary>
    ''' Blank add row for the member table. It appears only when no member row is being edited, and
    ''' it reuses the edit row's control IDs so ListNewButton_Click can read the inputs. The first
    ''' cell is left empty.
    ''' </summary>
    Private Sub makeScheduleListNew(ByRef tRow As TableRow)
        Dim tCell As TableCell
        Dim dList As DropDownList
        Dim dBtn As Button
        Dim dTxt As TextBox


        ' 追加の新規行
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 1)
        tRow.Cells.Add(tCell)
        tCell = Nothing

        ' メンバー名
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 2)
        dList = New DropDownList
        dList.ID = "lstListMember_1"
        Call getMemberName2CMB(dList)
        tCell.Controls.Add(dList)
        tRow.Cells.Add(tCell)
        dList = Nothing
        tCell = Nothing

        ' Tb_TiemFrom1
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 3)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_1"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_1)")
        Call getScheuleStile(dTxt, 3)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        '  Tb_TimeTo1
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 4)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_1"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_1)")
        Call getScheuleStile(dTxt, 4)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        ' Tb_TiemFrom2
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 5)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_2"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_2)")
        Call getScheuleStile(dTxt, 5)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        '  Tb_TimeTo2
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 6)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_2"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_2)")
        Call getScheuleStile(dTxt, 6)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        ' Tb_TiemFrom3
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 7)
        dTxt = New TextBox
        dTxt.ID = "txtListTF_3"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTF_3)")
        Call getScheuleStile(dTxt, 7)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        '  Tb_TimeTo3
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 8)
        dTxt = New TextBox
        dTxt.ID = "txtListTT_3"
        dTxt.Text = ""
        dTxt.Attributes.Add("onChange", "checkTimeInput(document.form1.txtListTT_3)")
        Call getScheuleStile(dTxt, 8)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        ' 備考
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 9)
        dTxt = New TextBox
        dTxt.ID = "txtListMemo_1"
        dTxt.Text = ""
        Call getScheuleStile(dTxt, 9)
        tCell.Controls.Add(dTxt)
        tRow.Cells.Add(tCell)
        dTxt = Nothing
        tCell = Nothing

        ' 追加
        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 10)
        dBtn = New Button
        ' The enum is assigned without ToString. Converting an enum to String this way gives its
        ' numeric value, so this ID is "5", not the member name. ListNewButton_Click does not read
        ' the ID.
        dBtn.ID = buttonType.リスト追加
        dBtn.Text = "追加"
        AddHandler dBtn.Click, AddressOf ListNewButton_Click
        tCell.Controls.Add(dBtn)
        tRow.Cells.Add(tCell)
        dBtn = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Read-only member row. Its edit button ID, for example "リスト編集_7", is split by
    ''' ListEditButton_Click to choose the edit row. The last cell holds a fixed "___" label where
    ''' edit rows hold the update and cancel buttons.
    ''' </summary>
    Private Sub makeScheduleListView(ByRef tRow As TableRow, ByRef rs As SqlDataReader)
        Dim tCell As TableCell
        Dim dBtn As Button
        Dim x As Label

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 1)
        dBtn = New Button
        dBtn.ID = buttonType.リスト編集.ToString & "_" & Null2Int(rs("Tb_memberId")).ToString
        dBtn.Text = "編集"
        AddHandler dBtn.Click, AddressOf ListEditButton_Click
        tCell.Controls.Add(dBtn)
        tRow.Cells.Add(tCell)
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 2)
        x = New Label
        x.Text = getMemberName(CInt(rs("Tb_MemberId")))
        Call getScheuleStile(x, 2)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 3)
        x = New Label
        x.Text = Null2Time(rs("Tb_TiemFrom1"), "", "&nbsp")
        Call getScheuleStile(x, 3)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 4)
        x = New Label
        x.Text = Null2Time(rs("Tb_TimeTo1"), "", "&nbsp")
        Call getScheuleStile(x, 4)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 5)
        x = New Label
        x.Text = Null2Time(rs("Tb_TiemFrom2"), "", "&nbsp")
        Call getScheuleStile(x, 5)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 6)
        x = New Label
        x.Text = Null2Time(rs("Tb_TimeTo2"), "", "&nbsp")
        Call getScheuleStile(x, 6)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 7)
        x = New Label
        x.Text = Null2Time(rs("Tb_TiemFrom3"), "", "&nbsp")
        Call getScheuleStile(x, 7)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 8)
        x = New Label
        x.Text = Null2Time(rs("Tb_TimeTo3"), "", "&nbsp")
        Call getScheuleStile(x, 8)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 9)
        x = New Label
        x.Text = Null2ZRS(rs("Tb_Memo"), "&nbsp")
        Call getScheuleStile(x, 9)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing

        tCell = New TableCell
        Call getScheuleTdStyle(tCell, 10)
        x = New Label

        x.Text = "___"
        Call getScheuleStile(x, 10)
        tCell.Controls.Add(x)
        tRow.Cells.Add(tCell)
        x = Nothing
        tCell = Nothing
    End Sub

    ''' <summary>
    ''' Header cell style for the member table. Width comes from getScheuleTdWidth, and cells other
    ''' than 1 and 10 (the two button columns) get a light gray background. Example: idx 3 gives a
    ''' centred, 30 px, gray cell.
    ''' </summary>
    Private Sub getScheuleTHStyle(ByRef tCell As TableCell, ByRef idx As Integer)
        tCell.HorizontalAlign = HorizontalAlign.Center
        tCell.Wrap = False
        tCell.Width = Unit.Pixel(getScheuleTdWidth(idx))
        tCell.BorderStyle = BorderStyle.Solid
        tCell.BorderWidth = Unit.Pixel(0)
        tCell.BorderColor = System.Drawing.Color.Aqua
        If idx <> 1 And idx <> 10 Then
            tCell.BackColor = System.Drawing.Color.LightGray
            tCell.HorizontalAlign = HorizontalAlign.Center
        End If
    End Sub

    ''' <summary>
    ''' Body cell style for the member table. It is left-aligned with no background colour, and its
    ''' width comes from the same table as the header, so columns line up.
    ''' </summary>
    Private Sub getScheuleTdStyle(ByRef tCell As TableCell, ByRef idx As Integer)
        tCell.HorizontalAlign = HorizontalAlign.Left
        tCell.Wrap = False
        tCell.Width = Unit.Pixel(getScheuleTdWidth(idx))
        tCell.BorderStyle = BorderStyle.Solid
        tCell.BorderWidth = Unit.Pixel(0)
        tCell.BorderColor = System.Drawing.Color.Aqua
    End Sub

    ' セルの 幅
    Private Function getScheuleTdWidth(ByRef idx As Integer) As Integer
        ' Column widths in pixels for the ten member-table columns. All six time columns share 30.
        ' Any index outside 1-10 falls to 1 px.
        Select Case idx
            Case 1
                Return 16   ' 更新ボタン
            Case 2
                Return 95   ' メンバー
            Case 3, 4, 5, 6, 7, 8
                Return 30   ' 開始,終了
            Case 9
                Return 250   ' 備考
            Case 10
                Return 154   ' 修正欄
            Case Else
                Return 1
        End Select
    End Function

    Private Sub getScheuleDetailTdStyle(ByRef tCell As TableCell, ByRef idx As Integer)
        tCell.HorizontalAlign = HorizontalAlign.Left
        tCell.Wrap = False
        tCell.Width = Unit.Pixel(getScheuleDetailTdWidth(idx))
        tCell.BorderStyle = BorderStyle.Solid
        tCell.BorderWidth = Unit.Pixel(0)
        tCell.BorderColor = System.Drawing.Color.Aqua
    End Sub

    Private Sub getScheuleDetailTHStyle(ByRef tCell As TableCell, ByRef idx As Integer)
        tCell.HorizontalAlign = HorizontalAlign.Center
        tCell.Wrap = False
        tCell.Width = Unit.Pixel(getScheuleDetailTdWidth(idx))
        tCell.BorderStyle = BorderStyle.Solid
        tCell.BorderWidth = Unit.Pixel(0)
        tCell.BorderColor = System.Drawing.Color.Aqua
        If idx = 1 Or idx = 6 Then
            tCell.BackColor = System.Drawing.Color.White
        Else
            tCell.BackColor = System.Drawing.Color.LightGray
        End If

    End Sub

    ''' <summary>
    ''' Both branches set 95 px, so every dropdown in the member table has the same width whatever
    ''' the index.
    ''' </summary>
    Private Sub getScheuleStile(ByRef d As DropDownList, ByRef idx As Integer)
        Select Case idx
            Case 2
                d.Width = Unit.Pixel(95)
            Case Else
                d.Width = Unit.Pixel(95)
        End Select
    End Sub

    ''' <summary>
    ''' Text box style for the member table, by column index. Time columns 3-8 get MaxLength 5,
    ''' which fits text such as "09:30". The memo column allows 25 characters.
    ''' </summary>
    Private Sub getScheuleStile(ByRef s As TextBox, ByRef idx As Integer)
        With s
            Select Case idx
                Case 1
                    .Style("text-align") = "left"
                    .Style("font-size") = "x-small"
                    .Width = Unit.Pixel(16)
                Case 2
                    .Style("text-align") = "left"
                    .Style("font-size") = "x-small"
                    .Width = Unit.Pixel(95)
                Case 3, 4, 5, 6, 7, 8
                    .Style("text-align") = "left"
                    .Style("font-size") = "x-small"
                    .MaxLength = 5
                    .Width = Unit.Pixel(34)   ' 開始,終了
                Case 9
                    .Style("text-align") = "left"
                    .Style("font-size") = "x-small"
                    .MaxLength = 25
                    .Width = Unit.Pixel(250)
                Case 10
                    .Style("text-align") = "left"
                    .Style("font-size") = "x-small"
                    .Width = Unit.Pixel(154)
                Case Else
                    .Style("text-align") = "leftt"
                    .Style("font-size") = "x-small"
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Label style for the member table. Widths roughly follow the column widths, with 35 px for
    ''' time labels against 30 px cells. The header also passes index 10, which gets 154 px.
    ''' </summary>
    Private Sub getScheuleStile(ByRef s As Label, ByRef idx As Integer)

        Select Case idx
            Case 1
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(16)
            Case 2
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(95)
            Case 3
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Style("Columns") = "2"
                s.Width = Unit.Pixel(35)   ' 開始
            Case 4, 5, 6, 7, 8
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(35)   ' 開始,終了
            Case 9
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(250)
            Case 10
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(154)
            Case Else
                s.Style("text-align") = "leftt"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
        End Select
    End Sub

    ' セルの 幅
    Private Function getScheuleDetailTdWidth(ByRef idx As Integer) As Integer
        ' Column widths for the six detail-table columns. Column 6 is the action column that only
        ' edit and add rows have. Other indices fall to 1 px.
        Select Case idx
            Case 1
                Return 16   ' 編集ボタン
            Case 2
                Return 95   ' メンバー
            Case 3
                Return 100 '作業区分
            Case 4
                Return 200 ' 内容
            Case 5
                Return 100   ' 数量
            Case 6
                Return 150 ' 修正欄
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Dropdown width for the detail table. Only columns 2 (member) and 3 (action type) hold
    ''' dropdowns in practice. Other indices fall to 50 px.
    ''' </summary>
    Private Sub getScheuleDetileStile(ByRef d As DropDownList, ByRef idx As Integer)
        Select Case idx
            Case 1
                d.Width = Unit.Pixel(16)
            Case 2
                d.Width = Unit.Pixel(95)
            Case 3
                d.Width = Unit.Pixel(100)
            Case Else
                d.Width = Unit.Pixel(50)
        End Select
    End Sub

    ''' <summary>
    ''' Centred header label style for the detail table. Widths match getScheuleDetailTdWidth for
    ''' columns 1-6.
    ''' </summary>
    Private Sub getScheuleDetileTitleStile(ByRef s As Label, ByRef idx As Integer)
        Select Case idx
            Case 1
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(16)
            Case 2
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(95)
            Case 3
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
            Case 4
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(200)
            Case 5
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
            Case 6
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(150)
            Case Else
                s.Style("text-align") = "Center"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(50)
        End Select
    End Sub

    ''' <summary>
    ''' Text box style for detail inputs. The content box (4) allows 120 characters, and the numeric
    ''' box (5) is right-aligned and allows 30.
    ''' </summary>
    Private Sub getScheuleDetileStile(ByRef s As TextBox, ByRef idx As Integer)
        Select Case idx
            Case 1
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(16)
            Case 2
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(95)
            Case 3
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
            Case 4
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.MaxLength = 120
                s.Width = Unit.Pixel(200)
            Case 5
                s.Style("text-align") = "right"
                s.Style("font-size") = "x-small"
                s.MaxLength = 30
                s.Width = Unit.Pixel(100)
            Case 6
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(150)
            Case Else
                s.Style("text-align") = "leftt"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(50)
        End Select
    End Sub

    ''' <summary>
    ''' Label style for read-only detail cells. Column 5 is right-aligned so numbers line up,
    ''' matching the numeric text box in edit rows.
    ''' </summary>
    Private Sub getScheuleDetileStile(ByRef s As Label, ByRef idx As Integer)
        Select Case idx
            Case 1
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(16)
            Case 2
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(95)
            Case 3
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
            Case 4
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(200)
            Case 5
                s.Style("text-align") = "right"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(100)
            Case 6
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(150)
            Case Else
                s.Style("text-align") = "left"
                s.Style("font-size") = "x-small"
                s.Width = Unit.Pixel(50)
        End Select
    End Sub
    ''' <summary>
    ''' Refreshes the subtitle label from Ma_Task when the task selection changes. The IsNumeric
    ''' check keeps the value placed in the lookup criteria numeric, and a non-numeric selection
    ''' just blanks the label.
    ''' </summary>
    Protected Sub lstTask_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTask.SelectedIndexChanged
        If IsNumeric(lstTask.SelectedValue) Then
            lblTaskSubTitle.Text = Null2ZRS(DLookUp("Ma_SubTitle", _
                                               "Ma_Task", _
                                               "Ma_Id = " & lstTask.SelectedValue.ToString))
        Else
            lblTaskSubTitle.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Deletes the whole schedule: the header row, its member rows and its detail rows, passed
    ''' together as one array to ExecuteSQL. A zero account or id skips the deletes with Exit Try.
    ''' </summary>
    Protected Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Dim msg As String
        Dim flg As Boolean
        Dim account As Integer
        Dim scheduleId As Integer

        Try
            account = Null2Int(ViewState("account").ToString)
            scheduleId = Null2Int(ViewState("scheduleId").ToString)
            If (account = 0 Or scheduleId = 0) Then
                Exit Try
            End If
            Dim sSQL(2) As String
            Dim sSQL0, sSQL1, sSQL2 As String

            sSQL0 = "Delete From Ta_Schedule " & _
                    "Where Ta_Account =" & account.ToString & _
                    " And Ta_Id =" & scheduleId.ToString
            sSQL1 = "Delete From Tb_ScheduleMember " & _
                    "Where Tb_ScheduleAccount =" & account.ToString & _
                    " And Tb_ScheduleId =" & scheduleId.ToString
            sSQL2 = "Delete  From Tc_ScheduleDetail " & _
                    "Where Tc_ScheduleAccount =" & account.ToString & _
                    " And Tc_ScheduleId =" & scheduleId.ToString
            sSQL(0) = sSQL0
            sSQL(1) = sSQL1
            sSQL(2) = sSQL2

            ' On success, Server.Transfer ends the current response by throwing
            ' ThreadAbortException. The Finally block still runs, but the rebuild calls below only
            ' run when the delete was skipped or ExecuteSQL returned False.
            flg = ExecuteSQL(sSQL, "")
            If flg Then
                Server.Transfer("schedule_list.aspx")
            End If
        Finally
            ViewState("memberId") = "0"
        End Try
        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Puts a member row into edit mode. Example: sender ID "リスト編集_7" splits to {"リスト編集","7"}, so
    ''' memberId becomes "7" and the rebuild shows member 7 as editable. An ID without a second part
    ''' throws IndexOutOfRange, the Catch resets to "0", and the table returns to the add row.
    ''' </summary>
    Protected Sub ListEditButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            ident = Split(CType(sender, Button).ID, "_")
            If (IsNumeric(ident(1))) Then
                ViewState("memberId") = ident(1).ToString
            Else
                ViewState("memberId") = "0"
            End If
        Catch ex As Exception
            ViewState("memberId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Deletes one member and that member's detail rows for this schedule, but only when the
    ''' schedule has more than one member row. The count query decides. Example: with 1 row, rs(0)
    ''' is 1 and the message is shown instead. In every path the Finally leaves no row in edit mode
    ''' before the rebuild.
    ''' </summary>
    Protected Sub ListDeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer

            Try
                ident = Split(CType(sender, Button).ID, "_")
                If (IsNumeric(ident(1))) Then
                    memberId = Null2Int(ident(1))
                    account = Null2Int(ViewState("account").ToString)
                    scheduleId = Null2Int(ViewState("scheduleId").ToString)

                    ' Exit Try here leaves only the inner Try. Control skips to the outer Finally,
                    ' and no connection has been opened yet.
                    If (memberId = 0 Or account = 0 Or scheduleId = 0) Then
                        Exit Try
                    End If

                    Dim sSel As String
                    Dim cmd As SqlCommand
                    Dim cn As SqlConnection
                    Dim rs As SqlDataReader

                    sSel = "SELECT  Count(Tb_ScheduleId) as Tb_ScheduleId FROM Tb_ScheduleMember " & _
                           " Where Tb_ScheduleId = " & ViewState("scheduleId").ToString & _
                           " And Tb_ScheduleAccount = " & ViewState("account").ToString
                    cn = New SqlConnection
                    cn.ConnectionString = ConnectionString
                    cn.Open()
                    cmd = New SqlCommand
                    cmd.Connection = cn
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = sSel
                    rs = cmd.ExecuteReader()
                    If rs.Read Then
                        ' The count column is aliased as Tb_ScheduleId, so rs(0) is the number of
                        ' member rows, not an id.
                        If rs(0) > 1 Then
                            Dim sSQL(1) As String
                            Dim sSQL0, sSQL1 As String

                            sSQL0 = "Delete From Tb_ScheduleMember " & _
                                    "Where Tb_ScheduleAccount =" & account.ToString & _
                                    " And Tb_ScheduleId =" & scheduleId.ToString & _
                                    " And Tb_MemberId = " & memberId.ToString
                            sSQL1 = "Delete  From Tc_ScheduleDetail " & _
                                    "Where Tc_ScheduleAccount =" & account.ToString & _
                                    " And Tc_ScheduleId =" & scheduleId.ToString & _
                                    " And Tc_MemberId = " & memberId.ToString
                            sSQL(0) = sSQL0
                            sSQL(1) = sSQL1

                            Call ExecuteSQL(sSQL, "")
                        Else
                            JMsgBox("予定表にはメンバーデータが一行以上必要です。")
                        End If
                    Else
                        JMsgBox("予定表にはメンバーデータが一行以上必要です。")
                    End If
                    cmd.Dispose()
                    cn.Close()
                    cn.Dispose()
                End If
            Catch ex As Exception
                JMsgBox("データ削除中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
            End Try
        Finally
            ViewState("memberId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Leaves member edit mode without saving by resetting the key and rebuilding, which brings
    ''' back the add row.
    ''' </summary>
    Protected Sub ListCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ViewState("memberId") = "0"

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Saves the member row being edited. The WHERE clause uses the member id from the button ID,
    ''' and the SET clause takes the member from the dropdown, so the row's member can change.
    ''' Example: button "リスト更新_7" with 9 selected moves that row from member 7 to member 9. Each
    ''' time text is passed with the schedule date as "yyyy/MM/dd" to str2sqlDate, so nothing is
    ''' written unless txtDate holds a valid date.
    ''' </summary>
    Protected Sub ListUpdateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer

            Try
                ident = Split(CType(sender, Button).ID, "_")
                If (IsNumeric(ident(1))) Then
                    memberId = Null2Int(ident(1))
                    account = Null2Int(Request.QueryString("account").ToString)
                    scheduleId = Null2Int(Request.QueryString("id").ToString)

                    If (memberId = 0 Or account = 0 Or scheduleId = 0) Then
                        Exit Try
                    End If

                    If IsDate(txtDate.Text) Then
                        Dim sDate As Date = CDate(txtDate.Text)
                        ' update Schedule Data
                        Dim dLsit As DropDownList
                        Dim dTxt As TextBox
                        Dim sSQL0 As String

                        ' FindControl can see these inputs because Load rebuilt the edit row with
                        ' the same IDs before this handler ran, and it still holds the posted
                        ' values.
                        sSQL0 = "Update Tb_ScheduleMember " & _
                                "Set  Tb_memberId = " & _
                                   Null2Int(CType(FindControl("lstListMember_1"), DropDownList).SelectedValue).ToString & _
                                   ", Tb_TiemFrom1 = " & _
                                   str2sqlDate(CType(FindControl("txtListTF_1"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_TimeTo1 = " & _
                                   str2sqlDate(CType(FindControl("txtListTT_1"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_TiemFrom2 = " & _
                                   str2sqlDate(CType(FindControl("txtListTF_2"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_TimeTo2 = " & _
                                   str2sqlDate(CType(FindControl("txtListTT_2"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_TiemFrom3 =" & _
                                   str2sqlDate(CType(FindControl("txtListTF_3"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_TimeTo3 =" & _
                                   str2sqlDate(CType(FindControl("txtListTT_3"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & _
                                   ", Tb_Memo = " & _
                                   str2sqlStr(CType(FindControl("txtListMemo_1"), TextBox).Text)

                        sSQL0 = sSQL0 & " Where Tb_ScheduleAccount = " & account.ToString & _
                                  " And Tb_ScheduleId =" & scheduleId.ToString & _
                                  " And Tb_MemberId = " & memberId.ToString
                        Call ExecuteSQL(sSQL0, "")
                    Else
                        JMsgBox("スケジュールデータのアップデート中にエラーが発生しました。" & vbCrLf _
                              & "スケジュールの日付を入力して下さい。")
                    End If
                End If
            Catch ex As Exception
                JMsgBox("スケジュールデータのアップデート中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
            End Try
        Finally
            ' Whether the update worked, was skipped or failed, the row leaves edit mode and the
            ' tables are rebuilt from the database.
            ViewState("memberId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Inserts a member row from the add row's inputs, with the times combined with the schedule
    ''' date as in the update. Only account and schedule id are checked for zero here. The member
    ''' comes from the dropdown through Null2Int. A missing or invalid date shows a message and
    ''' inserts nothing.
    ''' </summary>
    Protected Sub ListNewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer

            Try
                account = Null2Int(Request.QueryString("account").ToString)
                scheduleId = Null2Int(Request.QueryString("id").ToString)
                memberId = Null2Int(CType(FindControl("lstListMember_1"), DropDownList).SelectedValue)

                If (account = 0 Or scheduleId = 0) Then
                    Exit Try
                End If


                If IsDate(txtDate.Text) Then
                    Dim sDate As Date = CDate(txtDate.Text)
                    ' update Schedule Data
                    Dim dLsit As DropDownList
                    Dim dTxt As TextBox
                    Dim sSQL0 As String


                    sSQL0 = "Insert into Tb_ScheduleMember " & _
                             "(Tb_ScheduleAccount, Tb_ScheduleId, Tb_memberId , Tb_TiemFrom1, Tb_TimeTo1, Tb_TiemFrom2, Tb_TimeTo2, Tb_TiemFrom3, Tb_TimeTo3, Tb_Memo) " & _
                             " Values (" & _
                             account.ToString & ", " & _
                             scheduleId.ToString & ", " & _
                             memberId.ToString & ", " & _
                             str2sqlDate(CType(FindControl("txtListTF_1"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlDate(CType(FindControl("txtListTT_1"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlDate(CType(FindControl("txtListTF_2"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlDate(CType(FindControl("txtListTT_2"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlDate(CType(FindControl("txtListTF_3"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlDate(CType(FindControl("txtListTT_3"), TextBox).Text, sDate.ToString("yyyy/MM/dd")) & ", " & _
                             str2sqlStr(CType(FindControl("txtListMemo_1"), TextBox).Text) & _
                             ")"
                    If ExecuteSQL(sSQL0, "") Then
                        ViewState("memberId") = 0
                    End If
                Else
                    JMsgBox("スケジュールデータのインサート中にエラーが発生しました。" & vbCrLf _
                          & "スケジュールの日付を入力して下さい。")
                    ViewState("memberId") = "0"
                End If
            Catch ex As Exception
                JMsgBox("スケジュールデータのインサート中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
                ViewState("memberId") = "0"
            End Try
        Finally
            ' The Finally sets memberId to "0" in every path, so it overrides the assignments
            ' above. After the rebuild no row matches and the add row is shown again.
            ViewState("memberId") = "0"
        End Try
        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Puts a detail row into edit mode. Example: "明細編集_5_3" stores listmemberId "5" and listSubId
    ''' "3". makeScheduleDitailList then edits the record with member 5 and sub 3. If the ID has no
    ''' third part, the index error is caught and both keys go back to "0".
    ''' </summary>
    Protected Sub ListDitailEditButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            ident = Split(CType(sender, Button).ID, "_")
            If (IsNumeric(ident(1))) Then

                ViewState("listmemberId") = ident(1).ToString
                ViewState("listSubId") = ident(2).ToString
            Else
                ViewState("listmemberId") = "0"
                ViewState("listSubId") = "0"
            End If
        Catch ex As Exception
            ViewState("listmemberId") = "0"
            ViewState("listSubId") = "0"
        End Try
        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Adds a detail record. The sub id comes from getTcSubId for this account and schedule. A
    ''' return of -1, a zero member, account or schedule id skips the insert. The action type, text
    ''' and number are read from the add row's controls, converted with Null2Int, str2sqlStr and
    ''' str2sqlInt.
    ''' </summary>
    Protected Sub ListDitailNewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer
            Dim subId As Integer

            Try
                account = Null2Int(Request.QueryString("account").ToString)
                scheduleId = Null2Int(Request.QueryString("id").ToString)
                subId = getTcSubId(account, scheduleId)
                memberId = Null2Int(CType(FindControl("lstDitailMember_1"), DropDownList).SelectedValue)

                If (memberId = 0 Or account = 0 Or scheduleId = 0 Or subId = -1) Then
                    Exit Try
                End If

                ' Insert Schedule Data
                Dim dBtn As Button
                Dim dLsit As DropDownList
                Dim dTxt As TextBox
                Dim sSQL0 As String

                sSQL0 = "Insert into Tc_ScheduleDetail " & _
                        "(Tc_ScheduleAccount,Tc_ScheduleId,Tc_SubId,Tc_MemberId ,Tc_ActDiv,Tc_AtcText,Tc_ActDec) " & _
                        " Values (" & _
                        account.ToString & ", " & _
                        scheduleId.ToString & ", " & _
                        subId.ToString & ",  " & _
                        memberId.ToString & ", " & _
                        Null2Int(CType(FindControl("lstDitailAct_1"), DropDownList).SelectedValue) & ", " & _
                        str2sqlStr(CType(FindControl("txtDitail_1"), TextBox).Text) & ", " & _
                        str2sqlInt(CType(FindControl("txtDitail_2"), TextBox).Text) & _
                        ")"
                Call ExecuteSQL(sSQL0, "")
            Catch ex As Exception
                JMsgBox("スケジュール明細データのインサート中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
            End Try
        Finally
            ViewState("listmemberId") = "0"
            ViewState("listSubId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Deletes one detail record after the browser confirmation. The member id from the button must
    ''' be non-zero, but the WHERE clause matches on account, schedule and sub id only. So the sub
    ''' id alone picks the record within the schedule.
    ''' </summary>
    Protected Sub ListDitailDeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer
            Dim subId As Integer

            Try
                ident = Split(CType(sender, Button).ID, "_")
                If (IsNumeric(ident(1))) Then
                    memberId = Null2Int(ident(1))
                    account = Null2Int(Request.QueryString("account").ToString)
                    scheduleId = Null2Int(Request.QueryString("id").ToString)
                    subId = Null2Int(ident(2))

                    If (memberId = 0 Or account = 0 Or scheduleId = 0) Then
                        Exit Try
                    End If

                    Dim sSQL0 As String

                    sSQL0 = "Delete From Tc_ScheduleDetail " & _
                            "Where Tc_ScheduleAccount =" & account.ToString & _
                            " And Tc_ScheduleId =" & scheduleId.ToString & _
                            " And Tc_SubId =" & subId.ToString
                    Call ExecuteSQL(sSQL0, "")
                End If
            Catch ex As Exception
                JMsgBox("スケジュール明細データの削除中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
            End Try
        Finally
            ViewState("listmemberId") = "0"
            ViewState("listSubId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Leaves detail edit mode without saving. Both keys must be reset, because the builder matches
    ''' on member and sub id together.
    ''' </summary>
    Protected Sub ListDitailCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ViewState("listmemberId") = "0"
        ViewState("listSubId") = "0"

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Saves the edited detail record. Member, sub, account and schedule must all be non-zero. The
    ''' WHERE clause uses the original member and sub id from the button ID, and the SET clause
    ''' takes the member from the dropdown. Example: "明細更新_5_3" with member 8 selected moves record
    ''' 5/3 to member 8, keeping sub id 3.
    ''' </summary>
    Protected Sub ListDitailUpdateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ident() As String
            Dim account As Integer
            Dim scheduleId As Integer
            Dim memberId As Integer
            Dim subId As Integer

            Try
                ident = Split(CType(sender, Button).ID, "_")
                If (IsNumeric(ident(1))) Then
                    memberId = Null2Int(ident(1))
                    account = Null2Int(Request.QueryString("account").ToString)
                    scheduleId = Null2Int(Request.QueryString("id").ToString)
                    subId = Null2Int(ident(2))

                    If (memberId = 0 Or account = 0 Or scheduleId = 0 Or subId = 0) Then
                        Exit Try
                    End If

                    Dim dLsit As DropDownList
                    Dim dTxt As TextBox
                    Dim sSQL0 As String

                    sSQL0 = "Update Tc_ScheduleDetail " & _
                            "Set  Tc_MemberId = " & _
                        Null2Int(CType(FindControl("lstDitailMember_1"), DropDownList).SelectedValue) & _
                        ", Tc_ActDiv = " & _
                        Null2Int(CType(FindControl("lstDitailAct_1"), DropDownList).SelectedValue) & _
                        ", Tc_AtcText = " & _
                        str2sqlStr(CType(FindControl("txtDitail_1"), TextBox).Text) & _
                        ", Tc_ActDec = " & _
                        str2sqlInt(CType(FindControl("txtDitail_2"), TextBox).Text)

                    sSQL0 = sSQL0 & " Where Tc_ScheduleAccount = " & account.ToString & _
                        " And Tc_ScheduleId =" & scheduleId.ToString & _
                        " And Tc_MemberId = " & memberId.ToString & _
                        " And Tc_SubId = " & subId.ToString
                    Call ExecuteSQL(sSQL0, "")
                End If
            Catch ex As Exception
                JMsgBox("スケジュールデータのアップデート中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
            End Try
        Finally
            ViewState("listmemberId") = "0"
            ViewState("listSubId") = "0"
        End Try

        Call makeScheduleList()
        Call makeScheduleDitailList()
    End Sub

    ''' <summary>
    ''' Saves the header with Ta_Status 1, which the success message calls a provisional save.
    ''' cmdUpdate_Click runs the same statement with status 2. The date text is quoted with
    ''' apostrophes doubled, and the update time is the server clock as "yyyy/MM/dd HH:mm:ss". The
    ''' tables are not rebuilt here because Load already rebuilt them.
    ''' </summary>
    Protected Sub cndTmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTmp.Click
        Dim sSQL As String
        sSQL = "Update Ta_Schedule " & _
            "Set  Ta_TaskId =" & _
                       Null2Int(lstTask.SelectedValue).ToString & _
            ", Ta_Status =1, Ta_Date ='" & _
            txtDate.Text.Replace("'", "''") & _
            "', Ta_UpdataMemberId =" & _
                   Null2Int(Session("MemberId").ToString) & _
             ", Ta_UpdateDate ='" & _
                Now.ToString("yyyy/MM/dd HH:mm:ss") & _
             "', Ta_Memo =" & _
            str2sqlStr(txtMemo.Text)
        sSQL = sSQL & " Where Ta_Account = " & _
            ViewState("account").ToString & _
                   " And Ta_Id = " & _
            ViewState("scheduleId").ToString

        If ExecuteSQL(sSQL, "") Then
            JMsgBox("仮登録が完了しました")
        End If
    End Sub

    ''' <summary>
    ''' Fills the header controls from the Ta_Schedule row for the ViewState account and id: task
    ''' subtitle, status name, task selection, date and memo. The approval label is hidden and given
    ''' fixed text. If no row exists, the controls keep their markup defaults. The declared Boolean
    ''' result is not set by the shown body.
    ''' </summary>
    Private Function getHeaderData() As Boolean
        Dim memberid As Integer = 0
        Dim sDelMemberid As String = ""
        Dim delMember As Integer = 0
        Try
            Dim rs As SqlDataReader
            Dim cmd As SqlCommand
            Dim cn As SqlConnection
            Dim sSel As String

            sSel = ""
            sSel = "SELECT * FROM Ta_Schedule " & _
                   " Where Ta_Account = " & ViewState("account").ToString & _
                   " And Ta_Id = " & ViewState("scheduleId").ToString
            cn = New SqlConnection
            cn.ConnectionString = ConnectionString
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sSel
            rs = cmd.ExecuteReader()

            If rs.Read() Then
                lblTaskSubTitle.Text = Null2ZRS(DLookUp("Ma_SubTitle", "Ma_Task", "Ma_Id = " & Null2Int(rs("Ta_TaskId"))))
                lblStatus.Text = getStatusName(Null2Int(rs("Ta_Status")), scrIdx.スケジュール編集)
                ' lblApploval
                lblApploval.Visible = False
                lblApploval.Text = "未設定"
                ' lblResults
                lblResults.Text = "実績割合出力"

                ' The task id goes through Null2Int and is assigned to SelectedValue. This assumes
                ' lstTask already has an item with that value when the header loads.
                lstTask.SelectedValue = Null2Int(rs("Ta_TaskId"))
                txtDate.Text = Null2Time(rs("Ta_Date"), "yyyy/MM/dd")
                txtMemo.Text = Null2ZRS(rs("Ta_Memo"))
            End If
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        Catch ex As Exception
            JMsgBox("スケジュールデータ取得中にエラーが発生しました。" & vbCrLf & ex.Message.Replace("'", ""))
        End Try
    End Function

    ''' <summary>
    ''' Final save of the header, the same as cndTmp_Click except that Ta_Status is 2. WHERE uses
    ''' the ViewState account and id kept from the first request.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim sSQL As String
        sSQL = "Update Ta_Schedule " & _
                    "Set  Ta_TaskId =" & _
                               Null2Int(lstTask.SelectedValue).ToString & _
                    ", Ta_Status =2, Ta_Date ='" & _
                    txtDate.Text.Replace("'", "''") & _
                    "', Ta_UpdataMemberId =" & _
                           Null2Int(Session("MemberId").ToString) & _
                     ", Ta_UpdateDate ='" & _
                        Now.ToString("yyyy/MM/dd HH:mm:ss") & _
                     "', Ta_Memo =" & _
                    str2sqlStr(txtMemo.Text)
        sSQL = sSQL & " Where Ta_Account = " & _
                    ViewState("account").ToString & _
                    " And Ta_Id = " & _
                    ViewState("scheduleId").ToString

        If ExecuteSQL(sSQL, "") Then
            JMsgBox("登録が完了しました")
        End If
    End Sub

    ''' <summary>
    ''' Response.Redirect makes the browser request the list page, so the URL changes.
    ''' Server.Transfer in cmdDel_Click keeps the old URL.
    ''' </summary>
    Protected Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Response.Redirect("schedule_list.aspx")
    End Sub

    ''' <summary>
    ''' Shows a browser alert by writing a script block straight to the response. Because this runs
    ''' during event handling, the block goes out ahead of the page's rendered markup. Apostrophes
    ''' are removed so the single-quoted JavaScript string stays closed, CR is dropped, and LF
    ''' becomes the \n escape. Example: "A'B" &amp; vbCrLf &amp; "C" becomes alert('AB\nC');.
    ''' </summary>
    Public Sub JMsgBox(ByVal msg As String)

        Dim sSript As String

        sSript = "<script type='text/javascript' >"
        sSript = sSript & "alert('" & msg.Replace("'", "").Replace(vbCr, "").Replace(vbLf, "\n") & "');"
        sSript = sSript & "</script>"
        Response.Write(sSript)

    End Sub
End Class
End Namespace
