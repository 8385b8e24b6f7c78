Option Strict On
Option Explicit On

Namespace test2
Partial Public Class master_task

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改的話，請將宣告從設計工具檔移到
    ''' code-behind 檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''gvTask 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改的話，請將宣告從設計工具檔移到
    ''' code-behind 檔案。
    '''</remarks>
    Protected WithEvents gvTask As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''test 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改的話，請將宣告從設計工具檔移到
    ''' code-behind 檔案。
    '''</remarks>
    Protected WithEvents test As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''cmdNew 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改的話，請將宣告從設計工具檔移到
    ''' code-behind 檔案。
    '''</remarks>
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdBack 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改的話，請將宣告從設計工具檔移到
    ''' code-behind 檔案。
    '''</remarks>
    Protected WithEvents cmdBack As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
