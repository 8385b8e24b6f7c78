Namespace test2
Partial Public Class schedule_list

    '''<summary>
    '''form1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''cmdPrevious コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents cmdPrevious As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblCurrentMonth1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents lblCurrentMonth1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdNext コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents cmdNext As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblMemberName コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents lblMemberName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblScheduleList コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents tblScheduleList As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''DropDownList1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents DropDownList1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TextBox1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdPrevious2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents cmdPrevious2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblCurrentMonth2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents lblCurrentMonth2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdNext2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents cmdNext2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdClose コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されました。
    '''変更するには、宣言を Designer ファイルから code-behind ファイルに移動します。
    '''</remarks>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
