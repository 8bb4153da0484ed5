' Stand-in for Shenker.Library.Data (the in-house data-access layer); executes on MariaDB through MySqlConnector.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector
Imports Shenker.Library.Collections

Namespace Shenker.Library.Data

    Public Class ConnectionString

        Public Sub New(value As String)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As String

    End Class

    Public NotInheritable Class DatabaseFactory

        Private Sub New()
        End Sub

        Public Shared Function CreateDatabase(providerType As DataBase.ProviderTypes, connectionString As ConnectionString) As DataBase
            If connectionString Is Nothing OrElse String.IsNullOrEmpty(connectionString.Value) Then
                Throw New ArgumentException("A connection string is required.", NameOf(connectionString))
            End If
            Return New DataBase(providerType, connectionString.Value)
        End Function

    End Class

    ''' <summary>
    ''' SqlClient providers hand out SqlCommand objects that only carry text, type and parameters; they run on MariaDB
    ''' through MySqlConnector. SqlClient_Odbc hands out OdbcCommand objects that run through System.Data.Odbc.
    ''' </summary>
    Public Class DataBase

        Public Enum ProviderTypes
            SqlClient
            SqlClient02GCB
            SqlClient_Odbc
        End Enum

        ' A parameter of a stored procedure as declared in MariaDB.
        Private Class ProcedureParameter
            Public Name As String
            Public Direction As ParameterDirection
            Public IsFlag As Boolean        ' bit or tinyint(1): takes Boolean values
        End Class

        ' Parameter lists of the procedures, per connection string and procedure name.
        Private Shared ReadOnly ProcedureCache As New Dictionary(Of String, List(Of ProcedureParameter))(StringComparer.OrdinalIgnoreCase)

        Private Shared ReadOnly TopClause As New Regex("^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)

        Private ReadOnly _providerType As ProviderTypes
        Private ReadOnly _connectionString As String

        Friend Sub New(providerType As ProviderTypes, connectionString As String)
            _providerType = providerType
            _connectionString = connectionString
        End Sub

#Region "Commands and parameters"

        Public Function GetStoredProcCommand(storedProcedureName As String) As DbCommand
            Dim command As DbCommand = NewCommand()
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = storedProcedureName
            Return command
        End Function

        Public Function GetSqlStringCommand(query As String) As DbCommand
            Dim command As DbCommand = NewCommand()
            command.CommandType = CommandType.Text
            command.CommandText = query
            Return command
        End Function

        Public Sub AddInParameter(command As DbCommand, name As String, dbType As DbType, value As Object)
            AddParameter(command, name, dbType, 0, ParameterDirection.Input, value)
        End Sub

        Public Sub AddOutParameter(command As DbCommand, name As String, dbType As DbType, size As Integer)
            AddParameter(command, name, dbType, size, ParameterDirection.Output, DBNull.Value)
        End Sub

        Public Sub AddInOutParameter(command As DbCommand, name As String, dbType As DbType, value As Object)
            AddParameter(command, name, dbType, 0, ParameterDirection.InputOutput, value)
        End Sub

        Public Function GetParameterValue(command As DbCommand, name As String) As Object
            Dim parameter As DbParameter = FindParameter(command, name)
            If parameter Is Nothing Then
                Throw New IndexOutOfRangeException("The command has no parameter named '" & name & "'.")
            End If
            Return parameter.Value
        End Function

        Private Function NewCommand() As DbCommand
            If _providerType = ProviderTypes.SqlClient_Odbc Then
                Return New OdbcCommand()
            End If
            Return New SqlCommand()
        End Function

        Private Shared Sub AddParameter(command As DbCommand, name As String, dbType As DbType, size As Integer, direction As ParameterDirection, value As Object)
            Dim parameter As DbParameter = command.CreateParameter()
            parameter.ParameterName = name
            parameter.DbType = dbType
            parameter.Size = size
            parameter.Direction = direction
            parameter.Value = If(value, DBNull.Value)
            command.Parameters.Add(parameter)
        End Sub

        ' Finds a parameter by name, with or without the leading "@", ignoring case.
        Private Shared Function FindParameter(command As DbCommand, name As String) As DbParameter
            Dim wanted As String = BareName(name)
            For Each parameter As DbParameter In command.Parameters
                If String.Equals(BareName(parameter.ParameterName), wanted, StringComparison.OrdinalIgnoreCase) Then
                    Return parameter
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function BareName(name As String) As String
            Return If(name, String.Empty).TrimStart("@"c, "?"c)
        End Function

#End Region

#Region "Execution"

        Public Function ExecuteNonQuery(command As DbCommand) As Integer
            Return Execute(command, Nothing, Function(c) c.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar(command As DbCommand) As Object
            Return Execute(command, Nothing, Function(c) c.ExecuteScalar())
        End Function

        Public Function ExecuteScalar(storedProcedureName As String, ParamArray parameterValues() As Object) As Object
            Return ExecutePositional(storedProcedureName, parameterValues, Function(c) c.ExecuteScalar())
        End Function

        Public Function ExecuteDataSet(command As DbCommand) As DataSet
            Return ExecuteDataSet(command, Nothing)
        End Function

        Public Function ExecuteDataSet(command As DbCommand, tableNames() As String) As DataSet
            Return Execute(command, Nothing, Function(c) Fill(c, tableNames))
        End Function

        Public Function ExecuteDataSet(storedProcedureName As String, ParamArray parameterValues() As Object) As DataSet
            Return ExecutePositional(storedProcedureName, parameterValues, Function(c) Fill(c, Nothing))
        End Function

        Public Function ExecuteDataSet(tableNames() As String, storedProcedureName As String, ParamArray parameterValues() As Object) As DataSet
            Return ExecutePositional(storedProcedureName, parameterValues, Function(c) Fill(c, tableNames))
        End Function

        ' Result sets are named in order by tableNames; the rest keep the adapter's names (Table, Table1, ...).
        Private Shared Function Fill(command As DbCommand, tableNames() As String) As DataSet
            Dim adapter As DbDataAdapter
            If TypeOf command Is OdbcCommand Then
                adapter = New OdbcDataAdapter(DirectCast(command, OdbcCommand))
            Else
                adapter = New MySqlDataAdapter(DirectCast(command, MySqlCommand))
            End If
            Using adapter
                If tableNames IsNot Nothing Then
                    For i As Integer = 0 To tableNames.Length - 1
                        adapter.TableMappings.Add(If(i = 0, "Table", "Table" & i.ToString(CultureInfo.InvariantCulture)), tableNames(i))
                    Next
                End If
                Dim ds As New DataSet()
                adapter.Fill(ds)
                Return ds
            End Using
        End Function

        ' Values bind to the procedure's input parameters by position; Nothing (no array) means no values.
        Private Function ExecutePositional(Of T)(storedProcedureName As String, values() As Object, action As Func(Of DbCommand, T)) As T
            If values Is Nothing Then values = New Object() {}
            Dim command As DbCommand = GetStoredProcCommand(storedProcedureName)
            If TypeOf command Is OdbcCommand Then
                For Each value As Object In values
                    Dim parameter As DbParameter = command.CreateParameter()
                    parameter.Value = ToDbValue(value, False)
                    command.Parameters.Add(parameter)
                Next
                Return Execute(command, Nothing, action)
            End If
            Return Execute(command, values, action)
        End Function

        ' Runs an OdbcCommand on an OdbcConnection and a SqlCommand as a MySqlCommand on a MySqlConnection.
        Private Function Execute(Of T)(command As DbCommand, positionalValues() As Object, action As Func(Of DbCommand, T)) As T
            If TypeOf command Is OdbcCommand Then
                ' System.Data.Odbc (Mono) sends a bare procedure name as SQL; ODBC calls a procedure as {CALL name(?, ...)}.
                If command.CommandType = CommandType.StoredProcedure Then
                    command.CommandType = CommandType.Text
                    command.CommandText = "{CALL " & command.CommandText & "(" & String.Join(", ", Enumerable.Repeat("?", command.Parameters.Count)) & ")}"
                End If
                Using connection As New OdbcConnection(_connectionString)
                    connection.Open()
                    command.Connection = connection
                    Return action(command)
                End Using
            End If
            If Not TypeOf command Is SqlCommand Then
                Throw New NotSupportedException("Commands of type " & command.GetType().FullName & " are not supported by this database.")
            End If
            Using connection As New MySqlConnection(_connectionString)
                connection.Open()
                Using mySqlCommand As MySqlCommand = ToMySqlCommand(command, connection, positionalValues)
                    Dim result As T = action(mySqlCommand)
                    CopyOutputValues(command, mySqlCommand)
                    Return result
                End Using
            End Using
        End Function

        Private Function ToMySqlCommand(command As DbCommand, connection As MySqlConnection, positionalValues() As Object) As MySqlCommand
            Dim mySqlCommand As New MySqlCommand() With {.Connection = connection}

            If command.CommandType <> CommandType.StoredProcedure Then
                mySqlCommand.CommandText = ToMariaDbSql(command.CommandText)
                For Each parameter As DbParameter In command.Parameters
                    mySqlCommand.Parameters.Add(New MySqlParameter(parameter.ParameterName, ToDbValue(parameter.Value, parameter.DbType = DbType.Boolean)))
                Next
                Return mySqlCommand
            End If

            Dim procedureName As String = command.CommandText
            Dim declared As List(Of ProcedureParameter) = GetProcedureParameters(connection, procedureName)
            mySqlCommand.CommandType = CommandType.StoredProcedure
            mySqlCommand.CommandText = procedureName

            If positionalValues IsNot Nothing Then
                Dim inputCount As Integer = declared.Where(Function(p) p.Direction <> ParameterDirection.Output).Count()
                If positionalValues.Length > inputCount Then
                    Throw New ArgumentException("Procedure " & procedureName & " has " & inputCount & " input parameter(s); " & positionalValues.Length & " value(s) were given.")
                End If
                Dim position As Integer = 0
                For Each declaredParameter As ProcedureParameter In declared
                    Dim value As Object = Nothing
                    If declaredParameter.Direction <> ParameterDirection.Output Then
                        If position < positionalValues.Length Then value = positionalValues(position)
                        position += 1
                    End If
                    mySqlCommand.Parameters.Add(New MySqlParameter(declaredParameter.Name, ToDbValue(value, declaredParameter.IsFlag)) With {.Direction = declaredParameter.Direction})
                Next
                Return mySqlCommand
            End If

            ' Named parameters: each must be one of the procedure's; the procedure's other parameters get NULL.
            For Each parameter As DbParameter In command.Parameters
                If Not declared.Any(Function(p) String.Equals(p.Name, BareName(parameter.ParameterName), StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ArgumentException(parameter.ParameterName & " is not a parameter of procedure " & procedureName & ".")
                End If
            Next
            For Each declaredParameter As ProcedureParameter In declared
                Dim parameter As DbParameter = FindParameter(command, declaredParameter.Name)
                Dim value As Object = Nothing
                Dim isFlag As Boolean = declaredParameter.IsFlag
                If parameter IsNot Nothing Then
                    value = parameter.Value
                    isFlag = isFlag OrElse parameter.DbType = DbType.Boolean
                End If
                If declaredParameter.Direction = ParameterDirection.Output Then value = Nothing
                mySqlCommand.Parameters.Add(New MySqlParameter(declaredParameter.Name, ToDbValue(value, isFlag)) With {.Direction = declaredParameter.Direction})
            Next
            Return mySqlCommand
        End Function

        ' Copies OUT and INOUT values back into the caller's output parameters, typed by their DbType.
        Private Shared Sub CopyOutputValues(command As DbCommand, mySqlCommand As MySqlCommand)
            If command.CommandType <> CommandType.StoredProcedure Then Return
            For Each mySqlParameter As MySqlParameter In mySqlCommand.Parameters
                If mySqlParameter.Direction = ParameterDirection.Input Then Continue For
                Dim parameter As DbParameter = FindParameter(command, mySqlParameter.ParameterName)
                If parameter IsNot Nothing AndAlso parameter.Direction <> ParameterDirection.Input Then
                    parameter.Value = FromDbValue(mySqlParameter.Value, parameter.DbType)
                End If
            Next
        End Sub

        Private Function GetProcedureParameters(connection As MySqlConnection, procedureName As String) As List(Of ProcedureParameter)
            Dim key As String = _connectionString & "|" & procedureName
            SyncLock ProcedureCache
                Dim cached As List(Of ProcedureParameter) = Nothing
                If ProcedureCache.TryGetValue(key, cached) Then Return cached
            End SyncLock

            Const sql As String =
                "SELECT p.PARAMETER_NAME, p.PARAMETER_MODE, p.DATA_TYPE, p.DTD_IDENTIFIER " &
                "FROM information_schema.ROUTINES r " &
                "LEFT JOIN information_schema.PARAMETERS p ON p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA AND p.SPECIFIC_NAME = r.ROUTINE_NAME " &
                "AND p.ROUTINE_TYPE = 'PROCEDURE' AND p.ORDINAL_POSITION > 0 " &
                "WHERE r.ROUTINE_SCHEMA = DATABASE() AND r.ROUTINE_NAME = @name AND r.ROUTINE_TYPE = 'PROCEDURE' " &
                "ORDER BY p.ORDINAL_POSITION"
            Dim found As Boolean = False
            Dim list As New List(Of ProcedureParameter)
            Using query As New MySqlCommand(sql, connection)
                query.Parameters.AddWithValue("@name", procedureName)
                Using reader As MySqlDataReader = query.ExecuteReader()
                    While reader.Read()
                        found = True
                        If reader.IsDBNull(0) Then Continue While
                        Dim mode As String = reader.GetString(1).ToUpperInvariant()
                        Dim dataType As String = reader.GetString(2).ToLowerInvariant()
                        Dim declaration As String = reader.GetString(3).ToLowerInvariant()
                        list.Add(New ProcedureParameter With {
                            .Name = reader.GetString(0),
                            .Direction = If(mode = "OUT", ParameterDirection.Output, If(mode = "INOUT", ParameterDirection.InputOutput, ParameterDirection.Input)),
                            .IsFlag = dataType = "bit" OrElse declaration.StartsWith("tinyint(1)", StringComparison.Ordinal)})
                    End While
                End Using
            End Using
            If Not found Then
                Throw New InvalidOperationException("Procedure " & procedureName & " cannot be found in database " & connection.Database & ".")
            End If

            SyncLock ProcedureCache
                ProcedureCache(key) = list
            End SyncLock
            Return list
        End Function

#End Region

#Region "Values and SQL text"

        ' Nothing goes out as DBNull; numbers and "True"/"False" for bit/Boolean parameters go out as Booleans (-1 = True).
        Private Shared Function ToDbValue(value As Object, isFlag As Boolean) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            If isFlag Then
                Select Case Type.GetTypeCode(value.GetType())
                    Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                         TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture) <> 0D
                    Case TypeCode.String
                        Dim flag As Boolean
                        If Boolean.TryParse(DirectCast(value, String).Trim(), flag) Then Return flag
                End Select
            End If
            Return value
        End Function

        ' Output values typed as SqlClient would type them for the parameter's DbType.
        Private Shared Function FromDbValue(value As Object, dbType As DbType) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            Try
                Select Case dbType
                    Case DbType.Boolean
                        Return Convert.ToBoolean(value, CultureInfo.InvariantCulture)
                    Case DbType.Int32
                        Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
                    Case DbType.Int64
                        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
                    Case DbType.Double
                        Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
                    Case DbType.Decimal
                        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                    Case DbType.String, DbType.StringFixedLength, DbType.AnsiString, DbType.AnsiStringFixedLength
                        Return Convert.ToString(value, CultureInfo.InvariantCulture)
                    Case DbType.DateTime, DbType.Date
                        Return Convert.ToDateTime(value, CultureInfo.InvariantCulture)
                    Case DbType.Guid
                        If TypeOf value Is Guid Then Return value
                        Return New Guid(value.ToString())
                End Select
            Catch ex As FormatException
            Catch ex As InvalidCastException
            Catch ex As OverflowException
            End Try
            Return value
        End Function

        ' T-SQL to MariaDB: [name] becomes `name` outside string literals; a leading SELECT TOP n becomes a trailing LIMIT n.
        Private Shared Function ToMariaDbSql(sql As String) As String
            Dim text As New StringBuilder(sql.Length)
            Dim inLiteral As Boolean = False
            For Each c As Char In sql
                If c = "'"c Then
                    inLiteral = Not inLiteral
                    text.Append(c)
                ElseIf Not inLiteral AndAlso (c = "["c OrElse c = "]"c) Then
                    text.Append("`"c)
                Else
                    text.Append(c)
                End If
            Next
            Dim result As String = text.ToString()
            Dim top As Match = TopClause.Match(result)
            If top.Success Then
                result = "SELECT " & result.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value
            End If
            Return result
        End Function

#End Region

    End Class

    Public Class FilteredResultset(Of T)

        Public Sub New(recordCount As Integer, virtualCount As Integer, items As IEnumerable(Of T))
            Me.RecordCount = recordCount
            Me.VirtualCount = virtualCount
            If TypeOf items Is RichList(Of T) Then
                Me.Items = DirectCast(items, RichList(Of T))
            ElseIf items IsNot Nothing Then
                Me.Items = New RichList(Of T)(items)
            Else
                Me.Items = New RichList(Of T)()
            End If
        End Sub

        Public ReadOnly Property RecordCount As Integer
        Public ReadOnly Property VirtualCount As Integer
        Public ReadOnly Property Items As RichList(Of T)

    End Class

    Public Class SortDefinition

        Public Enum SortDirection
            Ascending
            Descending
        End Enum

        Public Sub New(field As String, direction As SortDirection)
            Me.Field = field
            Me.Direction = direction
        End Sub

        Public ReadOnly Property Field As String
        Public ReadOnly Property Direction As SortDirection

    End Class

End Namespace
