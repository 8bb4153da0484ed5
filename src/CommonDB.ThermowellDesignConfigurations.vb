' Reads thermowell design configurations from the Common database through stored procedures and
' turns the returned DataSet into ThermowellDesignConfiguration objects. Each public query picks a
' procedure and the result table names it expects, calls ExecuteDataSet, and hands the DataSet to
' the shared converter GetThermowellDesignConfigurations(ds, userId). That converter builds one
' configuration per distinct id and attaches a tag number profile when a TagNumberProfile table
' came back. Any exception on the database path is rethrown as a plain Exception whose message
' starts with "Database Error: ". Empty input or missing results give an empty list, while the two
' single-item lookups return Nothing or a blank object.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.UI
Imports Telerik.Web.UI
Imports Shenker.Library
Imports Shenker.Library.Data
Imports Shenker.Library.Data.SqlClient
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports Shenker.Library.Collections
Imports LANDAVEL.Apps.Common.Services.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Classes
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.SecurityBase.Client
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.SecondaryMaterial

Partial Public Class CommonDB
    Inherits ObjectBase


#Region " Private Methods "
    ''' <summary>
    ''' Copies one data row into an existing profile. The fields shared by assembly children are set
    ''' first through HydrateAssemblyChild with the "TagNumber" prefix. Then fifteen fixed tag slots
    ''' are set, each from three columns. Every value is read with String.Empty as its null
    ''' fallback, passed through Decode and then trimmed, so a slot with no data ends up holding
    ''' empty strings rather than Nothing.
    ''' </summary>
    Private Sub HydrateAssemblyTagNumberProfile(ByRef tnp As LANDAVELAssemblyTagNumberProfile, ByVal dr As DataRow)
        HydrateAssemblyChild(tnp, dr, "TagNumber")
        ' Slots 1 to 15 repeat one pattern with the slot number as column suffix; for example,
        ' slot 7 reads TagNumber7, ServiceDescription7 and PID7 into Name, Description and P_ID.
        tnp.TagNumber1.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber1", String.Empty)))
        tnp.TagNumber1.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription1", String.Empty)))
        tnp.TagNumber1.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID1", String.Empty)))
        tnp.TagNumber2.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber2", String.Empty)))
        tnp.TagNumber2.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription2", String.Empty)))
        tnp.TagNumber2.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID2", String.Empty)))
        tnp.TagNumber3.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber3", String.Empty)))
        tnp.TagNumber3.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription3", String.Empty)))
        tnp.TagNumber3.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID3", String.Empty)))
        tnp.TagNumber4.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber4", String.Empty)))
        tnp.TagNumber4.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription4", String.Empty)))
        tnp.TagNumber4.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID4", String.Empty)))
        tnp.TagNumber5.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber5", String.Empty)))
        tnp.TagNumber5.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription5", String.Empty)))
        tnp.TagNumber5.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID5", String.Empty)))
        tnp.TagNumber6.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber6", String.Empty)))
        tnp.TagNumber6.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription6", String.Empty)))
        tnp.TagNumber6.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID6", String.Empty)))
        tnp.TagNumber7.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber7", String.Empty)))
        tnp.TagNumber7.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription7", String.Empty)))
        tnp.TagNumber7.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID7", String.Empty)))
        tnp.TagNumber8.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber8", String.Empty)))
        tnp.TagNumber8.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription8", String.Empty)))
        tnp.TagNumber8.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID8", String.Empty)))
        tnp.TagNumber9.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber9", String.Empty)))
        tnp.TagNumber9.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription9", String.Empty)))
        tnp.TagNumber9.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID9", String.Empty)))
        tnp.TagNumber10.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber10", String.Empty)))
        tnp.TagNumber10.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription10", String.Empty)))
        tnp.TagNumber10.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID10", String.Empty)))
        tnp.TagNumber11.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber11", String.Empty)))
        tnp.TagNumber11.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription11", String.Empty)))
        tnp.TagNumber11.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID11", String.Empty)))
        tnp.TagNumber12.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber12", String.Empty)))
        tnp.TagNumber12.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription12", String.Empty)))
        tnp.TagNumber12.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID12", String.Empty)))
        tnp.TagNumber13.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber13", String.Empty)))
        tnp.TagNumber13.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription13", String.Empty)))
        tnp.TagNumber13.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID13", String.Empty)))
        tnp.TagNumber14.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber14", String.Empty)))
        tnp.TagNumber14.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription14", String.Empty)))
        tnp.TagNumber14.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID14", String.Empty)))
        tnp.TagNumber15.Name = Trim(Decode(CheckFieldForNull(dr, "TagNumber15", String.Empty)))
        tnp.TagNumber15.Description = Trim(Decode(CheckFieldForNull(dr, "ServiceDescription15", String.Empty)))
        tnp.TagNumber15.P_ID = Trim(Decode(CheckFieldForNull(dr, "PID15", String.Empty)))
    End Sub
#End Region


#Region " Public Methods "

    ''' <summary>
    ''' Returns Nothing for an empty id, a missing database or DataSet, or any result count other
    ''' than one.
    ''' </summary>
    Public Function GetThermowellDesignConfiguration(ByVal configurationId As String) As ThermowellDesignConfiguration
        If Not String.IsNullOrEmpty(configurationId) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If db IsNot Nothing Then
                    ' Both tables are named so the converter can find the configuration rows and
                    ' the matching tag number profile by table name.
                    Dim names() As String = New String() {"ThermowellDesignConfiguration", "TagNumberProfile"}
                    Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfiguration", New Object() {configurationId})
                    If ds IsNot Nothing Then
                        ' String.Empty as the user id turns off the converter's owner filter, so
                        ' the row is kept whatever its UserId.
                        Dim data As RichList(Of ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, String.Empty)
                        ' Zero matches and duplicate-free results of two or more both fall through
                        ' to Return Nothing.
                        If data.Count = 1 Then
                            Return data(0)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The new exception is built from the message text only, so callers see neither
                ' the original exception type nor its stack trace.
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unpaged shortcut that sends start index 0, max rows 0 and empty sort and filter strings; how
    ''' the procedure reads those values is decided on the database side.
    ''' </summary>
    Public Function GetThermowellDesignConfigurationsByUser(ByVal userId As String, ByVal viewProjects As Boolean) As FilteredResultset(Of ThermowellDesignConfiguration)
        Return GetThermowellDesignConfigurationsByUser(userId, 0, 0, String.Empty, String.Empty, viewProjects)
    End Function

    Public Function GetThermowellDesignConfigurations(ByVal WithTagNumberProfile As Boolean) As RichList(Of ThermowellDesignConfiguration)
        ' Sends an empty id list to the list-based overload.
        Return GetThermowellDesignConfigurations(New List(Of String), WithTagNumberProfile)
    End Function

    ''' <summary>
    ''' Loads configurations for a set of ids, optionally with their tag number profiles. It returns
    ''' an empty list, never Nothing, when the database, the DataSet or the configuration table is
    ''' missing.
    ''' </summary>
    Public Function GetThermowellDesignConfigurations(ByVal configurationIds As List(Of String), ByVal WithTagNumberProfile As Boolean) As RichList(Of ThermowellDesignConfiguration)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If db IsNot Nothing Then
                Dim names() As String = New String() {"ThermowellDesignConfiguration"}
                If WithTagNumberProfile Then
                    ' Grows the name array by one while keeping its first entry: upper bound 0
                    ' becomes 1, so names becomes {"ThermowellDesignConfiguration",
                    ' "TagNumberProfile"}.
                    ReDim Preserve names(names.GetUpperBound(0) + 1)
                    names(names.Length - 1) = "TagNumberProfile"
                End If

                ' The ids are packed into one string with "|", and the same delimiter is sent as
                ' the third parameter so the procedure can split them.
                Dim ids As String = JoinFromListOfString(configurationIds, "|")
                ' In Visual Basic CType(True, Integer) is -1, so the procedure receives -1 when
                ' profiles are wanted and 0 when they are not.
                Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfigurations", New Object() {ids, CType(WithTagNumberProfile, Integer), "|"})
                If ds IsNot Nothing Then
                    ' Without the configuration table the method falls through to the empty list
                    ' below.
                    If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                        Return GetThermowellDesignConfigurations(ds, String.Empty)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        Return New RichList(Of ThermowellDesignConfiguration)
    End Function

    ''' <summary>
    ''' Same flow as the id-based lookup, but the keys go to the NewId procedure. The same "|"
    ''' packing and -1/0 flag apply.
    ''' </summary>
    Public Function GetThermowellDesignConfigurationsByNewId(ByVal newIds As List(Of String), ByVal WithTagNumberProfile As Boolean) As RichList(Of ThermowellDesignConfiguration)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If db IsNot Nothing Then
                Dim names() As String = New String() {"ThermowellDesignConfiguration"}
                If WithTagNumberProfile Then
                    ReDim Preserve names(names.GetUpperBound(0) + 1)
                    names(names.Length - 1) = "TagNumberProfile"
                End If

                Dim ids As String = JoinFromListOfString(newIds, "|")
                Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfigurationsByNewId", New Object() {ids, CType(WithTagNumberProfile, Integer), "|"})
                If ds IsNot Nothing Then
                    If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                        Return GetThermowellDesignConfigurations(ds, String.Empty)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        Return New RichList(Of ThermowellDesignConfiguration)
    End Function

    ''' <summary>
    ''' Passes no procedure parameters and asks only for the configuration table, so the results
    ''' carry no tag number profiles.
    ''' </summary>
    Public Function GetAllThermowellDesignConfigurations() As RichList(Of ThermowellDesignConfiguration)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If db IsNot Nothing Then
                Dim names() As String = New String() {"ThermowellDesignConfiguration"}
                Dim ds As DataSet = db.ExecuteDataSet(names, "p_getAllThermowellDesignConfigurations", Nothing)
                If ds IsNot Nothing Then
                    If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                        Return GetThermowellDesignConfigurations(ds, String.Empty)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        Return New RichList(Of ThermowellDesignConfiguration)
    End Function

    ''' <summary>
    ''' Paged and filtered query for one user. It returns a FilteredResultset built from the two
    ''' values in ResultStats and the converted rows. An empty user id skips the database and yields
    ''' counts 0 and 0 with an empty list.
    ''' </summary>
    Public Function GetThermowellDesignConfigurationsByUser(ByVal userId As String, ByVal startIndex As Integer, ByVal maxRows As Integer, ByVal sortExpression As String, ByVal filterString As String, ByVal viewProjects As Boolean) As FilteredResultset(Of ThermowellDesignConfiguration)
        ' These defaults stay in effect when the user id is empty or either expected table is
        ' missing, so callers always get a resultset object.
        Dim Stats As New Pair(0, 0)
        Dim data As New RichList(Of ThermowellDesignConfiguration)
        If Not String.IsNullOrEmpty(userId) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If db IsNot Nothing Then
                    ' ResultStats holds the paging counts and comes back alongside the page of
                    ' configuration rows.
                    Dim names() As String = New String() {"ResultStats", "ThermowellDesignConfiguration"}
                    Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfigurationsByUser", New Object() {userId, startIndex, maxRows, sortExpression, filterString, CType(viewProjects, Integer)})
                    If ds IsNot Nothing Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            If ds.Tables.Contains("ResultStats") Then
                                ' Stats are read only when the configuration table exists and
                                ' ResultStats is also present; otherwise the counts stay 0 and 0
                                ' even if rows are returned.
                                Stats = GetFilteredResultsetStats(ds, "ResultStats")
                            End If
                            ' Unlike the other queries, this one passes the real user id, so the
                            ' converter also drops any row whose trimmed UserId differs from it.
                            data = GetThermowellDesignConfigurations(ds, userId)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        ' Stats.First and Stats.Second fill the first two constructor arguments in that order.
        Return New FilteredResultset(Of ThermowellDesignConfiguration)(CType(Stats.First, Integer), CType(Stats.Second, Integer), data)
    End Function

    ''' <summary>
    ''' Fetches the configuration list for a user through the same converter but with no owner
    ''' filter, so every returned row is kept.
    ''' </summary>
    Public Function GetThermowellDesignConfigurationNamesByUser(ByVal userId As String) As RichList(Of ThermowellDesignConfiguration)
        If Not String.IsNullOrEmpty(userId) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If db IsNot Nothing Then
                    Dim names() As String = New String() {"ThermowellDesignConfiguration"}
                    Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfigurationNamesByUser", New Object() {userId})
                    If ds IsNot Nothing Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            Return GetThermowellDesignConfigurations(ds, String.Empty)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        Return New RichList(Of ThermowellDesignConfiguration)
    End Function

    Public Function GetThermowellDesignConfigurationsByProject(ByVal projectId As String, ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes) As RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration)
        Return GetThermowellDesignConfigurationsByProject(projectId, processConnectionType, False)
    End Function

    ''' <summary>
    ''' Loads configurations for a project, narrowed by process connection type unless that type is
    ''' Unknown. The fullInfo flag is forwarded to the procedure.
    ''' </summary>
    Public Function GetThermowellDesignConfigurationsByProject(ByVal projectId As String, ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes, ByVal fullInfo As Boolean) As RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration)
        If Not String.IsNullOrEmpty(projectId) Then
            Dim processConnectionTypeId As String = String.Empty
            ' Unknown leaves the id empty. Any other value is sent as its enum member name.
            If Not processConnectionType = ProcessConnection.ProcessConnectionTypes.Unknown Then
                processConnectionTypeId = processConnectionType.ToString
            End If
            ConfirmNull(processConnectionTypeId)

            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If db IsNot Nothing Then
                    Dim names() As String = New String() {"ThermowellDesignConfiguration"}
                    ' CInt on a Boolean also gives -1 for True and 0 for False.
                    Dim ds As DataSet = db.ExecuteDataSet(names, "p_getThermowellDesignConfigurationsByProject", New Object() {projectId, processConnectionTypeId, CInt(fullInfo)})
                    If ds IsNot Nothing Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            Return GetThermowellDesignConfigurations(ds, String.Empty)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        Return New RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration)
    End Function

    ''' <summary>
    ''' Returns the single converted configuration. When there are none or several, it returns a new
    ''' blank configuration rather than Nothing, so callers must check its content instead of
    ''' testing for Nothing.
    ''' </summary>
    Public Function GetThermowellDesignConfiguration(ByVal ds As DataSet, ByVal userId As String) As LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration
        Dim thermowellDesignConfigurations As RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, userId)
        If thermowellDesignConfigurations.Count = 1 Then
            Return thermowellDesignConfigurations(0)
        End If
        Return New LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration
    End Function

    ''' <summary>
    ''' Shared converter used by every query above. It walks the configuration rows in table order
    ''' and applies an optional owner filter. For each new id it builds an object, hydrates it from
    ''' the row and, when a TagNumberProfile table exists, fetches that configuration's profile from
    ''' the same DataSet. The DataSet itself must not be Nothing, because its Tables collection is
    ''' read directly.
    ''' </summary>
    Public Function GetThermowellDesignConfigurations(ByVal ds As DataSet, ByVal userId As String) As RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration)
        Dim thermowellDesignConfigurations As New RichList(Of LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration)
        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
            For Each dr As DataRow In ds.Tables("ThermowellDesignConfiguration").Rows
                Dim u As String = Trim(CheckFieldForNull(dr, "UserId", String.Empty))
                ' An empty user id keeps every row; otherwise only rows whose trimmed UserId
                ' equals it are kept.
                If String.IsNullOrEmpty(userId) Or u = userId Then
                    Dim tdcid As String = Trim(CheckFieldForNull(dr, "ThermowellDesignConfigurationId", String.Empty))
                    ' Rows with a blank id are skipped, and so is any id already in the list, so
                    ' the first row wins. For example, rows with ids "A", "A" and "" yield one
                    ' configuration, A, hydrated from the first row.
                    If Not (String.IsNullOrEmpty(tdcid) Or thermowellDesignConfigurations.ContainsId(tdcid)) Then
                        Dim designConfiguration As New ThermowellDesignConfiguration(tdcid)
                        HydrateThermowellDesignConfiguration(designConfiguration, dr)

                        ' The profile is looked up by this configuration's id. Callers that did
                        ' not request the TagNumberProfile table get configurations with the
                        ' profile left as the constructor set it.
                        If ds.Tables.Contains("TagNumberProfile") Then
                            designConfiguration.TagNumberProfile = GetAssemblyTagNumberProfile(ds, designConfiguration.Id)
                        End If

                        thermowellDesignConfigurations.Add(designConfiguration)
                    End If
                End If
            Next
        End If
        ' When the configuration table is missing, an empty list is returned.
        Return thermowellDesignConfigurations
    End Function

#End Region

End Class
