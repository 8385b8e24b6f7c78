' Stand-in for the sign-in, which this application does not hold: it lists the members, puts the
' chosen Mc_Id into Session("MemberId") and goes to the menu.
Namespace test2
Public Class login
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lstMember As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdLogin As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then getMemberName2CMB(lstMember)
    End Sub

    Protected Sub cmdLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLogin.Click
        Session("MemberId") = Null2Int(lstMember.SelectedValue)
        Response.Redirect("master_menu.aspx")
    End Sub
End Class
End Namespace
