Namespace test2
''' <summary>
''' Shared helpers: each database function opens its own SqlConnection from ConnectionString, runs
''' SQL text built by concatenation, and closes the connection. The str2sql functions build literals
''' for such text, and the Null2 functions turn database values into strings or numbers.
''' </summary>
Module mdlCommon

    '*************************************************************************************************************************
    '*************************************************************************************************************************
    '
    ' 共通サブルーチン　～部防災管理システム～
    '
    '*************************************************************************************************************************
    '*************************************************************************************************************************


    Public ConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("a2zConnectionString").ToString

    ''' <summary>
    ''' Values are 0, 1 and 3, so 2 is not a member; getmode and getScrMode both return the value 3.
    ''' </summary>
    Enum editMode
        エラー = 0      'エラーが発生すると０が帰ります
        参照 = 1        '「参照中」に設定されます
        編集 = 3        '「新規」をクリックしたときに設定されます
    End Enum

    ''' <summary>
    ''' getStatusName turns these same codes into display text and returns empty text for anything
    ''' outside 0 to 4.
    ''' </summary>
    Enum Status
        無効 = 0
        仮登録 = 1
        登録 = 2
        申請済 = 3
        承認済 = 4
    End Enum

    ''' <summary>
    ''' getNewModeLink builds a link only for value 1; value 2 and any other index give an empty
    ''' string.
    ''' </summary>
    Enum scrIdx
        スケジュール一覧 = 1
        スケジュール編集 = 2
    End Enum

    ''' <summary>
    ''' getMemberAccount uses the value as a 1-based character position in the member's authority
    ''' string, so value 3 reads its third character.
    ''' </summary>
    Enum AccNo
        スケジュール = 1
        実績 = 2
        タスク管理 = 3
    End Enum

    ''' <summary>
    ''' Levels are not contiguous: 3 to 6 have no member and 7 is the highest.
    ''' </summary>
    Enum AccLevel
        無し = 0
        閲覧制限 = 1
        編集制限 = 2
        編集無制限 = 7
    End Enum

    ''' <summary>
    ''' Reads the member's Mf_Value through the Mc_Authority to Mf_Id join, trims it, and returns
    ''' the single digit at position AccNo. Example: Mf_Value 271 with AccNo 2 gives Substring(1, 1)
    ''' = 7, returned as the Integer 7. A missing member, an empty value or any exception leaves the
    ''' result 0.
    ''' </summary>
    Function getMemberAccount(ByRef id As Integer, ByRef AccNo As Integer) As Integer

        Dim acc As Integer = 0
        Dim str As String = ""
        Dim n As Integer = 0

        Try
            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "Select Mf_Authority.Mf_Value From Mc_Member Inner join Mf_Authority On Mc_Member.Mc_Authority = Mf_Authority.Mf_Id " _
                & " Where Mc_Id=" & id
            ' Each call opens its own connection from the module-level ConnectionString and closes
            ' it before returning on success.
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()
            ' Only the first row is read; with no match str stays empty and the Substring step is
            ' skipped.
            If dr.Read Then
                str = Null2ZRS(dr.Item(0)).Trim
            End If
            If str <> "" Then
                ' The one-character string converts implicitly to Integer. A non-digit character
                ' or an AccNo past the end of the string throws, and the empty Catch leaves n at
                ' 0.
                n = Null2ZRS(str.Substring(AccNo - 1, 1))
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
        End Try

        Return n

    End Function

    ''' <summary>
    ''' A missing row, a null name or a failed query makes DLookUp yield Nothing or DBNull, which
    ''' Null2ZRS turns into an empty string.
    ''' </summary>
    Function getMemberName(ByRef id As Integer) As String
        Dim str As String = ""
        str = Null2ZRS(DLookUp("Mc_Name", "Mc_Member", "Mc_Id=" & id))
        Return str
    End Function


    ''' <summary>
    ''' Same lookup pattern as getMemberName, reading Ma_ShortTitle from Ma_Task; absent or failed
    ''' lookups give an empty string.
    ''' </summary>
    Function getTaskSubTitle(ByRef id As Integer) As String
        Dim str As String = ""
        str = Null2ZRS(DLookUp("Ma_ShortTitle", "Ma_Task", "Ma_Id=" & id))
        Return str
    End Function


    ''' <summary>
    ''' Codes 3 and 4 reuse the code 2 text with a parenthesised suffix rather than the Status enum
    ''' names; codes outside 0 to 4 return an empty string.
    ''' </summary>
    Function getStatusName(ByRef id As Integer, ByRef scrIdx As Integer) As String
        Dim str As String = ""
        Select Case id
            Case 0
                str = "無効"
            Case 1
                str = "仮登録"
            Case 2
                str = "登録"
            Case 3
                str = "登録(申請)"
            Case 4
                str = "登録(承認)"
        End Select
        Return str
    End Function

    'SQL文字連元関数
    Function DLookUp(ByRef Field As String, ByRef Table As String, ByRef Where As String)
        ' Builds the text Select Field from Table Where Where and returns the first column of the
        ' first row as an Object. Example: DLookUp("Mc_Name", "Mc_Member", "Mc_Id=5") runs Select
        ' Mc_Name from Mc_Member Where Mc_Id=5. The result stays Nothing when no row matches and
        ' is DBNull when the column is null, so callers wrap it in Null2ZRS.
        Dim res As Object = Nothing

        ' The Catch is empty, so invalid SQL text or a failed connection returns Nothing, the same
        ' as a missing row.
        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "Select " & Field & " from " & Table & " Where " & Where

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()

            If dr.Read Then
                res = dr.Item(0)
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
        Finally
        End Try

        Return res

    End Function

    'SQL文実行関数
    Function ExecuteSQL( _
                        ByRef sql As String _
                        , Optional ByRef msg As String = "" _
                        ) As Boolean

        ' Runs one non-query statement on its own connection and returns True on success. Any
        ' exception, including a failed Open, is caught and turns the result into False without
        ' rethrowing.
        Dim res As Boolean = True

        Try

            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = sql
                .ExecuteNonQuery()
            End With

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = False
        End Try

        Return res

    End Function

    'SQL文実行関数
    Function ExecuteSQL( _
                        ByRef sql() As String _
                        , Optional ByRef msg As String = "" _
                        ) As Boolean

        ' Runs the statements in array order inside one Serializable transaction. They are
        ' committed together, or on the first exception all earlier ones are rolled back and False
        ' is returned.
        Dim res As Boolean = True

        ' The connection is created and opened before the Try, so a failure to connect propagates
        ' to the caller instead of returning False.
        Dim Connection As SqlClient.SqlConnection
        Connection = New SqlClient.SqlConnection()
        With Connection
            .ConnectionString = ConnectionString
            .Open()
        End With


        'トランザクション開始
        Dim Transaction = Connection.BeginTransaction(IsolationLevel.Serializable)

        Try

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .Transaction = Transaction

                ' UBound returns the last index, so three statements run as indices 0, 1 and 2. An
                ' empty array has UBound -1, runs nothing and commits an empty transaction.
                For i As Integer = 0 To UBound(sql, 1)
                    .CommandText = sql(i)
                    .ExecuteNonQuery()
                Next
            End With

            Command.Dispose()
            'トランザクションのコミット
            Transaction.Commit()

        Catch ex As Exception
            res = False
            'トランザクションのロールバック
            Transaction.Rollback()
        End Try

        ' Closing sits after the Try, so it runs after either the commit or the rollback.
        With Connection
            .Close()
            .Dispose()
        End With

        Return res

    End Function


    ''' <summary>
    ''' Turns a value into a SQL date literal for concatenation. Text that IsDate accepts is wrapped
    ''' in single quotes, while Nothing, DBNull and non-date text become the keyword Null, unquoted.
    ''' </summary>
    Function str2sqlDate(ByRef v As Object) As String
        Dim res As String = ""
        If IsDBNull(v) Or IsNothing(v) Then
            res = "Null"
        Else
            If IsDate(v.ToString) Then
                res = "'" & v.ToString & "'"
            Else
                res = "Null"
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Joins a date part dt and a time part v with a space inside one quoted literal, doubling any
    ''' single quote in either. Only v is checked with IsDate, so dt is inserted as given.
    ''' </summary>
    Function str2sqlDate(ByRef v As Object, ByRef dt As String) As String
        Dim res As String = ""
        If IsDBNull(v) Or IsNothing(v) Then
            res = "Null"
        Else
            If IsDate(v.ToString) Then
                res = "'" & dt.Replace("'", "''") & " " & v.ToString.Replace("'", "''") & "'"
            Else
                res = "Null"
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Quotes any non-null value as a SQL string literal, doubling single quotes, so it's becomes
    ''' 'it''s'; Nothing and DBNull give unquoted Null.
    ''' </summary>
    Function str2sqlStr(ByRef v As Object) As String
        Dim res As String = ""
        If IsDBNull(v) Or IsNothing(v) Then
            res = "Null"
        Else
            res = "'" & v.ToString.Replace("'", "''") & "'"
        End If
        Return res
    End Function


    ''' <summary>
    ''' Emits numeric text unquoted, exactly as ToString gives it, so 12.5 passes IsNumeric and
    ''' comes back as 12.5. Blank, non-numeric, Nothing or DBNull input gives Null.
    ''' </summary>
    Function str2sqlInt(ByRef v As Object) As String
        Dim res As String = ""
        ' OrElse short-circuits, so v.ToString is reached only after the Nothing and DBNull checks
        ' have passed.
        If IsNothing(v) OrElse IsDBNull(v) OrElse v.ToString.Trim = "" OrElse Not IsNumeric(v) Then
            res = "Null"
        Else
            res = v.ToString
        End If
        Return res
    End Function

    '****************************************************
    '****************************************************
    'Null->長さ0文字列関数
    Function Null2ZRS(ByRef v As Object) As String
        ' Nothing and DBNull become an empty string, and anything else becomes its ToString. And
        ' evaluates both tests, which is harmless because neither throws.
        Dim res As String = ""
        If Not IsNothing(v) And Not IsDBNull(v) Then
            res = v.ToString
        Else
            res = ""
        End If
        Return res
    End Function

    'Null->長さ0文字列関数（Default値指定あり）
    Function Null2ZRS(ByRef v As Object, ByRef df As String) As String
        ' Trims the text and falls back to df when nothing remains, so whitespace-only values also
        ' get the default. For example, two spaces with df - gives -, and non-empty results come
        ' back trimmed.
        Dim res As String = ""
        res = Null2ZRS(v).ToString.Trim
        If res = "" Then
            res = df
        End If
        Return res
    End Function

    'Null->０関数
    Function Null2Int(ByRef v As Object) As Integer
        ' Int rounds toward negative infinity, so 3.7 gives 3 and -3.7 gives -4. A value beyond
        ' the Integer range throws here, since nothing catches the conversion.
        Dim res As Integer = 0
        If Not IsNothing(v) And Not IsDBNull(v) And IsNumeric(v) Then
            res = Int(v)
        Else
            res = 0
        End If
        Return res
    End Function

    'Null->０関数
    Function Null2Cur(ByRef v As Object) As String

        ' Truncates with Int, then formats with thousands separators, so 1234567.8 gives
        ' 1,234,567. The #,### pattern prints no digit for zero, so 0 or 0.4 return an empty
        ' string, just like Nothing, DBNull or non-numeric input.
        Dim ant As Integer = 0
        Dim res As String = ""

        If Not IsNothing(v) And Not IsDBNull(v) And IsNumeric(v) Then
            ant = Int(v)
            res = ant.ToString("#,###")
        Else
            res = ""
        End If
        Return res
    End Function

    'Null->０関数（Default値指定あり）
    Function Null2Cur(ByRef v As Object, ByRef df As String) As String
        ' Because zero formats as empty, df is returned for 0 as well as for missing values; for
        ' example, Null2Cur(0, "0") gives "0".
        Dim res As String = ""
        res = Null2Cur(v)
        If res = "" Then
            res = df
        End If
        Return res
    End Function

    'Null->長さ0文字時刻文字列変換関数（hh:mm）
    Function Null2Time(ByRef v As Object) As String
        Dim res As String = ""

        If Not IsNothing(v) And Not IsDBNull(v) Then
            If IsDate(v) Then
                ' H gives a 24-hour hour without a leading zero and mm gives two-digit minutes, so
                ' 21:05 stays 21:05 and a morning time shows as 9:05.
                res = CDate(v).ToString("H:mm")
            Else
                res = ""
            End If
        Else
            res = ""
        End If
        Return res
    End Function

    'Null->長さ0文字時刻文字列変換関数（フォーマット指定可）
    Function Null2Time(ByRef v As Object, ByRef fmt As String) As String
        ' IsDate is False for Nothing and DBNull, so no separate null checks are needed; any value
        ' that is not a date gives an empty string.
        Dim res As String = ""

        If IsDate(v) Then
            res = CType(v, Date).ToString(fmt)
        End If

        Return res
    End Function

    'Null->長さ0文字時刻文字列変換関数（フォーマット指定可　欠損時固定値）
    Function Null2Time(ByRef v As Object, ByRef fmt As String, ByRef df As String) As String
        ' A date with a non-empty fmt is formatted with fmt, a date with an empty fmt falls back
        ' to the H:mm overload, and anything else returns df.
        Dim res As String = ""

        If IsDate(v) Then
            If fmt <> "" Then
                res = CType(v, Date).ToString(fmt)
            Else
                res = Null2Time(v)
            End If
        Else
            res = df
        End If

        Return res
    End Function

    '　日時文字列変換関数（フォーマット指定可）
    Function DateFormat(ByRef v As Object, ByRef fmt As String) As String
        ' Returns v formatted with fmt when IsDate accepts it and an empty string otherwise,
        ' matching the two-argument Null2Time.
        Dim res As String = ""

        If IsDate(v) Then
            res = CType(v, Date).ToString(fmt)
        End If

        Return res
    End Function

    '　組織名称連取
    Function getActDivName(ByRef v As Integer) As String
        ' The Mz_Div = 1 filter matches the rows getActName2CMB lists, so an id from another
        ' division gives an empty string.
        Dim str As String = ""
        str = Null2ZRS(DLookUp("Mz_Name", "Mz_Div", "Mz_Div = 1 And Mz_Id=" & v))
        Return str
    End Function

    '*******************************************************************************

    Function getNewModeLink(ByRef idx As Integer, _
                            ByRef mode As Integer, _
                            ByRef caption As String, _
                            Optional ByRef Acconut As Integer = 0, _
                            Optional ByRef id As Integer = 0) As String

        ' Example: idx 1, mode 3, caption New and the default Acconut and id give <a
        ' href='schedule_edit.aspx?mode=3&id=0&account=0' > New. The text ends with the caption
        ' and holds no closing tag.
        Dim str As String = ""
        Select Case idx
            Case scrIdx.スケジュール一覧
                str = "<a href='schedule_edit.aspx?mode=" & mode & "&id=" & id & _
                        "&account=" & Acconut & "' > " & caption
        End Select
        Return str
    End Function
    '  表示モードの取得
    '   scrIdx スクリーンインデックス
    '   　１：スケジュール一覧　２：スケジュール編集　３：実績一覧　４：実績編集　５：タスク管理
    Function getmode(ByRef scrIdx As Integer) As Integer

        ' The initial 0 is replaced by editMode.編集, so the result is 3 for every scrIdx.
        Dim mode As Integer = 0 'エラー


        mode = editMode.編集

        Return mode
    End Function


    '　表示モードの取得
    '   scrIdx スクリーンインデックス
    '   memberId 処理状況を押したユーザ（自分とは限らない）
    '   requestMode : 要求されたモード（getmodeで取得する）
    Function getScrMode(ByRef scrIdx As Integer, ByRef memberId As Integer, ByRef requestMode As Integer) As Integer

        ' Likewise, the result is 3, editMode.編集, for every combination of arguments.
        Dim mode As Integer = 0    'エラー


        mode = editMode.編集

        Return mode

    End Function

    'メンバー名の取得
    Function getMemberName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList, _
                               ByRef MemberId As Integer) As Boolean

        ' SelectedValue is set only after the list fills. If filling fails, the function ends
        ' without Return and yields False, the Boolean default.
        If getMemberName2CMB(cmb) Then
            ' MemberId converts implicitly to its string form to match the item values written by
            ' the fill.
            cmb.SelectedValue = MemberId
            Return True
        End If

    End Function

    ''' <summary>
    ''' Adds every member with Mc_Status above 0, ordered by Mc_Name, as items whose text is Mc_Name
    ''' and whose value is Mc_Id. Existing items are kept, and any exception makes the result False.
    ''' </summary>
    Function getMemberName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList) As Boolean
        Dim res As Boolean = True
        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "Select Mc_Id,Mc_Name From Mc_Member " _
                     & " Where Mc_Status > 0 " _
                       & " Order by Mc_Name "

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()

            Dim i As Integer

            Dim myItem As System.Web.UI.WebControls.ListItem
            i = 0
            Do While dr.Read()
                myItem = New System.Web.UI.WebControls.ListItem
                myItem.Text = Null2ZRS(dr.Item("Mc_Name"))
                ' ListItem.Value is a string, so the Integer from Null2Int is converted, and a
                ' null Mc_Id becomes 0.
                myItem.Value = Null2Int(dr.Item("Mc_Id"))
                ' Inserting at a counter that starts at 0 places the new items, in query order,
                ' ahead of existing ones: a list holding one placeholder P with rows A and B
                ' becomes A, B, P.
                cmb.Items.Insert(i, myItem)
                myItem = Nothing
                i = i + 1
            Loop

            myItem = Nothing

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = False
        Finally
        End Try
        Return res
    End Function

    'メンバー名の取得（スケジュール参加者）
    Function getScheduleMemberName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList, _
                               ByRef Account As Integer, _
                               ByRef ScheduleId As Integer, _
                               ByRef MemberId As Integer) As Boolean

        ' Fills the list, then selects MemberId; a failed fill returns False, the Boolean default,
        ' without touching the selection.
        If getScheduleMemberName2CMB(cmb, Account, ScheduleId) Then
            cmb.SelectedValue = MemberId
            Return True
        End If

    End Function

    'メンバー名の取得（スケジュール参加者）
    Function getScheduleMemberName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList, _
                               ByRef Account As Integer, _
                               ByRef ScheduleId As Integer) As Boolean
        ' Lists the members attached to the schedule identified by both Account and ScheduleId.
        ' The LEFT OUTER JOIN keeps Tb_ScheduleMember rows with no matching Mc_Member, and
        ' Null2ZRS and Null2Int give those items empty text and value 0. Items are inserted ahead
        ' of existing ones, as in getMemberName2CMB.
        Dim res As Boolean = True
        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT Tb_ScheduleMember.Tb_memberId AS Expr1, Mc_Member.Mc_Name , Mc_Member.Mc_Id " _
                       & " FROM Tb_ScheduleMember LEFT OUTER JOIN " _
                       & " Mc_Member ON Tb_ScheduleMember.Tb_memberId = Mc_Member.Mc_Id " _
                       & " Where Tb_ScheduleMember.Tb_ScheduleAccount = " & Account.ToString _
                       & " And Tb_ScheduleMember.Tb_ScheduleId = " & ScheduleId.ToString _
                       & " Order by Mc_Member.Mc_Name "

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()

            Dim i As Integer

            Dim myItem As System.Web.UI.WebControls.ListItem
            i = 0
            Do While dr.Read()
                myItem = New System.Web.UI.WebControls.ListItem
                myItem.Text = Null2ZRS(dr.Item("Mc_Name"))
                myItem.Value = Null2Int(dr.Item("Mc_Id"))
                cmb.Items.Insert(i, myItem)
                myItem = Nothing
                i = i + 1
            Loop

            myItem = Nothing

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = False
        Finally
        End Try
        Return res
    End Function

    Function getActName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList, _
                           ByRef ActId As Integer) As Boolean

        ' Fills the list, then selects ActId; a failed fill returns False, the Boolean default,
        ' without touching the selection.
        If getActName2CMB(cmb) Then
            cmb.SelectedValue = ActId
            Return True
        End If

    End Function

    ''' <summary>
    ''' Adds the Mz_Div rows whose Mz_Div column is 1, ordered by Mz_Id, with Mz_Name as text and
    ''' Mz_Id as value. They are inserted ahead of existing items.
    ''' </summary>
    Function getActName2CMB(ByRef cmb As System.Web.UI.WebControls.DropDownList) As Boolean
        Dim res As Boolean = True
        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT Mz_Name,Mz_Id " _
                       & " FROM Mz_Div " _
                       & " Where Mz_Div = 1 " _
                       & " Order by Mz_Id"

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()

            Dim i As Integer

            Dim myItem As System.Web.UI.WebControls.ListItem
            i = 0
            Do While dr.Read()
                myItem = New System.Web.UI.WebControls.ListItem
                myItem.Text = Null2ZRS(dr.Item("Mz_Name"))
                myItem.Value = Null2Int(dr.Item("Mz_Id"))
                cmb.Items.Insert(i, myItem)
                myItem = Nothing
                i = i + 1
            Loop

            myItem = Nothing

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = False
        Finally
        End Try
        Return res
    End Function

    'データベースのID取得
    Function getId( _
                    ByRef Table As String, _
                    ByRef Idfield As String _
                    ) As Integer

        ' Returns the next id as MAX(Idfield) + 1 over the whole table, or -1 if anything throws.
        ' Example: stored ids 1, 2 and 7 give 8.
        Dim res As Integer = 0

        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT MAX(" & Idfield & ") AS " & Idfield _
                & " FROM " & Table

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()
            If dr.Read Then
                ' MAX over no rows still returns one row holding NULL, which Null2Int maps to 0.
                ' An empty table therefore yields 1 here, and the Else branch is a fallback.
                res = Null2Int(dr.Item(0)) + 1
            Else
                res = 1
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = -1
        Finally
        End Try

        Return res

    End Function

    'データベースのID取得
    Function getId( _
                    ByRef Table As String, _
                    ByRef Idfield As String, _
                    ByRef DivField As String, _
                    ByRef Div As Integer _
                    ) As Integer

        ' MAX is taken only over rows whose DivField equals Div, so each division numbers
        ' separately. If division 2 holds ids 1 and 4 and division 3 holds none, Div 2 gives 5 and
        ' Div 3 gives 1; failures give -1.
        Dim res As Integer = 0

        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT MAX(" & Idfield & ") AS " & Idfield _
                & " FROM " & Table & " Where " & DivField & "=" & Div

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()
            If dr.Read Then
                res = Null2Int(dr.Item(0)) + 1
            Else
                res = 1
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = -1
        Finally
        End Try

        Return res

    End Function

    Function getTcSubId(ByRef account As Integer, _
                         ByRef ScheduleId As Integer) As Integer

        ' Returns the next Tc_SubId within one schedule's rows in Tc_ScheduleDetail, keyed by
        ' account and schedule id. A schedule with no rows gets 1, and a failure gives -1.
        Dim res As Integer = 0

        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT MAX(Tc_SubId) AS Tc_SubId " _
                & " FROM Tc_ScheduleDetail " _
                & " WHERE Tc_ScheduleAccount = " & account.ToString _
                & " And Tc_ScheduleId = " & ScheduleId.ToString

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()
            If dr.Read Then
                res = Null2Int(dr.Item("Tc_SubId")) + 1
            Else
                res = 1
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = -1
        Finally
        End Try

        Return res

    End Function

    Function getTaId(ByRef account As Integer) As Integer

        ' Returns the next Ta_Id among the Ta_Schedule rows of one account, so numbering is per
        ' account. An account whose rows hold 1 to 3 gets 4, one with no rows gets 1, and a
        ' failure gives -1.
        Dim res As Integer = 0

        Try

            Dim strSQL As String = ""
            'SQL文設定
            strSQL = "SELECT MAX(Ta_Id) AS Ta_Id " _
                & " FROM Ta_Schedule " _
                & " WHERE Ta_Account = " & account.ToString

            'データベース接続
            Dim Connection As SqlClient.SqlConnection
            Connection = New SqlClient.SqlConnection()
            With Connection
                .ConnectionString = ConnectionString
                .Open()
            End With

            Dim Command As SqlClient.SqlCommand
            Command = New SqlClient.SqlCommand()
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            Dim dr As SqlClient.SqlDataReader
            dr = Command.ExecuteReader()
            If dr.Read Then
                res = Null2Int(dr.Item("Ta_Id")) + 1
            Else
                res = 1
            End If

            Command.Dispose()
            With Connection
                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            res = -1
        Finally
        End Try

        Return res

    End Function
End Module
End Namespace
