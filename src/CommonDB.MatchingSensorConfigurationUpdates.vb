' Writes one probe configuration's settings to the common database through three stored procedures
' that differ in which rows they target: one thermowell configuration id, a list of thermowell
' configuration ids, or a list passed as @newConfigIds. Each update method follows the same steps:
' get the database, run TextUtil.ConfirmNull on the ids and several names, trim the two part
' numbers and drop one trailing semicolon, bind the configuration's fields as input parameters,
' execute, then read the @Error and id outputs into an ActionResult. The list methods join their
' ids into one pipe-separated string and send the pipe as @delimiter so the procedure can split it
' back. Errors the procedure reports come back as keyed result entries, while exceptions from the
' database call pass straight to the caller. The two GetThermowellDesignProject overloads only
' forward to a five-argument overload with defaults filled in.
Imports System.Data.Common
Imports Newtonsoft
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Search
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports System.Drawing.Text
Imports System.Net.Mail
Imports System.Configuration
Imports System.Runtime.Remoting.Contexts
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports Telerik.Web.UI
Imports Helpers = Shenker.Library.Utilities
Imports System.Drawing
Imports PdfSharp.Drawing
Imports Newtonsoft.Json.Linq
Imports LANDAVEL.Apps.Common.Core.Commercial
Imports System.Windows.Forms
Imports Telerik.Windows.Zip
Imports Shenker.Library.Entities
Imports LANDAVEL.Apps.Common.Interfaces


Partial Public Class CommonDB
    Inherits ObjectBase

#Region "Sensor Configuration"

    Public Function UpdateMatchingSensorConfiguration(ByVal thermowellConfigurationId As String,
                                                      ByVal config As ProbeConfiguration, ByVal actionBy As String) As ActionResult

        ' Starts empty; one or two entries are added after the @Error check, so any result that is
        ' returned has a TransactionResult entry.
        Dim result As New ActionResult

        ' Get access to the database
        Dim db As DataBase = GetCommonDatabase()

        ' Check for empty id
        With config
            ' ConfirmNull runs on the configuration id, the target id, the user id and three
            ' material names before any parameter is built, so whatever it does happens ahead of
            ' the database call.
            TextUtil.ConfirmNull(.Id)
        End With
        TextUtil.ConfirmNull(thermowellConfigurationId)
        TextUtil.ConfirmNull(config.UserId)
        ' These names are reached through SheathMaterial, SheathMaterialOther and
        ' CustomNippleUnionAssembly.Material, so those objects must already exist on config or a
        ' NullReferenceException is raised here, before anything is sent.
        TextUtil.ConfirmNull(config.SheathMaterial.Name)
        TextUtil.ConfirmNull(config.SheathMaterialOther.Name)
        TextUtil.ConfirmNull(config.CustomNippleUnionAssembly.Material.Name)

        ' VB's Trim returns an empty string for Nothing, so a missing part number reaches EndsWith
        ' as an empty string rather than as a null reference.
        Dim landavelPartNumber As String = Trim(config.LANDAVELPartNumber)
        Dim landavelSparePartNumber As String = Trim(config.LANDAVELSparePartNumber)
        ' Drops only one trailing semicolon, and only after trimming: " P-100; " becomes "P-100;"
        ' and then "P-100", "P-100;;" becomes "P-100;", and "P-100 ;" becomes "P-100 " with its
        ' space kept. Length - 1 is never negative here because EndsWith implies at least one
        ' character.
        If landavelPartNumber.EndsWith(";") Then landavelPartNumber = Left(landavelPartNumber, landavelPartNumber.Length - 1)
        If landavelSparePartNumber.EndsWith(";") Then landavelSparePartNumber = Left(landavelSparePartNumber, landavelSparePartNumber.Length - 1)

        ' This runs on the cleaned value rather than on the raw property, so the value checked
        ' here is the one sent as @landavelPartNumber.
        TextUtil.ConfirmNull(landavelPartNumber)
        TextUtil.ConfirmNull(landavelSparePartNumber)

        '' Prepare the command object with parameters for execution of stored procedure
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateMatchingSensorConfiguration")

        'p_updateMatchingSensorConfiguration(
        '	@configurationId char(15),
        '	@thermowellConfigurationId char(15),
        ' 
        '	@userId char(15),
        '	@landavelPartNumber varchar(50),
        '	@landavelSparePartNumber varchar(50),
        ' 
        '	@coldEndTermination varchar(50),
        '	@breakawayChain bit,
        '	@exUnion bit,
        '	@transmitterPartNumber varchar(50),
        ' 
        '	@sheathMaterial varchar(150),
        '	@sheathMaterialOther varchar(150),
        ' 
        '	@sensorType varchar(50),
        ' 
        '	@attachingDevice varchar(50),
        '	@leadwire varchar(50),
        ' 
        '	@elementType varchar(50),
        '	@tcType varchar(20),
        '	@tcLimitsOfError varchar(50),
        '	@tcMeasuringJunction varchar(50),
        ' 
        '	@rtdTolerance varchar(50),
        '	@rtdElementConstruction varchar(50),
        '	@rtdWireConfiguration varchar(50),
        ' 
        '	@customAssemblyDesign varchar(50),
        '	@customAssemblyLength float,
        '	@customAssemblyMaterial varchar(150),
        '	@customAssemblyPressureRating varchar(50),
        '	@customAssemblySpringAttachingDevice varchar(50),
        '	@customAssemblyCompressionFitting varchar(50),
        ' 
        '	@bimetalBrand varchar(50),
        '	@bimetalDialStyle varchar(50),
        '	@bimetalDialSize float,
        '	@bimetalConnectionStyle varchar(50),
        '	@bimetalStemLength float,
        '	@bimetalOptions varchar(500),
        '	@bimetalMeasurementUnit varchar(50),
        '	@bimetalTempRange varchar(50),
        '	
        '	@actionBy char(15) = null
        ')

        db.AddInParameter(cmd, "@configurationId", DbType.String, config.Id)
        ' The target thermowell configuration id is bound separately from config.Id, which goes to
        ' @configurationId; both are char(15) in the signature above.
        db.AddInParameter(cmd, "@thermowellConfigurationId", DbType.String, thermowellConfigurationId)

        db.AddInParameter(cmd, "@userId", DbType.String, config.UserId)
        ' The cleaned local copies are sent, and config's own part number properties are not
        ' written back, so the object still holds the untrimmed text after the call.
        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, landavelPartNumber)
        db.AddInParameter(cmd, "@landavelSparePartNumber", DbType.String, landavelSparePartNumber)

        ' Values sent through ToString are stored as that text, so the database holds whatever
        ' each type's ToString returns; for an enum that is the member name, and renaming a member
        ' changes what gets written.
        db.AddInParameter(cmd, "@coldEndTermination", DbType.String, config.ColdEndTermination.Type.ToString)
        ' @breakawayChain and @exUnion are declared Boolean but receive 1 or 0 from If(..., 1, 0),
        ' matching the bit parameters of the procedure.
        db.AddInParameter(cmd, "@breakawayChain", DbType.Boolean, If(config.ColdEndTermination.BreakawayChain, 1, 0))
        db.AddInParameter(cmd, "@exUnion", DbType.Boolean, If(config.ColdEndTermination.ExUnion, 1, 0))
        db.AddInParameter(cmd, "@transmitterPartNumber", DbType.String, config.ColdEndTermination.TransmitterPartNumber)

        db.AddInParameter(cmd, "@sheathMaterial", DbType.String, config.SheathMaterial.Name)
        db.AddInParameter(cmd, "@sheathMaterialOther", DbType.String, config.SheathMaterialOther.Name)

        ' Only the Family part of ProbeType is stored as @sensorType.
        db.AddInParameter(cmd, "@sensorType", DbType.String, config.ProbeType.Family.ToString)

        db.AddInParameter(cmd, "@attachingDevice", DbType.String, config.AttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@leadwire", DbType.String, config.LeadWireArmorTransitionType.ToString)

        db.AddInParameter(cmd, "@elementType", DbType.String, config.ElementType.ToString)
        db.AddInParameter(cmd, "@tcType", DbType.String, config.TCType.ToString)
        db.AddInParameter(cmd, "@tcLimitsOfError", DbType.String, config.TCLimitsOfErrorType.ToString)
        db.AddInParameter(cmd, "@tcMeasuringJunction", DbType.String, config.TCMeasuringJunctionType.ToString)

        db.AddInParameter(cmd, "@rtdTolerance", DbType.String, config.RTDTolerance.ToString)
        db.AddInParameter(cmd, "@rtdElementConstruction", DbType.String, config.RTDElementConstructionType.ToString)
        db.AddInParameter(cmd, "@rtdWireConfiguration", DbType.String, config.RTDWireConfigurationType.ToString)

        db.AddInParameter(cmd, "@customAssemblyDesign", DbType.String, config.CustomNippleUnionAssembly.Type.ToString)
        ' Length, DialSize and StemLength go to the float parameters as Double with no range check
        ' in this method.
        db.AddInParameter(cmd, "@customAssemblyLength", DbType.Double, config.CustomNippleUnionAssembly.Length)
        db.AddInParameter(cmd, "@customAssemblyMaterial", DbType.String, config.CustomNippleUnionAssembly.Material.Name)
        db.AddInParameter(cmd, "@customAssemblyPressureRating", DbType.String, config.CustomNippleUnionAssembly.PressureRating.ToString)
        db.AddInParameter(cmd, "@customAssemblySpringAttachingDevice", DbType.String, config.CustomNippleUnionAssembly.SpringAttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@customAssemblyCompressionFitting", DbType.String, config.CustomNippleUnionAssembly.CompressionFittingType.ToString)

        ' For brand Other, the free text in BrandOther is stored; for any other brand, the Brands
        ' member name is stored, so this column can hold either kind of value.
        db.AddInParameter(cmd, "@bimetalBrand", DbType.String, If(config.Bimetal.Brand = Bimetal.Brands.Other, config.Bimetal.BrandOther, config.Bimetal.Brand.ToString))
        db.AddInParameter(cmd, "@bimetalDialStyle", DbType.String, config.Bimetal.DialStyle.ToString)
        db.AddInParameter(cmd, "@bimetalDialSize", DbType.Double, config.Bimetal.DialSize)
        db.AddInParameter(cmd, "@bimetalConnectionStyle", DbType.String, config.Bimetal.ConnectionStyle.ToString)
        db.AddInParameter(cmd, "@bimetalStemLength", DbType.Double, config.Bimetal.StemLength)
        ' Options and temperature range are sent only for a listed brand. A listed brand with two
        ' selected options sends them joined by JoinFromListOfString, while Other sends
        ' String.Empty for both even when options are selected.
        db.AddInParameter(cmd, "@bimetalOptions", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, TextUtil.JoinFromListOfString(config.Bimetal.GetSelectedOptionsStringList), String.Empty))
        db.AddInParameter(cmd, "@bimetalMeasurementUnit", DbType.String, config.Bimetal.MeasurementUnitType.ToString)
        db.AddInParameter(cmd, "@bimetalTempRange", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, config.Bimetal.TempRange, String.Empty))

        ' actionBy comes from the caller, not from config, so the acting user recorded can differ
        ' from config.UserId.
        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)

        ' @Error is the 4-byte Int32 output that DBUtil.ErrorOccured inspects after execution.
        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
        ' Declared StringFixedLength with size 15 to match the char(15) id format of the other id
        ' parameters.
        db.AddOutParameter(cmd, "@newId", DbType.StringFixedLength, 15)

        ' There is no Try block, so connection or SQL exceptions reach the caller before any entry
        ' is added; output parameters can only be read after this call returns.
        db.ExecuteNonQuery(cmd)

        ' Success or failure is decided only from @Error through DBUtil.ErrorOccured, not from a
        ' row count.
        If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) = False Then
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            ' The new id is read only on success and passed through CheckValueForNull with
            ' String.Empty as the fallback before CStr.
            result.Entries.Add(New ActionResultItem("Output_NewConfigurationId", IActionResultItem.ActionStatus.Success, CStr(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newId"), String.Empty))))
        Else
            ' On failure no id entry is added, so a caller has to check TransactionResult before
            ' looking up Output_NewConfigurationId.
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End If

        Return result

    End Function

    Public Function UpdateMatchingSensorConfigurations(ByVal thermowellConfigurationIds As List(Of String), _
                                                      ByVal config As ProbeConfiguration, ByVal actionBy As String) As ActionResult

        Dim result As New ActionResult

        ' Get access to the database
        Dim db As DataBase = GetCommonDatabase()

        ' Joins the ids into one string for the varchar(MAX) parameter; {"A1", "B2", "C3"} becomes
        ' "A1|B2|C3". The same "|" is sent as @delimiter below, so the two literals must change
        ' together, and an id that contains "|" would be split in two by the procedure.
        Dim ids As String = TextUtil.JoinFromListOfString(thermowellConfigurationIds, "|")

        ' Check for empty id
        With config
            TextUtil.ConfirmNull(.Id)
        End With
        ' Runs on the joined string, so it sees all ids as one value rather than checking each id.
        TextUtil.ConfirmNull(ids)
        TextUtil.ConfirmNull(config.UserId)
        TextUtil.ConfirmNull(config.SheathMaterial.Name)
        TextUtil.ConfirmNull(config.SheathMaterialOther.Name)
        TextUtil.ConfirmNull(config.CustomNippleUnionAssembly.Material.Name)

        ' Same part number cleanup as the single-id method; the three methods must stay in step,
        ' or the same input would be stored differently depending on which method was called.
        Dim landavelPartNumber As String = Trim(config.LANDAVELPartNumber)
        Dim landavelSparePartNumber As String = Trim(config.LANDAVELSparePartNumber)
        If landavelPartNumber.EndsWith(";") Then landavelPartNumber = Left(landavelPartNumber, landavelPartNumber.Length - 1)
        If landavelSparePartNumber.EndsWith(";") Then landavelSparePartNumber = Left(landavelSparePartNumber, landavelSparePartNumber.Length - 1)

        TextUtil.ConfirmNull(landavelPartNumber)
        TextUtil.ConfirmNull(landavelSparePartNumber)

        '' Prepare the command object with parameters for execution of stored procedure
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateMatchingSensorConfigurations")

        'p_updateMatchingSensorConfigurations(
        '  @thermowellConfigurationIds varchar(MAX),
        '
        '  @userId char(15),
        '  @landavelPartNumber varchar(50),
        '  @landavelSparePartNumber varchar(50),
        ' 
        '  @coldEndTermination varchar(50),
        '  @breakawayChain bit,
        '  @exUnion bit, 
        '  @transmitterPartNumber varchar(50),
        ' 
        '  @sheathMaterial varchar(150),
        '  @sheathMaterialOther varchar(150),
        ' 
        '  @sensorType varchar(50),
        ' 
        '  @attachingDevice varchar(50),
        '  @leadwire varchar(50),
        ' 
        '  @elementType varchar(50),
        '  @tcType varchar(20),
        '  @tcLimitsOfError varchar(50),
        '  @tcMeasuringJunction varchar(50),
        ' 
        '  @rtdTolerance varchar(50),
        '  @rtdElementConstruction varchar(50),
        '  @rtdWireConfiguration varchar(50),
        ' 
        '  @customAssemblyDesign varchar(50),
        '  @customAssemblyLength float,
        '  @customAssemblyMaterial varchar(150),
        '  @customAssemblyPressureRating varchar(50),
        '  @customAssemblySpringAttachingDevice varchar(50),
        '  @customAssemblyCompressionFitting varchar(50),
        ' 
        '  @bimetalBrand varchar(50),
        '  @bimetalDialStyle varchar(50),
        '  @bimetalDialSize float,
        '  @bimetalConnectionStyle varchar(50),
        '  @bimetalStemLength float,
        '  @bimetalOptions varchar(500),
        '  @bimetalMeasurementUnit varchar(50),
        '  @bimetalTempRange varchar(50),
        ' 
        '  @actionBy char(15) = null,
        '  @delimiter char(1)
        ')

        db.AddInParameter(cmd, "@thermowellConfigurationIds", DbType.String, ids)

        db.AddInParameter(cmd, "@userId", DbType.String, config.UserId)
        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, landavelPartNumber)
        db.AddInParameter(cmd, "@landavelSparePartNumber", DbType.String, landavelSparePartNumber)

        db.AddInParameter(cmd, "@coldEndTermination", DbType.String, config.ColdEndTermination.Type.ToString)
        db.AddInParameter(cmd, "@breakawayChain", DbType.Boolean, If(config.ColdEndTermination.BreakawayChain, 1, 0))
        db.AddInParameter(cmd, "@exUnion", DbType.Boolean, If(config.ColdEndTermination.ExUnion, 1, 0))
        db.AddInParameter(cmd, "@transmitterPartNumber", DbType.String, config.ColdEndTermination.TransmitterPartNumber)

        db.AddInParameter(cmd, "@sheathMaterial", DbType.String, config.SheathMaterial.Name)
        db.AddInParameter(cmd, "@sheathMaterialOther", DbType.String, config.SheathMaterialOther.Name)

        db.AddInParameter(cmd, "@sensorType", DbType.String, config.ProbeType.Family.ToString)

        db.AddInParameter(cmd, "@attachingDevice", DbType.String, config.AttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@leadwire", DbType.String, config.LeadWireArmorTransitionType.ToString)

        db.AddInParameter(cmd, "@elementType", DbType.String, config.ElementType.ToString)
        db.AddInParameter(cmd, "@tcType", DbType.String, config.TCType.ToString)
        db.AddInParameter(cmd, "@tcLimitsOfError", DbType.String, config.TCLimitsOfErrorType.ToString)
        db.AddInParameter(cmd, "@tcMeasuringJunction", DbType.String, config.TCMeasuringJunctionType.ToString)

        db.AddInParameter(cmd, "@rtdTolerance", DbType.String, config.RTDTolerance.ToString)
        db.AddInParameter(cmd, "@rtdElementConstruction", DbType.String, config.RTDElementConstructionType.ToString)
        db.AddInParameter(cmd, "@rtdWireConfiguration", DbType.String, config.RTDWireConfigurationType.ToString)

        db.AddInParameter(cmd, "@customAssemblyDesign", DbType.String, config.CustomNippleUnionAssembly.Type.ToString)
        db.AddInParameter(cmd, "@customAssemblyLength", DbType.Double, config.CustomNippleUnionAssembly.Length)
        db.AddInParameter(cmd, "@customAssemblyMaterial", DbType.String, config.CustomNippleUnionAssembly.Material.Name)
        db.AddInParameter(cmd, "@customAssemblyPressureRating", DbType.String, config.CustomNippleUnionAssembly.PressureRating.ToString)
        db.AddInParameter(cmd, "@customAssemblySpringAttachingDevice", DbType.String, config.CustomNippleUnionAssembly.SpringAttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@customAssemblyCompressionFitting", DbType.String, config.CustomNippleUnionAssembly.CompressionFittingType.ToString)

        db.AddInParameter(cmd, "@bimetalBrand", DbType.String, If(config.Bimetal.Brand = Bimetal.Brands.Other, config.Bimetal.BrandOther, config.Bimetal.Brand.ToString))
        db.AddInParameter(cmd, "@bimetalDialStyle", DbType.String, config.Bimetal.DialStyle.ToString)
        db.AddInParameter(cmd, "@bimetalDialSize", DbType.Double, config.Bimetal.DialSize)
        db.AddInParameter(cmd, "@bimetalConnectionStyle", DbType.String, config.Bimetal.ConnectionStyle.ToString)
        db.AddInParameter(cmd, "@bimetalStemLength", DbType.Double, config.Bimetal.StemLength)
        db.AddInParameter(cmd, "@bimetalOptions", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, TextUtil.JoinFromListOfString(config.Bimetal.GetSelectedOptionsStringList), String.Empty))
        db.AddInParameter(cmd, "@bimetalMeasurementUnit", DbType.String, config.Bimetal.MeasurementUnitType.ToString)
        db.AddInParameter(cmd, "@bimetalTempRange", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, config.Bimetal.TempRange, String.Empty))

        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        ' Tells the procedure how to split @thermowellConfigurationIds, and must match the
        ' separator used in the join above.
        db.AddInParameter(cmd, "@delimiter", DbType.String, "|")

        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
        ' A size of -1 gives an unbounded string output, so the returned value is not cut to a
        ' fixed width as it is for @newId in the single-id method.
        db.AddOutParameter(cmd, "@newIds", DbType.String, -1)

        db.ExecuteNonQuery(cmd)

        If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) = False Then
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            ' The whole @newIds string is returned as one entry value, and any splitting into
            ' separate ids is left to the caller.
            result.Entries.Add(New ActionResultItem("Output_NewConfigurationIds", IActionResultItem.ActionStatus.Success, CStr(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newIds"), String.Empty))))
        Else
            ' As in the single-id method, a failure adds no id entry.
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End If

        Return result

    End Function

    Public Function UpdateMatchingSensorConfigurationsByNewId(ByVal newConfigIds As List(Of String), _
                                                      ByVal config As ProbeConfiguration, ByVal actionBy As String) As ActionResult

        Dim result As New ActionResult

        ' Get access to the database
        Dim db As DataBase = GetCommonDatabase()

        ' Joined with the same "|" that is sent as @delimiter further down.
        Dim ids As String = TextUtil.JoinFromListOfString(newConfigIds, "|")

        ' Check for empty id
        With config
            TextUtil.ConfirmNull(.Id)
        End With
        TextUtil.ConfirmNull(ids)
        TextUtil.ConfirmNull(config.UserId)
        TextUtil.ConfirmNull(config.SheathMaterial.Name)
        TextUtil.ConfirmNull(config.SheathMaterialOther.Name)
        TextUtil.ConfirmNull(config.CustomNippleUnionAssembly.Material.Name)

        Dim landavelPartNumber As String = Trim(config.LANDAVELPartNumber)
        Dim landavelSparePartNumber As String = Trim(config.LANDAVELSparePartNumber)
        ' The same single-semicolon strip as the other two methods: "X;" becomes "X" and "X;;"
        ' becomes "X;".
        If landavelPartNumber.EndsWith(";") Then landavelPartNumber = Left(landavelPartNumber, landavelPartNumber.Length - 1)
        If landavelSparePartNumber.EndsWith(";") Then landavelSparePartNumber = Left(landavelSparePartNumber, landavelSparePartNumber.Length - 1)

        TextUtil.ConfirmNull(landavelPartNumber)
        TextUtil.ConfirmNull(landavelSparePartNumber)

        '' Prepare the command object with parameters for execution of stored procedure
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateMatchingSensorConfigurationsByNewId")

        'p_updateMatchingSensorConfigurationsByNewId(
        '  @newConfigIds varchar(MAX),
        '
        '  @userId char(15),
        '  @landavelPartNumber varchar(50),
        '  @landavelSparePartNumber varchar(50),
        ' 
        '  @coldEndTermination varchar(50),
        '  @breakawayChain bit,
        '  @exUnion bit, 
        '  @transmitterPartNumber varchar(50),
        ' 
        '  @sheathMaterial varchar(150),
        '  @sheathMaterialOther varchar(150),
        ' 
        '  @sensorType varchar(50),
        ' 
        '  @attachingDevice varchar(50),
        '  @leadwire varchar(50),
        ' 
        '  @elementType varchar(50),
        '  @tcType varchar(20),
        '  @tcLimitsOfError varchar(50),
        '  @tcMeasuringJunction varchar(50),
        ' 
        '  @rtdTolerance varchar(50),
        '  @rtdElementConstruction varchar(50),
        '  @rtdWireConfiguration varchar(50),
        ' 
        '  @customAssemblyDesign varchar(50),
        '  @customAssemblyLength float,
        '  @customAssemblyMaterial varchar(150),
        '  @customAssemblyPressureRating varchar(50),
        '  @customAssemblySpringAttachingDevice varchar(50),
        '  @customAssemblyCompressionFitting varchar(50),
        ' 
        '  @bimetalBrand varchar(50),
        '  @bimetalDialStyle varchar(50),
        '  @bimetalDialSize float,
        '  @bimetalConnectionStyle varchar(50),
        '  @bimetalStemLength float,
        '  @bimetalOptions varchar(500),
        '  @bimetalMeasurementUnit varchar(50),
        '  @bimetalTempRange varchar(50),
        ' 
        '  @actionBy char(15) = null,
        '  @delimiter char(1)
        ')

        db.AddInParameter(cmd, "@newConfigIds", DbType.String, ids)

        ' The binding from here to @actionBy matches the other two methods line for line, so a new
        ' configuration field has to be added to all three methods and to all three procedures.
        db.AddInParameter(cmd, "@userId", DbType.String, config.UserId)
        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, landavelPartNumber)
        db.AddInParameter(cmd, "@landavelSparePartNumber", DbType.String, landavelSparePartNumber)

        db.AddInParameter(cmd, "@coldEndTermination", DbType.String, config.ColdEndTermination.Type.ToString)
        db.AddInParameter(cmd, "@breakawayChain", DbType.Boolean, If(config.ColdEndTermination.BreakawayChain, 1, 0))
        db.AddInParameter(cmd, "@exUnion", DbType.Boolean, If(config.ColdEndTermination.ExUnion, 1, 0))
        db.AddInParameter(cmd, "@transmitterPartNumber", DbType.String, config.ColdEndTermination.TransmitterPartNumber)

        db.AddInParameter(cmd, "@sheathMaterial", DbType.String, config.SheathMaterial.Name)
        db.AddInParameter(cmd, "@sheathMaterialOther", DbType.String, config.SheathMaterialOther.Name)

        db.AddInParameter(cmd, "@sensorType", DbType.String, config.ProbeType.Family.ToString)

        db.AddInParameter(cmd, "@attachingDevice", DbType.String, config.AttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@leadwire", DbType.String, config.LeadWireArmorTransitionType.ToString)

        db.AddInParameter(cmd, "@elementType", DbType.String, config.ElementType.ToString)
        db.AddInParameter(cmd, "@tcType", DbType.String, config.TCType.ToString)
        db.AddInParameter(cmd, "@tcLimitsOfError", DbType.String, config.TCLimitsOfErrorType.ToString)
        db.AddInParameter(cmd, "@tcMeasuringJunction", DbType.String, config.TCMeasuringJunctionType.ToString)

        db.AddInParameter(cmd, "@rtdTolerance", DbType.String, config.RTDTolerance.ToString)
        db.AddInParameter(cmd, "@rtdElementConstruction", DbType.String, config.RTDElementConstructionType.ToString)
        db.AddInParameter(cmd, "@rtdWireConfiguration", DbType.String, config.RTDWireConfigurationType.ToString)

        db.AddInParameter(cmd, "@customAssemblyDesign", DbType.String, config.CustomNippleUnionAssembly.Type.ToString)
        db.AddInParameter(cmd, "@customAssemblyLength", DbType.Double, config.CustomNippleUnionAssembly.Length)
        db.AddInParameter(cmd, "@customAssemblyMaterial", DbType.String, config.CustomNippleUnionAssembly.Material.Name)
        db.AddInParameter(cmd, "@customAssemblyPressureRating", DbType.String, config.CustomNippleUnionAssembly.PressureRating.ToString)
        db.AddInParameter(cmd, "@customAssemblySpringAttachingDevice", DbType.String, config.CustomNippleUnionAssembly.SpringAttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@customAssemblyCompressionFitting", DbType.String, config.CustomNippleUnionAssembly.CompressionFittingType.ToString)

        db.AddInParameter(cmd, "@bimetalBrand", DbType.String, If(config.Bimetal.Brand = Bimetal.Brands.Other, config.Bimetal.BrandOther, config.Bimetal.Brand.ToString))
        db.AddInParameter(cmd, "@bimetalDialStyle", DbType.String, config.Bimetal.DialStyle.ToString)
        db.AddInParameter(cmd, "@bimetalDialSize", DbType.Double, config.Bimetal.DialSize)
        db.AddInParameter(cmd, "@bimetalConnectionStyle", DbType.String, config.Bimetal.ConnectionStyle.ToString)
        db.AddInParameter(cmd, "@bimetalStemLength", DbType.Double, config.Bimetal.StemLength)
        db.AddInParameter(cmd, "@bimetalOptions", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, TextUtil.JoinFromListOfString(config.Bimetal.GetSelectedOptionsStringList), String.Empty))
        db.AddInParameter(cmd, "@bimetalMeasurementUnit", DbType.String, config.Bimetal.MeasurementUnitType.ToString)
        db.AddInParameter(cmd, "@bimetalTempRange", DbType.String, If(config.Bimetal.Brand <> Bimetal.Brands.Other, config.Bimetal.TempRange, String.Empty))

        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        ' Must match the separator used when joining newConfigIds above.
        db.AddInParameter(cmd, "@delimiter", DbType.String, "|")

        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
        ' Unbounded output, as in UpdateMatchingSensorConfigurations.
        db.AddOutParameter(cmd, "@newIds", DbType.String, -1)

        db.ExecuteNonQuery(cmd)

        If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) = False Then
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Success))
            ' Uses the same key as UpdateMatchingSensorConfigurations, so callers can read the
            ' result of either method the same way.
            result.Entries.Add(New ActionResultItem("Output_NewConfigurationIds", IActionResultItem.ActionStatus.Success, CStr(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newIds"), String.Empty))))
        Else
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
        End If

        Return result

    End Function

#End Region

#Region "Project"

    ''' <summary>
    ''' Loads a project with every flag except withConfigurations set to False; all the work is done
    ''' in the five-argument overload.
    ''' </summary>
    Public Function GetThermowellDesignProject(ByVal projectId As String, ByVal withConfigurations As Boolean) As ThermowellDesignProject
        Return GetThermowellDesignProject(projectId, withConfigurations, False, False, False)
    End Function

    ''' <summary>
    ''' Forwards storeReports and enableMaxFluidVelocityCalc and fixes the five-argument overload's
    ''' third argument to False, the same value the two-argument overload passes.
    ''' </summary>
    Public Function GetThermowellDesignProject(ByVal projectId As String, ByVal withConfigurations As Boolean, ByVal storeReports As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean) As ThermowellDesignProject
        Return GetThermowellDesignProject(projectId, withConfigurations, False, storeReports, enableMaxFluidVelocityCalc)
    End Function

#End Region

End Class
