' Persists thermowell design project configurations through stored procedures on the common
' database, and checks whether a named project exists for a user. The full update flattens one
' configuration, together with its process configuration and matching sensor configuration, into a
' single stored-procedure call. It then turns the procedure's error code and generated ids into an
' ActionResult. The tagging update writes only the tagging fields and the first tag number of the
' same configuration. The existence check is a parameterized filter over the projects table that
' skips deleted rows.
Imports Shenker.Library.Utilities
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data

Imports System.Data.SqlClient
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Standards
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports System.Data.Common

Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase

#Region "Thermowell"
#Region "Design Project"
    ''' <summary>
    ''' Saves the whole configuration in one call, so thermowell, process and matching-sensor data
    ''' succeed or fail as one procedure execution. The caller reads the TransactionResult entry to
    ''' see the outcome, and on success also reads three Output_ entries holding the ids the
    ''' procedure returned. config, its Project, Group, materials, Thread, Flange,
    ''' ProcessConfiguration and MatchingSensorConfiguration are dereferenced without checks, so any
    ''' of them being Nothing raises NullReferenceException rather than an error entry.
    ''' </summary>
    Public Function UpdateThermowellDesignProjectConfiguration(config As ThermowellDesignConfiguration, actionBy As String) As ActionResult
        Dim result As New ActionResult
        ' A missing project id is the only input rejected up front; it skips the database entirely
        ' and goes to the "Missing Project Id" branch at the end.
        If Not String.IsNullOrEmpty(config.Project.Id) Then
            Dim db As DataBase = GetCommonDatabase()
            ' Every string that is later bound as a parameter is passed through
            ' TextUtil.ConfirmNull first, before any command is built.
            With config
                TextUtil.ConfirmNull(.Project.Id)
                TextUtil.ConfirmNull(.Id)
                TextUtil.ConfirmNull(.UserId)
                TextUtil.ConfirmNull(.Group.Id)
                Dim unitStandard As String = .DisplayUnitStandard.ToString
                TextUtil.ConfirmNull(unitStandard)
                TextUtil.ConfirmNull(.Name)
                TextUtil.ConfirmNull(.LANDAVELPartNumber)
                TextUtil.ConfirmNull(.ThermowellMaterial.Name)
                TextUtil.ConfirmNull(.Thread.FittingMaterial.Name)
                TextUtil.ConfirmNull(.Flange.Material.Name)
                TextUtil.ConfirmNull(.TaggingOther)
                TextUtil.ConfirmNull(.ProcessConfiguration.Id)
            End With
            ' Parameter names must match the stored procedure's signature exactly; the procedure
            ' looks parameters up by name, so the order they are added in does not matter to it.
            Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateThermowellDesignProjectConfiguration")
            db.AddInParameter(cmd, "@projectId", DbType.String, config.Project.Id)
            db.AddInParameter(cmd, "@configurationId", DbType.String, config.Id)
            db.AddInParameter(cmd, "@userId", DbType.String, config.UserId)
            db.AddInParameter(cmd, "@groupId", DbType.String, config.Group.Id)
            db.AddInParameter(cmd, "@displayUnitStandard", DbType.String, config.DisplayUnitStandard.ToString)
            ' Free-text fields such as names and the "other" descriptions go through
            ' DBUtil.Encode, while ids, part numbers and enum names are sent as they are.
            db.AddInParameter(cmd, "@configurationName", DbType.String, DBUtil.Encode(config.Name))
            db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, config.LANDAVELPartNumber)
            ' Enum-typed settings are stored by their member name via ToString, so renaming an
            ' enum member changes what is written and breaks matching with rows already saved.
            db.AddInParameter(cmd, "@processConnectionType", DbType.String, config.ProcessConnection.Type.ToString)
            db.AddInParameter(cmd, "@shankStyleType", DbType.String, config.ShankStyle.ToString)
            db.AddInParameter(cmd, "@thermowellMaterial", DbType.String, config.ThermowellMaterial.Name)
            ' NoSensor is converted to 1 or 0 before binding to a Boolean parameter, whereas
            ' IncludePlugAndChain just below is passed as the Boolean itself; both reach the
            ' procedure as a boolean value.
            db.AddInParameter(cmd, "@noSensor", DbType.Boolean, If(config.NoSensor, 1, 0))
            db.AddInParameter(cmd, "@plugAndChain", DbType.Boolean, config.IncludePlugAndChain)
            db.AddInParameter(cmd, "@internalConnectionType", DbType.String, config.InternalConnectionType.ToString)
            db.AddInParameter(cmd, "@processConnectionSize", DbType.Double, config.ProcessConnection.Size)
            db.AddInParameter(cmd, "@boreSize", DbType.Double, config.BoreSize)
            db.AddInParameter(cmd, "@insertionDepth", DbType.Double, config.InsertionDepth)
            db.AddInParameter(cmd, "@unsupportedLength", DbType.Double, config.UnsupportedLength)
            db.AddInParameter(cmd, "@shieldedLength", DbType.Double, config.ShieldedLength)
            db.AddInParameter(cmd, "@lagExtension", DbType.Double, config.LagExtension)
            db.AddInParameter(cmd, "@sanitaryPolish", DbType.String, config.SanitaryWell.Polish.ToString)
            db.AddInParameter(cmd, "@sanitaryShankResponse", DbType.String, config.ShankResponse.ToString)
            db.AddInParameter(cmd, "@sanitaryCapStyle", DbType.String, config.SanitaryWell.CapStyle.ToString)
            db.AddInParameter(cmd, "@sanitaryCapSize", DbType.String, config.SanitaryWell.CapSize.ToString)
            db.AddInParameter(cmd, "@threadType", DbType.String, config.Thread.ThreadType.ToString)
            db.AddInParameter(cmd, "@threadLength", DbType.Double, config.Thread.ThreadLength)
            db.AddInParameter(cmd, "@includeThreadFitting", DbType.Boolean, If(config.Thread.IncludeFitting, 1, 0))
            db.AddInParameter(cmd, "@threadFittingDiameter", DbType.Double, config.Thread.FittingDiameter)
            db.AddInParameter(cmd, "@threadFittingLength", DbType.Double, config.Thread.FittingLength)
            db.AddInParameter(cmd, "@threadFittingMaterial", DbType.String, config.Thread.FittingMaterial.Name)
            db.AddInParameter(cmd, "@flangeSize", DbType.String, config.Flange.Size.ToString)
            db.AddInParameter(cmd, "@flangeFacing", DbType.String, config.Flange.Facing.ToString)
            db.AddInParameter(cmd, "@flangeMaterial", DbType.String, config.Flange.Material.Name)
            db.AddInParameter(cmd, "@flangeRating", DbType.String, config.Flange.Rating.ToString)
            db.AddInParameter(cmd, "@flange_LDPExam", DbType.Boolean, config.Flange.NDEWeldInspection)
            db.AddInParameter(cmd, "@flange_FullPenetrationWeld", DbType.Boolean, config.Flange.FullPenetrationWeld)
            db.AddInParameter(cmd, "@rootDiameter", DbType.Double, config.RootDiameter)
            db.AddInParameter(cmd, "@rootFillet", DbType.Double, config.RootFillet)
            db.AddInParameter(cmd, "@tipDiameter", DbType.Double, config.TipDiameter)
            db.AddInParameter(cmd, "@tipThickness", DbType.Double, config.TipThickness)
            db.AddInParameter(cmd, "@stepLength", DbType.Double, config.StepLength)
            db.AddInParameter(cmd, "@tagging", DbType.String, config.Tagging.ToString)
            db.AddInParameter(cmd, "@taggingOther", DbType.String, DBUtil.Encode(config.TaggingOther))
            ' The process configuration's fields are added to the same command, so the procedure
            ' receives both sets of data in one round trip.
            With config.ProcessConfiguration
                TextUtil.ConfirmNull(.Id)
                TextUtil.ConfirmNull(.UserId)
                TextUtil.ConfirmNull(.Project.Id)
                TextUtil.ConfirmNull(.Name)
                TextUtil.ConfirmNull(.ProcessFluidOther)
                ' The pipe schedule is only recorded for steam. Any other fluid sends an empty
                ' string. Steam with schedule Other sends "Other", and steam with any other
                ' schedule sends the enum member name prefixed with "SCH".
                Dim _p_schedule = String.Empty
                If .ProcessFluid = Processes.ProcessConfiguration.ProcessFluids.Steam Then
                    _p_schedule = "Other"
                    If .Pipe.Schedule <> Pipe.Schedules.Other Then
                        _p_schedule = "SCH" & .Pipe.Schedule.ToString
                    End If
                End If
                TextUtil.ConfirmNull(_p_schedule)
                db.AddInParameter(cmd, "@processConfigurationId", DbType.String, .Id)
                db.AddInParameter(cmd, "@processConfigurationName", DbType.String, DBUtil.Encode(.Name))
                db.AddInParameter(cmd, "@unitStandard", DbType.String, .UnitStandard.ToString)
                db.AddInParameter(cmd, "@processFluid", DbType.String, .ProcessFluid.ToString)
                db.AddInParameter(cmd, "@processFluidOther", DbType.String, DBUtil.Encode(.ProcessFluidOther))
                db.AddInParameter(cmd, "@maxTemp", DbType.Double, .MaxTemperature)
                db.AddInParameter(cmd, "@maxPressure", DbType.Double, .MaxPressure)
                db.AddInParameter(cmd, "@ps_EnterAsFlow", DbType.Boolean, .EnterAsFlow)
                db.AddInParameter(cmd, "@ps_PipeSize", DbType.Double, .Pipe.Size)
                db.AddInParameter(cmd, "@ps_Schedule", DbType.String, _p_schedule)
                db.AddInParameter(cmd, "@ps_PipeWallThickness", DbType.Double, .Pipe.WallThickness)
                db.AddInParameter(cmd, "@ps_PipeOutsideDiameter", DbType.Double, .Pipe.OuterDiameter)
                db.AddInParameter(cmd, "@ps_FlowRate", DbType.Double, .FlowRate)
                db.AddInParameter(cmd, "@po_Velocity", DbType.Double, .FluidVelocity)
                db.AddInParameter(cmd, "@po_Density", DbType.Double, .FluidDensity)
                db.AddInParameter(cmd, "@po_ViscosityUnknown", DbType.Boolean, .ViscosityUnknown)
                db.AddInParameter(cmd, "@po_Viscosity", DbType.Double, .FluidViscosity)
            End With
            ' The matching sensor configuration is also written by the same call; its generated id
            ' comes back through @newMSConfigurationId.
            With config.MatchingSensorConfiguration
                TextUtil.ConfirmNull(.Id)
                TextUtil.ConfirmNull(.UserId)
                TextUtil.ConfirmNull(.SheathMaterial.Name)
                TextUtil.ConfirmNull(.SheathMaterialOther.Name)
                TextUtil.ConfirmNull(.CustomNippleUnionAssembly.Material.Name)
                ' Part numbers are trimmed, then one trailing semicolon is dropped. For example, "
                ' A;B; " becomes "A;B;" after Trim and then "A;B". A value ending in ";;" keeps
                ' one semicolon.
                Dim partNo As String = Trim(.LANDAVELPartNumber)
                Dim sparePartNo As String = Trim(.LANDAVELSparePartNumber)
                If partNo.EndsWith(";") Then
                    partNo = Left(partNo, partNo.Length - 1)
                End If
                If sparePartNo.EndsWith(";") Then
                    sparePartNo = Left(sparePartNo, sparePartNo.Length - 1)
                End If
                TextUtil.ConfirmNull(partNo)
                TextUtil.ConfirmNull(sparePartNo)
                db.AddInParameter(cmd, "@ms_configurationId", DbType.String, .Id)
                db.AddInParameter(cmd, "@ms_landavelPartNumber", DbType.String, partNo)
                db.AddInParameter(cmd, "@ms_landavelSparePartNumber", DbType.String, sparePartNo)
                db.AddInParameter(cmd, "@ms_coldEndTermination", DbType.String, .ColdEndTermination.Type.ToString)
                db.AddInParameter(cmd, "@ms_breakawayChain", DbType.Boolean, If(.ColdEndTermination.BreakawayChain, 1, 0))
                db.AddInParameter(cmd, "@ms_exUnion", DbType.Boolean, If(.ColdEndTermination.ExUnion, 1, 0))
                db.AddInParameter(cmd, "@ms_transmitterpartnumber", DbType.String, .ColdEndTermination.TransmitterPartNumber)
                db.AddInParameter(cmd, "@ms_sheathMaterial", DbType.String, .SheathMaterial.Name)
                db.AddInParameter(cmd, "@ms_sheathMaterialOther", DbType.String, .SheathMaterialOther.Name)

                ' The sensor type is taken from the probe type's Family enum, not from the probe
                ' type itself.
                db.AddInParameter(cmd, "@ms_sensorType", DbType.String, .ProbeType.Family.ToString)
                db.AddInParameter(cmd, "@ms_attachingDevice", DbType.String, .AttachingDeviceType.ToString)
                db.AddInParameter(cmd, "@ms_leadwire", DbType.String, .LeadWireArmorTransitionType.ToString)
                db.AddInParameter(cmd, "@ms_elementType", DbType.String, .ElementType.ToString)
                db.AddInParameter(cmd, "@ms_tcType", DbType.String, .TCType.ToString)
                db.AddInParameter(cmd, "@ms_tcLimitsOfError", DbType.String, .TCLimitsOfErrorType.ToString)
                db.AddInParameter(cmd, "@ms_tcMeasuringJunction", DbType.String, .TCMeasuringJunctionType.ToString)
                db.AddInParameter(cmd, "@ms_rtdTolerance", DbType.String, .RTDTolerance.ToString)
                db.AddInParameter(cmd, "@ms_rtdElementConstruction", DbType.String, .RTDElementConstructionType.ToString)
                db.AddInParameter(cmd, "@ms_rtdWireConfiguration", DbType.String, .RTDWireConfigurationType.ToString)

                db.AddInParameter(cmd, "@ms_customAssemblyDesign", DbType.String, .CustomNippleUnionAssembly.Type.ToString)
                db.AddInParameter(cmd, "@ms_customAssemblyLength", DbType.Double, .CustomNippleUnionAssembly.Length)
                db.AddInParameter(cmd, "@ms_customAssemblyMaterial", DbType.String, .CustomNippleUnionAssembly.Material.Name)
                db.AddInParameter(cmd, "@ms_customAssemblyPressureRating", DbType.String, .CustomNippleUnionAssembly.PressureRating.ToString)
                db.AddInParameter(cmd, "@ms_customAssemblySpringAttachingDevice", DbType.String, .CustomNippleUnionAssembly.SpringAttachingDeviceType.ToString)
                db.AddInParameter(cmd, "@ms_customAssemblyCompressionFitting", DbType.String, .CustomNippleUnionAssembly.CompressionFittingType.ToString)

                ' For a Bimetal brand of Other, the free-text BrandOther is stored in place of the
                ' enum name. Options and temperature range are then sent as empty strings, so
                ' those selections are not kept for an unlisted brand.
                db.AddInParameter(cmd, "@ms_bimetalBrand", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, .Bimetal.BrandOther, .Bimetal.Brand.ToString))
                db.AddInParameter(cmd, "@ms_bimetalDialStyle", DbType.String, .Bimetal.DialStyle.ToString)
                db.AddInParameter(cmd, "@ms_bimetalDialSize", DbType.Double, .Bimetal.DialSize)
                db.AddInParameter(cmd, "@ms_bimetalConnectionStyle", DbType.String, .Bimetal.ConnectionStyle.ToString)
                db.AddInParameter(cmd, "@ms_bimetalStemLength", DbType.Double, .Bimetal.StemLength)
                ' Selected options are collapsed into a single string with
                ' TextUtil.JoinFromListOfString, so the column holds the joined list rather than
                ' separate rows.
                db.AddInParameter(cmd, "@ms_bimetalOptions", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, String.Empty, TextUtil.JoinFromListOfString(.Bimetal.GetSelectedOptionsStringList)))
                db.AddInParameter(cmd, "@ms_bimetalMeasurementUnit", DbType.String, .Bimetal.MeasurementUnitType.ToString)
                db.AddInParameter(cmd, "@ms_bimetalTempRange", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, String.Empty, .Bimetal.TempRange))
            End With
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
            ' @Error carries the procedure's status code. The three id outputs are fixed-length
            ' strings of 15 characters, which is the width the procedure is expected to return ids
            ' in.
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
            db.AddOutParameter(cmd, "@newId", DbType.StringFixedLength, 15)
            db.AddOutParameter(cmd, "@newProcessConfigurationId", DbType.StringFixedLength, 15)
            db.AddOutParameter(cmd, "@newMSConfigurationId", DbType.StringFixedLength, 15)
            ' Output parameter values are only available after ExecuteNonQuery returns. Exceptions
            ' from the database call are not caught here and propagate to the caller.
            db.ExecuteNonQuery(cmd)

            ' DBUtil.ErrorOccured interprets the @Error code. On error only a bare
            ' TransactionResult entry is added, so no Output_ entries exist for the caller to
            ' read.
            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
            Else
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
                ' A database null in an output id becomes String.Empty, so callers get an empty
                ' string rather than DBNull when the procedure returns no id.
                result.Entries.Add(New ActionResultItem("Output_NewConfigurationId", IActionResultItem.ActionStatus.Success, DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newId"), String.Empty)))
                result.Entries.Add(New ActionResultItem("Output_NewProcessConfigurationId", IActionResultItem.ActionStatus.Success, DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newProcessConfigurationId"), String.Empty)))
                result.Entries.Add(New ActionResultItem("Output_NewMSConfigurationId", IActionResultItem.ActionStatus.Success, DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newMSConfigurationId"), String.Empty)))
            End If

        Else
            ' This entry carries a message, unlike the error entry produced by a failed procedure
            ' call.
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "Missing Project Id"))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Updates only the tagging-related columns of an existing configuration: tagging choice, its
    ''' free text, part number, and the first tag number's name, description and P&amp;ID. It is
    ''' keyed by configuration id, not project id.
    ''' </summary>
    Public Function UpdateThermowellDesignProjectConfigurationTagging(config As ThermowellDesignConfiguration, actionBy As String) As ActionResult
        Dim result As New ActionResult
        ' When config.Id is null or empty, nothing is executed and the returned ActionResult has
        ' no entries at all. Callers checking TransactionResult will not find one.
        If Not String.IsNullOrEmpty(config.Id) Then
            Dim db As DataBase = GetCommonDatabase()
            With config
                TextUtil.ConfirmNull(.Id)
                TextUtil.ConfirmNull(.TaggingOther)
                TextUtil.ConfirmNull(.LANDAVELPartNumber)
                ' Only TagNumber1 of the profile is read; any other tag numbers in the profile are
                ' not sent by this method.
                With .TagNumberProfile
                    TextUtil.ConfirmNull(.TagNumber1.Name)
                    TextUtil.ConfirmNull(.TagNumber1.Description)
                    TextUtil.ConfirmNull(.TagNumber1.P_ID)
                End With
            End With
            Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateThermowellDesignProjectConfigurationTagging")
            db.AddInParameter(cmd, "@configurationId", DbType.String, config.Id)
            db.AddInParameter(cmd, "@tagging", DbType.String, config.Tagging.ToString)
            db.AddInParameter(cmd, "@taggingOther", DbType.String, DBUtil.Encode(config.TaggingOther))
            db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, config.LANDAVELPartNumber)

            ' Tag name, service description and P&ID are user text, so they are encoded with
            ' DBUtil.Encode like the other free-text fields.
            db.AddInParameter(cmd, "@tagNumber", DbType.String, DBUtil.Encode(config.TagNumberProfile.TagNumber1.Name))
            db.AddInParameter(cmd, "@serviceDescription", DbType.String, DBUtil.Encode(config.TagNumberProfile.TagNumber1.Description))
            db.AddInParameter(cmd, "@pid", DbType.String, DBUtil.Encode(config.TagNumberProfile.TagNumber1.P_ID))
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
            ' Unlike the full update, this procedure returns no new ids; the only output is the
            ' error code.
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
            db.ExecuteNonQuery(cmd)

            ' The outcome is reported as a single TransactionResult entry with Success or Error
            ' status.
            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
            Else
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True when a non-deleted project row matches both the name and the user id. The name
    ''' is encoded with DBUtil.Encode before comparison, so it is matched against its encoded form.
    ''' </summary>
    Public Function ThemowellDesignProjectExists(projectName As String, userId As String) As Boolean
        Dim nameParameter As New SqlParameter("@p0", SqlDbType.NVarChar)
        nameParameter.Value = DBUtil.Encode(projectName)
        ' The user id is bound as a fixed-width Char parameter, while the name is bound as
        ' NVarChar.
        Dim userParameter As New SqlParameter("@p1", SqlDbType.Char)
        userParameter.Value = userId
        ' The filter text uses only the placeholders @p0 and @p1, so the parameter names above
        ' must stay in step with it. Rows with isdeleted set are excluded, so a deleted project's
        ' name counts as free.
        Return RecordExists(Databases.Common, "ThermowellDesignProjects", "projectname=@p0 AND user_id=@p1 AND isdeleted=0", {nameParameter, userParameter})
    End Function
#End Region
#End Region

End Class
