Imports System.Data.SqlClient
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities

Partial Public Class CommonDB : Inherits ObjectBase

#Region "Users"

    Public Function GetUsers(ByVal ds As DataSet) As Collections.RichList(Of Security.IAppUser)

        ' The list comes back empty, not Nothing, when the DataSet has no "User" table.
        Dim usrs As New Collections.RichList(Of Security.IAppUser)

        If ds.Tables.Contains("User") Then
            ' The rows are read from the view's underlying table, so they come in the table's own
            ' row order.
            For Each dr As DataRow In New DataView(ds.Tables("User")).Table.Rows
                ' The Id is trimmed and a null becomes an empty string. This is the same value
                ' HydrateUser assigns as the Id, so only the first row for each Id becomes a user
                ' and later rows with that Id are skipped.
                Dim usrId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
                If Not usrs.ContainsId(usrId) Then
                    Dim usr As New Security.AppUser
                    HydrateUser(usr, dr)
                    ' The applications table is optional. GetUserWithPassword asks only for
                    ' "User", so its users keep whatever Applications value AppUser starts with.
                    If ds.Tables.Contains("UserApplications") Then
                        ' Each user gets a fresh view over the whole UserApplications table,
                        ' together with its own Id.
                        usr.Applications = GetUserApplications(New DataView(ds.Tables("UserApplications")), usr.Id)
                    End If

                    usrs.Add(usr)
                End If
            Next
        End If

        Return usrs

    End Function

    ''' <summary>
    ''' Looks up a user by Id alone, passing an empty user name to the two-argument overload.
    ''' </summary>
    Public Function GetUser(ByVal userId As String) As Security.IAppUser
        Return GetUser(userId, String.Empty)
    End Function

    ''' <summary>
    ''' Returns the blank AppUser created below in several cases: userId is empty, no database is
    ''' available, the DataSet is Nothing, or the procedure yields anything other than exactly one
    ''' distinct user.
    ''' </summary>
    Public Function GetUser(ByVal userId As String, ByVal userName As String) As Security.IAppUser

        Dim usr As New Security.AppUser

        If Not String.IsNullOrEmpty(userId) Then

            Try

                TextUtil.ConfirmNull(userName)

                Dim db As DataBase = GetCommonDatabase()
                If db IsNot Nothing Then

                    ' These names label the procedure's result sets in order. GetUsers finds the
                    ' tables by these exact names, so renaming either one breaks hydration.
                    Dim s() As String = {"User", "UserApplications"}
                    ' The arguments are positional in the order userId, userName, email. An empty
                    ' string leaves that criterion blank.
                    Dim ds As DataSet = db.ExecuteDataSet(s, "p_getUser", userId, userName, String.Empty)

                    If ds IsNot Nothing Then
                        Dim usrs As Collections.RichList(Of Security.IAppUser) = GetUsers(ds)
                        ' Zero matches or several distinct matches are both treated as "not found"
                        ' instead of picking one.
                        If usrs.Count = 1 Then
                            Return usrs(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Failures from the query, GetUsers or hydration are rethrown as a plain Exception
                ' carrying only the prefixed message. The original exception is not attached as an
                ' inner exception.
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        ' Callers get an empty AppUser, not Nothing, so a missing user shows up as blank fields.
        Return usr

    End Function

    ''' <summary>
    ''' Follows the same path as GetUser but calls p_getUserWithPassword with the Id only, and it
    ''' requests only the "User" table.
    ''' </summary>
    Public Function GetUserWithPassword(ByVal userId As String) As Security.IAppUser

        Dim user As New Security.AppUser

        If Not String.IsNullOrEmpty(userId) Then

            Try

                Dim db As DataBase = GetCommonDatabase()
                If db IsNot Nothing Then

                    Dim s() As String = {"User"}
                    Dim ds As DataSet = db.ExecuteDataSet(s, "p_getUserWithPassword", userId)

                    If ds IsNot Nothing Then
                        Dim usrs As Collections.RichList(Of Security.IAppUser) = GetUsers(ds)
                        If usrs.Count = 1 Then
                            Return usrs(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        Return user

    End Function

    ''' <summary>
    ''' Returns the trimmed username from row 0 of the first result table. It returns an empty
    ''' string when userId is empty, no database is available, or the DataSet has no tables.
    ''' </summary>
    Public Function GetUserName(ByVal userId As String) As String

        If Not String.IsNullOrEmpty(userId) Then

            Try

                Dim db As DataBase = GetCommonDatabase()
                If db IsNot Nothing Then

                    Dim ds As DataSet = db.ExecuteDataSet("p_getUserName", userId)

                    If ds IsNot Nothing Then
                        If ds.Tables.Count > 0 Then
                            Dim dv As New DataView(ds.Tables(0))
                            Return Trim(DBUtil.CheckFieldForNull(dv, "username", 0, String.Empty))
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try

        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Passes userName in the second p_getUser slot with Id and email empty. It returns a new blank
    ''' AppUser unless exactly one user matches.
    ''' </summary>
    Public Function GetUserByUserName(ByVal userName As String) As Security.IAppUser

        If Not String.IsNullOrEmpty(userName) Then

            Try

                Dim db As DataBase = GetCommonDatabase()
                If db IsNot Nothing Then

                    Dim s() As String = {"User", "UserApplications"}
                    Dim ds As DataSet = db.ExecuteDataSet(s, "p_getUser", String.Empty, userName, String.Empty)

                    If ds IsNot Nothing Then
                        Dim usrs As Collections.RichList(Of Security.IAppUser) = GetUsers(ds)
                        If usrs.Count = 1 Then
                            Return usrs(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try

        End If

        Return New Security.AppUser

    End Function

    ''' <summary>
    ''' Passes the email in the third p_getUser slot. The IAppUser taken from the list is narrowed
    ''' implicitly to the concrete AppUser return type.
    ''' </summary>
    Public Function GetUserByEmail(ByVal email As String) As Security.AppUser

        Dim usr As New Security.AppUser

        If Not String.IsNullOrEmpty(email) Then

            Try

                Dim db As DataBase = GetCommonDatabase()
                If db IsNot Nothing Then

                    Dim s() As String = {"User", "UserApplications"}
                    Dim ds As DataSet = db.ExecuteDataSet(s, "p_getUser", String.Empty, String.Empty, email)

                    If ds IsNot Nothing Then
                        Dim usrs As Collections.RichList(Of Security.IAppUser) = GetUsers(ds)
                        If usrs.Count = 1 Then
                            Return usrs(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try

        End If

        Return usr

    End Function

    ''' <summary>
    ''' Fills usr from one row. When the trimmed UserId is empty, only Id is assigned and every
    ''' other property keeps its prior value. The object is modified in place, not replaced.
    ''' </summary>
    Public Sub HydrateUser(ByRef usr As Security.AppUser, ByVal dr As DataRow)

        usr.Id = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
        If Not String.IsNullOrEmpty(usr.Id) Then

            ' A null status becomes Unknown.
            usr.Status = DBUtil.CheckFieldForNull(dr, "userstatus", Security.IAppUser.UserStatus.Unknown)

            ' Stored times are shifted back by a fixed 4 hours when the server's current local
            ' time is in daylight saving time, and by 5 hours otherwise. The test looks at today,
            ' not at the stored date. For example, a stored 14:00 read in a daylight-saving month
            ' gives 10:00, while the same value read in winter gives 09:00. The other three date
            ' fields below follow the same rule.
            Dim tempLastLogin As DateTime? = DBUtil.CheckFieldForNull(dr, "lastlogin", Nothing)
            ' The value is cleared first, so a value left from an earlier hydration does not
            ' survive a null column.
            usr.LastLogin = Nothing
            If tempLastLogin IsNot Nothing Then
                If DateTime.Now.IsDaylightSavingTime() Then
                    usr.LastLogin = tempLastLogin.Value.AddHours(-4)
                Else
                    usr.LastLogin = tempLastLogin.Value.AddHours(-5)
                End If
            End If

            Dim tempUserSince As DateTime? = DBUtil.CheckFieldForNull(dr, "usersince", Nothing)
            usr.UserSince = Nothing
            ' HasValue and the IsNot Nothing checks used for the other dates behave the same way
            ' on a Nullable.
            If tempUserSince.HasValue Then
                If DateTime.Now.IsDaylightSavingTime() Then
                    usr.UserSince = tempUserSince.Value.AddHours(-4)
                Else
                    usr.UserSince = tempUserSince.Value.AddHours(-5)
                End If
            End If

            Dim tempCreatedWhen As DateTime? = DBUtil.CheckFieldForNull(dr, "usercreatedwhen", Nothing)
            usr.CreatedWhen = Nothing
            If tempCreatedWhen IsNot Nothing Then
                If DateTime.Now.IsDaylightSavingTime() Then
                    usr.CreatedWhen = tempCreatedWhen.Value.AddHours(-4)
                Else
                    usr.CreatedWhen = tempCreatedWhen.Value.AddHours(-5)
                End If
            End If

            Dim tempLastActivationReminderSentWhen As DateTime? = DBUtil.CheckFieldForNull(dr, "lastactivationremindersentwhen", Nothing)
            usr.LastActivationReminderSentWhen = Nothing
            If tempLastActivationReminderSentWhen IsNot Nothing Then
                If DateTime.Now.IsDaylightSavingTime() Then
                    usr.LastActivationReminderSentWhen = tempLastActivationReminderSentWhen.Value.AddHours(-4)
                Else
                    usr.LastActivationReminderSentWhen = tempLastActivationReminderSentWhen.Value.AddHours(-5)
                End If
            End If

            ' The username and password fields fall back to an empty string when their columns are
            ' null.
            usr.Username = DBUtil.CheckFieldForNull(dr, "username", String.Empty)
            usr.PasswordHash = DBUtil.CheckFieldForNull(dr, "passwordhash", String.Empty)
            usr.PasswordSalt = DBUtil.CheckFieldForNull(dr, "passwordsalt", String.Empty)
            usr.Password = DBUtil.CheckFieldForNull(dr, "clearpwd", String.Empty)

            ' The activation code has no dedicated property, so it is kept trimmed under the
            ' "ActivationCode" custom attribute.
            usr.CustomAttributes.Item("ActivationCode") = Trim(DBUtil.CheckFieldForNull(dr, "activationcode", String.Empty))

            ' The permission string is trimmed and split into a list by
            ' TextUtil.SplitIntoListOfString.
            usr.Permissions = TextUtil.SplitIntoListOfString(Trim(DBUtil.CheckFieldForNull(dr, "UserPermissions", String.Empty)))

            ' Profile columns from the same row fill usr.Info.
            HydrateUserInfo(usr.Info, dr)

        End If

    End Sub

    ''' <summary>
    ''' Returns an ActionResult with no entries when userId or userName is empty. Otherwise it adds
    ''' one "TransactionResult" entry.
    ''' </summary>
    Public Function UpdateUserName(ByVal userId As String, ByVal userName As String, ByVal actionBy As String) As ActionResult

        Dim res As New ActionResult

        If Not (String.IsNullOrEmpty(userId) Or String.IsNullOrEmpty(userName)) Then

            Dim db As DataBase = GetCommonDatabase()
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateUserName")

            db.AddInParameter(cmd, "@userId", DbType.String, userId)
            db.AddInParameter(cmd, "@userName", DbType.String, userName)
            ' The procedure reports failure through this output parameter instead of raising an
            ' error.
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            Try
                db.ExecuteNonQuery(cmd)
            Catch ex As Exception
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, ex.Message))
                ' Returning here skips reading @Error, which would have no value after a failed
                ' execution.
                Return res
            End Try

            ' When DBUtil.ErrorOccured judges the output value a failure, the code is copied into
            ' the message as "ErrorCode=n".
            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
            Else
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            End If

        End If

        Return res

    End Function

    ''' <summary>
    ''' Stores the hash and salt already on usr, so the caller must compute them first. They must
    ''' match IsValidPassword's scheme: a SHA1 hash of the password followed by the salt. An empty
    ''' Id yields an ActionResult with no entries.
    ''' </summary>
    Public Function UpdateUserPassword(ByVal usr As Security.AppUser, ByVal actionBy As String) As ActionResult

        Dim res As New ActionResult

        If Not String.IsNullOrEmpty(usr.Id) Then

            Dim db As DataBase = GetCommonDatabase()

            TextUtil.ConfirmNull(usr.PasswordHash)
            TextUtil.ConfirmNull(usr.PasswordSalt)

            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateUserPassword")

            db.AddInParameter(cmd, "@userId", DbType.String, usr.Id)
            db.AddInParameter(cmd, "@pwdHash", DbType.String, usr.PasswordHash)
            db.AddInParameter(cmd, "@pwdSalt", DbType.String, usr.PasswordSalt)
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            Try
                db.ExecuteNonQuery(cmd)
            Catch ex As Exception
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, ex.Message))
                Return res
            End Try

            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
            Else
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            End If

        End If

        Return res

    End Function

    ''' <summary>
    ''' There is no empty-Id check and no Try block, so database exceptions reach the caller.
    ''' screnResolutionString must not be Nothing.
    ''' </summary>
    Public Function UpdateUserLoginWhen(ByVal userId As String, ByVal lastLogin As DateTime, ByVal screnResolutionString As String, ByVal userAgent As String) As ActionResult

        Dim res As New ActionResult

        Dim width As Integer = 0
        Dim height As Integer = 0

        ' Expects the form "width|height". For example, "1920|1080" gives 1920 and 1080, "abc|768"
        ' gives 0 and 768, and "1024" with no bar leaves both at 0.
        If screnResolutionString.Contains("|") Then
            If IsNumeric(TextUtil.LeftTo(screnResolutionString, "|", False)) Then
                ' The numeric text converts implicitly to Integer. A value beyond the Integer
                ' range passes IsNumeric but throws on assignment.
                width = TextUtil.LeftTo(screnResolutionString, "|", False)
            End If

            If IsNumeric(TextUtil.RightFrom(screnResolutionString, "|", False)) Then
                height = TextUtil.RightFrom(screnResolutionString, "|", False)
            End If
        End If

        Dim db As DataBase = GetCommonDatabase()
        Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateUserLogin")

        db.AddInParameter(cmd, "@userId", DbType.String, userId)
        ' The login time is stored as UTC, and HydrateUser later shifts it back by the fixed
        ' offset.
        db.AddInParameter(cmd, "@lastLogin", DbType.DateTime, lastLogin.ToUniversalTime)
        db.AddInParameter(cmd, "@screenWidth", DbType.Int64, width)
        db.AddInParameter(cmd, "@screenHeight", DbType.Int64, height)
        db.AddInParameter(cmd, "@userAgent", DbType.String, userAgent)
        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

        db.ExecuteNonQuery(cmd)

        If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
            res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
        Else
            res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
        End If

        Return res

    End Function

    ''' <summary>
    ''' Passes the accept flag and the trimmed company code. On success it adds a second entry,
    ''' "Output_NewActivationCode", holding the procedure's activation-code output. Unlike the
    ''' rename and password updates, an error entry here carries no message.
    ''' </summary>
    Public Function ProcessUser(ByVal userId As String, ByVal accept As Boolean, ByVal companyGRMSCode As String, ByVal actionBy As String) As ActionResult

        Dim res As New ActionResult

        If Not String.IsNullOrEmpty(userId) Then

            Dim db As DataBase = GetCommonDatabase()
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_processUser")

            db.AddInParameter(cmd, "@userId", DbType.String, userId)
            db.AddInParameter(cmd, "@accept", DbType.Boolean, accept)
            db.AddInParameter(cmd, "@companyGRMSCode", DbType.String, Trim(companyGRMSCode))

            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
            ' This output parameter is a fixed-length string of size 25. A null result is turned
            ' into an empty string below.
            db.AddOutParameter(cmd, "@activationCode", DbType.StringFixedLength, 25)

            db.ExecuteNonQuery(cmd)

            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
            Else
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
                res.Entries.Add(New ActionResultItem("Output_NewActivationCode", IActionResultItem.ActionStatus.Success, DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@activationCode"), String.Empty)))
            End If
        End If

        Return res

    End Function

    ''' <summary>
    ''' Runs the reminder procedure for one user and reports the outcome in a "TransactionResult"
    ''' entry. An empty userId yields an ActionResult with no entries.
    ''' </summary>
    Public Function SendUserActivationReminder(ByVal userId As String, ByVal actionBy As String) As ActionResult

        Dim res As New ActionResult

        If Not String.IsNullOrEmpty(userId) Then

            Dim db As DataBase = GetCommonDatabase()
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_sendUserActivationReminder")

            db.AddInParameter(cmd, "@userId", DbType.String, userId)
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            db.ExecuteNonQuery(cmd)

            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
            Else
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            End If
        End If

        Return res

    End Function

    Public Function UsernameExists(ByVal userName As String) As Boolean

        Dim p1 As New SqlParameter("@p0", SqlDbType.VarChar)
        p1.Value = userName

        Return RecordExists(Databases.Common, "Users", "username=@p0", p1)

    End Function

    Public Function EmailExists(ByVal email As String) As Boolean

        Dim p1 As New SqlParameter("@p0", SqlDbType.VarChar)
        p1.Value = email

        Return RecordExists(Databases.Common, "UserInfo", "email=@p0", p1)

    End Function

    ''' <summary>
    ''' Returns True only when the stored hash equals the SHA1 hash of pwd followed by the stored
    ''' salt. For example, pwd "abc" with salt "xyz" is compared against the hash of "abcxyz".
    ''' Exceptions from GetUser propagate.
    ''' </summary>
    Public Function IsValidPassword(ByVal userId As String, ByVal pwd As String) As Boolean

        If Not (String.IsNullOrEmpty(userId) Or String.IsNullOrEmpty(pwd)) Then

            ' Loads the user through p_getUser, so the comparison uses whatever passwordhash and
            ' passwordsalt columns that row supplies.
            Dim usr As Security.AppUser = GetUser(userId)

            If usr.PasswordHash = TextUtil.GetHash(pwd & usr.PasswordSalt, "SHA1") Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Both outcomes are recorded under the key "TransactionError", not "TransactionResult", so
    ''' callers looking entries up by name must use that key.
    ''' </summary>
    Public Function ActivateUser(ByVal userId As String) As ActionResult

        Dim res As New ActionResult

        If Not String.IsNullOrEmpty(userId) Then

            Dim db As DataBase = GetCommonDatabase()
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_activateUser")

            db.AddInParameter(cmd, "@userId", DbType.String, userId)
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            db.ExecuteNonQuery(cmd)

            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionError", IActionResultItem.ActionStatus.Error))
            Else
                res.Entries.Add(New ActionResultItem("TransactionError", IActionResultItem.ActionStatus.Success))
            End If
        Else
            ' Unlike the other writers, an empty Id here produces an explicit error entry instead
            ' of an ActionResult with no entries.
            res.Entries.Add(New ActionResultItem("ActivateUser", IActionResultItem.ActionStatus.Error, "Null UserId"))
        End If

        Return res

    End Function

    ''' <summary>
    ''' Returns True when the procedure's first table has at least one row. Any exception is
    ''' swallowed and yields False, so a database failure looks the same as an invalid code.
    ''' </summary>
    Public Function IsValidActivationCode(ByVal userName As String, ByVal activationCode As String) As Boolean

        If Not (String.IsNullOrEmpty(userName) Or String.IsNullOrEmpty(activationCode)) Then

            Dim db As DataBase = GetCommonDatabase()
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_validateActivation")

            db.AddInParameter(cmd, "@userName", DbType.String, userName)
            db.AddInParameter(cmd, "@activationCode", DbType.String, activationCode)

            Try
                Dim ds As DataSet = db.ExecuteDataSet(cmd)
                Return ds.Tables(0).Rows.Count > 0
            Catch ex As Exception
            End Try

        End If

        Return False

    End Function

    ''' <summary>
    ''' Sends all Ids in one call, joined with "|" and with the delimiter passed alongside; for
    ''' example, a1 and b2 become "a1|b2". An Id that itself contains "|" would be split apart. When
    ''' the joined string is empty, nothing runs and the result has no entries.
    ''' </summary>
    Public Function DeleteUsers(ByVal userIds As List(Of String), ByVal actionBy As String) As ActionResult

        Dim res As New ActionResult

        Dim usrIds As String = TextUtil.JoinFromListOfString(userIds, "|")

        If Not String.IsNullOrEmpty(usrIds) Then
            ' Opens the common database through GetDatabase(Databases.Common), the same enum value
            ' UsernameExists passes to RecordExists.
            Dim db As DataBase = GetDatabase(Databases.Common)
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteUsers")

            db.AddInParameter(cmd, "@userIds", DbType.String, usrIds)
            db.AddInParameter(cmd, "@delimiter", DbType.String, "|")
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            db.ExecuteNonQuery(cmd)

            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
            Else
                res.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            End If
        End If

        Return res

    End Function

#End Region

End Class
