' Loads thermowell design projects from stored procedures in the common database, and saves or
' deletes them. Each read method chooses a table list, runs a procedure into a DataSet and passes
' it to the shared GetThermowellDesignProjects hydrator. The hydrator builds the projects,
' attaches configurations and, when a drawing tag table is present, their joined tag numbers. It
' then files one design report per configuration according to its process connection type. Read
' failures are rethrown as "Database Error:" exceptions, while writes report their outcome as
' ActionResult entries based on an @Error output parameter.
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Collections
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities
Imports System.Web.UI

Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil


Partial Public Class CommonDB
    Inherits ObjectBase


#Region "Thermowell Design Projects"

    ''' <summary>
    ''' CustomAttributes key under which each configuration carries its joined drawing tag numbers.
    ''' </summary>
    Public Const TagNumbersForDrawingKey As String = "TagNumbersForDrawing"

    ''' <summary>
    ''' retrieves the specified thermowell design project with optional user configurations
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProject(ByVal projectId As String,
                                               ByVal withConfigurations As Boolean,
                                               ByVal fullInfo As Boolean,
                                               ByVal storeReports As Boolean,
                                               ByVal enableMaxFluidVelocityCalc As Boolean) As ThermowellDesignProject
        ' A null or empty id skips the database call and the method returns Nothing.
        If Not String.IsNullOrEmpty(projectId) Then
            Try
                ' Any exception raised inside this block, from the query or from hydration, is
                ' caught below and rethrown.
                Dim db As DataBase = GetDatabase(Databases.Common)

                If Not db Is Nothing Then
                    ' The hydrator finds tables by the names in this list, so these names must
                    ' match the ones it looks for.
                    Dim tableList() As String = {"ThermowellDesignProject"}

                    If withConfigurations Then
                        ' Grows the array by one slot: the upper bound goes from 0 to 1 and the
                        ' length becomes 2, so index 1 receives the configuration table name.
                        ReDim Preserve tableList(tableList.GetUpperBound(0) + 1)
                        tableList(tableList.Length - 1) = "ThermowellDesignConfiguration"
                    End If

                    ' CInt on a Boolean gives -1 for True and 0 for False, so the procedure
                    ' receives -1 or 0 for the two flags.
                    Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                          "p_getThermowellDesignProject",
                                                          projectId,
                                                          CInt(withConfigurations),
                                                          CInt(fullInfo))

                    If Not ds Is Nothing Then
                        ' An empty userId turns off the hydrator's per-row user filter, so the
                        ' project is returned whoever owns it.
                        Dim retVal = GetThermowellDesignProjects(ds, String.Empty, storeReports, enableMaxFluidVelocityCalc)

                        ' If there is no matching row, Nothing is returned instead of a project.
                        If retVal.Count = 1 Then
                            Return retVal.Item(0)
                        End If


                    End If
                End If
            Catch ex As Exception
                ' Only the message text is carried into the new exception; the original exception
                ' is not attached.
                Throw New Exception("Database Error: " + ex.Message)

            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Retrieves the specified thermowell design project with optional user configurations to be used to generated Drawings (for Excel Drawings variables)
    ''' </summary>
    ''' <param name="projectId"></param>
    ''' <param name="thermowellConfigurationIds">optional thermowellConfigurationIds where if empty# means all configurations, otherwise the specifed IDS used to get the TagNumbers for the drawings purposes</param>
    ''' <param name="pct">optional ProcessConnectionType where #None means all configuations regardless of ProcessConnectionType, otherwise the specifed PCT used to get the TagNumbers for the drawings purposes</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjectForDrawings(ByVal projectId As String,
                                                          ByVal thermowellConfigurationIds As List(Of String),
                                                          ByVal pct As ProcessConnection.ProcessConnectionTypes) As ThermowellDesignProject

        ' As in the plain lookup, an empty id returns Nothing without calling the database.
        If Not String.IsNullOrEmpty(projectId) Then

            Try
                Dim db As DataBase = GetDatabase(Databases.Common)

                If Not db Is Nothing Then
                    ' The DrawingTagNumber table is what makes the hydrator fill the
                    ' TagNumbersForDrawing attribute on each configuration.
                    Dim tableList() As String = {"ThermowellDesignProject", "ThermowellDesignConfiguration", "DrawingTagNumber"}

                    ' The procedure receives the configuration ids as a single pipe-delimited
                    ' string.
                    Dim thermowellIds As String = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(thermowellConfigurationIds, "|")

                    ' A zero enum value is sent as an empty string; any other value is sent as the
                    ' member's name, for example "Flanged".
                    Dim pctType As String = If(pct = 0, String.Empty, pct.ToString)

                    Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                          "p_getThermowellDesignProjectForDrawings",
                                                          projectId,
                                                          thermowellIds,
                                                          pctType)

                    If Not ds Is Nothing Then
                        ' Reports are always stored here, and the fluid velocity flag is always
                        ' passed as false, whatever the caller's settings.
                        Dim retVal = GetThermowellDesignProjects(ds, String.Empty, True, False)

                        If retVal.Count = 1 Then
                            Return retVal.Item(0)
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " + ex.Message)

            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' retrieves all the thermowell design project for specifed user but with config names only
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjectsByUser(ByVal userId As String) As FilteredResultset(Of ThermowellDesignProject)

        ' Delegates to the paged overload with zero start index and row count and with empty sort
        ' and filter strings.
        Return GetThermowellDesignProjectsByUser(userId, 0, 0, String.Empty, String.Empty)

    End Function

    ''' <summary>
    ''' retrieves all the thermowell design project without environments for the specified userId
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjects(ByVal storeReports As Boolean,
                                                ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignProject)

        Try
            Dim db As DataBase = GetDatabase(Databases.Common)

            If Not db Is Nothing Then
                Dim tableList() As String = {"ThermowellDesignProject"}

                ' Both procedure arguments are empty strings.
                Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                      "p_getThermowellDesignProjects",
                                                      String.Empty,
                                                      String.Empty)

                ' If the project table is missing from the result, the method returns the empty
                ' list below instead of calling the hydrator.
                If Not ds Is Nothing _
                    AndAlso ds.Tables.Contains("ThermowellDesignProject") Then
                    Return GetThermowellDesignProjects(ds, String.Empty, storeReports, enableMaxFluidVelocityCalc)
                End If


            End If

        Catch ex As Exception
            Throw New Exception("Database Error: " + ex.Message)
        End Try

        ' Reached when the database is unavailable or the result has no project table; callers get
        ' an empty list, never Nothing.
        Return New RichList(Of ThermowellDesignProject)
    End Function

    ''' <summary>
    ''' retrieves all the thermowell design projects without environments
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetAllThermowellDesignProjects(ByVal storeReports As Boolean,
                                                   ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignProject)

        Try
            Dim db As DataBase = GetDatabase(Databases.Common)

            If Not db Is Nothing Then
                Dim tableList() As String = {"ThermowellDesignProject"}

                ' Nothing is passed as the argument to the procedure.
                Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                      "p_getAllThermowellDesignProjects",
                                                      Nothing)

                If Not ds Is Nothing _
                    AndAlso ds.Tables.Contains("ThermowellDesignProject") Then
                    Return GetThermowellDesignProjects(ds, String.Empty, storeReports, enableMaxFluidVelocityCalc)
                End If


            End If

        Catch ex As Exception
            ' Wraps the failure the same way as the other read methods, keeping only the message
            ' text.
            Throw New Exception("Database Error: " + ex.Message)
        End Try

        Return New RichList(Of ThermowellDesignProject)
    End Function

    ''' <summary>
    ''' retrieves all the thermowell design projects without environments
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjectsByUser(ByVal userId As String,
                                                      ByVal startIndex As Integer,
                                                      ByVal maxRows As Integer,
                                                      ByVal sortExpression As String,
                                                      ByVal filterString As String) As FilteredResultset(Of ThermowellDesignProject)
        ' Default counts of zero, so an empty userId or a missing table still produces a valid,
        ' empty result set.
        Dim stats As Pair = New Pair(0, 0)
        Dim retVal As RichList(Of ThermowellDesignProject) = New RichList(Of ThermowellDesignProject)

        If Not String.IsNullOrEmpty(userId) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)

                If Not db Is Nothing Then
                    ' The statistics table is listed before the project table, so both names must
                    ' line up with the procedure's result sets in that order.
                    Dim tableList() As String = {"ResultStats", "ThermowellDesignProject"}

                    Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                          "p_getThermowellDesignProjectsByUser",
                                                          userId, startIndex, maxRows,
                                                          sortExpression,
                                                          filterString)

                    If Not ds Is Nothing Then
                        If ds.Tables.Contains("ThermowellDesignProject") Then
                            ' The statistics are read only when the project table also exists;
                            ' otherwise the zero defaults remain.
                            If ds.Tables.Contains("ResultStats") Then
                                stats = GetFilteredResultsetStats(ds, "ResultStats")
                            End If

                            ' Passing userId makes the hydrator drop any rows that belong to other
                            ' users. Reports are not stored in this path.
                            retVal = GetThermowellDesignProjects(ds, userId, False, False)
                        End If
                    End If

                End If

            Catch ex As Exception
                Throw New Exception("Database Error: " + ex.Message)
            End Try
        End If

        ' The two statistic values are converted with CInt and wrapped together with the list.
        Return New FilteredResultset(Of ThermowellDesignProject)(CInt(stats.First), CInt(stats.Second), retVal)

    End Function

    ''' <summary>
    ''' retrieves all the thermowell design projects without environments by userid but with only names. faster to display on the ui
    ''' </summary>
    ''' <returns>Thermowell Design Project</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjectNamesByUser(ByVal userId As String) As RichList(Of ThermowellDesignProject)

        ' With an empty userId, the method returns an empty list without querying.
        If Not String.IsNullOrEmpty(userId) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)

                If Not db Is Nothing Then
                    Dim tableList() As String = {"ThermowellDesignProject"}

                    Dim ds As DataSet = db.ExecuteDataSet(tableList,
                                                          "p_getThermowellDesignProjectNamesByUser",
                                                          userId)

                    If Not ds Is Nothing _
                    AndAlso ds.Tables.Contains("ThermowellDesignProject") Then
                        ' Rows are not filtered by user here; the procedure's result set is
                        ' trusted as it is.
                        Return GetThermowellDesignProjects(ds, String.Empty, False, False)

                    End If

                End If

            Catch ex As Exception
                Throw New Exception("Database Error: " + ex.Message)
            End Try
        End If

        Return New RichList(Of ThermowellDesignProject)

    End Function

    ''' <summary>
    ''' Hydrates one ThermowellDesignProject from dataset's only table
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="userId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProject(ByVal ds As DataSet,
                                               ByVal userId As String) As ThermowellDesignProject

        ' Rows are filtered to userId, or not filtered when userId is empty. No reports are stored
        ' and the velocity flag is off.
        Dim returnVal As RichList(Of ThermowellDesignProject) = GetThermowellDesignProjects(ds, userId, False, False)

        ' With no matching project, the method falls through to return a new, empty project.
        If returnVal.Count = 1 Then
            Return returnVal(0)
        End If

        ' Unlike the id-based overload, this overload never returns Nothing.
        Return New ThermowellDesignProject
    End Function

    ''' <summary>
    ''' fills a list of thermowell design projects from the specified dataset
    ''' </summary>
    ''' <param name="ds">declared and initalized dataset</param>
    ''' <param name="userId"></param>
    ''' <param name="storeReports">if false, do not save reports </param>
    ''' <param name="enableMaxFluidVelocityCalc">if false, allow report with level 3 warning; if true, do not allow report with level 3 warning</param>    
    ''' <returns>List of ThermowellDesignProject with variants populated</returns>
    ''' <remarks></remarks>
    Public Function GetThermowellDesignProjects(ByVal ds As DataSet,
                                                ByVal userId As String,
                                                ByVal storeReports As Boolean,
                                                ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignProject)

        ' The list stays empty if the project table is missing or no row matches.
        Dim retVal As RichList(Of ThermowellDesignProject) = New RichList(Of ThermowellDesignProject)

        If ds.Tables.Contains("ThermowellDesignProject") Then

            For Each dr As DataRow In ds.Tables("ThermowellDesignProject").Rows
                ' Null user ids become empty strings, and the values are trimmed before
                ' comparison.
                Dim rowUserId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))

                ' An empty userId matches every row; otherwise only rows whose trimmed UserId
                ' equals it exactly are used.
                If String.IsNullOrEmpty(userId) _
                    Or rowUserId = userId Then

                    Dim projectId As String = Trim(DBUtil.CheckFieldForNull(dr, "ThermowellDesignProjectId", String.Empty))

                    ' Rows with a blank project id are skipped. Rows whose id is already in the
                    ' list are also skipped, so the first row for a project is the one used to
                    ' fill it.
                    If Not (String.IsNullOrEmpty(projectId) Or retVal.ContainsId(projectId)) Then
                        Dim thermowellProject As ThermowellDesignProject = New ThermowellDesignProject(projectId)
                        ' Fills the project's fields from the row before reports are built,
                        ' because configurations are looked up using the project's UserId.
                        HydrateThermowellDesignProject(thermowellProject, dr)



                        ' The configuration table is present only when the caller asked for
                        ' configurations or drawing data.
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then

                            ' Configurations are fetched by the project's UserId, not by its
                            ' project id.
                            Dim configs As RichList(Of ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, thermowellProject.UserId)

                            For Each config In configs

                                '' For the purposes of Output Drawing1 (for Excel Drawings variables)
                                If ds.Tables.Contains("DrawingTagNumber") Then
                                    ' A new tag list is started for each configuration, so tags
                                    ' never carry over from one configuration to another.
                                    Dim tagNumbersForDrawing As List(Of String) = New List(Of String)

                                    ' The whole tag table is scanned once for each configuration,
                                    ' so the work grows as tag rows times configurations.
                                    For Each dataRow2 In ds.Tables("DrawingTagNumber").Rows
                                        Dim recordConfigId As String = Trim(DBUtil.CheckFieldForNull(dataRow2, "sampleThermowellDesignConfigurationId", String.Empty))

                                        ' The comparison uses the trimmed configuration id from
                                        ' the tag row.
                                        If recordConfigId = config.Id Then
                                            '' unlike GetThermowellDesignProjectForDrawings, we don't need to filter by pct
                                            Dim tagNumber As String = Trim(DBUtil.CheckFieldForNull(dataRow2, "TagNumber", String.Empty))

                                            ' Empty and repeated tags are dropped; for example,
                                            ' rows with "A", "A" and an empty value produce the
                                            ' list ["A"].
                                            If Not (String.IsNullOrEmpty(tagNumber) Or tagNumbersForDrawing.Contains(tagNumber)) Then
                                                tagNumbersForDrawing.Add(tagNumber)
                                            End If
                                        End If
                                    Next

                                    ' The tags are joined with the join helper's default
                                    ' separator, not the pipe used for ids. The key is written
                                    ' even when no tags matched.
                                    config.CustomAttributes(TagNumbersForDrawingKey) = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(tagNumbersForDrawing)
                                End If

                                ' Files each configuration under the report list for its
                                ' connection type. Sanitary types, and any type not listed here,
                                ' produce no report.
                                Select Case config.ProcessConnection.Type
                                    Case ProcessConnection.ProcessConnectionTypes.Flanged
                                        ' Each report receives the configuration, its process
                                        ' configuration and both caller flags.
                                        thermowellProject.FlangedReports.Add(New ThermowellDesignReport(config, config.ProcessConfiguration, storeReports, enableMaxFluidVelocityCalc))

                                    Case ProcessConnection.ProcessConnectionTypes.Sanitary_Capped

                                    Case ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In

                                    Case ProcessConnection.ProcessConnectionTypes.Socket_Weld
                                        ' Socket weld configurations go into their own report
                                        ' list.
                                        thermowellProject.SocketWeldReports.Add(New ThermowellDesignReport(config, config.ProcessConfiguration, storeReports, enableMaxFluidVelocityCalc))

                                    Case ProcessConnection.ProcessConnectionTypes.Threaded
                                        ' Threaded configurations go into their own report list.
                                        thermowellProject.ThreadedReports.Add(New ThermowellDesignReport(config, config.ProcessConfiguration, storeReports, enableMaxFluidVelocityCalc))

                                    Case ProcessConnection.ProcessConnectionTypes.Weld_In
                                        ' Weld-in configurations go into their own report list.
                                        thermowellProject.WeldInReports.Add(New ThermowellDesignReport(config, config.ProcessConfiguration, storeReports, enableMaxFluidVelocityCalc))

                                End Select

                            Next

                        End If

                        Dim sortDef As SortDefinition() = New SortDefinition() {New SortDefinition("HasWarnings", SortDefinition.SortDirection.Descending),
                                                                                New SortDefinition("OverallStatus", SortDefinition.SortDirection.Descending),
                                                                                New SortDefinition("CreatedWhen", SortDefinition.SortDirection.Descending)}

                        ' The project is added only after all of its reports are built, so the id
                        ' check above sees only finished projects.
                        retVal.Add(thermowellProject)

                    End If
                End If
            Next

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Copies this module's fields from one project row onto the given project.
    ''' </summary>
    Private Sub HydrateThermowellDesignProject(ByRef proj As ThermowellDesignProject,
                                               ByVal dr As DataRow)

        ' Fills the shared member fields from the row, passing the table name.
        HydrateLANDAVELMemberChild(proj, dr, "thermowelldesignproject")

        proj.GroupId = Trim(DBUtil.CheckFieldForNull(dr, "groupid", String.Empty))

        ' A blank or unknown unit standard name falls back to English, so the value is never left
        ' unset.
        proj.ProcessUnitStandard = Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards),
                                                           Trim(DBUtil.CheckFieldForNull(dr, "processunitstandard", String.Empty)),
                                                           EngineeringUtil.UnitStandards.English)

        ' The display unit standard uses the same English fallback as the process one.
        proj.DisplayUnitStandard = Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards),
                                   Trim(DBUtil.CheckFieldForNull(dr, "displayunitstandard", String.Empty)),
                                   EngineeringUtil.UnitStandards.English)

        ' A null database value reads as False.
        proj.HasProcessFluid_Other = DBUtil.CheckFieldForNull(dr, "HasProcessFluid_Other", False)

        ' A null database value reads as 0.
        proj.ProcessFluid_NonOther_Count = DBUtil.CheckFieldForNull(dr, "ProcessFluid_NonOther_Count", 0)

    End Sub

    ''' <summary>
    ''' Saves the thermowell design project
    ''' </summary>
    ''' <param name="proj"></param>
    ''' <param name="actionBy">muse be a valid userId</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateThermowellDesignProject(ByVal proj As ThermowellDesignProject,
                                                  ByVal actionBy As String) As ActionResult

        ' The result starts with no entries; exactly one transaction entry is added below.
        Dim result As ActionResult = New ActionResult()

        ' No try block wraps this method, so database exceptions reach the caller unchanged, not
        ' as "Database Error:".
        Dim db As DataBase = GetCommonDatabase()

        With proj
            TextUtil.ConfirmNull(.Id)
            TextUtil.ConfirmNull(.UserId)
            TextUtil.ConfirmNull(.Name)
        End With

        ' thermowelldesignproject
        Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateThermowellDesignProject")

        db.AddInParameter(dbCommand, "@projectId", DbType.String, proj.Id)
        db.AddInParameter(dbCommand, "@userId", DbType.String, proj.UserId)
        ' The name is passed through DBUtil.Encode before it is stored.
        db.AddInParameter(dbCommand, "@projectName", DbType.String, DBUtil.Encode(proj.Name))
        ' Both unit standards are stored by enum name, which is what the hydrator's name lookup
        ' reads back.
        db.AddInParameter(dbCommand, "@processUnitStandard", DbType.String, proj.ProcessUnitStandard.ToString)
        db.AddInParameter(dbCommand, "@displayUnitStandard", DbType.String, proj.DisplayUnitStandard.ToString)
        db.AddInParameter(dbCommand, "@isImported", DbType.Boolean, proj.IsImported)

        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)

        ' The error code is a 4-byte integer, and each new id can hold up to 15 characters.
        db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)
        db.AddOutParameter(dbCommand, "@newId", DbType.String, 15)
        db.AddOutParameter(dbCommand, "@newGroupId", DbType.String, 15)
        db.ExecuteNonQuery(dbCommand)

        ' On failure, only the transaction entry is added and no output ids are reported.
        If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
            result.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failed))
        Else
            result.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Successful))

            ' Callers read the new ids by the entry keys Output_NewProjectId and
            ' Output_NewGroupId; a null output becomes an empty string.
            result.Entries.Add(New Auditing.ActionResultItem("Output_NewProjectId", Auditing.IActionResultItem.ActionStatus.Successful,
                                                             DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@newId"), String.Empty)))

            result.Entries.Add(New Auditing.ActionResultItem("Output_NewGroupId", Auditing.IActionResultItem.ActionStatus.Successful,
                                                             DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@newGroupId"), String.Empty)))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Deletes the specified project and its con nod links
    ''' </summary>
    ''' <param name="projectIds"></param>
    ''' <param name="permanently"></param>
    ''' <param name="actionBy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteThermowellDesignProjects(ByVal projectIds As List(Of String),
                                                   ByVal permanently As Boolean,
                                                   ByVal actionBy As String) As Auditing.ActionResult

        Dim message As Auditing.ActionResult = New Auditing.ActionResult

        ' The procedure gets the ids as one string, and the delimiter it uses to split them is
        ' passed separately below.
        Dim ids As String = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(projectIds, "|")

        ' An empty id list skips the database and returns an ActionResult with no entries at all.
        If Not String.IsNullOrEmpty(ids) Then

            Dim db As DataBase = GetDatabase(Databases.Common)

            Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteThermowellDesignProjects")

            db.AddInParameter(dbCommand, "@projectIds", DbType.String, ids)
            db.AddInParameter(dbCommand, "@permanently", DbType.Boolean, permanently)
            ' This delimiter must match the one used to join the ids above, or the procedure would
            ' read the whole string as a single id.
            db.AddInParameter(dbCommand, "@delimiter", DbType.String, "|")
            db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
            db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)

            ' Unlike the read methods, this call is not wrapped, so its exceptions reach the
            ' caller directly.
            db.ExecuteNonQuery(dbCommand)

            If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
                ' The failure entry carries the raw error code as text, for example "ErrorCode="
                ' followed by the @Error value; the update method does not include the code.
                message.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Failed, "ErrorCode=" & db.GetParameterValue(dbCommand, "@Error")))
            Else
                message.Entries.Add(New Auditing.ActionResultItem("TransactionResult", Auditing.IActionResultItem.ActionStatus.Successful))
            End If
        End If

        ' The caller checks the TransactionResult entry to see whether the delete succeeded.
        Return message
    End Function

#End Region


End Class
