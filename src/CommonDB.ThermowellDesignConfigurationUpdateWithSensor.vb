' Saves an edited thermowell design configuration, together with its matching sensor
' configuration, through a single stored procedure call on the common database. The one method
' reads the well fields, the matching sensor's fields, fifteen tag-number slots and the swift-well
' pipe data into input parameters. It then adds output parameters for an error code and two ids,
' and runs the command. The caller learns the outcome only from named entries in the returned
' ActionResult. Database exceptions are logged and turned into an entry instead of being thrown.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports LANDAVEL.Apps.Common.Core.Communication
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Security
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities

Partial Public Class CommonDB
    Inherits ObjectBase

#Region "Methods"

#Region "Get"

#End Region

#Region "Update"

    Public Function UpdateThermowellDesignConfiguration(config As ThermowellDesignConfiguration, withMatchingSensor As Boolean, actionBy As String) As ActionResult
        ' The caller gets exactly one of three shapes. The first is TransactionResult Error. The
        ' second is TransactionResult Ok followed by Output_NewConfigurationId and
        ' Output_NewMSConfigurationId. The third is DBResult Error.
        Dim ar As New ActionResult

        Dim db As DataBase = GetCommonDatabase()
        Dim cmd As DbCommand
        With config
            ' These ConfirmNull calls on the well's string values are all made before the command
            ' is created and before any parameter reads those values.
            .Id.ConfirmNull()
            .UserId.ConfirmNull()
            .Group.Id.ConfirmNull()
            ' ConfirmNull here is applied to the text returned by ToString, not to the
            ' DisplayUnitStandard property itself.
            .DisplayUnitStandard.ToString.ConfirmNull()
            .Project.Id.ConfirmNull()
            .Name.ConfirmNull()
            .LANDAVELPartNumber.ConfirmNull()

            .ThermowellMaterial.Name.ConfirmNull()
            .Thread.FittingMaterial.Name.ConfirmNull()
            .Flange.Material.Name.ConfirmNull()
            .TaggingOther.ConfirmNull()
            .ProcessConfiguration.Id.ConfirmNull()

            ' Every parameter name below has to match a parameter the stored procedure declares. A
            ' misspelt or extra name only shows up when ExecuteNonQuery runs, and then it lands as
            ' a DBResult error.
            cmd = db.GetStoredProcCommand("p_updateThermowellDesignConfiguration")
            db.AddInParameter(cmd, "@configurationId", DbType.String, .Id)

            db.AddInParameter(cmd, "@userId", DbType.String, .UserId)
            db.AddInParameter(cmd, "@groupId", DbType.String, .Group.Id)
            db.AddInParameter(cmd, "@projectId", DbType.String, .Project.Id)
            db.AddInParameter(cmd, "@displayUnitStandard", DbType.String, .DisplayUnitStandard.ToString)

            ' Only free-text values go through Encode: the configuration name, TaggingOther and
            ' the tag-number profile texts. Ids, part numbers and material names are sent as they
            ' are.
            db.AddInParameter(cmd, "@configurationName", DbType.String, .Name.Encode)

            db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, .LANDAVELPartNumber)

            ' Option values such as connection type and shank style are sent as their ToString
            ' text. The stored values therefore follow those names, and renaming a member changes
            ' what is written.
            db.AddInParameter(cmd, "@processConnectionType", DbType.String, .ProcessConnection.Type.ToString)
            db.AddInParameter(cmd, "@shankStyleType", DbType.String, .ShankStyle.ToString)
            db.AddInParameter(cmd, "@thermowellMaterial", DbType.String, .ThermowellMaterial.Name)

            db.AddInParameter(cmd, "@noSensor", DbType.Boolean, .NoSensor)
            db.AddInParameter(cmd, "@plugAndChain", DbType.Boolean, .IncludePlugAndChain)

            db.AddInParameter(cmd, "@internalConnectionType", DbType.String, .InternalConnectionType.ToString)
            ' Sizes and lengths are sent as Double exactly as held on config; this method does no
            ' unit conversion.
            db.AddInParameter(cmd, "@processConnectionSize", DbType.Double, .ProcessConnection.Size)
            db.AddInParameter(cmd, "@boreSize", DbType.Double, .BoreSize)
            db.AddInParameter(cmd, "@insertionDepth", DbType.Double, .InsertionDepth)
            db.AddInParameter(cmd, "@unsupportedLength", DbType.Double, .UnsupportedLength)
            db.AddInParameter(cmd, "@shieldedLength", DbType.Double, .ShieldedLength)

            db.AddInParameter(cmd, "@lagExtension", DbType.Double, .LagExtension)

            ' The sanitary group mixes sources: polish, cap style and cap size come from
            ' SanitaryWell, while the shank response is read straight from config.
            db.AddInParameter(cmd, "@sanitaryPolish", DbType.String, .SanitaryWell.Polish.ToString)
            db.AddInParameter(cmd, "@sanitaryShankResponse", DbType.String, .ShankResponse.ToString)
            db.AddInParameter(cmd, "@sanitaryCapStyle", DbType.String, .SanitaryWell.CapStyle.ToString)
            db.AddInParameter(cmd, "@sanitaryCapSize", DbType.String, .SanitaryWell.CapSize.ToString)

            db.AddInParameter(cmd, "@threadType", DbType.String, .Thread.ThreadType.ToString)
            db.AddInParameter(cmd, "@threadLength", DbType.Double, .Thread.ThreadLength)
            db.AddInParameter(cmd, "@includeThreadFitting", DbType.Boolean, .Thread.IncludeFitting)
            db.AddInParameter(cmd, "@threadFittingDiameter", DbType.Double, .Thread.FittingDiameter)
            db.AddInParameter(cmd, "@threadFittingLength", DbType.Double, .Thread.FittingLength)
            db.AddInParameter(cmd, "@threadFittingMaterial", DbType.String, .Thread.FittingMaterial.Name)

            db.AddInParameter(cmd, "@flangeSize", DbType.String, .Flange.Size.ToString)
            db.AddInParameter(cmd, "@flangeFacing", DbType.String, .Flange.Facing.ToString)
            db.AddInParameter(cmd, "@flangeMaterial", DbType.String, .Flange.Material.Name)
            db.AddInParameter(cmd, "@flangeRating", DbType.String, .Flange.Rating.ToString)
            ' @flange_LDPExam takes its value from NDEWeldInspection. The parameter and property
            ' names differ, so trace this flag by both names.
            db.AddInParameter(cmd, "@flange_LDPExam", DbType.Boolean, .Flange.NDEWeldInspection)
            db.AddInParameter(cmd, "@flange_FullPenetrationWeld", DbType.Boolean, .Flange.FullPenetrationWeld)


            db.AddInParameter(cmd, "@rootDiameter", DbType.Double, .RootDiameter)
            db.AddInParameter(cmd, "@rootFillet", DbType.Double, .RootFillet)
            db.AddInParameter(cmd, "@tipDiameter", DbType.Double, .TipDiameter)
            db.AddInParameter(cmd, "@tipThickness", DbType.Double, .TipThickness)
            db.AddInParameter(cmd, "@stepLength", DbType.Double, .StepLength)

            db.AddInParameter(cmd, "@tagging", DbType.String, .Tagging.ToString)
            db.AddInParameter(cmd, "@taggingOther", DbType.String, .TaggingOther.Encode)

            db.AddInParameter(cmd, "@processConfigurationId", DbType.String, .ProcessConfiguration.Id)

            ' Inside this block the leading dot refers to MatchingSensorConfiguration, not config.
            ' The sensor's own part numbers are read here, separately from the well's part number
            ' sent earlier.
            With .MatchingSensorConfiguration
                .Id.ConfirmNull()
                .UserId.ConfirmNull()
                .SheathMaterial.Name.ConfirmNull()
                .SheathMaterialOther.Name.ConfirmNull()
                .CustomNippleUnionAssembly.Material.Name.ConfirmNull()
                ' Trim from Microsoft.VisualBasic returns an empty string for Nothing, so EndsWith
                ' and Length below do not fail when a part number is missing.
                Dim landavelPartNumber As String = Trim(.LANDAVELPartNumber)
                Dim landavelSparePartNumber As String = Trim(.LANDAVELSparePartNumber)
                ' At most one trailing semicolon is dropped, after trimming. " A12; " becomes
                ' "A12;" and then "A12", while "A12;;" becomes "A12;". Semicolons inside the text
                ' are kept.
                If landavelPartNumber.EndsWith(";") Then landavelPartNumber = Left(landavelPartNumber, landavelPartNumber.Length - 1)
                If landavelSparePartNumber.EndsWith(";") Then landavelSparePartNumber = Left(landavelSparePartNumber, landavelSparePartNumber.Length - 1)
                landavelPartNumber.ConfirmNull()
                landavelSparePartNumber.ConfirmNull()

                ' This flag comes from the method argument, not from the sensor configuration,
                ' even though it is sent with the sensor group.
                db.AddInParameter(cmd, "@withMatchingSensor", DbType.Boolean, withMatchingSensor)

                ' This carries the sensor id already on the configuration. The procedure's
                ' @newMSConfigurationId output is read back separately after the call.
                db.AddInParameter(cmd, "@ms_configurationId", DbType.String, .Id)

                db.AddInParameter(cmd, "@ms_landavelPartNumber", DbType.String, landavelPartNumber)
                db.AddInParameter(cmd, "@ms_landavelSparePartNumber", DbType.String, landavelSparePartNumber)

                db.AddInParameter(cmd, "@ms_coldEndTermination", DbType.String, .ColdEndTermination.Type.ToString)
                db.AddInParameter(cmd, "@ms_breakawayChain", DbType.Boolean, .ColdEndTermination.BreakawayChain)
                db.AddInParameter(cmd, "@ms_exUnion", DbType.Boolean, .ColdEndTermination.ExUnion)
                db.AddInParameter(cmd, "@ms_transmitterpartnumber", DbType.String, .ColdEndTermination.TransmitterPartNumber)

                db.AddInParameter(cmd, "@ms_sheathMaterial", DbType.String, .SheathMaterial.Name)
                db.AddInParameter(cmd, "@ms_sheathMaterialOther", DbType.String, .SheathMaterialOther.Name)

                ' @ms_sensorType is filled from ProbeType.Family.
                db.AddInParameter(cmd, "@ms_sensorType", DbType.String, .ProbeType.Family.ToString)
                db.AddInParameter(cmd, "@ms_attachingDevice", DbType.String, .AttachingDeviceType.ToString)
                db.AddInParameter(cmd, "@ms_leadWire", DbType.String, .LeadWireArmorTransitionType.ToString)

                ' Thermocouple fields and RTD fields are both sent whatever the element type is.
                ' Deciding which set applies is left to the procedure.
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

                ' When the bimetal brand is Other, the free-text BrandOther is sent as the brand,
                ' and the options and temperature-range parameters below are sent as empty
                ' strings. For any other brand, the brand's ToString text, the joined option list
                ' and TempRange are sent.
                db.AddInParameter(cmd, "@ms_bimetalBrand", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, .Bimetal.BrandOther, .Bimetal.Brand.ToString))
                db.AddInParameter(cmd, "@ms_bimetalDialStyle", DbType.String, .Bimetal.DialStyle.ToString)
                db.AddInParameter(cmd, "@ms_bimetalDialSize", DbType.Double, .Bimetal.DialSize)
                db.AddInParameter(cmd, "@ms_bimetalConnectionStyle", DbType.String, .Bimetal.ConnectionStyle.ToString)
                db.AddInParameter(cmd, "@ms_bimetalStemLength", DbType.Double, .Bimetal.StemLength)
                db.AddInParameter(cmd, "@ms_bimetalOptions", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, String.Empty, .Bimetal.GetSelectedOptionsStringList.JoinFromListOfString))
                db.AddInParameter(cmd, "@ms_bimetalMeasurementUnit", DbType.String, .Bimetal.MeasurementUnitType.ToString)
                db.AddInParameter(cmd, "@ms_bimetalTempRange", DbType.String, If(.Bimetal.Brand = Bimetal.Brands.Other, String.Empty, .Bimetal.TempRange))
            End With

            'tag number profile
            With .TagNumberProfile
                ' All fifteen tag-number slots are handled the same way, each with a name,
                ' description and P_ID. The procedure therefore always receives forty-five tag
                ' parameters, even when most slots are unused.
                .TagNumber1.Name.ConfirmNull()
                .TagNumber1.Description.ConfirmNull()
                .TagNumber1.P_ID.ConfirmNull()
                .TagNumber2.Name.ConfirmNull()
                .TagNumber2.Description.ConfirmNull()
                .TagNumber2.P_ID.ConfirmNull()
                .TagNumber3.Name.ConfirmNull()
                .TagNumber3.Description.ConfirmNull()
                .TagNumber3.P_ID.ConfirmNull()
                .TagNumber4.Name.ConfirmNull()
                .TagNumber4.Description.ConfirmNull()
                .TagNumber4.P_ID.ConfirmNull()
                .TagNumber5.Name.ConfirmNull()
                .TagNumber5.Description.ConfirmNull()
                .TagNumber5.P_ID.ConfirmNull()
                .TagNumber6.Name.ConfirmNull()
                .TagNumber6.Description.ConfirmNull()
                .TagNumber6.P_ID.ConfirmNull()
                .TagNumber7.Name.ConfirmNull()
                .TagNumber7.Description.ConfirmNull()
                .TagNumber7.P_ID.ConfirmNull()
                .TagNumber8.Name.ConfirmNull()
                .TagNumber8.Description.ConfirmNull()
                .TagNumber8.P_ID.ConfirmNull()
                .TagNumber9.Name.ConfirmNull()
                .TagNumber9.Description.ConfirmNull()
                .TagNumber9.P_ID.ConfirmNull()
                .TagNumber10.Name.ConfirmNull()
                .TagNumber10.Description.ConfirmNull()
                .TagNumber10.P_ID.ConfirmNull()
                .TagNumber11.Name.ConfirmNull()
                .TagNumber11.Description.ConfirmNull()
                .TagNumber11.P_ID.ConfirmNull()
                .TagNumber12.Name.ConfirmNull()
                .TagNumber12.Description.ConfirmNull()
                .TagNumber12.P_ID.ConfirmNull()
                .TagNumber13.Name.ConfirmNull()
                .TagNumber13.Description.ConfirmNull()
                .TagNumber13.P_ID.ConfirmNull()
                .TagNumber14.Name.ConfirmNull()
                .TagNumber14.Description.ConfirmNull()
                .TagNumber14.P_ID.ConfirmNull()
                .TagNumber15.Name.ConfirmNull()
                .TagNumber15.Description.ConfirmNull()
                .TagNumber15.P_ID.ConfirmNull()

                'tagNumberProfile
                db.AddInParameter(cmd, "@tnp_TagNumber1", DbType.String, .TagNumber1.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription1", DbType.String, .TagNumber1.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID1", DbType.String, .TagNumber1.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber2", DbType.String, .TagNumber2.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription2", DbType.String, .TagNumber2.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID2", DbType.String, .TagNumber2.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber3", DbType.String, .TagNumber3.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription3", DbType.String, .TagNumber3.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID3", DbType.String, .TagNumber3.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber4", DbType.String, .TagNumber4.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription4", DbType.String, .TagNumber4.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID4", DbType.String, .TagNumber4.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber5", DbType.String, .TagNumber5.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription5", DbType.String, .TagNumber5.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID5", DbType.String, .TagNumber5.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber6", DbType.String, .TagNumber6.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription6", DbType.String, .TagNumber6.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID6", DbType.String, .TagNumber6.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber7", DbType.String, .TagNumber7.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription7", DbType.String, .TagNumber7.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID7", DbType.String, .TagNumber7.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber8", DbType.String, .TagNumber8.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription8", DbType.String, .TagNumber8.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID8", DbType.String, .TagNumber8.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber9", DbType.String, .TagNumber9.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription9", DbType.String, .TagNumber9.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID9", DbType.String, .TagNumber9.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber10", DbType.String, .TagNumber10.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription10", DbType.String, .TagNumber10.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID10", DbType.String, .TagNumber10.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber11", DbType.String, .TagNumber11.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription11", DbType.String, .TagNumber11.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID11", DbType.String, .TagNumber11.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber12", DbType.String, .TagNumber12.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription12", DbType.String, .TagNumber12.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID12", DbType.String, .TagNumber12.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber13", DbType.String, .TagNumber13.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription13", DbType.String, .TagNumber13.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID13", DbType.String, .TagNumber13.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber14", DbType.String, .TagNumber14.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription14", DbType.String, .TagNumber14.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID14", DbType.String, .TagNumber14.P_ID.Encode)

                db.AddInParameter(cmd, "@tnp_TagNumber15", DbType.String, .TagNumber15.Name.Encode)
                db.AddInParameter(cmd, "@tnp_ServiceDescription15", DbType.String, .TagNumber15.Description.Encode)
                db.AddInParameter(cmd, "@tnp_PID15", DbType.String, .TagNumber15.P_ID.Encode)
            End With

            'swift well
            Dim pipeSchedule As String = "Other"
            ' The schedule is stored as "Other" when it is Other. Otherwise it is the enum member
            ' name with "SCH" in front of it.
            If .SwiftWell.ProcessPipe.Schedule <> Pipe.Schedules.Other Then
                pipeSchedule = "SCH" & .SwiftWell.ProcessPipe.Schedule.ToString
            End If

            ' The swift-well group reads only from SwiftWell and its ProcessPipe. ConnectionType
            ' and ConnectionRating go out as ToString text like the other option values.
            db.AddInParameter(cmd, "@sw_PipeSize", DbType.Double, .SwiftWell.ProcessPipe.Size)
            ' This sends the schedule text built above, not the enum's own text.
            db.AddInParameter(cmd, "@sw_PipeSchedule", DbType.String, pipeSchedule)
            db.AddInParameter(cmd, "@sw_PipeWallThickness", DbType.Double, .SwiftWell.ProcessPipe.WallThickness)
            db.AddInParameter(cmd, "@sw_PipeOutsideDiameter", DbType.Double, .SwiftWell.ProcessPipe.OuterDiameter)
            db.AddInParameter(cmd, "@sw_PipeMaterial", DbType.String, .SwiftWell.ProcessPipe.Material.Name)
            db.AddInParameter(cmd, "@sw_IncludeNozzle", DbType.Boolean, .SwiftWell.IncludeNozzle)
            db.AddInParameter(cmd, "@sw_NozzleHeight", DbType.Double, .SwiftWell.NozzleHeight)
            db.AddInParameter(cmd, "@sw_ConnectionType", DbType.String, .SwiftWell.ConnectionType.ToString())
            db.AddInParameter(cmd, "@sw_IncludeConnection", DbType.Boolean, .SwiftWell.IncludeConnection)
            db.AddInParameter(cmd, "@sw_ConnectionRating", DbType.String, .SwiftWell.ConnectionRating.ToString())

            ' actionBy is sent to the procedure. It is also the user passed to LogError if the
            ' call throws.
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)

            ' @Error is an Int32 status read back after execution. The two id outputs are declared
            ' as fixed-length strings sized to 15 characters.
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
            db.AddOutParameter(cmd, "@newId", DbType.StringFixedLength, 15)
            db.AddOutParameter(cmd, "@newMSConfigurationId", DbType.StringFixedLength, 15)

            Try
                ' Only the execution and the reading of outputs sit inside the Try. Failures from
                ' here on become a DBResult entry instead of an exception.
                db.ExecuteNonQuery(cmd)
                ' DBUtil.ErrorOccured decides from the @Error output whether the procedure
                ' reported a failure. In that case no id entries are added, so callers cannot
                ' expect them.
                If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                    'transaction error
                    ar.Entries.Add(New ActionResultItem("TransactionResult", ActionResultItem.ActionStatus.Error))
                Else
                    'transaction result ok
                    ar.Entries.Add(New ActionResultItem("TransactionResult", ActionResultItem.ActionStatus.Ok))
                    ' CheckValueForNull is given String.Empty as the fallback for this output
                    ' before CStr is applied. The entry therefore carries a string value.
                    ar.Entries.Add(New ActionResultItem("Output_NewConfigurationId", ActionResultItem.ActionStatus.Ok, CStr(CheckValueForNull(db.GetParameterValue(cmd, "@newId"), String.Empty))))
                    ar.Entries.Add(New ActionResultItem("Output_NewMSConfigurationId", ActionResultItem.ActionStatus.Ok, CStr(CheckValueForNull(db.GetParameterValue(cmd, "@newMSConfigurationId"), String.Empty))))
                End If
            Catch r As Exception
                ' The DBResult key, distinct from TransactionResult, lets a caller tell a thrown
                ' exception apart from an error the procedure reported through @Error.
                ar.Entries.Add(New ActionResultItem("DBResult", ActionResultItem.ActionStatus.Error))
                ' Only the exception's message is logged, along with actionBy and the method name;
                ' the exception object itself is not passed.
                LogError(actionBy, "company-site.example", "SwiftyCalc", "UpdateThermowellDesignConfiguration", String.Empty, r.Message, String.Empty, String.Empty)
            End Try
        End With

        ' Every path that gets past parameter building reaches this return. Callers read the
        ' entries by key to learn the outcome.
        Return ar
    End Function

#End Region

#Region "Delete"

#End Region

#End Region

End Class
