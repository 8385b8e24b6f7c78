Imports Xunit
Imports test2

' The paths of mdlCommon's helpers that no page test reaches, against the same database.
Public Class RuleTests

    <Fact>
    Public Sub StatementsRunAsOneTransactionThatRollsBackOnAnyFailure()
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 8")
        Assert.False(ExecuteSQL({"Insert into Mz_Div (Mz_Id,Mz_Div) Values (1,8)", "Insert into No_Table (x) Values (1)"}))
        Assert.Equal(1, getId("Mz_Div", "Mz_Id", "Mz_Div", 8))
        Assert.True(ExecuteSQL({"Insert into Mz_Div (Mz_Id,Mz_Div) Values (1,8)", "Insert into Mz_Div (Mz_Id,Mz_Div) Values (2,8)"}))
        Assert.Equal(3, getId("Mz_Div", "Mz_Id", "Mz_Div", 8))
        Assert.Equal(-1, getId("No_Table", "Mz_Id"))
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 8")
    End Sub

    <Fact>
    Public Sub ListFillersThatSelectReportSuccess()
        Dim members As New System.Web.UI.WebControls.DropDownList
        Assert.True(getMemberName2CMB(members, 2))
        Assert.Equal("2", members.SelectedValue)
        Assert.True(getScheduleMemberName2CMB(New System.Web.UI.WebControls.DropDownList, 1, 1, 1))
        Assert.True(getActName2CMB(New System.Web.UI.WebControls.DropDownList, 1))
    End Sub

    <Fact>
    Public Sub TimeTextPadsMinutesForDatesAndDateStrings()
        Assert.Equal("9:05", Null2Time(New Date(2026, 12, 16, 9, 5, 0)))
        Assert.Equal("13:00", Null2Time("2026/12/16 13:00"))
    End Sub
End Class
