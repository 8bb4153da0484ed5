' Reads and writes member profiles, member address-book entries and member activity records
' through stored procedures on the common database. Read paths take a DataView or DataSet row and
' fill core objects through the Hydrate helpers. HydrateMemberActivity also calls
' HydrateMemberProfile, so a single activity row fills both the activity and the member's profile.
' Write paths return an ActionResult that is empty when the call is skipped and gains an Error
' entry on failure. Free-text fields are written through DBUtil.Encode and read back through
' DBUtil.Decode, so each written field and its read-back must stay paired.
' GetMemberProfileAddresses builds the two-table DataSet that GetMemberProfileAddressLastUsed
' reads.
Option Explicit On

Imports Shenker.Library
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities
Imports Shenker.Library.Collections
Imports Shenker.Library.Business
Imports Shenker.Library.Auditing

Partial Public Class CommonDB
    Inherits ObjectBase



    ''' <summary>
    ''' Walks the rows of the view's underlying table, so the view's own filter and sort do not
    ''' apply. It returns the first row whose trimmed UserId is non-empty and equals userId. An
    ''' empty userId accepts the first row that has any UserId. For example, with userId "" and rows
    ''' "", "abc", it returns the "abc" row.
    ''' </summary>
    Public Function GetMemberProfile(ByVal dv As DataView, ByVal userId As String) As Core.Member.LANDAVELMemberProfile
        For Each dr As DataRow In dv.Table.Rows
            Dim dvUserId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
            If Not String.IsNullOrEmpty(dvUserId) And (dvUserId = userId Or String.IsNullOrEmpty(userId)) Then
                Dim p As New Core.Member.LANDAVELMemberProfile
                HydrateMemberProfile(p, dr)
                Return p
            End If
        Next

        ' When no row qualifies, the caller gets a blank profile rather than Nothing.
        Return New Core.Member.LANDAVELMemberProfile

    End Function

    ''' <summary>
    ''' Fills the base member fields from unprefixed columns first, then the company fields from
    ''' columns prefixed "company".
    ''' </summary>
    Public Sub HydrateMemberProfile(ByRef p As Core.Member.LANDAVELMemberProfile, ByVal dr As DataRow)
        HydrateLANDAVELMemberChild(p, dr, String.Empty)
        p.CompanyName = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "companyname", String.Empty)))
        Dim companyCountryCode As String = Trim(DBUtil.CheckFieldForNull(dr, "companycountrycode", String.Empty))
        ' For "US" or "CA" the address is replaced with a USAddress before hydrating, so its state
        ' can be read. UpdateMemberProfile casts to USAddress for the same two codes, so both
        ' lists must agree. Any other code keeps the address object the profile already holds.
        If companyCountryCode = "US" Or companyCountryCode = "CA" Then
            p.CompanyAddress = New USAddress
        End If
        HydrateAddress(p.CompanyAddress, dr, "company")
        ' If HydrateAddress left the country abbreviation empty, the country falls back to the
        ' companycountrycode and companycountryname columns.
        If String.IsNullOrEmpty(p.CompanyAddress.Country.Abbreviation) Then
            p.CompanyAddress.Country.Abbreviation = companyCountryCode
            p.CompanyAddress.Country.Name = Trim(DBUtil.CheckFieldForNull(dr, "companycountryname", String.Empty))
        End If

        'hydrate company sales rep
        HydrateOutsideSalesRepCompany(p.OutsideSalesRepCompany, dr)

        p.IsHouseAccount = DBUtil.CheckFieldForNull(dr, "IsHouseAccount", False)

        ' Writes into the existing PreferredOutsideRepUser object, so the profile must already
        ' hold one.
        p.PreferredOutsideRepUser.Id = Trim(DBUtil.CheckFieldForNull(dr, "PreferredOutsideRepUserId", String.Empty))
        p.PreferredOutsideRepUser.Name = Trim(DBUtil.CheckFieldForNull(dr, "PreferredOutsideRepName", String.Empty))

        'hydrate inside sales reps
        Dim commaSeparatedNames As String = Trim(DBUtil.CheckFieldForNull(dr, "InsideSalesRepNames", String.Empty))
        ' Names arrive separated by comma and space, while emails are already pipe-delimited.
        ' Turning ", " into "|" lets both lists split on the same delimiter. For example, "Ann
        ' Lee, Bo Park" becomes "Ann Lee|Bo Park", which gives two names.
        Dim insideSalesRepNames As String = TextUtil.Replace(commaSeparatedNames, ", ", "|")

        Dim insideSalesRepEmailsPipeDelim As String = Trim(DBUtil.CheckFieldForNull(dr, "InsideSalesRepEmails", String.Empty))

        p.InsideSalesRepNames = TextUtil.SplitIntoListOfString(insideSalesRepNames, "|")
        p.InsideSalesRepEmails = TextUtil.SplitIntoListOfString(insideSalesRepEmailsPipeDelim, "|")

        p.CompanyGRMSCode = Trim(DBUtil.CheckFieldForNull(dr, "CompanyGRMSCode", String.Empty))

    End Sub

    ''' <summary>
    ''' An empty UserId returns an ActionResult with no entries and makes no database call.
    ''' Exceptions from ExecuteNonQuery are not caught here and reach the caller.
    ''' </summary>
    Public Function UpdateMemberProfile(ByVal p As Core.Member.LANDAVELMemberProfile, ByVal actionBy As String) As ActionResult

        Dim ar As New ActionResult
        If String.IsNullOrEmpty(p.UserId) Then
            'e.g. we are creating this profile off of an add to address book
            Return ar
        End If

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        TextUtil.ConfirmNull(p.CompanyName)
        TextUtil.ConfirmNull(p.CompanyAddress.Country.Abbreviation)
        TextUtil.ConfirmNull(p.CompanyAddress.Line1)
        TextUtil.ConfirmNull(p.CompanyAddress.Line2)
        TextUtil.ConfirmNull(p.CompanyAddress.City.Name)
        TextUtil.ConfirmNull(p.CompanyAddress.PostalCode)

        Dim countryAbbreviation As String = p.CompanyAddress.Country.Abbreviation
        Dim stateAbbreviation As String = String.Empty
        ' The state is sent only for US and CA. For those codes CompanyAddress must actually be a
        ' USAddress, otherwise CType throws InvalidCastException. Every other country sends an
        ' empty state.
        If countryAbbreviation = "US" Or countryAbbreviation = "CA" Then
            stateAbbreviation = CType(p.CompanyAddress, USAddress).State.Abbreviation
        End If
        TextUtil.ConfirmNull(stateAbbreviation)

        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateMemberProfile")
        db.AddInParameter(dbCommand, "@userId", DbType.String, p.UserId)
        ' The encoded fields here are the ones HydrateMemberProfile decodes on read. Country code
        ' and state are sent unencoded.
        db.AddInParameter(dbCommand, "@companyName", DbType.String, DBUtil.Encode(p.CompanyName))
        db.AddInParameter(dbCommand, "@companyCountryCode", DbType.String, p.CompanyAddress.Country.Abbreviation)
        db.AddInParameter(dbCommand, "@companyAddress", DbType.String, DBUtil.Encode(p.CompanyAddress.Line1))
        db.AddInParameter(dbCommand, "@companyAddress2", DbType.String, DBUtil.Encode(p.CompanyAddress.Line2))
        db.AddInParameter(dbCommand, "@companyCity", DbType.String, DBUtil.Encode(p.CompanyAddress.City.Name))
        db.AddInParameter(dbCommand, "@companyState", DbType.String, stateAbbreviation)
        db.AddInParameter(dbCommand, "@companyPostalCode", DbType.String, DBUtil.Encode(p.CompanyAddress.PostalCode))
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
        db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)

        db.ExecuteNonQuery(dbCommand)

        ' The outcome comes only from the @Error output value. Both branches add exactly one
        ' TransactionResult entry.
        If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        Else
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
        End If

        Return ar

    End Function

#Region "Member Profile Address"


    Public Function UpdateMemberProfileAddress(ByRef a As Core.AddressInfo, ByVal userId As String, ByVal actionBy As String) As ActionResult
        Dim ar As New ActionResult
        If String.IsNullOrEmpty(userId) Then
            'e.g. we are creating this profile off of an add to address book
            Return ar
        End If

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateMemberProfileAddress")
        db.AddInOutParameter(dbCommand, "@addressGUID", DbType.Guid, If(String.IsNullOrEmpty(a.Id), DBNull.Value, CObj(New Guid(a.Id))))
        db.AddInParameter(dbCommand, "@userId", DbType.String, userId)
        db.AddInParameter(dbCommand, "@name", DbType.String, a.Name)
        ' Country and StateProvince are sent unencoded. HydrateAddressInfo still passes
        ' StateProvince through Decode when reading it back.
        db.AddInParameter(dbCommand, "@countryCode", DbType.String, a.Country)
        db.AddInParameter(dbCommand, "@address", DbType.String, DBUtil.Encode(a.Address))
        db.AddInParameter(dbCommand, "@address2", DbType.String, DBUtil.Encode(a.Address2))
        db.AddInParameter(dbCommand, "@city", DbType.String, DBUtil.Encode(a.City))
        db.AddInParameter(dbCommand, "@stateProvince", DbType.String, a.StateProvince)
        db.AddInParameter(dbCommand, "@postalCode", DbType.String, DBUtil.Encode(a.PostalCode))
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
        Try
            db.ExecuteNonQuery(dbCommand)
            ' If the output parameter comes back null, the previous Id is kept.
            a.Id = Trim(DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@addressGUID"), a.Id).ToString)
        Catch ex As Exception
            ' On failure the result gets an Error entry without the exception message. On success
            ' no entry is added, so an empty Entries list means the update went through.
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End Try

        Return ar

    End Function

    Public Function AddMemberProfileAddressUse(ByVal addressGUID As Guid, ByVal useContext As String, ByVal actionBy As String) As ActionResult
        ' The public overload passes id 0, so only the GUID identifies the address.
        Return AddMemberProfileAddressUse(0, addressGUID, useContext, actionBy)
    End Function

    Private Function AddMemberProfileAddressUse(ByVal memberProfileAddressId As Integer, ByVal addressGUID As Guid, ByVal useContext As String, ByVal actionBy As String) As ActionResult

        Dim ar As New ActionResult
        ' The call is skipped only when both identifiers are missing, meaning id 0 and an empty
        ' GUID.
        If memberProfileAddressId = 0 And addressGUID = Guid.Empty Then
            Return ar
        End If

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_addMemberProfileAddressUse")
        db.AddInParameter(dbCommand, "@memberProfileAddressId", DbType.Int32, memberProfileAddressId)
        db.AddInParameter(dbCommand, "@addressGUID", DbType.Guid, addressGUID)
        db.AddInParameter(dbCommand, "@useContext", DbType.String, useContext)
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
        Try
            db.ExecuteNonQuery(dbCommand)
        Catch ex As Exception
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End Try
        Return ar

    End Function

    Public Function DeleteMemberProfileAddress(ByVal memberProifleAddressId As Integer, ByVal addressGUID As Guid, ByVal actionBy As String) As ActionResult
        Dim ar As New ActionResult
        ' The call is skipped when the id is zero or negative and the GUID is empty. For example,
        ' id -1 with Guid.Empty returns an empty result. Unlike the add method, a failure here
        ' keeps the exception message.
        If memberProifleAddressId <= 0 And addressGUID = Guid.Empty Then
            Return ar
        End If

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteMemberProfileAddress")
        db.AddInParameter(dbCommand, "@memberProfileAddressId", DbType.Int32, memberProifleAddressId)
        db.AddInParameter(dbCommand, "@addressGUID", DbType.Guid, addressGUID)
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
        Try
            db.ExecuteNonQuery(dbCommand)
        Catch ex As Exception
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, ex.Message))
        End Try
        Return ar

    End Function

    Public Function GetMemberProfileAddresses(ByVal userId As String) As DataSet

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        If db IsNot Nothing Then
            ' The result sets are named in order as MemberProfileAddress and Uses.
            ' GetMemberProfileAddressLastUsed reads them by these names.
            Dim tables() As String = {"MemberProfileAddress", "Uses"}
            Dim ds As DataSet = db.ExecuteDataSet(tables, "p_getMemberProfileAddresses", userId)
            If ds IsNot Nothing Then Return ds
        End If

        ' When no database or no DataSet is available, the caller gets an empty DataSet with no
        ' tables instead of Nothing.
        Return New DataSet

    End Function

    Public Function GetMemberProfileAddressLastUsed(ByVal ds As DataSet, ByVal useContext As String) As Core.AddressInfo
        ' With no explicit default, an empty address table yields a new blank AddressInfo.
        Return GetMemberProfileAddressLastUsed(ds, useContext, New Core.AddressInfo)
    End Function

    ''' <summary>
    ''' If the address table has rows, it picks one and hydrates a new AddressInfo; otherwise it
    ''' returns def itself. Without useContext it takes the first row. With useContext it takes the
    ''' address of the newest matching use. Any exception in that lookup, such as a missing Uses
    ''' table or no address with the chosen id, falls back to the first row.
    ''' </summary>
    Public Function GetMemberProfileAddressLastUsed(ByVal ds As DataSet, ByVal useContext As String, ByVal def As Core.AddressInfo) As Core.AddressInfo

        Dim dt As DataTable = ds.Tables("MemberProfileAddress")
        If dt.Rows.Count > 0 Then
            Dim dr As DataRow
            Dim a As New Core.AddressInfo
            Try
                Dim dv As New DataView(ds.Tables("Uses"))
                If Not String.IsNullOrEmpty(useContext) Then
                    ' For example, useContext "Shipping" gives the filter UseContext='Shipping'.
                    dv.RowFilter = "UseContext='" & useContext & "'"
                    If dv.Count = 0 Then
                        dr = dt.Rows(0)
                    Else
                        'get latest created...
                        dv.Sort = "CreatedWhen desc"
                        ' ToTable copies the view in its sorted order, so Rows(0) is the newest
                        ' use. For example, if uses point to id 7 (older) and id 12 (newer), the
                        ' select uses MemberProfileAddressId=12. A null id becomes 0. If no
                        ' address row matches, indexing (0) throws and the Catch takes the first
                        ' row.
                        dr = dt.Select( _
                            "MemberProfileAddressId=" & CInt(DBUtil.CheckFieldForNull(dv.ToTable.Rows(0), "MemberProfileAddressId", 0)))(0)
                    End If
                Else
                    dr = dt.Rows(0)
                End If
            Catch ex As Exception
                dr = dt.Rows(0)
            End Try
            ' An empty prefix means the address columns are read by their bare names.
            HydrateAddressInfo(a, dr, String.Empty)
            Return a
        Else
            Return def
        End If

    End Function

    ''' <summary>
    ''' The prefix lets the same mapping read columns such as prefix &amp; "City". Country_CD and
    ''' the GUID are only trimmed, while the text fields are also decoded.
    ''' </summary>
    Private Sub HydrateAddressInfo(ByRef a As Core.AddressInfo, ByVal dr As DataRow, ByVal prefix As String)
        a.Id = Trim(DBUtil.CheckFieldForNull(dr, prefix & "AddressGUID", String.Empty).ToString)
        a.Name = Trim(DBUtil.CheckFieldForNull(dr, prefix & "Name", String.Empty))
        a.Country = Trim(DBUtil.CheckFieldForNull(dr, prefix & "Country_CD", String.Empty))
        a.Address = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "Address", String.Empty)))
        a.Address2 = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "Address2", String.Empty)))
        a.City = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "City", String.Empty)))
        a.StateProvince = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "StateProvince", String.Empty)))
        a.PostalCode = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "PostalCode", String.Empty)))
    End Sub

#End Region

#Region "Member Activity"


    Public Function GetMemberActivities(ByVal userId As String) As RichList(Of Core.Member.LANDAVELMemberActivity)
        ' Activity code 0 means no code filter. Null dates and empty filter and sort strings are
        ' passed along for the procedure to handle.
        Return GetMemberActivities(userId, CType(0, Core.Member.LANDAVELMemberActivity.MemberActivityCodes), Nothing, Nothing, String.Empty, String.Empty)
    End Function

    Public Function GetMemberActivities(ByVal userId As String, ByVal activityCode As Core.Member.LANDAVELMemberActivity.MemberActivityCodes, _
                                        ByVal startDate As Nullable(Of DateTime), ByVal endDate As Nullable(Of DateTime), _
                                        ByVal filterString As String, ByVal sortExpr As String) As RichList(Of Core.Member.LANDAVELMemberActivity)

        Dim pagingIndex As New System.Web.UI.Pair(0, 0)
        Dim members As New RichList(Of Core.Member.LANDAVELMemberActivity)
        Dim activityCodeString As String = String.Empty
        ' A non-zero code is sent as its enum name; 0 is sent as an empty string.
        If activityCode <> 0 Then
            activityCodeString = activityCode.ToString
        End If
        TextUtil.ConfirmNull(activityCodeString)
        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        If db IsNot Nothing Then
            Dim tables() As String = {"UserActivity"}
            Dim ds As DataSet = db.ExecuteDataSet(tables, "p_getMemberActivity", userId, activityCodeString, startDate, endDate, filterString, sortExpr)
            If ds IsNot Nothing Then
                ' userId is passed again, so the returned rows are also filtered in memory by
                ' exact match on UserId.
                Return GetMemberActivities(ds, userId)
            End If
        End If
        Return New RichList(Of Core.Member.LANDAVELMemberActivity)
    End Function

    ''' <summary>
    ''' When the DataSet has no UserActivity table, the result is an empty list. An empty userId
    ''' includes every row. Otherwise only rows whose trimmed UserId equals userId are included.
    ''' </summary>
    Public Function GetMemberActivities(ByVal ds As DataSet, ByVal userId As String) As RichList(Of Core.Member.LANDAVELMemberActivity)

        Dim memberActivity As New RichList(Of Core.Member.LANDAVELMemberActivity)
        If ds.Tables.Contains("UserActivity") Then
            For Each dr As DataRow In ds.Tables("UserActivity").Rows
                Dim activityMemberUserId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
                If String.IsNullOrEmpty(userId) Or activityMemberUserId = userId Then
                    Dim ma As New Core.Member.LANDAVELMemberActivity
                    HydrateMemberActivity(ma, dr)
                    memberActivity.Add(ma)
                End If
            Next
        End If

        Return memberActivity

    End Function

    ''' <summary>
    ''' Returns Nothing when no database is available, unlike the other getters, which return empty
    ''' objects. The caller must check for Nothing.
    ''' </summary>
    Public Function GetMemberActivitiesForNotifications(ByVal asOfDate As Nullable(Of DateTime)) As DataSet

        Dim db As DataBase = Me.GetDatabase(Databases.Common)
        Dim ds As DataSet = Nothing
        If db IsNot Nothing Then
            Dim tables() As String = {"UserActivity", "Territory", "RepUser"}
            ds = db.ExecuteDataSet(tables, "p_getMemberActivityForNotifications", asOfDate)
        End If
        Return ds

    End Function

    ''' <summary>
    ''' One row fills the user, the activity fields and the member's profile. The row therefore has
    ''' to carry the profile columns that HydrateMemberProfile reads.
    ''' </summary>
    Public Sub HydrateMemberActivity(ByRef ma As Core.Member.LANDAVELMemberActivity, ByVal dr As DataRow)
        HydrateUser(ma.Member, dr)

        ' A null activitywhen leaves ActivityWhen as Nothing.
        Dim aw As Nullable(Of DateTime) = DBUtil.CheckFieldForNull(dr, "activitywhen", Nothing)
        ma.ActivityWhen = Nothing
        If aw.HasValue Then
            ' The offset depends on whether the server clock is in daylight saving time now, not
            ' on the activity's own date. For example, a stored 15:00 shows as 11:00 when read in
            ' summer and as 10:00 when read in winter.
            If Date.Now.IsDaylightSavingTime Then
                'have to substract 4 hours (nc business hours)
                ma.ActivityWhen = aw.Value.AddHours(-4)
            Else
                'have to substract 5 hours (nc business hours)
                ma.ActivityWhen = aw.Value.AddHours(-5)
            End If
        End If
        ' An empty or unrecognised code name maps to Unknown. Codes are stored by name, so
        ' renaming enum members changes how stored rows parse.
        ma.ActivityCode = CType(Helper.GetEnumValueFromName(GetType(Core.Member.LANDAVELMemberActivity.MemberActivityCodes), _
            Trim(DBUtil.CheckFieldForNull(dr, "activitycode", String.Empty)), _
            Core.Member.LANDAVELMemberActivity.MemberActivityCodes.Unknown), Core.Member.LANDAVELMemberActivity.MemberActivityCodes)
        ' The description is decoded but, unlike the other fields, not trimmed.
        ma.Description = DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "description", String.Empty))
        ma.ReferenceId = Trim(DBUtil.CheckFieldForNull(dr, "referenceid", String.Empty))

        'give the members profile if logged in
        HydrateMemberProfile(ma.Member.Profile, dr)

    End Sub

    ''' <summary>
    ''' A member without an Id returns an empty result and makes no database call.
    ''' </summary>
    Public Function LogMemberActivity(ByVal memberActivity As Core.Member.LANDAVELMemberActivity) As ActionResult
        Dim ar As New ActionResult
        If String.IsNullOrEmpty(memberActivity.Member.Id) Then
            Return ar
        End If
        Dim db As DataBase = Me.GetCommonDatabase
        TextUtil.ConfirmNull(memberActivity.Description)
        TextUtil.ConfirmNull(memberActivity.ReferenceId)

        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_logMemberActivity")
        db.AddInParameter(dbCommand, "@userId", DbType.String, memberActivity.Member.Id)
        ' The code is written as its enum name, which HydrateMemberActivity parses back by name.
        db.AddInParameter(dbCommand, "@activityCode", DbType.String, memberActivity.ActivityCode.ToString)
        db.AddInParameter(dbCommand, "@description", DbType.String, memberActivity.Description)
        db.AddInParameter(dbCommand, "@referenceId", DbType.String, memberActivity.ReferenceId)
        db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)

        Try
            db.ExecuteNonQuery(dbCommand)
        Catch ex As Exception
            ' An exception returns right away with its message, so @Error is never read in that
            ' case.
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, ex.Message))
            Return ar
        End Try
        ' Once the call has run, the outcome is judged from the @Error output value.
        If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
            ' The error entry carries the raw code, for example "ErrorCode=" followed by the value
            ' from @Error.
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(dbCommand, "@Error")))
        Else
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
        End If

        Return ar
    End Function

#End Region

#Region "User data"


    ''' <summary>
    ''' Any exception is rethrown as a new Exception whose message is prefixed "Database Error: ".
    ''' The original exception is not attached as the inner exception. When no database or no
    ''' DataSet is available, the result is an empty list.
    ''' </summary>
    Public Function GetUsers(ByVal applicationId As String) As RichList(Of Security.IAppUser)
        Try
            Dim db As DataBase = Me.GetCommonDatabase()
            If db IsNot Nothing Then
                Dim tables() As String = {"User", "UserApplications"}
                TextUtil.ConfirmNull(applicationId)
                Dim ds As DataSet = db.ExecuteDataSet(tables, "p_getUsers", applicationId)
                If ds IsNot Nothing Then
                    ' The User and UserApplications tables are handed to the DataSet overload of
                    ' GetUsers to build the user list.
                    Return GetUsers(ds)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New RichList(Of Security.IAppUser)

    End Function

#End Region

End Class
