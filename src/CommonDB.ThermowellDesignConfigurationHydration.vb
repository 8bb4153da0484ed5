' Fills a ThermowellDesignConfiguration from one database row by reading named columns through
' DBUtil.CheckFieldForNull, which supplies a default when a column is null. Shared parts come from
' other CommonDB hydrators: base member fields, group, project, process configuration, matching
' sensor and tag-number profile. Connection-specific columns are read only for the process
' connection type found in the row. The order of steps matters, because values copied into the
' matching sensor and the current drawing depend on fields filled earlier.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Cylinders
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.Engineering.Pictures
Imports Telerik.Web.UI

Partial Public Class CommonDB
	Inherits Shenker.Library.ObjectBase

	''' <summary>
	''' The method assigns into sub-objects such as Group, Project, ProcessConnection, Thread,
	''' Flange, SanitaryWell, SwiftWell and CurrentDrawing without creating them, so the caller must
	''' pass a config whose sub-objects already exist.
	''' </summary>
	Public Sub HydrateThermowellDesignConfiguration(ByRef config As ThermowellDesignConfiguration, ByVal dr As DataRow)
		' Base fields are filled first because config.Id is read again at the end to link the
		' current drawing.
		HydrateLANDAVELMemberChild(config, dr, "thermowelldesignconfiguration")
		HydrateGenericObject(config.Group, dr, "group")
		config.NewId = DBUtil.CheckFieldForNull(dr, "New_Id", 0)
		' This runs after the group is hydrated, so a group with an empty Id gets the
		' "(Ungrouped)" name whatever name the row held.
		If String.IsNullOrEmpty(config.Group.Id) Then config.Group.Name = "(Ungrouped)"
		config.IsDeleted = DBUtil.CheckFieldForNull(dr, "thermowelldesignconfigurationisdeleted", False)
		' Enum columns are trimmed and matched by name, and an empty or unmatched name falls back
		' to the given default, here English. This value is later copied onto the matching sensor.
		config.DisplayUnitStandard = Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards), Trim(DBUtil.CheckFieldForNull(dr, "DisplayUnitStandard", String.Empty)), EngineeringUtil.UnitStandards.English)
		HydrateThermowellDesignProject(config.Project, dr)
		config.LANDAVELPartNumber = Trim(DBUtil.CheckFieldForNull(dr, "jmspartnumber", String.Empty))
		' Type must be set before the If/ElseIf chain below, which it controls; an empty or
		' unknown name gives Unknown, and then no connection-specific columns are read.
		config.ProcessConnection.Type = Helper.GetEnumValueFromName(GetType(ProcessConnection.ProcessConnectionTypes), Trim(DBUtil.CheckFieldForNull(dr, "processconnectiontype", String.Empty)), ProcessConnection.ProcessConnectionTypes.Unknown)
		config.ShankStyle = Helper.GetEnumValueFromName(GetType(ThermowellDesignConfiguration.ShankStyleTypes), Trim(DBUtil.CheckFieldForNull(dr, "shankstyletype", String.Empty)), ThermowellDesignConfiguration.ShankStyleTypes.Unknown)
		config.NoSensor = DBUtil.CheckFieldForNull(dr, "NoSensor", False)
		config.ThermowellMaterial = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "thermowellmaterial", String.Empty)))
		config.IncludePlugAndChain = DBUtil.CheckFieldForNull(dr, "plugandchain", False)
		config.InternalConnectionType = Helper.GetEnumValueFromName(GetType(ThermowellDesignConfiguration.InternalConnectionTypes), Trim(DBUtil.CheckFieldForNull(dr, "internalconnectiontype", String.Empty)), ThermowellDesignConfiguration.InternalConnectionTypes.NPSM)
		' Numeric columns default to 0 when null, so a zero here can mean either a stored zero or
		' a missing value.
		config.ProcessConnection.Size = DBUtil.CheckFieldForNull(dr, "processconnectionsize", 0)
		config.BoreSize = DBUtil.CheckFieldForNull(dr, "boresize", 0)
		config.InsertionDepth = DBUtil.CheckFieldForNull(dr, "insertiondepth", 0)
		config.UnsupportedLength = DBUtil.CheckFieldForNull(dr, "unsupportedlength", 0)
		config.ShieldedLength = DBUtil.CheckFieldForNull(dr, "shieldedlength", 0)
		config.LagExtension = DBUtil.CheckFieldForNull(dr, "lagextension", 0)
		' Only the branch matching Type reads its columns. A Flanged row, for example, ignores any
		' threadtype value, and the Thread object keeps whatever it held before.
		If config.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Threaded Then
			config.Thread.ThreadType = Helper.GetEnumValueFromName(GetType(ThreadProperties.ThreadTypes), Trim(DBUtil.CheckFieldForNull(dr, "threadtype", String.Empty)), ThreadProperties.ThreadTypes.NPT)
			' The thread type is mirrored onto ProcessConnection so both objects report the same
			' type.
			config.ProcessConnection.ThreadType = config.Thread.ThreadType
			config.Thread.ThreadLength = DBUtil.CheckFieldForNull(dr, "threadlength", 0)
			config.Thread.IncludeFitting = DBUtil.CheckFieldForNull(dr, "includethreadfitting", False)
			config.Thread.FittingDiameter = DBUtil.CheckFieldForNull(dr, "threadfittingdiameter", 0)
			config.Thread.FittingLength = DBUtil.CheckFieldForNull(dr, "threadfittinglength", 0)
			config.Thread.FittingMaterial = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "threadfittingmaterial", String.Empty)))
		ElseIf config.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Then
			' Missing flange size and facing fall back to Other, and a missing rating falls back
			' to _150.
			config.Flange.Size = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeSize), Trim(DBUtil.CheckFieldForNull(dr, "flangesize", String.Empty)), FlangeProperties.FlangeSize.Other)
			config.Flange.Facing = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeFacing), Trim(DBUtil.CheckFieldForNull(dr, "flangefacing", String.Empty)), FlangeProperties.FlangeFacing.Other)
			config.Flange.Rating = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeRating), Trim(DBUtil.CheckFieldForNull(dr, "flangerating", String.Empty)), FlangeProperties.FlangeRating._150)
			config.Flange.Material = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "flangematerial", String.Empty)))
			config.Flange.NDEWeldInspection = DBUtil.CheckFieldForNull(dr, "flange_ldpexam", False)
			config.Flange.FullPenetrationWeld = DBUtil.CheckFieldForNull(dr, "flange_fullpenetrationweld", False)
		ElseIf config.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Capped Then
			' Capped sanitary wells read polish, shank response, cap style and cap size.
			' ShankResponse is set only in this branch.
			config.SanitaryWell.Polish = Helper.GetEnumValueFromName(GetType(SanitaryWellProperties.PolishOptions), Trim(DBUtil.CheckFieldForNull(dr, "sanitarypolish", String.Empty)), SanitaryWellProperties.PolishOptions.Electropolish)
			config.ShankResponse = Helper.GetEnumValueFromName(GetType(ThermowellDesignConfiguration.ShankResponseOptions), Trim(DBUtil.CheckFieldForNull(dr, "sanitaryshankresponse", String.Empty)), ThermowellDesignConfiguration.ShankResponseOptions.Standard)
			config.SanitaryWell.CapStyle = Helper.GetEnumValueFromName(GetType(SanitaryWellProperties.CapStyles), Trim(DBUtil.CheckFieldForNull(dr, "sanitarycapstyle", String.Empty)), SanitaryWellProperties.CapStyles.Other)
			config.SanitaryWell.CapSize = Helper.GetEnumValueFromName(GetType(SanitaryWellProperties.CapSizes), Trim(DBUtil.CheckFieldForNull(dr, "sanitarycapsize", String.Empty)), SanitaryWellProperties.CapSizes.NA)
		ElseIf config.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In Then
			' Weld-in sanitary wells read only the polish option, with Electropolish as the
			' default.
			config.SanitaryWell.Polish = Helper.GetEnumValueFromName(GetType(SanitaryWellProperties.PolishOptions), Trim(DBUtil.CheckFieldForNull(dr, "sanitarypolish", String.Empty)), SanitaryWellProperties.PolishOptions.Electropolish)
		ElseIf config.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
			' SwiftWell reuses the flange size, facing, rating and material columns, but not the
			' two flange weld flags read in the Flanged branch.
			config.Flange.Size = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeSize), Trim(DBUtil.CheckFieldForNull(dr, "flangesize", String.Empty)), FlangeProperties.FlangeSize.Other)
			config.Flange.Facing = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeFacing), Trim(DBUtil.CheckFieldForNull(dr, "flangefacing", String.Empty)), FlangeProperties.FlangeFacing.Other)
			config.Flange.Rating = Helper.GetEnumValueFromName(GetType(FlangeProperties.FlangeRating), Trim(DBUtil.CheckFieldForNull(dr, "flangerating", String.Empty)), FlangeProperties.FlangeRating._150)
			config.Flange.Material = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "flangematerial", String.Empty)))
			config.SwiftWell.DisplayUnitStandard = Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards), Trim(DBUtil.CheckFieldForNull(dr, "SW_UnitStandard", String.Empty)), EngineeringUtil.UnitStandards.English)
			' A positive nominal pipe size selects a pipe through EngineeringHelper.GetPipe and
			' replaces the ProcessPipe object. With a size of 0 or null, the existing pipe is kept
			' and only its outer diameter is taken from the row.
			Dim pipeSize As Double = DBUtil.CheckFieldForNull(dr, "SW_PipeSize", 0)
			If pipeSize > 0 Then
				config.SwiftWell.ProcessPipe = EngineeringHelper.GetPipe(pipeSize)
			Else
				config.SwiftWell.ProcessPipe.OuterDiameter = DBUtil.CheckFieldForNull(dr, "SW_PipeOutsideDiameter", 0)
			End If
			' Wall thickness is assigned in both cases, so it overwrites any value that GetPipe
			' supplied, and a null column sets it to 0.
			config.SwiftWell.ProcessPipe.WallThickness = DBUtil.CheckFieldForNull(dr, "SW_PipeWallThickness", 0)
			' The schedule text is trimmed and passed through TextUtil.RightFrom with "SCH" before
			' the enum lookup; a name that matches no Schedules member gives Other.
			config.SwiftWell.ProcessPipe.Schedule = Helper.GetEnumValueFromName(GetType(Pipe.Schedules), TextUtil.RightFrom(Trim(DBUtil.CheckFieldForNull(dr, "SW_PipeSchedule", String.Empty)), "SCH"), Pipe.Schedules.Other)
			config.SwiftWell.ProcessPipe.Material = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "SW_PipeMaterial", String.Empty)))
			config.SwiftWell.IncludeNozzle = DBUtil.CheckFieldForNull(dr, "SW_IncludeNozzle", False)
			config.SwiftWell.NozzleHeight = DBUtil.CheckFieldForNull(dr, "SW_NozzleHeight", 0)
			config.SwiftWell.ConnectionType = Helper.GetEnumValueFromName(GetType(SwiftWellProperties.ConnectionTypes), Trim(DBUtil.CheckFieldForNull(dr, "SW_ConnectionType", String.Empty)), SwiftWellProperties.ConnectionTypes.ButtWeld)
			config.SwiftWell.IncludeConnection = DBUtil.CheckFieldForNull(dr, "SW_IncludeConnection", False)
			config.SwiftWell.ConnectionRating = Helper.GetEnumValueFromName(GetType(SwiftWellProperties.ConnectionRatings), Trim(DBUtil.CheckFieldForNull(dr, "SW_ConnectionRating", String.Empty)), SwiftWellProperties.ConnectionRatings._3000)
		End If
		config.RootDiameter = DBUtil.CheckFieldForNull(dr, "rootdiameter", 0)
		config.RootFillet = DBUtil.CheckFieldForNull(dr, "rootfillet", 0)
		config.TipDiameter = DBUtil.CheckFieldForNull(dr, "tipdiameter", 0)
		config.TipThickness = DBUtil.CheckFieldForNull(dr, "tipthickness", 0)
		' StepLength is read only for the _Step shank style; for other styles it keeps its prior
		' value.
		If config.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
			config.StepLength = DBUtil.CheckFieldForNull(dr, "steplength", 0)
		End If
		' Tagging defaults to NA. The free-text TaggingOther is decoded and read only when Tagging
		' is Other.
		config.Tagging = Helper.GetEnumValueFromName(GetType(LANDAVELAssembly.TaggingOptions), Trim(DBUtil.CheckFieldForNull(dr, "tagging", String.Empty)), LANDAVELAssembly.TaggingOptions.NA)
		config.DetachedTagNumberCount = DBUtil.CheckFieldForNull(dr, "DetachedTagNumberCount", 0)
		config.DetachedHasTagNumberSpecified = DBUtil.CheckFieldForNull(dr, "HasTagNumberSpecified", False)
		If config.Tagging = LANDAVELAssembly.TaggingOptions.Other Then config.TaggingOther = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "taggingother", String.Empty)))
		' The "GTC" argument is passed straight to the process-configuration hydrator.
		HydrateProcessConfiguration(config.ProcessConfiguration, dr, "GTC")
		HydrateMatchingSensorConfiguration(config.MatchingSensorConfiguration, dr)
		' These values are copied after the sensor is hydrated, so the thermowell's internal
		' connection size and unit standard replace any values the sensor columns supplied.
		config.MatchingSensorConfiguration.ProcessNPTSize = config.InternalConnectionSize
		config.MatchingSensorConfiguration.DisplayUnitStandard = config.DisplayUnitStandard
		' MaxTempAtTip always holds degrees F in First and degrees C in Second, whatever the
		' process unit standard is. For example, an English maximum of 212 gives First 212 and
		' Second 100, and a metric maximum of 100 gives First 212 and Second 100.
		If config.HasProcessConfigurationSpecified Then
			Dim sensorMaxTemp As Double = config.ProcessConfiguration.MaxTemperature
			Dim tempTempAtTip As New Pair()
			If config.ProcessConfiguration.UnitStandard = EngineeringUtil.UnitStandards.English Then
				tempTempAtTip.First = sensorMaxTemp
				tempTempAtTip.Second = EngineeringUtil.ConvertTemp(sensorMaxTemp, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
			Else
				tempTempAtTip.First = EngineeringUtil.ConvertTemp(sensorMaxTemp, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.DegF)
				tempTempAtTip.Second = sensorMaxTemp
			End If
			config.MatchingSensorConfiguration.MaxTempAtTip = tempTempAtTip
		End If
		HydrateAssemblyTagNumberProfile(config.TagNumberProfile, dr)

		' HasTag is set to True only when a matching sensor exists (non-empty Id) and tagging is
		' not NA. It is never set back to False here.
		If Not String.IsNullOrEmpty(config.MatchingSensorConfiguration.Id) Then
			If config.Tagging <> LANDAVELAssembly.TaggingOptions.NA Then
				config.MatchingSensorConfiguration.HasTag = True
			End If
		End If

		' get inside sales rep name/email
		config.CustomAttributes("InsideSalesRepNames") = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "InsideSalesRepNames", String.Empty)))
		' The CustomAttributes keys are literal strings, so any code that reads them must use
		' exactly the same spelling.
		config.CustomAttributes("InsideSalesRepEmails") = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "InsideSalesRepEmails", String.Empty)))

		' get outside sales rep name/email
		config.CustomAttributes("OutsideSalesRepNames") = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "OutsideSalesRepNames", String.Empty)))
		config.CustomAttributes("OutsideSalesRepEmails") = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "OutsideSalesRepEmails", String.Empty)))

		' Drawing identifiers default to 0 when null, and the file Id is converted with CInt.
		config.CurrentDrawing.Id = DBUtil.CheckFieldForNull(dr, "CurrentDrawingId", 0)
		config.CurrentDrawing.File.Id = CInt(DBUtil.CheckFieldForNull(dr, "CurrentDrawingRevisionFileId", 0))
		config.CurrentDrawing.RevisionNumber = DBUtil.CheckFieldForNull(dr, "CurrentDrawingRevisionNumber", 0)
		' These links copy Ids and part numbers hydrated above, so this block must stay after the
		' project, sensor and base-member hydration.
		config.CurrentDrawing.ThermowellConfigurationId = config.Id
		config.CurrentDrawing.SensorConfigurationId = config.MatchingSensorConfiguration.Id
		config.CurrentDrawing.ProjectId = config.Project.Id
		config.CurrentDrawing.ThermowellPartNumber = config.LANDAVELPartNumber
		config.CurrentDrawing.SensorPartNumber = config.MatchingSensorConfiguration.LANDAVELPartNumber
		' The note is decoded and trimmed like the other free-text columns.
		config.Note = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "ThermowellNote", String.Empty)))

	End Sub
End Class
