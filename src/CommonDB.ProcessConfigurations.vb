' Maps process configurations, assembly drawings and assembly tag-number profiles between stored
' procedures and domain objects. Each read runs a procedure into a DataSet with named tables and
' hands the table to a builder that walks the rows, filters by user or assembly id, skips repeated
' ids and fills each object through a Hydrate helper. Each write builds a stored-procedure command
' one parameter at a time, runs it and reports the outcome as ActionResult entries keyed
' "TransactionResult". Read failures are rethrown as a new Exception prefixed "Database Error:".
' Of the writes, only UpdateAssemblyDrawing turns an execution failure into an error entry; the
' other two let it propagate.
Imports System
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports System.Collections.Generic
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Collections
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Fasteners
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.SysAdmin.StatusMessages
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Partial Public Class CommonDB
    Inherits ObjectBase

#Region "Assembly File Methods"

    ''' <summary>
    ''' Saves the drawing and its file data in one procedure call. The drawing id and file id go in
    ''' as in/out parameters and are read back afterwards, which is why dwg is ByRef. On success no
    ''' entry is added at all, so callers can detect success only by the absence of an Error entry.
    ''' </summary>
    Public Function UpdateAssemblyDrawing(ByRef dwg As LANDAVELAssemblyDrawing, ByVal actionBy As String) As ActionResult

        Dim ar As New ActionResult
        Dim db As DataBase = GetDatabase(Databases.Assembly)
        Dim dbCommand As System.Data.Common.DbCommand
        dbCommand = db.GetStoredProcCommand("p_updateAssemblyDrawing")

        db.AddInOutParameter(dbCommand, "@assemblyDrawingId", DbType.Int32, dwg.Id)
        db.AddInParameter(dbCommand, "@assemblyId", DbType.Int32, dwg.AssemblyId)
        ' Free-text fields pass through DBUtil.Encode, while the file fields are sent as they are.
        db.AddInParameter(dbCommand, "@companyName", DbType.String, DBUtil.Encode(dwg.CompanyName))
        db.AddInParameter(dbCommand, "@referenceData", DbType.String, DBUtil.Encode(dwg.ReferenceData))
        db.AddInParameter(dbCommand, "@projectName", DbType.String, DBUtil.Encode(dwg.ProjectName))
        ' IIf yields the Object 1 or 0, and that value is what the Boolean parameter receives.
        db.AddInParameter(dbCommand, "@showStandardPartNumber", DbType.Boolean, IIf(dwg.ShowStandardPartNumber, 1, 0))
        db.AddInParameter(dbCommand, "@drawingDate", DbType.Date, dwg.DrawingDate)
        db.AddInParameter(dbCommand, "@initials", DbType.String, DBUtil.Encode(dwg.Initials))
        ' The file id is parsed to an integer for the Int32 parameter and is converted back with
        ' CInt when the output value is copied onto dwg.File.
        db.AddInOutParameter(dbCommand, "@fileId", DbType.Int32, TextUtil.ParseInt(dwg.File.Id))
        db.AddInParameter(dbCommand, "@fileName", DbType.String, dwg.File.Name)
        ' This call sits outside the Try, so a missing extension or file type throws here instead
        ' of becoming an error entry.
        db.AddInParameter(dbCommand, "@fileExtension", DbType.String, dwg.File.FileExtension.ToLower)
        db.AddInParameter(dbCommand, "@fileTypeCode", DbType.String, dwg.File.FileType.Code)
        db.AddInParameter(dbCommand, "@fileSize", DbType.Int32, dwg.File.FileSize)
        db.AddInParameter(dbCommand, "@filePath", DbType.String, dwg.File.FilePath)
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)

        Try
            db.ExecuteNonQuery(dbCommand)
            ' Output ids are copied only after the call succeeds, with 0 as the fallback. If the
            ' call fails, the ids already on dwg stay untouched.
            dwg.Id = DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@assemblyDrawingId"), 0)
            dwg.File.Id = CInt(DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@fileId"), 0))

        Catch ex As Exception
            ' The exception itself is dropped; the caller sees only the Error status.
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End Try

        Return ar

    End Function
#End Region

#Region "Configuration Methods"
    ''' <summary>
    ''' Returns a configuration only when the lookup yields exactly one. A null or empty id, no
    ''' database, anything other than one table, or zero or several configurations all give Nothing.
    ''' Errors are rethrown as a new Exception that keeps only the original message.
    ''' </summary>
    Public Function GetProcessConfiguration(ByVal configurationId As String) As ProcessConfiguration

        If (String.IsNullOrEmpty(configurationId) = False) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If (Not db Is Nothing) Then
                    Dim tableNames() As String = {"ProcessConfiguration"}
                    Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getProcessConfiguration", configurationId)

                    If (Not ds Is Nothing) Then 'Confirm 1 dataset is returned
                        If ds.Tables.Count = 1 Then 'Confirm 1 and only 1 member is found
                            ' String.Empty switches off the builder's user filter, so every row
                            ' the procedure returns is considered.
                            Dim configurations As RichList(Of ProcessConfiguration) = GetProcessConfigurations(New DataView(ds.Tables("ProcessConfiguration")), String.Empty)
                            If (configurations.Count = 1) Then
                                Dim config As ProcessConfiguration = configurations(0)
                                Return configurations(0)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Passes zero for the start index and row count and empty sort and filter strings straight
    ''' through to the procedure.
    ''' </summary>
    Public Function GetProcessConfigurationsByUser(ByVal userId As String) As FilteredResultset(Of ProcessConfiguration)
        Return GetProcessConfigurationsByUser(userId, 0, 0, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Unlike the single lookup, this returns an empty list rather than Nothing when no table comes
    ''' back. Nothing is passed as the procedure's parameter values.
    ''' </summary>
    Public Function GetProcessConfigurations() As RichList(Of ProcessConfiguration)

        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If (Not db Is Nothing) Then
                Dim tableNames() As String = {"ProcessConfiguration"}
                Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getProcessConfigurations", Nothing)

                If (Not ds Is Nothing) Then 'Confirm 1 dataset is returned
                    If ds.Tables.Contains("ProcessConfiguration") Then
                        Return GetProcessConfigurations(New DataView(ds.Tables("ProcessConfiguration")), String.Empty)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New RichList(Of ProcessConfiguration)

    End Function

    ''' <summary>
    ''' Expects two result sets, named in order ResultStats and ProcessConfiguration. Counts default
    ''' to (0, 0) and objects to an empty list, so an empty userId or a missing table still yields a
    ''' valid, empty resultset.
    ''' </summary>
    Public Function GetProcessConfigurationsByUser(ByVal userId As String,
                                                   ByVal startIndex As Integer,
                                                   ByVal maxRows As Integer,
                                                   ByVal sortExpression As String,
                                                   ByVal filterString As String) As FilteredResultset(Of ProcessConfiguration)

        'Default filtered results
        Dim recordCount As New Pair(0, 0)
        Dim objects As New RichList(Of ProcessConfiguration)

        If (String.IsNullOrEmpty(userId) = False) Then
            Try

                Dim db As DataBase = GetDatabase(Databases.Common)
                If (Not db Is Nothing) Then

                    Dim tableNames() As String = {"ResultStats", "ProcessConfiguration"}
                    ' The paging, sort and filter values are passed to the procedure as given;
                    ' this method does not apply them itself.
                    Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getProcessConfigurationsByUser", New Object() {userId, startIndex, maxRows, sortExpression, filterString})

                    If (Not ds Is Nothing) Then 'Confirm 1 dataset is returned
                        If ds.Tables.Contains("ProcessConfiguration") Then

                            'Record Count Table
                            If ds.Tables.Contains("ResultStats") Then
                                ' Stats are read only when the configuration table is present.
                                ' Without a ResultStats table, the counts stay at zero even if
                                ' rows were returned.
                                recordCount = GetFilteredResultsetStats(ds, "ResultStats")
                            End If

                            'Configuration Table
                            objects = GetProcessConfigurations(New DataView(ds.Tables("ProcessConfiguration")), userId)

                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure in the procedure, the stats or the builder surfaces as "Database
                ' Error: " plus the original message.
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        ' First and Second come from the pair built by GetFilteredResultsetStats, or are both
        ' zero.
        Return New FilteredResultset(Of ProcessConfiguration)(recordCount.First, recordCount.Second, objects)

    End Function

    ''' <summary>
    ''' Passes String.Empty to the builder, so no per-row user check is made here, unlike in the
    ''' paged overload.
    ''' </summary>
    Public Function GetProcessConfigurationNamesByUser(ByVal userId As String) As RichList(Of ProcessConfiguration)

        If (String.IsNullOrEmpty(userId) = False) Then
            Try

                Dim db As DataBase = GetDatabase(Databases.Common)
                If (Not db Is Nothing) Then

                    Dim tableNames() As String = {"ProcessConfiguration"}
                    Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getProcessConfigurationNamesByUser", userId)

                    If (Not ds Is Nothing) Then 'Confirm 1 dataset is returned
                        If ds.Tables.Contains("ProcessConfiguration") Then

                            'Configuration Table
                            Return GetProcessConfigurations(ds.Tables("ProcessConfiguration").DefaultView, String.Empty)

                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        Return New RichList(Of ProcessConfiguration)

    End Function

    ''' <summary>
    ''' Reads dv.Table.Rows rather than the view's rows, so any sort or RowFilter set on the view
    ''' has no effect. Only the first row for each configuration id is kept. For example, rows (A,
    ''' u1), (A, u1), (B, u2) with userId "u1" yield [A]; the same rows with an empty userId yield
    ''' [A, B].
    ''' </summary>
    Public Function GetProcessConfigurations(ByVal dv As DataView, ByVal userId As String) As RichList(Of ProcessConfiguration)

        Dim configs As New RichList(Of ProcessConfiguration)
        For Each dr As DataRow In dv.Table.Rows
            ' The stored UserId is trimmed before comparison, but userId itself is not.
            Dim drUserId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
            If (String.IsNullOrEmpty(userId) Or (drUserId = userId)) Then
                Dim configId As String = Trim(DBUtil.CheckFieldForNull(dr, "ProcessConfigurationId", String.Empty))
                ' Rows with a blank id are dropped, and so are later rows for an id already in the
                ' list.
                If Not (String.IsNullOrEmpty(configId) Or configs.ContainsId(configId)) Then
                    Dim config As New ProcessConfiguration
                    HydrateProcessConfiguration(config, dr, "GetAll")
                    configs.Add(config)
                End If
            End If
        Next

        Return configs

    End Function

    ''' <summary>
    ''' Column names here are lower-case and unprefixed, apart from the member fields read with the
    ''' "processconfiguration" prefix. Enum columns are parsed by name, with English, Steam and
    ''' Other as the defaults for empty text. Numeric and flag columns fall back to 0, True or
    ''' False.
    ''' </summary>
    Private Sub HydrateProcessConfiguration(ByRef config As ProcessConfiguration, dr As DataRow, src As String)

        Dim pipeSize As Double

        'ObjectBase
        HydrateLANDAVELMemberChild(config, dr, "processconfiguration")
        'Project
        HydrateThermowellDesignProject(config.Project, dr)
        'UnitStandard
        config.UnitStandard() = CType(Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards), Trim(DBUtil.CheckFieldForNull(dr, "unitstandard", String.Empty)), EngineeringUtil.UnitStandards.English), EngineeringUtil.UnitStandards)
        'ProcessFluid
        config.ProcessFluid() = CType(Helper.GetEnumValueFromName(GetType(ProcessConfiguration.ProcessFluids), Trim(DBUtil.CheckFieldForNull(dr, "processfluid", String.Empty)), ProcessConfiguration.ProcessFluids.Steam), ProcessConfiguration.ProcessFluids)
        'ProcessFluidOther
        config.ProcessFluidOther = DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "processfluidother", String.Empty))
        'EnterAsFlow
        config.EnterAsFlow = DBUtil.CheckFieldForNull(dr, "processfluidenterasflow", True)
        'Pipe Size (Other)
        pipeSize = DBUtil.CheckFieldForNull(dr, "pipesize", 0)
        ' A positive size replaces config.Pipe with the standard pipe from
        ' EngineeringHelper.GetPipe. Otherwise the existing Pipe object is kept and only its
        ' outside diameter is set.
        If pipeSize > 0 Then
            config.Pipe = EngineeringHelper.GetPipe(pipeSize)
        Else
            config.Pipe.OuterDiameter = DBUtil.CheckFieldForNull(dr, "pipeoutsidediameter", 0)
        End If
        'Pipe Wall Thickness
        config.Pipe.WallThickness = DBUtil.CheckFieldForNull(dr, "pipewallthickness", 0)
        'Schedule
        config.Pipe.Schedule() = CType(Helper.GetEnumValueFromName(GetType(Pipe.Schedules), TextUtil.RightFrom(Trim(DBUtil.CheckFieldForNull(dr, "schedule", String.Empty)), "SCH"), Pipe.Schedules.Other), Pipe.Schedules)
        'MaxTemp
        config.MaxTemperature = DBUtil.CheckFieldForNull(dr, "maxtemp", 0)
        'MaxPressure
        config.MaxPressure = DBUtil.CheckFieldForNull(dr, "maxpressure", 0)
        'FlowRate
        config.FlowRate = DBUtil.CheckFieldForNull(dr, "flowrate", 0)
        'ViscosityUnknown
        config.ViscosityUnknown = DBUtil.CheckFieldForNull(dr, "fluidviscosityunknown", False)
        'FluidVelocity
        config.FluidVelocity = DBUtil.CheckFieldForNull(dr, "fluidvelocity", 0)
        'FluidDensity
        config.FluidDensity = DBUtil.CheckFieldForNull(dr, "fluiddensity", 0)
        'FluidViscosity
        config.FluidViscosity = DBUtil.CheckFieldForNull(dr, "fluidviscosity", 0)

    End Sub

    Public Function UpdateProcessConfiguration(ByVal config As ProcessConfiguration, ByVal actionBy As String) As ActionResult

        Dim ar As New ActionResult

        Dim db As DataBase = GetCommonDatabase()
        TextUtil.ConfirmNull(config.Id)
        TextUtil.ConfirmNull(config.UserId)
        TextUtil.ConfirmNull(config.Project.Id)
        TextUtil.ConfirmNull(config.Name)
        TextUtil.ConfirmNull(config.ProcessFluidOther)

        Dim schedule As String = String.Empty
        ' A schedule is stored only for Steam. Steam with schedule Other sends "Other", Steam with
        ' any other schedule S sends "SCH" & S, and every other fluid sends an empty string.
        If config.ProcessFluid = ProcessConfiguration.ProcessFluids.Steam Then
            schedule = "Other"
            If config.Pipe.Schedule <> Pipe.Schedules.Other Then
                schedule = String.Concat("SCH", config.Pipe.Schedule.ToString)
            End If
        End If
        TextUtil.ConfirmNull(schedule)

        Dim dbCommand As System.Data.Common.DbCommand
        dbCommand = db.GetStoredProcCommand("p_updateProcessConfiguration")

        db.AddInParameter(dbCommand, "@configurationId", DbType.String, config.Id)
        db.AddInParameter(dbCommand, "@userId", DbType.String, config.UserId)
        db.AddInParameter(dbCommand, "@projectId", DbType.String, config.Project.Id)
        db.AddInParameter(dbCommand, "@configurationName", DbType.String, DBUtil.Encode(config.Name))
        db.AddInParameter(dbCommand, "@unitStandard", DbType.String, config.UnitStandard.ToString)
        db.AddInParameter(dbCommand, "@processFluid", DbType.String, config.ProcessFluid.ToString)
        db.AddInParameter(dbCommand, "@processFluidOther", DbType.String, DBUtil.Encode(config.ProcessFluidOther))
        db.AddInParameter(dbCommand, "@maxTemp", DbType.Double, config.MaxTemperature)
        db.AddInParameter(dbCommand, "@maxPressure", DbType.Double, config.MaxPressure)
        db.AddInParameter(dbCommand, "@ps_EnterAsFlow", DbType.Boolean, config.EnterAsFlow)
        ' Size, wall thickness and outside diameter are all sent, whichever branch the hydrate
        ' step took when the pipe was loaded.
        db.AddInParameter(dbCommand, "@ps_PipeSize", DbType.Double, config.Pipe.Size)
        db.AddInParameter(dbCommand, "@ps_Schedule", DbType.String, schedule)
        db.AddInParameter(dbCommand, "@ps_PipeWallThickness", DbType.Double, config.Pipe.WallThickness)
        db.AddInParameter(dbCommand, "@ps_PipeOutsideDiameter", DbType.Double, config.Pipe.OuterDiameter)
        db.AddInParameter(dbCommand, "@ps_FlowRate", DbType.Double, config.FlowRate)
        db.AddInParameter(dbCommand, "@po_Velocity", DbType.Double, config.FluidVelocity)
        db.AddInParameter(dbCommand, "@po_Density", DbType.Double, config.FluidDensity)
        db.AddInParameter(dbCommand, "@po_ViscosityUnknown", DbType.Boolean, config.ViscosityUnknown)
        db.AddInParameter(dbCommand, "@po_Viscosity", DbType.Double, config.FluidViscosity)
        db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)
        ' @Error is a 4-byte integer output, and @newId is a fixed-length string of size 15.
        db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)
        db.AddOutParameter(dbCommand, "@newId", DbType.StringFixedLength, 15)
        db.ExecuteNonQuery(dbCommand)

        If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        Else
            ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Complete))
            ' Success adds two entries: the Complete status, then the new id with an empty string
            ' as the fallback.
            ar.Entries.Add(New ActionResultItem("Output_NewConfigurationId", IActionResultItem.ActionStatus.Complete, CStr(DBUtil.CheckValueForNull(db.GetParameterValue(dbCommand, "@newId"), String.Empty))))
        End If

        Return ar

    End Function

    ''' <summary>
    ''' The ids are joined with "|", and the same delimiter is sent as its own parameter. If the
    ''' joined list is empty, the database is never called and the ActionResult comes back with no
    ''' entries.
    ''' </summary>
    Public Function DeleteProcessConfigurations(ByVal configurationIds As List(Of String), ByVal permanently As Boolean, ByVal actionBy As String) As ActionResult

        Dim ar As New ActionResult

        Dim idList As String = TextUtil.JoinFromListOfString(configurationIds, "|")
        If (String.IsNullOrEmpty(idList) = False) Then
            Dim db As DataBase = GetDatabase(Databases.Common)
            Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteProcessConfigurations")

            db.AddInParameter(dbCommand, "@configurationIds", DbType.String, idList)
            ' The permanently flag is passed through as-is; this method does not branch on it.
            db.AddInParameter(dbCommand, "@permanently", DbType.Boolean, permanently)
            db.AddInParameter(dbCommand, "@delimiter", DbType.String, "|")
            db.AddInParameter(dbCommand, "@actionBy", DbType.String, actionBy)

            db.AddOutParameter(dbCommand, "@Error", DbType.Int32, 4)
            db.ExecuteNonQuery(dbCommand)

            If DBUtil.ErrorOccured(db.GetParameterValue(dbCommand, "@Error")) Then
                ' The error entry carries the raw @Error value as "ErrorCode=<value>" text.
                ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(dbCommand, "@Error")))
            Else
                ar.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Complete))
            End If
        End If

        Return ar

    End Function
#End Region

#Region "Fastener Methods"
    ''' <summary>
    ''' AssemblyId is read from the unprefixed "assemblyid" column, while the system values use
    ''' prefix &amp; column. With prefix p, deletion state comes from p &amp; "isdeleted".
    ''' </summary>
    Private Sub HydrateAssemblyChild(ByRef ac As LANDAVELAssemblyChild, dr As DataRow, prefix As String)

        'ObjectBase
        HydrateGenericObject(ac, dr, prefix)
        'AssemblyID
        ac.AssemblyId = Trim(DBUtil.CheckFieldForNull(dr, "assemblyid", String.Empty))
        'System Values
        ac.IsDeleted = DBUtil.CheckFieldForNull(dr, prefix & "isdeleted", Nothing)
        ' Timestamps fall back to Nothing when the column is null.
        ac.CreatedWhen = DBUtil.CheckFieldForNull(dr, prefix & "createdwhen", Nothing)
        ac.UpdatedWhen = DBUtil.CheckFieldForNull(dr, prefix & "updatedwhen", Nothing)

    End Sub

#End Region

#Region "TagNumber Profile Methods"

    ''' <summary>
    ''' Always returns a profile: an empty id, no database or no DataSet all give a new blank one,
    ''' not Nothing. Errors are rethrown with only the message kept.
    ''' </summary>
    Public Function GetAssemblyTagNumberProfile(ByVal assemblyId As String) As LANDAVELAssemblyTagNumberProfile

        If (String.IsNullOrEmpty(assemblyId) = False) Then
            Try

                Dim db As DataBase = GetDatabase(Databases.Common)
                If (Not db Is Nothing) Then

                    Dim tableNames() As String = {"TagNumberProfile"}
                    Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getAssemblyTagNumberProfile", assemblyId)

                    If (Not ds Is Nothing) Then 'Confirm 1 dataset is returned
                        Return GetAssemblyTagNumberProfile(ds, assemblyId)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If

        Return New LANDAVELAssemblyTagNumberProfile()

    End Function

    ''' <summary>
    ''' Zero matches or more than one both give a blank profile, so the caller cannot tell those
    ''' cases apart.
    ''' </summary>
    Public Function GetAssemblyTagNumberProfile(ByVal ds As DataSet, ByVal assemblyId As String) As LANDAVELAssemblyTagNumberProfile

        Dim projects As RichList(Of LANDAVELAssemblyTagNumberProfile) = GetAssemblyTagNumberProfiles(ds, assemblyId)
        If projects.Count = 1 Then
            Return projects.Item(0)
        Else
            Return New LANDAVELAssemblyTagNumberProfile
        End If

    End Function

    ''' <summary>
    ''' One profile per assembly id, constructed with that id. ContainsId on the assembly id
    ''' therefore keeps only the first row for each assembly. An empty assemblyId lists every
    ''' assembly in the TagNumberProfile table, and a missing table gives an empty list.
    ''' </summary>
    Public Function GetAssemblyTagNumberProfiles(ByVal ds As DataSet, ByVal assemblyId As String) As RichList(Of LANDAVELAssemblyTagNumberProfile)

        Dim tagNumberProfiles As New RichList(Of LANDAVELAssemblyTagNumberProfile)()
        If ds.Tables.Contains("TagNumberProfile") Then
            For Each dr As DataRow In ds.Tables("TagNumberProfile").Rows
                Dim profileAssemblyId As String = Trim(DBUtil.CheckFieldForNull(dr, "AssemblyId", String.Empty))
                ' The row's AssemblyId is trimmed before comparison, but the argument is not.
                If (String.IsNullOrEmpty(assemblyId) = True) Or (profileAssemblyId = assemblyId) Then
                    If Not tagNumberProfiles.ContainsId(profileAssemblyId) Then
                        Dim tnp As New LANDAVELAssemblyTagNumberProfile(profileAssemblyId)
                        'Hydrate Primary Object
                        HydrateAssemblyTagNumberProfile(tnp, dr)
                        ' Each profile is added only after HydrateAssemblyTagNumberProfile has
                        ' filled it from its first row.
                        tagNumberProfiles.Add(tnp)
                    End If
                End If
            Next
        End If

        Return tagNumberProfiles

    End Function

#End Region

End Class
