Imports Xunit
Imports test2

' The rules the pages rest on, in mdlCommon and the list page, against the same database.
Public Class RuleTests

    <Fact>
    Public Sub GetIdGivesTheHighestIdPlusOneOrOneOrMinusOneOnFailure()
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 7")
        Assert.Equal(1, getId("Mz_Div", "Mz_Id", "Mz_Div", 7))
        ExecuteSQL("Insert into Mz_Div (Mz_Id,Mz_Div) Values (5,7)")
        ExecuteSQL("Insert into Mz_Div (Mz_Id,Mz_Div) Values (2,7)")
        Assert.Equal(6, getId("Mz_Div", "Mz_Id", "Mz_Div", 7))
        Assert.True(getId("Mz_Div", "Mz_Id") >= 6)
        Assert.Equal(-1, getId("No_Table", "Mz_Id"))
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 7")
    End Sub

    <Fact>
    Public Sub GetTcSubIdNumbersDetailsWithinOneSchedule()
        ExecuteSQL("Delete From Tc_ScheduleDetail Where Tc_ScheduleAccount = 9")
        Assert.Equal(1, getTcSubId(9, 1))
        ExecuteSQL("Insert into Tc_ScheduleDetail (Tc_ScheduleAccount,Tc_ScheduleId,Tc_SubId,Tc_MemberId) Values (9,1,3,1)")
        ExecuteSQL("Insert into Tc_ScheduleDetail (Tc_ScheduleAccount,Tc_ScheduleId,Tc_SubId,Tc_MemberId) Values (9,2,8,1)")
        Assert.Equal(4, getTcSubId(9, 1))
        Assert.Equal(9, getTcSubId(9, 2))
        ExecuteSQL("Delete From Tc_ScheduleDetail Where Tc_ScheduleAccount = 9")
    End Sub

    <Fact>
    Public Sub StatementsRunAsOneTransactionThatRollsBackOnAnyFailure()
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 8")
        Assert.False(ExecuteSQL({"Insert into Mz_Div (Mz_Id,Mz_Div) Values (1,8)", "Insert into No_Table (x) Values (1)"}))
        Assert.Equal(1, getId("Mz_Div", "Mz_Id", "Mz_Div", 8))
        Assert.True(ExecuteSQL({"Insert into Mz_Div (Mz_Id,Mz_Div) Values (1,8)", "Insert into Mz_Div (Mz_Id,Mz_Div) Values (2,8)"}))
        Assert.Equal(3, getId("Mz_Div", "Mz_Id", "Mz_Div", 8))
        ExecuteSQL("Delete From Mz_Div Where Mz_Div = 8")
    End Sub

    <Theory>
    <InlineData("9:30", "2024/05/03", "'2024/05/03 9:30'")>
    <InlineData("O'Clock", "2024/05/03", "Null")>
    <InlineData("", "2024/05/03", "Null")>
    <InlineData(Nothing, "2024/05/03", "Null")>
    Public Sub Str2sqlDateJoinsDayAndTimeOrGivesNull(ByVal v As String, ByVal day As String, ByVal expected As String)
        Assert.Equal(expected, str2sqlDate(v, day))
    End Sub

    <Theory>
    <InlineData("1500", "1500")>
    <InlineData("", "Null")>
    <InlineData(" ", "Null")>
    <InlineData("12a", "Null")>
    <InlineData(Nothing, "Null")>
    Public Sub Str2sqlIntPassesNumbersAndNullsTheRest(ByVal v As String, ByVal expected As String)
        Assert.Equal(expected, str2sqlInt(v))
    End Sub

    <Fact>
    Public Sub NullConversionsGiveTheDefaults()
        Assert.Equal(0, Null2Int(DBNull.Value))
        Assert.Equal(0, Null2Int("x"))
        Assert.Equal(7, Null2Int("7"))
        Assert.Equal("", Null2ZRS(DBNull.Value))
        Assert.Equal("&nbsp", Null2ZRS(DBNull.Value, "&nbsp"))
        Assert.Equal("&nbsp", Null2ZRS("  ", "&nbsp"))
        Assert.Equal("1,234,567", Null2Cur(1234567))
        Assert.Equal("&nbsp", Null2Cur(DBNull.Value, "&nbsp"))
        Assert.Equal("09:05", Null2Time(#9:05:00 AM#, "HH:mm"))
        Assert.Equal("9:5", Null2Time(#9:05:00 AM#, "", "&nbsp"))
        Assert.Equal("&nbsp", Null2Time(DBNull.Value, "", "&nbsp"))
    End Sub

    <Theory>
    <InlineData(2024, 2, 29)>
    <InlineData(2023, 2, 28)>
    <InlineData(2026, 4, 30)>
    <InlineData(2026, 12, 31)>
    Public Sub MonthLengthIsTheDayBeforeTheFirstOfTheNextMonth(ByVal y As Integer, ByVal m As Integer, ByVal days As Integer)
        Dim getEndDate = GetType(schedule_list).GetMethod("getEndDate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.Equal(days, getEndDate.Invoke(New schedule_list(), {New Date(y, m, 15)}))
    End Sub
End Class
