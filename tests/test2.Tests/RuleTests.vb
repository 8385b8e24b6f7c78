Imports Xunit
Imports test2

' The error paths of mdlCommon's database helpers that no page test reaches, against the same database.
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
End Class
