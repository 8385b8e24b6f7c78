' Sends any request without a MemberId in session to the error page. Otherwise the new button
' inserts an Ma_Task row keyed by the id from getId and rebinds gvTask to show it, and the back
' button returns to the menu.
Namespace test2
Public Class master_task
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(Session("MemberId")) Then
            Server.Transfer("err_msg.aspx")
            Exit Sub
        End If
    End Sub

    Protected Sub cmdNew_Click(sender As Object, e As System.EventArgs) Handles cmdNew.Click
        '新增工作類型
        Try
            Dim Ma_Id As Integer, strSql As String
            'SELECT MA_ID FROM Ma_Task order by 1
            Ma_Id = getId("Ma_Task", "Ma_Id")

            ' A result of -1 from getId ends the handler before any insert or rebind.
            If Ma_Id = -1 Then Exit Sub

            strSql = "Insert into Ma_Task (Ma_Id) Values (" _
               & Ma_Id.ToString & ")"

            Call ExecuteSQL(strSql, "")

            'reload data in a gridview control
            gvTask.DataBind()

        Catch ex As Exception
            ' Any exception from getId, the insert or the rebind ends the handler without a
            ' message, leaving the grid as it was.
            Exit Sub
        End Try
    End Sub

    Protected Sub cmdBack_Click(sender As Object, e As EventArgs) Handles cmdBack.Click
        'Back to the main menu
        Response.Redirect("master_menu.aspx")
    End Sub
End Class
End Namespace
