' Turns stored-procedure result sets into material application, pipe size, member, member group
' and member profile objects, and writes member and group changes back through stored procedures.
' Each read comes in two forms: one opens a database from GetDatabase, runs a procedure with named
' result tables, and hands the DataSet to the other form, which only maps rows. Row mapping goes
' through private Hydrate helpers, so both forms give identical objects. GetMember and GetMembers
' reuse the group and profile mappers on the same DataSet. Writes return an ActionResult whose
' "TransactionResult" entry reflects the procedure's @Error output.
#Region " Imports "

Imports System.Data.SqlClient
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Security

#End Region

Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase

#Region " CommonDB Methods "

#Region " Material Application "

    ''' <summary>
    ''' Builds the distinct material applications for one material from rows that already hold
    ''' material and application columns.
    ''' </summary>
    Public Function GetMaterialApplications(dv As DataView,
                                            materialId As Int32) As List(Of Shenker.Library.GenericObject)
        Dim _materialapplications As New List(Of Shenker.Library.GenericObject)

        ' dv.Table is the view's source table, so every row is scanned and any RowFilter or Sort
        ' on the view has no effect here.
        For Each dr As DataRow In dv.Table.Rows

            ' Get Material Id
            Dim _id As Int32 = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0), Int32)
            ' A row counts only when its materialid is positive and equals materialId, so a
            ' materialId of 0 or less never matches and gives an empty list.
            If Not (_id > 0 And _id = materialId) Then Continue For

            Dim _materialapplicationcode As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "MaterialApplicationCode", String.Empty), String))
            If Not String.IsNullOrEmpty(_materialapplicationcode) Then
                ' Deduplicates on the trimmed code, so when two rows share a code the first row's
                ' name is kept and later rows are skipped.
                If _materialapplications.Find(Function(ma As Shenker.Library.GenericObject) (ma.Id = _materialapplicationcode)) Is Nothing Then
                    Dim newMaterial As New Shenker.Library.GenericObject
                    HydrateMaterialApplication(newMaterial, dr)
                    _materialapplications.Add(newMaterial)
                End If
            End If
        Next

        Return _materialapplications
    End Function

    ''' <summary>
    ''' Fills Id and Name from one row and leaves the object untouched when the code is blank.
    ''' GetMaterialApplications has already checked that, so its objects always get an Id.
    ''' </summary>
    Private Sub HydrateMaterialApplication(ByRef ma As Shenker.Library.GenericObject,
                                         dr As DataRow)

        Dim _id As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "MaterialApplicationCode", String.Empty), String))

        If Not String.IsNullOrEmpty(_id) Then
            ma.Id = _id
            ' The name is decoded with DBUtil.Decode before trimming. It mirrors the DBUtil.Encode
            ' applied to text on the write paths.
            ma.Name = Trim(CType(Shenker.Library.Utilities.DBUtil.Decode(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "MaterialApplicationName", String.Empty), String)), String))
        End If

    End Sub

#End Region

#Region " Pipe "

    ''' <summary>
    ''' Loads every pipe size from the Engineering database. Any error is rethrown as a plain
    ''' Exception with "Database Error: " before the message, so callers lose the original exception
    ''' type.
    ''' </summary>
    Public Function GetPipes() As List(Of Engineering.Processes.Pipe)
        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Engineering)
            Dim ds As DataSet
            Dim tables(0) As String

            If db IsNot Nothing Then
                ' Names the first returned table "PipeSize", which is the name the DataSet
                ' overload looks for.
                tables(0) = "PipeSize"
                ds = db.ExecuteDataSet(tables, "p_getPipeSizes",
                                       Nothing)
                If ds IsNot Nothing Then Return GetPipes(ds)
            End If

        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        ' Reached when no database is returned or the DataSet is Nothing. Callers get an empty
        ' list, not Nothing.
        Return New List(Of Engineering.Processes.Pipe)
    End Function

    ''' <summary>
    ''' Maps the "PipeSize" table into Pipe objects. A DataSet without that table gives an empty
    ''' list.
    ''' </summary>
    Public Function GetPipes(ds As DataSet) As List(Of Engineering.Processes.Pipe)
        Dim _pipes As New List(Of Engineering.Processes.Pipe)

        If ds.Tables.Contains("PipeSize") Then
            For Each dr As DataRow In ds.Tables("PipeSize").Rows
                Dim newPipe As New Engineering.Processes.Pipe
                HydratePipe(newPipe, dr, "pipesize")
                ' HydratePipe only fills a pipe whose size is positive, so this test drops rows
                ' with a null, zero or negative size.
                If newPipe.Size > 0 Then _pipes.Add(newPipe)
            Next
        End If
        Return _pipes
    End Function

    ''' <summary>
    ''' The size column name is a parameter while "od" and the schedule columns are fixed. Outer
    ''' diameter and schedules are read only when the size is above zero.
    ''' </summary>
    Private Sub HydratePipe(ByRef p As Engineering.Processes.Pipe,
                            dr As DataRow,
                            pipeSizeFieldName As String)
        ' A null size falls back to the 0 passed in, which the next check treats as "no pipe".
        Dim _pipesize As Double = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, pipeSizeFieldName, 0), Double)

        If _pipesize > 0 Then
            p.Size = _pipesize
            p.OuterDiameter = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "od", 0), Double)

            ' For each Schedules member other than Other, the column read is "sch" followed by that
            ' member's name. Renaming an enum member changes which column is read.
            For Each s As Engineering.Processes.Pipe.Schedules In [Enum].GetValues(GetType(Engineering.Processes.Pipe.Schedules))
                ' Other has no "sch" column, so it is skipped.
                If Not s = Engineering.Processes.Pipe.Schedules.Other Then
                    Dim _schedule As Double = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "sch" & s.ToString(), 0), Double)
                    ' Only positive schedule values are added. A row with values only for two
                    ' schedule members leaves exactly those two keys in InnerDiameterSchedules.
                    If _schedule > 0 Then p.InnerDiameterSchedules.Add(s, _schedule)
                End If
            Next
        End If
    End Sub

#End Region

#Region " LANDAVEL Member "

    ''' <summary>
    ''' Looks up by user id alone by passing an empty user name to the two-argument overload.
    ''' </summary>
    Public Function GetMember(userId As String) As IAppUser
        Return GetMember(userId, String.Empty)
    End Function

    Public Function GetMember(userId As String,
                              userName As String) As IAppUser

        ' The query runs when at least one of userId and userName is non-empty. With userId "" and
        ' userName "jdoe" the condition is Not (True And False), which is True, so the lookup
        ' runs. Both empty skips it.
        If Not (String.IsNullOrEmpty(userId) And String.IsNullOrEmpty(userName)) Then
            Shenker.Library.Utilities.TextUtil.ConfirmNull(userId)
            Shenker.Library.Utilities.TextUtil.ConfirmNull(userName)

            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
            Dim ds As DataSet
            Dim tables(3) As String

            If db IsNot Nothing Then
                ' These four names label the procedure's result sets in order. GetMember(ds) and
                ' the helpers it calls find the tables by these names.
                tables(0) = "User"
                tables(1) = "UserApplications"
                tables(2) = "MemberProfile"
                tables(3) = "MemberGroup"
                ds = db.ExecuteDataSet(tables, "p_getMember",
                                       userId, userName)
                If ds IsNot Nothing Then Return GetMember(ds)
            End If
        End If

        ' Returned when both keys are empty, no database is available or no DataSet comes back, so
        ' callers always get a member object.
        Return New Core.Member.LANDAVELMember
    End Function

    ''' <summary>
    ''' Builds one member from the "User" table plus the related applications, profile and groups in
    ''' the same DataSet. A missing or empty "User" table gives a blank member.
    ''' </summary>
    Public Function GetMember(ds As DataSet) As IAppUser
        Dim _member As New LANDAVEL.Apps.Common.Core.Member.LANDAVELMember

        If ds.Tables.Contains("User") Then
            ' Every row rehydrates the same _member, so if the procedure returns several user rows
            ' the last one wins. The related lists are filtered by that row's Id.
            For Each dr As DataRow In (New DataView(ds.Tables("User"))).Table.Rows
                Dim _id As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "UserId", String.Empty), String))

                HydrateMember(_member, dr)

                If ds.Tables.Contains("UserApplications") Then
                    ' Applications and groups are loaded only when their tables exist, so
                    ' otherwise the member keeps whatever its constructor sets.
                    _member.Applications = GetUserApplications(New DataView(ds.Tables("UserApplications")), _member.Id)
                End If

                ' GetMemberProfile(ds, ...) checks for the "MemberProfile" table itself and falls
                ' back to a new profile.
                _member.Profile = GetMemberProfile(ds, _member.Id)

                If ds.Tables.Contains("MemberGroup") Then
                    _member.Groups = GetMemberGroups(New DataView(ds.Tables("MemberGroup")), _member.Id)
                End If
            Next
        End If

        Return _member
    End Function

#Region " Member List "

    ''' <summary>
    ''' Fetches one page of members with paging, sorting and filtering done by p_getMembers. Returns
    ''' the rows together with two counts from the "ResultStats" table.
    ''' </summary>
    Public Function GetMembers(status As Core.Member.LANDAVELMember.MemberStatus,
                               startIndex As Int32,
                               maxRows As Int32,
                               sortExpression As String,
                               filterString As String) As Shenker.Library.Data.FilteredResultset(Of Core.Member.LANDAVELMember)
        ' Both counts start at 0 and stay so when no database, DataSet or "User" table is
        ' returned, giving an empty resultset with zero counts.
        Dim _stats As New System.Web.UI.Pair(0, 0)
        Dim ds As DataSet

        Dim _members As New Shenker.Library.Collections.RichList(Of Core.Member.LANDAVELMember)

        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
            Dim tables(2) As String

            If db IsNot Nothing Then
                tables(0) = "ResultStats"
                tables(1) = "User"
                tables(2) = "MemberProfile"
                ' The status enum goes to the procedure as its integer value. The sort and filter
                ' strings are passed through unchanged.
                ds = db.ExecuteDataSet(tables, "p_getMembers", CInt(status), startIndex, maxRows, sortExpression, filterString)
                If ds IsNot Nothing Then
                    If ds.Tables.Contains("User") Then
                        _members = GetMembers(ds)

                        ' Stats are read only when the "User" table was present, so a stats table
                        ' alone is ignored.
                        If ds.Tables.Contains("ResultStats") Then _stats = GetFilteredResultsetStats(ds, "ResultStats")
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New Shenker.Library.Data.FilteredResultset(Of Core.Member.LANDAVELMember)(CInt(_stats.First), CInt(_stats.Second), _members)
    End Function

    ''' <summary>
    ''' Maps the "User" table to a list of members with profiles. Unlike GetMember(ds), it loads no
    ''' applications or groups.
    ''' </summary>
    Public Function GetMembers(ds As DataSet) As Shenker.Library.Collections.RichList(Of Core.Member.LANDAVELMember)
        Dim _members As New Shenker.Library.Collections.RichList(Of Core.Member.LANDAVELMember)

        If ds.Tables.Contains("User") Then
            For Each dr As DataRow In (New DataView(ds.Tables("User"))).Table.Rows
                Dim _id As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "UserId", String.Empty), String))

                ' Rows with a blank UserId, or an id already in the list, are skipped, so each
                ' user appears once with its first row's data. VB's Or evaluates both sides, so
                ' ContainsId also runs on blank ids.
                If Not (String.IsNullOrEmpty(_id) Or _members.ContainsId(_id)) Then
                    Dim m As New Core.Member.LANDAVELMember
                    HydrateMember(m, dr)

                    ' Each member's profile comes from the same DataSet's "MemberProfile" table,
                    ' matched on that member's Id.
                    m.Profile = GetMemberProfile(ds, m.Id)

                    _members.Add(m)
                End If
            Next
        End If

        Return _members
    End Function

#End Region

    ''' <summary>
    ''' Runs HydrateUser first for the shared user fields, then adds the member-only columns. Each
    ''' column falls back to the default passed to CheckFieldForNull when the value is null.
    ''' </summary>
    Private Sub HydrateMember(ByRef member As Core.Member.LANDAVELMember,
                                       dr As DataRow)

        HydrateUser(member, dr)

        ' A null userstatus becomes MemberStatus.Unknown. Any other value is cast to the enum as
        ' it stands.
        member.Status = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "userstatus", Core.Member.LANDAVELMember.MemberStatus.Unknown), Core.Member.LANDAVELMember.MemberStatus)
        member.IsInsideSalesRep = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "isinsidesalesrep", False), Boolean)
        member.IsOutsideSalesRep = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "isoutsidesalesrep", False), Boolean)
        member.IsLANDAVELEmployee = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "IsLANDAVELEmployeeMember", False), Boolean)
        member.QuoteCartCount = CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteCartCount", 0), Integer)

    End Sub

    Public Function UpdateMember(member As Core.Member.LANDAVELMember,
                                 actionBy As String) As Shenker.Library.Auditing.ActionResult

        Dim ar As New Shenker.Library.Auditing.ActionResult
        ' Unlike the read methods, db is used without a Nothing check, so a missing database
        ' surfaces when the command is built.
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
        Dim sCmd As System.Data.Common.DbCommand
        Dim _firstName As String
        Dim _email As String
        Dim _countryCode As String
        Dim _stateCode As String

        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Id)

        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Username)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Password)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.PasswordHash)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.PasswordSalt)

        ' _firstName holds MiddleInitial and is sent as @middleInitial below, while @firstName
        ' gets the encoded Name.First.
        _firstName = member.Info.Name.MiddleInitial
        Shenker.Library.Utilities.TextUtil.ConfirmNull(_firstName)

        _email = member.Info.Email.ToString
        Shenker.Library.Utilities.TextUtil.ConfirmNull(_email)

        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Info.Phone)

        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyName)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyAddress.Country.Abbreviation)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyAddress.Line1)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyAddress.Line2)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyAddress.City.Name)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(member.Profile.CompanyAddress.PostalCode)

        _countryCode = member.Profile.CompanyAddress.Country.Abbreviation
        _stateCode = String.Empty
        ' For "US" and "CA" the company address must be a USAddress, or DirectCast throws
        ' InvalidCastException. Every other country sends an empty state code.
        If _countryCode = "US" Or _countryCode = "CA" Then
            Dim _address As Shenker.Library.Business.USAddress = DirectCast(member.Profile.CompanyAddress, Shenker.Library.Business.USAddress)
            _stateCode = _address.State.Abbreviation
        End If
        Shenker.Library.Utilities.TextUtil.ConfirmNull(_stateCode)

        sCmd = db.GetStoredProcCommand("p_updateMember")

        ' Create Parameters
        db.AddInParameter(sCmd, "@userId", DbType.String, member.Id)
        ' The status enum is sent as a 64-bit integer.
        db.AddInParameter(sCmd, "@status", DbType.Int64, member.Status)
        db.AddInParameter(sCmd, "@userName", DbType.String, member.Username)
        db.AddInParameter(sCmd, "@pwd", DbType.String, member.Password)
        db.AddInParameter(sCmd, "@pwdHash", DbType.String, member.PasswordHash)
        db.AddInParameter(sCmd, "@pwdSalt", DbType.String, member.PasswordSalt)
        ' Free-text name, company and address fields go through DBUtil.Encode. Ids, credentials,
        ' email, phone, country and state codes are sent as they are.
        db.AddInParameter(sCmd, "@firstName", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Info.Name.First))
        db.AddInParameter(sCmd, "@lastName", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Info.Name.Last))
        db.AddInParameter(sCmd, "@middleInitial", DbType.String, _firstName)
        db.AddInParameter(sCmd, "@email", DbType.String, _email)
        db.AddInParameter(sCmd, "@phone", DbType.String, member.Info.Phone)

        db.AddInParameter(sCmd, "@companyName", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Profile.CompanyName))
        db.AddInParameter(sCmd, "@companyCountryCode", DbType.String, member.Profile.CompanyAddress.Country.Abbreviation)
        db.AddInParameter(sCmd, "@companyAddress", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Profile.CompanyAddress.Line1))
        db.AddInParameter(sCmd, "@companyAddress2", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Profile.CompanyAddress.Line2))
        db.AddInParameter(sCmd, "@companyCity", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Profile.CompanyAddress.City.Name))
        db.AddInParameter(sCmd, "@companyState", DbType.String, _stateCode)
        db.AddInParameter(sCmd, "@companyPostalCode", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(member.Profile.CompanyAddress.PostalCode))

        db.AddInParameter(sCmd, "@actionBy", DbType.String, actionBy)

        db.AddOutParameter(sCmd, "@Error", DbType.Int32, 4)
        ' Output parameters must be declared before ExecuteNonQuery so their values can be read
        ' back after it.
        db.AddOutParameter(sCmd, "@newId", DbType.StringFixedLength, 15)

        ' Execute Statement
        db.ExecuteNonQuery(sCmd)

        ' Get Results
        If Shenker.Library.Utilities.DBUtil.ErrorOccured(db.GetParameterValue(sCmd, "@Error")) Then
            ' On failure no new-id entry is added, so callers should check "TransactionResult"
            ' before looking for "Output_NewUserId".
            ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Failed))
        Else : ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Completed))
            ' A null @newId becomes an empty string.
            ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("Output_NewUserId", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Completed, CType(Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(sCmd, "@newId"), String.Empty), String)))
        End If

        Return ar
    End Function

#Region " Member Group "

    ''' <summary>
    ''' Loads one user's groups. An empty userId returns an empty list without a query. Database
    ''' errors are rethrown as a plain Exception with a "Database Error: " message.
    ''' </summary>
    Public Function GetMemberGroups(userId As String) As Shenker.Library.Collections.RichList(Of Shenker.Library.GenericObject)

        If Not String.IsNullOrEmpty(userId) Then

            Try
                Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
                Dim ds As DataSet
                Dim tables(0) As String

                If db IsNot Nothing Then
                    tables(0) = "MemberGroup"
                    ds = db.ExecuteDataSet(tables, "p_getMemberGroups",
                                           userId)
                    If ds IsNot Nothing Then
                        If ds.Tables.Contains("MemberGroup") Then Return GetMemberGroups(New DataView(ds.Tables("MemberGroup")), userId)
                    End If
                End If

            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try

        End If

        Return New Shenker.Library.Collections.RichList(Of Shenker.Library.GenericObject)
    End Function

    ''' <summary>
    ''' Filters group rows by user and deduplicates them by GroupId. Like the material mapper, it
    ''' walks dv.Table.Rows and so ignores any filter set on the view.
    ''' </summary>
    Public Function GetMemberGroups(dv As DataView,
                                    userId As String) As Shenker.Library.Collections.RichList(Of Shenker.Library.GenericObject)
        Dim _groups As New Shenker.Library.Collections.RichList(Of Shenker.Library.GenericObject)

        For Each dr As DataRow In dv.Table.Rows
            Dim _userId As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "UserId", String.Empty), String))

            ' An empty userId matches every row, so passing "" returns the groups of all users in
            ' the table.
            If String.IsNullOrEmpty(userId) Or _userId = userId Then
                Dim _id As String = Trim(CType(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "GroupId", String.Empty), String))

                ' The first row for a given GroupId wins. Blank group ids are dropped.
                If Not (String.IsNullOrEmpty(_id) Or _groups.ContainsId(_id)) Then
                    Dim _group As New Shenker.Library.GenericObject
                    ' HydrateGenericObject fills the object from the row using the "group" prefix.
                    HydrateGenericObject(_group, dr, "group")
                    _groups.Add(_group)
                End If
            End If
        Next

        Return _groups
    End Function

    Public Function UpdateMemberGroup(memberGroup As Shenker.Library.GenericObject,
                                      actionBy As String) As Shenker.Library.Auditing.ActionResult

        Dim ar As New Shenker.Library.Auditing.ActionResult
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
        Dim sCmd As System.Data.Common.DbCommand

        Shenker.Library.Utilities.TextUtil.ConfirmNull(memberGroup.Id)
        Shenker.Library.Utilities.TextUtil.ConfirmNull(memberGroup.Name)

        sCmd = db.GetStoredProcCommand("p_updateMemberGroup")

        ' Create Parameters
        db.AddInParameter(sCmd, "@groupId", DbType.String, memberGroup.Id)
        ' @userId receives actionBy, not a value from memberGroup, so the acting user is sent both
        ' here and as @actionBy.
        db.AddInParameter(sCmd, "@userId", DbType.String, actionBy)
        ' The group name is stored encoded. MemberGroupExists encodes its input the same way so
        ' the two compare equal.
        db.AddInParameter(sCmd, "@groupName", DbType.String, Shenker.Library.Utilities.DBUtil.Encode(memberGroup.Name))

        db.AddInParameter(sCmd, "@actionBy", DbType.String, actionBy)

        db.AddOutParameter(sCmd, "@Error", DbType.Int32, 4)
        db.AddOutParameter(sCmd, "@newId", DbType.StringFixedLength, 15)

        ' Execute Statement
        db.ExecuteNonQuery(sCmd)

        ' Get Results
        If Shenker.Library.Utilities.DBUtil.ErrorOccured(db.GetParameterValue(sCmd, "@Error")) Then
            ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Failed))
        Else : ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Completed))
            ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("Output_NewGroupId", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Completed, CType(Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(sCmd, "@newId"), String.Empty), String)))
        End If

        Return ar
    End Function

    ''' <summary>
    ''' Deletes several groups in one call by sending their ids as one delimited string. The
    ''' procedure gets the same delimiter so it can split the list.
    ''' </summary>
    Public Function DeleteMemberGroups(groupIds As List(Of String),
                                       actionBy As String) As Shenker.Library.Auditing.ActionResult

        Dim ar As New Shenker.Library.Auditing.ActionResult
        ' Ids ["A","B"] become "A|B". Ids that themselves contain "|" would be split apart again
        ' by the procedure.
        Dim _groupIds As String = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(groupIds, "|")

        ' An empty or joined-empty list skips the database, and the returned ActionResult then has
        ' no "TransactionResult" entry.
        If Not String.IsNullOrEmpty(_groupIds) Then
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
            Dim sCmd As System.Data.Common.DbCommand

            sCmd = db.GetStoredProcCommand("p_deleteMemberGroups")

            ' Create Parameters
            db.AddInParameter(sCmd, "@groupIds", DbType.String, _groupIds)
            db.AddInParameter(sCmd, "@delimiter", DbType.String, "|")

            db.AddInParameter(sCmd, "@actionBy", DbType.String, actionBy)

            db.AddOutParameter(sCmd, "@Error", DbType.Int32, 4)

            ' Execute Statement
            db.ExecuteNonQuery(sCmd)

            ' Get Results
            If Shenker.Library.Utilities.DBUtil.ErrorOccured(db.GetParameterValue(sCmd, "@Error")) Then
                ' Only the delete path puts the raw @Error value, as "ErrorCode=<value>", into the
                ' failed entry.
                ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Failed, "ErrorCode=" & db.GetParameterValue(sCmd, "@Error")))
            Else : ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Completed))
            End If
        End If

        Return ar
    End Function

    ''' <summary>
    ''' Checks for a live group with this name for this user. Both values are bound as parameters,
    ''' not written into the filter text.
    ''' </summary>
    Public Function MemberGroupExists(groupName As String,
                                      userId As String) As Boolean
        Dim p0 As New SqlParameter("@p0", SqlDbType.NVarChar)
        Dim p1 As New SqlParameter("@p1", SqlDbType.Char)
        ' The name is encoded to match the form UpdateMemberGroup stores, so a raw name would not
        ' match a stored one that encoding changes.
        p0.Value = Shenker.Library.Utilities.DBUtil.Encode(groupName)
        p1.Value = userId
        ' The "isdeleted = 0" clause makes soft-deleted groups with the same name not count, so
        ' such a name can be reused.
        Return Me.RecordExists(Databases.Common, "MemberGroups", "groupname=@p0 AND user_id=@p1 and isdeleted = 0", p0, p1)
    End Function

#End Region

    ''' <summary>
    ''' Loads one user's profile. An empty userId, a missing database or a Nothing DataSet all give
    ''' a new, empty profile instead of Nothing.
    ''' </summary>
    Public Function GetMemberProfile(userId As String) As Core.Member.LANDAVELMemberProfile

        If Not String.IsNullOrEmpty(userId) Then

            Try
                Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)
                Dim ds As DataSet
                Dim tables(0) As String

                If db IsNot Nothing Then
                    tables(0) = "MemberProfile"
                    ds = db.ExecuteDataSet(tables, "p_getMemberProfile",
                                           userId)
                    If ds IsNot Nothing Then Return GetMemberProfile(ds, userId)
                End If

            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try

        End If
        Return New Core.Member.LANDAVELMemberProfile
    End Function

    ''' <summary>
    ''' Used by both single-profile loading and the member loaders. It hands the "MemberProfile"
    ''' table, as a DataView, to the overload that matches on userId.
    ''' </summary>
    Public Function GetMemberProfile(ds As DataSet,
                                     userId As String) As Core.Member.LANDAVELMemberProfile
        If ds.Tables.Contains("MemberProfile") Then
            Return GetMemberProfile(New DataView(ds.Tables("MemberProfile")), userId)
        End If

        ' A DataSet without a "MemberProfile" table gives a blank profile, so members loaded from
        ' such a DataSet never have a Nothing Profile.
        Return New Core.Member.LANDAVELMemberProfile
    End Function

#End Region

#End Region

End Class
