' Reads and writes user profile, screen-resolution, assembly-group and assembly records through
' stored procedures on the Common and Assembly databases. Read paths run a procedure that returns
' a DataSet with named tables, and overloads that take a DataSet or DataView turn matching rows
' into objects through the Hydrate methods. Write paths build a DbCommand with parameters, execute
' it, and copy any output id back into the object passed ByRef. Outcomes are reported as
' "TransactionResult" entries on an ActionResult, though some methods add an entry only on failure
' and some rethrow exceptions instead. Loading an assembly with items needs a DataSet that holds
' the "AssemblyItem" table, which GetAssemblyData adds only when asked.
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Security

Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Sections
Imports LANDAVEL.Apps.Common.Core.Engineering.Properties
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Security
Imports Telerik.Web.UI
Imports Shenker.Library.Utilities.TextUtil
Imports Shenker.Library.Utilities.Helper
Imports Shenker.Library.Utilities.DBUtil
Imports LANDAVEL.Apps.DB

Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase

    ''' <summary>
    ''' Returns an ActionResult with no entries when the guard fails or when anything in the Try
    ''' throws, so callers get Success or Failure only after the procedure has actually run.
    ''' </summary>
    Public Function RecordUserScreenResolution(userId As String, screenWidth As Int32, screenHeight As Int32, userAgent As String) As ActionResult

        Dim result As New ActionResult
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Common)

        ' Only zero is rejected, so negative dimensions still reach the procedure; the Int32
        ' arguments are sent below as Int64 parameters.
        If String.IsNullOrEmpty(userId) Or screenWidth = 0 Or screenHeight = 0 Then
            Return result
        End If

        Try
            Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_addUserScreenResolution")
            db.AddInParameter(dbc, "@userId", System.Data.DbType.String, userId)
            db.AddInParameter(dbc, "@screenWidth", System.Data.DbType.Int64, screenWidth)
            db.AddInParameter(dbc, "@screenHeight", System.Data.DbType.Int64, screenHeight)
            db.AddInParameter(dbc, "@userAgent", System.Data.DbType.String, userAgent)
            db.AddOutParameter(dbc, "@Error", System.Data.DbType.Int32, 4)
            db.ExecuteNonQuery(dbc)

            ' The procedure reports its outcome through the @Error output parameter, and
            ' ErrorOccured on that value picks Failure or Success.
            If ErrorOccured(db.GetParameterValue(dbc, "@Error")) Then
                result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure))
            Else
                result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Success))
            End If

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns an empty list when the DataSet has no "UserApplications" table, so callers need not
    ''' check for it.
    ''' </summary>
    Public Function GetUserApplications(ds As DataSet, userId As String) As List(Of String)

        If ds.Tables.Contains("UserApplications") Then
            Return GetUserApplications(New DataView(ds.Tables("UserApplications")), userId)
        End If
        Return New List(Of String)

    End Function

    ''' <summary>
    ''' Walks dv.Table.Rows, the view's underlying table, so any filter or sort on the view is
    ''' ignored. An empty userId matches every row with a non-blank UserId. Application ids are
    ''' trimmed, blanks skipped and duplicates kept once in first-seen order: rows
    ''' (u1,A),(u1,A),(u2,B) give ["A"] for "u1" and ["A","B"] for "".
    ''' </summary>
    Public Function GetUserApplications(dv As DataView, userId As String) As List(Of String)

        Dim result As New List(Of String)
        For Each dr As DataRow In dv.Table.Rows
            Dim tmp As String = Trim(CheckFieldForNull(dr, "UserId", String.Empty))
            If Not String.IsNullOrEmpty(tmp) And (tmp = userId Or String.IsNullOrEmpty(userId)) Then
                tmp = Trim(CheckFieldForNull(dr, "ApplicationId", String.Empty))
                If Not (String.IsNullOrEmpty(tmp) Or result.Contains(tmp)) Then
                    result.Add(tmp)
                End If
            End If
        Next
        Return result

    End Function

    ''' <summary>
    ''' An empty userId returns a blank AppUserInfo without touching the database; if the database
    ''' or DataSet is Nothing the result is also blank.
    ''' </summary>
    Public Function GetUserInfo(userId As String) As AppUserInfo

        If Not String.IsNullOrEmpty(userId) Then
            Try
                Dim db As Shenker.Library.Data.DataBase = GetCommonDatabase()
                If db IsNot Nothing Then
                    ' The table name "UserInfo" given here is the one the DataSet overload looks
                    ' for, so the two must stay in step.
                    Dim ds As DataSet = db.ExecuteDataSet({"UserInfo"}, "p_getUserInfo", userId)
                    If (ds IsNot Nothing) Then
                        Return GetUserInfo(ds, userId)
                    End If
                End If
            Catch ex As Exception
                ' Only the message is carried into the new exception, prefixed with "Database
                ' Error: ".
                Throw New Exception("Database Error: " + ex.Message)
            End Try
        End If
        Return New AppUserInfo()

    End Function

    Public Function GetUserInfo(ds As DataSet, userId As String) As AppUserInfo

        If ds.Tables.Contains("UserInfo") Then
            Return GetUserInfo(New DataView(ds.Tables("UserInfo")), userId)
        End If
        Return New AppUserInfo()

    End Function

    ''' <summary>
    ''' The first row whose trimmed UserId matches wins; with an empty userId that is simply the
    ''' first row with a non-blank UserId. No match gives a blank AppUserInfo.
    ''' </summary>
    Public Function GetUserInfo(dv As DataView, userId As String) As AppUserInfo

        For Each dr As DataRow In dv.Table.Rows
            Dim tmp As String = Trim(CheckFieldForNull(dr, "UserId", String.Empty))
            If Not String.IsNullOrEmpty(tmp) And (tmp = userId Or String.IsNullOrEmpty(userId)) Then
                Dim ui As New AppUserInfo()
                HydrateUserInfo(ui, dr)
                Return ui
            End If
        Next
        Return New AppUserInfo()

    End Function

    ''' <summary>
    ''' First and last names pass through Decode, the read-side counterpart of the Encode calls in
    ''' UpdateUserInfo. The middle initial is the only text field left untrimmed, and Email is
    ''' assigned only when the column is non-blank, so an empty column leaves any existing value on
    ''' ui as it was.
    ''' </summary>
    Public Sub HydrateUserInfo(ByRef ui As AppUserInfo, ByVal dr As DataRow)

        ui.UserId = Trim(CheckFieldForNull(dr, "UserId", String.Empty))
        ui.Name.First = Decode(CheckFieldForNull(dr, "firstname", String.Empty))
        ui.Name.Last = Decode(CheckFieldForNull(dr, "lastname", String.Empty))
        ui.Name.Middle = CheckFieldForNull(dr, "middleinitial", String.Empty)
        Dim tmp As String = Trim(CheckFieldForNull(dr, "email", String.Empty))
        If Not String.IsNullOrEmpty(tmp) Then
            ui.Email = New Shenker.Library.Business.EmailAddress(String.Empty, tmp)
        End If
        ui.Phone = Trim(CheckFieldForNull(dr, "phone", String.Empty))

    End Sub

    ''' <summary>
    ''' An empty UserId returns an ActionResult with no entries and no database call. Exceptions are
    ''' not caught here, so database failures reach the caller.
    ''' </summary>
    Public Function UpdateUserInfo(ui As AppUserInfo, actionBy As String) As ActionResult

        Dim result As New ActionResult()
        If Not String.IsNullOrEmpty(ui.UserId) Then
            Dim db As Shenker.Library.Data.DataBase = GetCommonDatabase()
            Dim tmp As String = ui.Name.MiddleInitial
            ConfirmNull(tmp)
            ConfirmNull(ui.Phone)
            Dim email As String = ui.Email.ToString()
            ConfirmNull(email)
            ' Names are sent through Encode so that HydrateUserInfo's Decode yields the same text
            ' on the next read.
            Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateUserInfo")
            db.AddInParameter(dbc, "@userId", DbType.String, ui.UserId)
            db.AddInParameter(dbc, "@firstName", DbType.String, Encode(ui.Name.First))
            db.AddInParameter(dbc, "@lastName", DbType.String, Encode(ui.Name.Last))
            db.AddInParameter(dbc, "@middleInitial", DbType.String, tmp)
            db.AddInParameter(dbc, "@email", DbType.String, email)
            db.AddInParameter(dbc, "@phone", DbType.String, ui.Phone)
            db.AddInParameter(dbc, "@actionBy", DbType.String, actionBy)
            db.AddOutParameter(dbc, "@Error", DbType.Int32, 4)
            db.ExecuteNonQuery(dbc)
            If ErrorOccured(db.GetParameterValue(dbc, "@Error")) Then
                result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure))
            Else
                result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Success))
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Returns only the first table of the result; a Nothing database gives an empty DataTable, and
    ''' errors are rethrown with the "Database Error: " prefix.
    ''' </summary>
    Public Function GetAssemblyGroupsData(userId As String) As DataTable

        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
            If db IsNot Nothing Then
                Dim ds As DataSet = db.ExecuteDataSet("p_getGroups", userId)
                Return ds.Tables(0)
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " + ex.Message)
        End Try
        Return New DataTable()

    End Function

    Public Function UpdateAssemblyGroup(ByRef g As LANDAVELAssemblyGroup, actionBy As String) As ActionResult

        Dim result As New ActionResult
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
        Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateGroup")
        db.AddInOutParameter(dbc, "@groupId", DbType.Int32, TextUtil.ParseInt(g.Id))
        db.AddInParameter(dbc, "@groupName", DbType.String, g.Name)
        db.AddInParameter(dbc, "@category", DbType.String, g.Category)
        db.AddInParameter(dbc, "@userId", DbType.String, g.UserId)
        db.AddInParameter(dbc, "@actionBy", DbType.String, actionBy)
        db.ExecuteNonQuery(dbc)
        ' CheckValueForNull falls back to the current g.Id when the output value is null, so the
        ' id is only replaced by a non-null value.
        g.Id = TextUtil.ParseInt(CheckValueForNull(db.GetParameterValue(dbc, "@groupId"), g.Id))
        Return result

    End Function

    Public Function DeleteAssemblyGroups(groupIds As List(Of String), actionBy As String) As ActionResult

        Dim result As New ActionResult()
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
        ' The ids are joined with "|" and the same delimiter is sent as @delimiter so the
        ' procedure can split them; {"3","7"} becomes "3|7". Both uses must change together.
        Dim strGroupIds As String = TextUtil.JoinFromListOfString(groupIds, "|")
        Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteGroups")
        db.AddInParameter(dbc, "@groupIds", DbType.String, strGroupIds)
        db.AddInParameter(dbc, "@delimiter", DbType.String, "|")
        db.AddInParameter(dbc, "@userId", DbType.String, actionBy)

        Try
            db.ExecuteNonQuery(dbc)
        Catch ex As Exception
            ' Logs the exception before recording Failure, so the error is kept even though it is
            ' not rethrown.
            LogError(actionBy, "apps.example", String.Empty, "CommonDB.DeleteAssemblyGroups", String.Empty, ex.Message, ex.StackTrace, String.Empty)
            result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure))
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Names the first result table "Assembly", the table GetAssemblies reads.
    ''' </summary>
    Public Function GetAssemblyList(userId As String, searchFilter As String) As DataSet

        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
            If db IsNot Nothing Then
                Return db.ExecuteDataSet({"Assembly"}, "p_getAssemblyList", userId, searchFilter)
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " + ex.Message)
        End Try
        Return New DataSet

    End Function

    ''' <summary>
    ''' The table-name list must match the order of the procedure's result sets. With items
    ''' requested it grows from {"Assembly"} to {"Assembly","AssemblyItem"}, and the same flag is
    ''' passed to the procedure as 1 or 0.
    ''' </summary>
    Public Function GetAssemblyData(assemblyId As Int32, revision As Int32, withAssemblyItems As Boolean) As DataSet

        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
            If db IsNot Nothing Then
                Dim tables() As String = {"Assembly"}
                If withAssemblyItems Then
                    ReDim Preserve tables(tables.GetUpperBound(0) + 1)
                    tables(tables.Length - 1) = "AssemblyItem"
                End If
                Return db.ExecuteDataSet(tables, "p_getAssembly", assemblyId, revision, If(withAssemblyItems, 1, 0))
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " + ex.Message)
        End Try
        Return New DataSet

    End Function

    ''' <summary>
    ''' Fetches and hydrates in one call. withAssemblyItems is used both to request the item table
    ''' and to attach items, keeping the two in agreement.
    ''' </summary>
    Public Function GetAssembly(assemblyId As Int32, revision As Int32, withAssemblyItems As Boolean) As Assembly

        Dim ds As DataSet = GetAssemblyData(assemblyId, revision, withAssemblyItems)
        Return GetAssembly(ds, assemblyId, withAssemblyItems)

    End Function

    ''' <summary>
    ''' With assemblyId above zero GetAssemblies stops after the first match, so a single-item list
    ''' is returned directly. Otherwise the list is searched by Id, and a blank Assembly is returned
    ''' when nothing matches.
    ''' </summary>
    Public Function GetAssembly(ds As DataSet, assemblyId As Int32, withAssemblyItems As Boolean) As Assembly

        Dim lst As List(Of Assembly) = GetAssemblies(ds, assemblyId, withAssemblyItems)

        If assemblyId > 0 And lst.Count = 1 Then
            Return lst(0)
        End If

        Dim a As Assembly = lst.Find(Function(item) item.Id = assemblyId)
        If a IsNot Nothing Then
            Return a
        End If

        Return New Assembly()

    End Function

    ''' <summary>
    ''' Rows with AssemblyId of zero or null are skipped, and only the first row per id is used. An
    ''' assemblyId of 0 returns every assembly, while a positive one exits the loop after its first
    ''' match. Items are taken from the same DataSet's "AssemblyItem" table.
    ''' </summary>
    Public Function GetAssemblies(ds As DataSet, assemblyId As Int32, withAssemblyItems As Boolean) As List(Of Assembly)

        Dim result As New List(Of Assembly)
        Dim assemblyIds As New List(Of Int32)

        Try
            If ds IsNot Nothing Then
                If ds.Tables.Contains("Assembly") Then
                    Dim dt As DataTable = ds.Tables("Assembly")
                    For Each dr As DataRow In dt.Rows
                        Dim tmp As Int32 = CheckFieldForNull(dr, "AssemblyId", 0)
                        If tmp > 0 And Not assemblyIds.Contains(tmp) And (assemblyId = 0 Or tmp = assemblyId) Then
                            assemblyIds.Add(tmp)
                            Dim a As New Assembly(tmp)
                            HydrateAssembly(a, dr)
                            If withAssemblyItems Then
                                a.Items = GetAssemblyItems(a.Id, ds)
                            End If
                            result.Add(a)
                            If assemblyId > 0 Then
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any exception raised while hydrating is rethrown with the "Database Error: " prefix
            ' and its message.
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Enum columns are parsed by name. A missing or unrecognised AssemblyTypeCode gives Unknown
    ''' and UnitStandard gives English, the fallbacks passed in. Audit columns carry an "Assembly_"
    ''' prefix, and the owner column is "User_Id".
    ''' </summary>
    Private Sub HydrateAssembly(ByRef a As Assembly, dr As DataRow)

        a.Id = CheckFieldForNull(dr, "AssemblyId", 0)
        a.Name = Trim(CheckFieldForNull(dr, "AssemblyName", String.Empty))
        a.AssemblyType = GetEnumValueFromName(GetType(Assembly.AssemblyTypes), Trim(CheckFieldForNull(dr, "AssemblyTypeCode", String.Empty)), Assembly.AssemblyTypes.Unknown)
        a.CurrentRevision = CheckFieldForNull(dr, "CurrentRevision", 0)
        a.Settings.Display.DimensionUnits = GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards), Trim(CheckFieldForNull(dr, "UnitStandard", String.Empty)), EngineeringUtil.UnitStandards.English)
        a.UserId = Trim(CheckFieldForNull(dr, "User_Id", String.Empty))
        a.CreatedWhen = CheckFieldForNull(dr, "Assembly_CreatedWhen", Nothing)
        a.CreatedBy.Id = CheckFieldForNull(dr, "Assembly_CreatedBy", String.Empty)
        a.CreatedBy.Name = CheckFieldForNull(dr, "Assembly_CreatedByUser", String.Empty)
        a.UpdatedWhen = CheckFieldForNull(dr, "Assembly_UpdatedWhen", Nothing)
        a.UpdatedBy.Id = CheckFieldForNull(dr, "Assembly_UpdatedBy", String.Empty)
        a.UpdatedBy.Name = CheckFieldForNull(dr, "Assembly_UpdatedByUser", String.Empty)

    End Sub

    ''' <summary>
    ''' Failure entries carry the exception message; success adds nothing. The unit standard is sent
    ''' as the enum name, which HydrateAssembly parses back by name on read.
    ''' </summary>
    Public Function UpdateAssembly(ByRef a As Assembly, source As String, revUp As Boolean, actionBy As String) As ActionResult

        Dim result As New ActionResult()
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)

        Try
            Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateAssembly")
            db.AddInOutParameter(dbc, "@assemblyId", DbType.Int32, TextUtil.ParseInt(a.Id))
            db.AddInParameter(dbc, "@assemblyName", DbType.String, a.Name)
            db.AddInParameter(dbc, "@source", DbType.String, source)
            db.AddInParameter(dbc, "@userId", DbType.String, a.UserId)
            db.AddInParameter(dbc, "@assemblyTypeCode", DbType.String, Assembly.GetAssemblyTypeCodeString(a.AssemblyType, False))
            db.AddInParameter(dbc, "@unitStandard", DbType.String, a.Settings.Display.DimensionUnits.ToString())
            db.AddInParameter(dbc, "@revUp", DbType.Boolean, If(revUp, 1, 0))
            db.AddInParameter(dbc, "@assemblyContent", DbType.String, a.ObjectGraph.ToString())
            db.AddInParameter(dbc, "@actionBy", DbType.String, actionBy)
            db.ExecuteNonQuery(dbc)
            ' As with groups, the in/out @assemblyId replaces a.Id only when the procedure returns
            ' a non-null value.
            a.Id = TextUtil.ParseInt(CheckValueForNull(db.GetParameterValue(dbc, "@assemblyId"), a.Id))
            ' The revision is bumped locally rather than re-read, and only when ExecuteNonQuery
            ' did not throw: revision 4 with revUp True becomes 5.
            a.CurrentRevision += If(revUp, 1, 0)
        Catch ex As Exception
            result.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure, ex.Message))
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Sends only the id, serialized ObjectGraph and actionBy, so name, type and revision stay
    ''' unchanged. Failure entries here carry no message.
    ''' </summary>
    Public Function UpdateAssemblyContent(a As Assembly, actionBy As String) As ActionResult

        Dim result As New ActionResult()
        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)

        Try
            Dim dbc As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateAssemblyContent")
            db.AddInParameter(dbc, "@assemblyId", DbType.Int32, TextUtil.ParseInt(a.Id))
            db.AddInParameter(dbc, "@assemblyContent", DbType.String, a.ObjectGraph.ToString())
            db.AddInParameter(dbc, "@actionBy", DbType.String, actionBy)
            db.ExecuteNonQuery(dbc)

        Catch ex As Exception
            result.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure))
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Failures are written into the caller's ByRef result and the method returns False. A False
    ''' answer therefore means "not found" only when result holds no Failure entry.
    ''' </summary>
    Public Function AssemblyNameExists(userId As String, assemblyName As String, ByRef result As ActionResult) As Boolean

        Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Assembly)
        Try
            Dim paramUserId As New SqlClient.SqlParameter("@p0", SqlDbType.VarChar)
            paramUserId.Value = userId
            Dim paramAssemblyName = New SqlClient.SqlParameter("@p1", SqlDbType.VarChar)
            paramAssemblyName.Value = assemblyName
            ' The placeholders @p0 and @p1 in the filter must match the SqlParameter names created
            ' above.
            Return RecordExists(Databases.Assembly, "Assembly", "[User_Id] = @p0 AND Name = @p1", paramUserId, paramAssemblyName)
        Catch ex As Exception
            result.Entries.Add(New ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failure))
        End Try

        Return False

    End Function

    ''' <summary>
    ''' A missing "AssemblyItem" table gives an empty list. Duplicate AssemblyItemId rows are
    ''' checked against items already kept, so only the first row per item id is used. An assemblyId
    ''' of 0 collects items of every assembly in the DataSet, and each kept row is filled by
    ''' HydrateAssemblyItem.
    ''' </summary>
    Public Function GetAssemblyItems(assemblyId As Int32, ds As DataSet) As List(Of IAssemblyItem)

        Dim result As New List(Of IAssemblyItem)

        If ds.Tables.Contains("AssemblyItem") Then
            For Each dr As DataRow In ds.Tables("AssemblyItem").Rows
                Dim assemblyItemId As Int32 = CheckFieldForNull(dr, "AssemblyItemId", 0)
                If assemblyItemId > 0 And Not result.Exists(Function(item) item.Id = assemblyItemId) Then
                    Dim tmp As Int32 = CheckFieldForNull(dr, "AssemblyId", 0)
                    If assemblyId = 0 Or tmp = assemblyId Then
                        Dim aItem As New AssemblyItem(assemblyItemId)
                        HydrateAssemblyItem(aItem, dr)
                        result.Add(aItem)
                    End If
                End If
            Next
        End If

        Return result

    End Function

End Class
