' Uses the same MemberId session check as the task page. The new button asks getId for an Mz_Id,
' passing the Mz_Div column name and the value 1, then inserts that id with Mz_Div set to 1 and
' rebinds gvTask. The back button returns to the menu.
Namespace test2
Public Class master_taskditail
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If IsNothing(Session("MemberId")) Then
            Server.Transfer("err_msg.aspx")
            Exit Sub
        End If
    End Sub

    Protected Sub cmdNew_Click(sender As Object, e As System.EventArgs) Handles cmdNew.Click
        '新增工作分工
        Try
            Dim Mz_Id As Integer, strSql As String

            'SELECT Mz_id,MZ_Div FROM Mz_Div order by 1
            Mz_Id = getId("Mz_Div", "Mz_Id", "Mz_Div", 1)

            ' A result of -1 from getId stops the handler, so no row is added.
            If Mz_Id = -1 Then Exit Sub

            ' The Mz_Div value 1 inserted here matches the 1 passed to getId above.
            strSql = "Insert into Mz_Div (Mz_Id,Mz_Div) Values (" _
               & Mz_Id.ToString & ",1)"

            Call ExecuteSQL(strSql, "")

            'reload data in a gridview control
            gvTask.DataBind()


        Catch ex As Exception
            ' Exceptions end the handler without a message.
            Exit Sub
        End Try
    End Sub

    Protected Sub cmdBack_Click(sender As Object, e As EventArgs) Handles cmdBack.Click
        'Back to the main menu
        Response.Redirect("master_menu.aspx")
    End Sub

    ''' <summary>
    ''' Selecting a grid row runs no code on this page.
    ''' </summary>
    Protected Sub gvTask_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvTask.SelectedIndexChanged

    End Sub
End Class
End Namespace
