' Provides shared data-access helpers: generic existence, delete and single-value queries over SQL
' Server, OLE DB and ODBC commands, random unique-ID generation, spreadsheet connections,
' configuration and temp-item storage, login, maintenance and error logging, and row-to-object
' hydration. Every helper taking a Databases value resolves it through GetDatabase, which builds a
' fresh DataBase from a named connection string on each call and returns Nothing on failure, so
' the DataBase overloads guard against Nothing before building commands. The query helpers
' assemble SQL text from the table, field and criteria strings given and attach caller parameters
' in order. Stored-procedure helpers either report failure through an ActionResult, fall back to
' an empty value, or wrap and rethrow, depending on the method.
Imports Shenker.Library
Imports Shenker.Library.Data
Imports Shenker.Library.Auditing
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LANDAVEL.Apps.Common.Core.Account

Partial Public Class CommonDB
  Inherits ObjectBase

#Region "Helper Functions"

  ''' <summary>
  ''' Resolves the enum to a connection and defers to the DataBase overload; a Nothing result from
  ''' GetDatabase surfaces there as the "cannot be found" exception.
  ''' </summary>
  Public Function RecordExists(db As Databases, table As String, criteriaExpression As String, ParamArray parameters() As SqlParameter) As Boolean
    Return Me.RecordExists(GetDatabase(db), table, criteriaExpression, parameters)
  End Function

  Public Function RecordExists(db As DataBase, table As String, criteriaExpression As String, ParamArray parameters() As SqlParameter) As Boolean
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    ' The query yields the literal 'True' for a match; with no matching row the scalar comes back
    ' empty and CBool(Nothing) gives False, so a hit returns True and a miss returns False.
    Dim sql As String = "SELECT TOP 1 'True' FROM " & table & " WHERE " & criteriaExpression
    ' The cast assumes the DataBase was created for the SqlClient provider; a different provider's
    ' command fails the DirectCast here.
    Dim cmd As SqlCommand = DirectCast(db.GetSqlStringCommand(sql), SqlCommand)
    ' Parameters are added in array order and must match the named placeholders used in
    ' criteriaExpression, for example "id=@p0" with a parameter named "@p0".
    If parameters IsNot Nothing Then
      For Each param As SqlParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return CBool(db.ExecuteScalar(cmd))
  End Function

  ''' <summary>
  ''' Passes no parameters, so the criteria must be a complete literal condition.
  ''' </summary>
  Public Function DeleteRecords(db As Databases, table As String, criteriaExpression As String) As Integer
    Return Me.DeleteRecords(GetDatabase(db), table, criteriaExpression, Nothing)
  End Function

  Public Function DeleteRecords(db As DataBase, table As String, criteriaExpression As String, parameters() As SqlParameter) As Integer
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "DELETE FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As SqlCommand = DirectCast(db.GetSqlStringCommand(sql), SqlCommand)
    If parameters IsNot Nothing Then
      For Each param As SqlParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    ' Returns the count of rows the DELETE affected, 0 when nothing matched.
    Return db.ExecuteNonQuery(cmd)
  End Function

  Public Function GetScalar(db As Databases, table As String, field As String, criteriaExpression As String, parameters() As SqlParameter) As Object
    Return Me.GetScalar(GetDatabase(db), table, field, criteriaExpression, parameters)
  End Function

  Public Function GetScalar(db As DataBase, table As String, field As String, criteriaExpression As String, parameters() As SqlParameter) As Object
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    ' Returns only the first column of the first row the query yields; the field string may be any
    ' select expression.
    Dim sql As String = "SELECT " & field & " FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As SqlCommand = DirectCast(db.GetSqlStringCommand(sql), SqlCommand)
    If parameters IsNot Nothing Then
      For Each param As SqlParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return db.ExecuteScalar(cmd)
  End Function

  ''' <summary>
  ''' Draws random IDs until one is absent from idFieldName in the table, so the result is not
  ''' present when checked; each probe resolves a new database connection through the enum overload.
  ''' </summary>
  Public Function CreateUniqueId(database As Databases, tablename As String, idFieldName As String) As String
    Dim p0 As SqlParameter = New SqlParameter("@p0", SqlDbType.NChar)
    p0.Value = GetNewId()
    ' SqlClient binds by name, so the criteria text uses the parameter's own name "@p0".
    While Me.RecordExists(database, tablename, idFieldName & "=" & p0.ParameterName, New SqlParameter() {p0})
      p0.Value = GetNewId()
    End While
    Return CStr(p0.Value)
  End Function

  Public Function RecordExists(db As Databases, table As String, criteriaExpression As String, parameters() As OleDbParameter) As Boolean
    Return Me.RecordExists(GetDatabase(db), table, criteriaExpression, parameters)
  End Function

  Public Function RecordExists(db As DataBase, table As String, criteriaExpression As String, parameters() As OleDbParameter) As Boolean
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    ' Same existence test as the SqlClient version, but OLE DB placeholders are positional "?"
    ' marks, so array order alone decides binding.
    Dim sql As String = "SELECT TOP 1 'True' FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OleDbCommand = DirectCast(db.GetSqlStringCommand(sql), OleDbCommand)
    If parameters IsNot Nothing Then
      For Each param As OleDbParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return CBool(db.ExecuteScalar(cmd))
  End Function

  Public Function DeleteRecords_OleDB(db As Databases, table As String, criteriaExpression As String) As Integer
    Return Me.DeleteRecords_OleDB(GetDatabase(db), table, criteriaExpression, Nothing)
  End Function

  ''' <summary>
  ''' Mirrors DeleteRecords for OLE DB commands; parameter names are ignored and the order must
  ''' follow the "?" marks in the criteria.
  ''' </summary>
  Public Function DeleteRecords_OleDB(db As DataBase, table As String, criteriaExpression As String, parameters() As OleDbParameter) As Integer
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "DELETE FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OleDbCommand = DirectCast(db.GetSqlStringCommand(sql), OleDbCommand)
    If parameters IsNot Nothing Then
      For Each param As OleDbParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return db.ExecuteNonQuery(cmd)
  End Function

  Public Function GetScalar(db As Databases, table As String, field As String, criteriaExpression As String, parameters() As OleDbParameter) As Object
    Return Me.GetScalar(GetDatabase(db), table, field, criteriaExpression, parameters)
  End Function

  Public Function GetScalar(db As DataBase, table As String, field As String, criteriaExpression As String, parameters() As OleDbParameter) As Object
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "SELECT " & field & " FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OleDbCommand = DirectCast(db.GetSqlStringCommand(sql), OleDbCommand)
    If parameters IsNot Nothing Then
      For Each param As OleDbParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return db.ExecuteScalar(cmd)
  End Function

  ''' <summary>
  ''' Same retry loop as CreateUniqueId, with a positional "?" placeholder because OLE DB does not
  ''' bind by name.
  ''' </summary>
  Public Function CreateUniqueId_OleDB(database As Databases, tablename As String, idFieldName As String) As String
    Dim p0 As OleDbParameter = New OleDbParameter("@p0", SqlDbType.NChar)
    p0.Value = GetNewId()
    While Me.RecordExists(database, tablename, idFieldName & "=?", New OleDbParameter() {p0})
      p0.Value = GetNewId()
    End While
    Return CStr(p0.Value)
  End Function

  ''' <summary>
  ''' Defaults to a header row, intermixed-type reading and the "Excel 8.0;" extended property.
  ''' </summary>
  Public Function GetExcelConnection(path As String) As OleDbConnection
    Return GetExcelConnection(path, True, True, "Excel 8.0;")
  End Function

  ''' <summary>
  ''' Returns an already opened connection; the caller owns it and must close it.
  ''' </summary>
  Public Function GetExcelConnection(path As String, UseHeaderRow As Boolean, UserIntermixed As Boolean, excelVersion As String) As OleDbConnection

    Dim connection As OleDbConnection = Nothing
    Try
      Try
        Dim connectionStringBuilder As New Text.StringBuilder
        connectionStringBuilder.Append("Provider=Microsoft.ACE.OLEDB.12.0;")
        connectionStringBuilder.Append("Data Source=")
        connectionStringBuilder.Append(path)
        connectionStringBuilder.Append(";Extended Properties='")
        connectionStringBuilder.Append(excelVersion)
        ' HDR=Yes makes the first sheet row supply column names; HDR=No exposes it as data.
        If UseHeaderRow Then
          connectionStringBuilder.Append(";HDR=Yes")
        Else
          connectionStringBuilder.Append(";HDR=No")
        End If
        ' IMEX=1 asks the provider to read columns of mixed types as text; nothing is appended
        ' when false, leaving the provider default.
        If UserIntermixed Then
          connectionStringBuilder.Append(";IMEX=1")
        End If
        ' Closes the quoted Extended Properties value opened earlier; without the closing quote
        ' the extra settings would not parse as one property.
        connectionStringBuilder.Append("';")
        connection = New OleDbConnection(connectionStringBuilder.ToString)
        connection.Open()
      Catch ex As Exception
        ' The inner handler rewraps any build or open failure with a readable prefix, which the
        ' outer handler then rethrows unchanged.
        Throw New Exception("Failed to connect to Excel File: " & ex.Message)
      End Try
    Catch ex As Exception
      ' Closes a connection that was constructed but failed to open, so no half-made connection is
      ' left behind.
      If connection IsNot Nothing Then
        connection.Close()
      End If
      Throw
    End Try

    Return connection
  End Function


  Public Function RecordExists(db As Databases, table As String, criteriaExpression As String, parameters() As OdbcParameter) As Boolean
    Return Me.RecordExists(GetDatabase(db), table, criteriaExpression, parameters)
  End Function

  ''' <summary>
  ''' ODBC variant of the existence test; placeholders are positional "?" marks as with OLE DB.
  ''' </summary>
  Public Function RecordExists(db As DataBase, table As String, criteriaExpression As String, parameters() As OdbcParameter) As Boolean
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "SELECT TOP 1 'True' FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OdbcCommand = DirectCast(db.GetSqlStringCommand(sql), OdbcCommand)
    If parameters IsNot Nothing Then
      For Each param As OdbcParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return CBool(db.ExecuteScalar(cmd))
  End Function

  Public Function DeleteRecords_Odbc(db As Databases, table As String, criteriaExpression As String) As Integer
    Return Me.DeleteRecords_Odbc(GetDatabase(db), table, criteriaExpression, Nothing)
  End Function

  Public Function DeleteRecords_Odbc(db As DataBase, table As String, criteriaExpression As String, parameters() As OdbcParameter) As Integer
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "DELETE FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OdbcCommand = DirectCast(db.GetSqlStringCommand(sql), OdbcCommand)
    If parameters IsNot Nothing Then
      For Each param As OdbcParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return db.ExecuteNonQuery(cmd)
  End Function

  Public Function GetScalar(db As Databases, table As String, field As String, criteriaExpression As String, parameters() As OdbcParameter) As Object
    Return Me.GetScalar(GetDatabase(db), table, field, criteriaExpression, parameters)
  End Function

  Public Function GetScalar(db As DataBase, table As String, field As String, criteriaExpression As String, parameters() As OdbcParameter) As Object
    If db Is Nothing Then
      Throw New Exception("Database: cannot be found")
    End If
    Dim sql As String = "SELECT " & field & " FROM " & table & " WHERE " & criteriaExpression
    Dim cmd As OdbcCommand = DirectCast(db.GetSqlStringCommand(sql), OdbcCommand)
    If parameters IsNot Nothing Then
      For Each param As OdbcParameter In parameters
        cmd.Parameters.Add(param)
      Next
    End If
    Return db.ExecuteScalar(cmd)
  End Function

  ''' <summary>
  ''' ODBC retry loop matching CreateUniqueId_OleDB, binding the candidate to the single "?"
  ''' placeholder.
  ''' </summary>
  Public Function CreateUniqueId_Odbc(database As Databases, tablename As String, idFieldName As String) As String
    Dim p0 As OdbcParameter = New OdbcParameter("@p0", SqlDbType.NChar)
    p0.Value = GetNewId()
    While Me.RecordExists(database, tablename, idFieldName & "=?", New OdbcParameter() {p0})
      p0.Value = GetNewId()
    End While
    Return CStr(p0.Value)
  End Function

  ''' <summary>
  ''' Produces a 15-character alphanumeric ID in mixed case; collisions are handled by the
  ''' CreateUniqueId loops, not here.
  ''' </summary>
  Private Function GetNewId() As String
    Return Shenker.Library.Utilities.TextUtil.GenerateID(Shenker.Library.Utilities.TextUtil.IDTypes.AlphaNumeric, 15, True, Shenker.Library.Utilities.TextUtil.TextCase.Mixed)
  End Function


  ''' <summary>
  ''' Returns a Pair whose First is the total record count and whose Second is the displayed count;
  ''' both stay 0 when the DataSet is Nothing or lacks the named table.
  ''' </summary>
  Public Function GetFilteredResultsetStats(ds As DataSet, resultsTableName As String) As System.Web.UI.Pair
    Dim totalCount As Integer = 0
    Dim displayCount As Integer = 0

    If ds IsNot Nothing Then
      If ds.Tables.Contains(resultsTableName) Then
        Dim sqlView As DataView = New DataView(ds.Tables(resultsTableName))
        ' Reads the RecordCount and VirtualCount columns through the view, substituting 0 when the
        ' value is null.
        totalCount = CInt(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(sqlView, "RecordCount", 0, 0))
        displayCount = CInt(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(sqlView, "VirtualCount", 0, 0))
      End If
    End If

    Return New System.Web.UI.Pair(totalCount, displayCount)
  End Function


#End Region

#Region " Property Delegates "

  Public Function GetCommonDatabase() As DataBase
    Return GetDatabase(Databases.Common)
  End Function

  ''' <summary>
  ''' Each call creates a new DataBase from the named connection string in configuration; callers do
  ''' not share an instance.
  ''' </summary>
  Public Shared Function GetDatabase(db As Databases) As DataBase
    Try
      Select Case db
        Case Databases.AccountStorage
          ' AccountStorage and GRMS use different provider types from the other entries, so
          ' commands built on them differ from the SqlClient ones.
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient02GCB, New ConnectionString(ConfigurationManager.ConnectionStrings("AccountStorageDatabase").ConnectionString))
        Case Databases.Common
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient, New ConnectionString(ConfigurationManager.ConnectionStrings("CommonDatabase").ConnectionString))
        Case Databases.Engineering
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient, New ConnectionString(ConfigurationManager.ConnectionStrings("EngineeringDatabase").ConnectionString))
        Case Databases.Intranet
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient, New ConnectionString(ConfigurationManager.ConnectionStrings("IntranetDatabase").ConnectionString))
        Case Databases.Assembly
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient, New ConnectionString(ConfigurationManager.ConnectionStrings("AssemblyDatabase").ConnectionString))
        Case Databases.RealCommon
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient, New ConnectionString(ConfigurationManager.ConnectionStrings("RealCommonDatabase").ConnectionString))
        Case Databases.GRMS
          Return DatabaseFactory.CreateDatabase(DataBase.ProviderTypes.SqlClient_Odbc, New ConnectionString(ConfigurationManager.ConnectionStrings("GRMSDatabase").ConnectionString))
      End Select
    Catch ex As Exception
    End Try
    ' Reached for an enum value with no case, or when creation throws, for example when the named
    ' connection string is absent and reading it raises a null reference; callers must expect
    ' Nothing.
    Return Nothing
  End Function


#Region " Configuration Settings"
  ''' <summary>
  ''' Any database failure is rethrown with a "Database Error:" prefix, while a missing database or
  ''' an empty result yields default settings instead.
  ''' </summary>
  Public Function GetConfigurationSettings() As ConfigurationSettings
    Try
      Dim db As DataBase = GetCommonDatabase()
      If db IsNot Nothing Then
        ' Names the procedure's first result table "ConfigurationSettings" so it can be looked up
        ' by that name below.
        Dim tables() As String = {"ConfigurationSettings"}
        Dim ds As DataSet = db.ExecuteDataSet(tables, "p_getConfigurationSettings", Nothing)
        If ds IsNot Nothing Then
          Return GetConfigurationSettings(New DataView(ds.Tables("ConfigurationSettings")))
        End If
      End If
    Catch ex As Exception
      Throw New Exception("Database Error: " & ex.Message)
    End Try
    Return New ConfigurationSettings
  End Function

  ''' <summary>
  ''' Iterates the view's underlying table, so any view filter or sort is ignored; each row
  ''' overwrites the same fields, leaving the last row's values in effect.
  ''' </summary>
  Public Function GetConfigurationSettings(dv As DataView) As ConfigurationSettings

    Dim settings As New ConfigurationSettings

    For Each dr As DataRow In dv.Table.Rows
      HydrateConfigurationSettings(settings, dr)
    Next

    Return settings

  End Function

  ''' <summary>
  ''' Missing or null columns become empty strings and every value is trimmed of surrounding spaces.
  ''' </summary>
  Private Sub HydrateConfigurationSettings(ByRef settings As ConfigurationSettings, dr As DataRow)
    settings.TripleDesKey = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "tripledeskey", String.Empty)))
    settings.TripleDesIV = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "tripledesiv", String.Empty)))
    settings.KeyHash = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "keyHash", String.Empty)))
    settings.KeySalt = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "keySalt", String.Empty)))
  End Sub

#End Region


  ''' <summary>
  ''' Has no error handling: a failed connection or procedure call propagates to the caller.
  ''' </summary>
  Public Sub InsertLoginLog(userId As String, source As String)
    Dim db As DataBase = CommonDB.GetDatabase(CommonDB.Databases.Common)
    Dim com As DbCommand = db.GetStoredProcCommand("p_insertLoginLog")
    db.AddInParameter(com, "@userId", DbType.String, userId)
    db.AddInParameter(com, "@source", DbType.String, source)
    db.ExecuteNonQuery(com)
  End Sub

  ''' <summary>
  ''' maintenanceId is ByRef so the identifier set by the procedure reaches the caller, letting it
  ''' later end the same entry.
  ''' </summary>
  Public Function CreateMaintenanceLogEntry(ByRef maintenanceId As Integer, data As String) As ActionResult
    Return Me.UpdateMaintenanceLogEntry(maintenanceId, data, False)
  End Function

  ''' <summary>
  ''' Marks the entry as finished; maintenanceId is passed by value here, so any changed value
  ''' returned by the procedure is not seen by the caller.
  ''' </summary>
  Public Function EndMaintenanceLogEntry(maintenanceId As Integer, data As String) As ActionResult
    Return Me.UpdateMaintenanceLogEntry(maintenanceId, data, True)
  End Function

  ''' <summary>
  ''' Database and command setup run outside the Try, so their failures throw; only execution
  ''' failures become a Failure entry in the returned ActionResult.
  ''' </summary>
  Public Function UpdateMaintenanceLogEntry(ByRef maintenanceId As Integer, data As String, isEnd As Boolean) As ActionResult
    Dim result As New ActionResult()
    Dim db As DataBase = GetDatabase(Databases.Common)
    Dim com As DbCommand = db.GetStoredProcCommand("p_updateMaintenanceLog")
    ' Sent as an in/out parameter so the procedure can return the identifier for a newly created
    ' entry.
    db.AddInOutParameter(com, "@maintenanceId", DbType.Int64, maintenanceId)
    db.AddInParameter(com, "@isEnd", DbType.Boolean, isEnd)
    db.AddInParameter(com, "@data", DbType.String, data)

    Try
      db.ExecuteNonQuery(com)
      ' Leaves maintenanceId unchanged when the procedure returns a null identifier.
      If Not Convert.IsDBNull(db.GetParameterValue(com, "@maintenanceId")) Then
        maintenanceId = CInt(db.GetParameterValue(com, "@maintenanceId"))
      End If
    Catch ex As Exception
      result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Failure, ex.Message))
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Shared so it can be called without an instance, as DeleteTempItemValue does; writes to the
  ''' RealCommon database.
  ''' </summary>
  Public Overloads Shared Function LogError(userName As String, domain As String, application As String, location As String, code As String, _
                           message As String, stacktrace As String, data As String) As ActionResult
    Dim result As New ActionResult()
    Dim db As DataBase = GetDatabase(Databases.RealCommon)
    Dim com As DbCommand = db.GetStoredProcCommand("p_logError")
    db.AddInParameter(com, "@userName", DbType.String, userName)
    db.AddInParameter(com, "@domain", DbType.String, domain)
    db.AddInParameter(com, "@application", DbType.String, application)
    db.AddInParameter(com, "@location", DbType.String, location)
    db.AddInParameter(com, "@code", DbType.String, code)
    db.AddInParameter(com, "@message", DbType.String, message)
    db.AddInParameter(com, "@stackTrace", DbType.String, stacktrace)
    db.AddInParameter(com, "@data", DbType.String, data)
    ' The procedure's output identifier is registered but not read back; the result carries only
    ' success or failure.
    db.AddInOutParameter(com, "@errorId", DbType.Int32, 0)

    ' Logging failures are captured in the ActionResult instead of thrown, so callers are not
    ' interrupted by a failed log write.
    Try
      db.ExecuteNonQuery(com)
    Catch ex As Exception
      result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Failure, ex.Message))
    End Try
    Return result
  End Function


  ''' <summary>
  ''' Guid.Empty skips the database and returns an empty string; any exception and a null value also
  ''' return an empty string.
  ''' </summary>
  Public Function GetTempItemValue(tempItemGuid As Guid) As String
    If tempItemGuid <> Guid.Empty Then

      Try
        Dim db As DataBase = GetDatabase(Databases.RealCommon)
        If db IsNot Nothing Then
          ' Positional-value ExecuteScalar: the GUID is passed as the procedure's only argument.
          Return CStr(Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.ExecuteScalar("p_getTempItemValue", tempItemGuid), String.Empty))
        End If
      Catch ex As Exception

      End Try

    End If

    Return String.Empty

  End Function

  ''' <summary>
  ''' Returns the GUID output by the procedure, or Guid.Empty when execution fails or the output is
  ''' null.
  ''' </summary>
  Public Function UpdateTempItemValue(itemGUID As Guid, itemValue As String, scope As String, user As String) As Guid
    Dim db As DataBase = GetDatabase(Databases.RealCommon)
    Dim com As DbCommand = db.GetStoredProcCommand("p_updateTempItemValue")

    ' In/out so the procedure can return a GUID other than the one sent, which becomes this
    ' method's return value.
    db.AddInOutParameter(com, "@tempItemGuid", DbType.Guid, itemGUID)
    db.AddInParameter(com, "@tempItemValue", DbType.String, itemValue)
    db.AddInParameter(com, "@scope", DbType.String, scope)
    db.AddInParameter(com, "@user", DbType.String, user)
    Try

      db.ExecuteNonQuery(com)
      Return DirectCast(Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(com, "@tempItemGuid"), Guid.Empty), Guid)
    Catch ex As Exception

    End Try
    Return Guid.Empty
  End Function

  ''' <summary>
  ''' On failure the exception is logged with actionBy as the user and a Failure entry without a
  ''' message is added; the exception is not rethrown.
  ''' </summary>
  Public Function DeleteTempItemValue(tempItemGuid As Guid, actionBy As String) As Shenker.Library.Auditing.ActionResult
    Dim result As New Shenker.Library.Auditing.ActionResult
    Dim db As DataBase = GetDatabase(Databases.RealCommon)
    Dim com As DbCommand = db.GetStoredProcCommand("p_deleteTempItemValue")
    db.AddInParameter(com, "@tempItemGuid", DbType.Guid, tempItemGuid)
    Try
      db.ExecuteNonQuery(com)
    Catch ex As Exception
      CommonDB.LogError(actionBy, "corp.example", String.Empty, "CommonDB.DeleteTempItemValue", String.Empty, ex.Message, ex.StackTrace, String.Empty)
      result.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Failure))
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Calls the named procedure with searchString and userId first, followed by any additional
  ''' parameters, and returns the first table of the result.
  ''' </summary>
  Public Function GetLookupData(dbType As Databases, lookupStoredProcedureName As String, searchString As String, userId As Object,
    Optional additionalParameters As List(Of Object) = Nothing) As DataTable

    Try
      Dim ILookupIBusinessObjectsDB As DataBase = CommonDB.GetDatabase(dbType)
      If ILookupIBusinessObjectsDB IsNot Nothing Then
        Dim inputParams() As Object = {searchString, userId}

        If additionalParameters Is Nothing Then additionalParameters = New List(Of Object)
        ' The upper bound is 1 plus the extra count, so for 2 extra values the array holds 4
        ' elements in the order search, user, extra 1, extra 2.
        Dim combinedArray(inputParams.Length - 1 + additionalParameters.Count) As Object
        inputParams.CopyTo(combinedArray, 0)
        ' With no extra parameters the array holds just the two base inputs.
        If additionalParameters.Count > 0 Then
          additionalParameters.CopyTo(combinedArray, inputParams.Length)
        End If

        Dim ds As DataSet = ILookupIBusinessObjectsDB.ExecuteDataSet(lookupStoredProcedureName, combinedArray)
        Return Shenker.Library.Utilities.DBUtil.GetFirstDataTable(ds)

      End If
    Catch ex As Exception
      ' Wraps any failure, including one raised inside the procedure, with the method name as a
      ' prefix.
      Throw New Exception("CommonDB.GetLookupData: " & ex.Message)
    End Try

    ' Reached only when the database cannot be resolved; an empty table has no columns.
    Return New DataTable()
  End Function


#End Region

#Region "Hydration (Replacement)"
  ''' <summary>
  ''' The prefix is prepended to each column name, so prefix "a_" reads "a_id", "a_name" and
  ''' "a_description"; rows with a blank id leave obj untouched.
  ''' </summary>
  Private Sub HydrateGenericObject(ByRef obj As GenericObject, dr As DataRow, prefix As String)

    Dim objId As String = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "id", String.Empty)))
    If Not String.IsNullOrEmpty(objId) Then
      obj.Id = objId

      ' The name is trimmed after decoding while the description keeps its surrounding whitespace.
      obj.Name = Trim(Shenker.Library.Utilities.DBUtil.Decode(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "name", String.Empty))))
      obj.Description = Shenker.Library.Utilities.DBUtil.Decode(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "description", String.Empty)))

    End If
  End Sub

  ''' <summary>
  ''' A null isdeleted converts to False; null dates come through as empty nullable values rather
  ''' than a default date.
  ''' </summary>
  Private Sub HydrateBusinessObject(ByRef obj As IBusinessObject, dr As DataRow, prefix As String)

    obj.IsDeleted = CBool(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "isdeleted", Nothing))
    obj.CreatedWhen = DirectCast(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "createdwhen", Nothing), Date?)
    obj.UpdatedWhen = DirectCast(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, prefix & "updatedwhen", Nothing), Date?)

  End Sub

  ''' <summary>
  ''' Fills the shared identity and audit fields first using the prefix, then reads accountid
  ''' without the prefix, so that column must appear under its bare name.
  ''' </summary>
  Private Sub HydrateLANDAVELAccountChild(ByRef obj As IAccountChild, dr As DataRow, prefix As String)
    HydrateGenericObject(obj, dr, prefix)
    HydrateBusinessObject(obj, dr, prefix)

    obj.AccountId = Trim(CStr(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "accountid", String.Empty)))

  End Sub

#End Region

End Class
