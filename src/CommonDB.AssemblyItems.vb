' Persists engineering assemblies and their parts to the assembly database through stored
' procedures, and rebuilds assembly items from stored rows. Reads return ADO.NET tables or data
' sets. Writes return an ActionResult whose Entries collection gets an Exception entry when a
' caught failure occurs. Each update method binds the object's current Id as an in/out parameter
' and copies the value the procedure sends back into that same ByRef object, so callers see new
' ids without a second query. Some writers catch execution errors into the result, while
' UpdateAssemblyForSwiftyDraw and UpdateSensor let them propagate to the caller.
Imports System.Data.Common
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities

Partial Public Class CommonDB
    Inherits ObjectBase


#Region " Functions "

    ''' <summary>
    ''' Builds or refreshes an assembly item from one data row. When the row carries JSON content, a
    ''' new instance of the concrete class named in that JSON replaces whatever aItem referred to.
    ''' With no content, the caller's existing aItem is updated in place, so it must already be a
    ''' live object.
    ''' </summary>
    Private Sub HydrateAssemblyItem(ByRef aItem As Assemblies.IAssemblyItem, ByVal dr As DataRow)
        ' *********************************************
        ' Note: If in future we decide to allow for
        '       multiple versions of an assembly item
        '       then we must load the specific item
        '       revision from the ObjectGraph.
        ' *********************************************
        Dim gContent As String = Trim(DBUtil.CheckFieldForNull(dr, "AssemblyItemContent", String.Empty))
        ' An empty or whitespace-only AssemblyItemContent skips deserialization entirely, and only
        ' the column values below are applied.
        If String.IsNullOrEmpty(gContent) = False Then
            ' Load the Object Graph
            Dim objGraph As JObject = JObject.Parse(gContent)
            ' The stored TypeClass names the concrete item class. Appending ", LANDAVEL.Apps"
            ' makes an assembly-qualified name, so that class has to live in that assembly. If
            ' the name does not resolve, Type.GetType returns Nothing and CreateInstance then
            ' throws.
            Dim typeClass As String = AppHelper.ParseJSONObjectValue(objGraph, "TypeClass") & ", LANDAVEL.Apps"
            Dim nType As Type = Type.GetType(typeClass)
            ' CreateInstance needs a public parameterless constructor. FillFromObjectGraph is then
            ' called late-bound, so the created class must expose that method accepting the
            ' JObject or the call fails at run time.
            Dim o As Object = Activator.CreateInstance(nType)

            ' call the class's FillFromObjectGraph method to load our item from the Object Graph (JSON) 
            o.FillFromObjectGraph(objGraph)

            ' Set the aItem object to the one we've just loaded
            aItem = DirectCast(o, Assemblies.IAssemblyItem)
        End If

        ' AssemblyItem properties
        Dim assemblyItemId As Integer = DBUtil.CheckFieldForNull(dr, "AssemblyItemId", 0)
        Dim assemblyId As Integer = DBUtil.CheckFieldForNull(dr, "AssemblyId", 0)
        Dim assemblyName As String = Trim(DBUtil.CheckFieldForNull(dr, "AssemblyName", String.Empty))
        Dim revision As Integer = DBUtil.CheckFieldForNull(dr, "Revision", 0)
        ' Row ids, name and revision overwrite the item only when the column holds a real value
        ' (positive or non-empty) that differs from the object's. For example, Revision 0 or NULL
        ' in the row leaves a revision of 3 read from the JSON untouched.
        If assemblyItemId > 0 And aItem.Id <> assemblyItemId Then aItem.Id = assemblyItemId
        If assemblyId > 0 And aItem.AssemblyId <> assemblyId Then aItem.AssemblyId = assemblyId
        If String.IsNullOrEmpty(assemblyName) = False And aItem.AssemblyName <> assemblyName Then aItem.AssemblyName = assemblyName
        If revision > 0 And revision <> aItem.Revision Then aItem.Revision = revision

        ' Audit fields are always assigned, unlike the values above. A NULL date column becomes
        ' Nothing, and CreatedBy and UpdatedBy must already be non-Nothing for their Name to be
        ' set.
        aItem.CreatedWhen = DBUtil.CheckFieldForNull(dr, "AssemblyItem_CreatedWhen", Nothing)
        aItem.CreatedBy.Name = DBUtil.CheckFieldForNull(dr, "AssemblyItem_CreatedByUser", String.Empty)
        aItem.UpdatedWhen = DBUtil.CheckFieldForNull(dr, "AssemblyItem_UpdatedWhen", Nothing)
        aItem.UpdatedBy.Name = DBUtil.CheckFieldForNull(dr, "AssemblyItem_UpdatedByUser", String.Empty)
    End Sub
    ''' <summary>
    ''' Saves one assembly item as its JSON object graph. On success the result has no entries. Any
    ''' exception, including from building the command, is swallowed into a single
    ''' "TransactionResult" Exception entry, so callers must inspect result.Entries.
    ''' </summary>
    Public Function UpdateAssemblyItem(ByRef aItem As Assemblies.AssemblyItem, ByVal revUp As Boolean, ByVal actionBy As String) As ActionResult
        Dim result As New ActionResult

        ' Get Database
        Dim db As Data.DataBase = GetDatabase(Databases.Assembly)

        Try
            Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateAssemblyItem")
            db.AddInOutParameter(cmd, "@assemblyItemId", DbType.Int32, TextUtil.ParseInt(aItem.Id))
            db.AddInParameter(cmd, "@assemblyId", DbType.Int32, TextUtil.ParseInt(aItem.AssemblyId, 0))
            db.AddInParameter(cmd, "@itemContent", DbType.String, aItem.ObjectGraph.ToString)
            ' The Boolean parameter is supplied as 1 or 0. IIf boxes it as Object, and the same
            ' value conversion is used by the other writers below.
            db.AddInParameter(cmd, "@revUp", DbType.Boolean, IIf(revUp, 1, 0))
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
            db.ExecuteNonQuery(cmd)
            ' If the returned parameter is NULL, CheckValueForNull falls back to the existing
            ' aItem.Id, so the id is never lost.
            aItem.Id = TextUtil.ParseInt(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@assemblyItemId"), aItem.Id))

        Catch ex As Exception
            ' Add Entry to our Result Entries
            result.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Exception))
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Returns the first result set of the assembly listing procedure for one owner. Filter and
    ''' sort strings are passed to the procedure by position, after ConfirmNull is applied to each.
    ''' If no database is available, an empty DataTable is returned.
    ''' </summary>
    Public Function GetAssembliesForSwiftyDrawData(ByVal ownerUserId As String, ByVal filterString As String, ByVal sortExpression As String) As DataTable
        Try
            Dim db As Data.DataBase = GetDatabase(Databases.Assembly)
            If db IsNot Nothing Then
                Dim dsResult As DataSet
                Call TextUtil.ConfirmNull(filterString)
                Call TextUtil.ConfirmNull(sortExpression)
                dsResult = db.ExecuteDataSet("p_getAssembliesForSwiftyDraw", ownerUserId, filterString, sortExpression)

                Return dsResult.Tables(0)
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is prefixed with
            ' "Database Error: ".
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        ' Return an empty table
        Return New DataTable
    End Function

    ''' <summary>
    ''' Loads one assembly with a table name for each result set the procedure returns. The names
    ''' are assigned in order, so the procedure must return its result sets in the same order.
    ''' </summary>
    Public Function GetAssemblyForSwiftyDrawData(ByVal assemblyId As Integer, ByVal assemblyType As Core.Engineering.Assemblies.LANDAVELAssembly.AssemblyTypes) As DataSet
        Try
            Dim db As Data.DataBase = GetDatabase(Databases.Assembly)
            If db IsNot Nothing Then
                ' Assembly and AssemblyDrawing are always the first two names. For example,
                ' WELL_SENSOR ends up as Assembly, AssemblyDrawing, Thermowell, Sensor, while WELL
                ' gives three names. Any type not listed keeps just the two.
                Dim tableList() As String = {"Assembly", "AssemblyDrawing"}

                Select Case assemblyType
                    Case Core.Engineering.Assemblies.LANDAVELAssembly.AssemblyTypes.WELL
                        DBUtil.AppendTableName(tableList, "Thermowell")
                    Case Core.Engineering.Assemblies.LANDAVELAssembly.AssemblyTypes.WELL_SENSOR
                        DBUtil.AppendTableName(tableList, "Thermowell")
                        DBUtil.AppendTableName(tableList, "Sensor")
                    Case Core.Engineering.Assemblies.LANDAVELAssembly.AssemblyTypes.SENSOR
                        DBUtil.AppendTableName(tableList, "Sensor")
                End Select

                ' The named-table overload of ExecuteDataSet passes assemblyId as the procedure's
                ' only argument.
                Return db.ExecuteDataSet(tableList, "p_getAssemblyForSwiftyDraw", assemblyId)
            End If
        Catch ex As Exception
            ' Same wrapping as the listing method. Without a database, an empty DataSet is
            ' returned.
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        ' Return an empty table
        Return New DataSet
    End Function
    ''' <summary>
    ''' Saves the assembly header. There is no Try block, so any database or null-reference failure
    ''' propagates to the caller, and the returned ActionResult is always empty. Company, Group,
    ''' Tagging and DisplayUnitStandard must all be non-Nothing.
    ''' </summary>
    Public Function UpdateAssemblyForSwiftyDraw(ByRef a As Core.Engineering.Assemblies.LANDAVELAssembly, ByVal revUp As Boolean, ByVal actionBy As String) As ActionResult
        ' Return Result Item
        Dim result As New ActionResult

        ' Get Database
        Dim db As DataBase = GetDatabase(Databases.Assembly)

        ' Update the Assembly
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateAssemblyForSwiftyDraw")
        db.AddInOutParameter(cmd, "@assemblyId", DbType.Int32, TextUtil.ParseInt(a.Id))
        db.AddInParameter(cmd, "@ownerUserId", DbType.String, a.UserId)
        ' The enum is converted to its stored code string through the shared helper (second
        ' argument False) rather than by ToString.
        db.AddInParameter(cmd, "@assemblyTypeCode", DbType.String, Core.Engineering.Assemblies.LANDAVELAssembly.GetAssemblyTypeCodeString(a.AssemblyType, False))
        db.AddInParameter(cmd, "@companyName", DbType.String, a.Company.Name)
        db.AddInParameter(cmd, "@assemblyName", DbType.String, a.Name)
        db.AddInParameter(cmd, "@groupId", DbType.Int32, TextUtil.ParseInt(a.Group.Id))

        db.AddInParameter(cmd, "@unitStandard", DbType.String, a.DisplayUnitStandard.ToString)
        db.AddInParameter(cmd, "@catalogVersion", DbType.String, a.CatalogVersion)
        db.AddInParameter(cmd, "@revUp", DbType.Boolean, IIf(revUp, 1, 0))

        ' Custom Header Properties
        db.AddInParameter(cmd, "@tagging", DbType.String, a.Tagging.ToString)
        ' Only the free-text "other" tagging value goes through DBUtil.Encode. The remaining
        ' strings are passed as they are.
        db.AddInParameter(cmd, "@taggingOther", DbType.String, DBUtil.Encode(a.TaggingOther))
        ' Tag numbers are stored as one pipe-delimited string. For example, {"TT-1","TT-2"}
        ' becomes "TT-1|TT-2", and an empty list becomes whatever JoinFromListOfString returns for
        ' no items.
        db.AddInParameter(cmd, "@tagNumbers", DbType.String, TextUtil.JoinFromListOfString(a.TagNumberStringList, "|"))
        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        db.ExecuteNonQuery(cmd)
        a.Id = TextUtil.ParseInt(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@assemblyId"), a.Id))

        Return result
    End Function
    ''' <summary>
    ''' Deletes several assemblies in one procedure call. Command construction sits outside the Try
    ''' block, so only execution errors are caught; these are logged through LogError with actionBy
    ''' and then recorded as an Exception entry.
    ''' </summary>
    Public Function DeleteAssemblies(ByVal assemblyIds As List(Of String), ByVal actionBy As String) As ActionResult
        ' Return Result Item
        Dim result As New ActionResult

        ' Get Database
        Dim db As Data.DataBase = GetDatabase(Databases.Assembly)
        ' The ids are joined with "|", and the same delimiter is passed separately so the
        ' procedure can split them. For example, {"12","15"} is sent as "12|15" with delimiter
        ' "|".
        Dim strAssemblyIds As String = TextUtil.JoinFromListOfString(assemblyIds, "|")
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_deleteAssemblies")
        db.AddInParameter(cmd, "@assemblyIds", DbType.String, strAssemblyIds)
        db.AddInParameter(cmd, "@delimiter", DbType.String, "|")
        db.AddInParameter(cmd, "@userId", DbType.String, actionBy)

        Try
            db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            ' actionBy serves both as the procedure's @userId and as the user recorded in the
            ' error log.
            LogError(actionBy, "website.example", String.Empty, "CommonDB.DeleteAssemblies", String.Empty, ex.Message, ex.StackTrace, String.Empty)
            ' Add Entry to our Result Entries
            result.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Exception))
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Stores export data for an assembly and reports the procedure's status code through the ByRef
    ''' exportStatusCode.
    ''' </summary>
    Public Function ExportAssembly(ByVal assemblyId As Integer, ByVal exportFileName As String, ByVal exportDataString As String, ByRef exportStatusCode As String) As ActionResult
        ' Return Result Item
        Dim result As New ActionResult

        ' Get Database
        Dim db As Data.DataBase = GetDatabase(Databases.Assembly)
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_exportAssembly")
        ' @exportId is declared as a 4-byte output but is never read back after execution.
        db.AddOutParameter(cmd, "@exportId", DbType.Int32, 4)
        db.AddInParameter(cmd, "@assemblyId", DbType.Int32, assemblyId)
        db.AddInParameter(cmd, "@exportFileName", DbType.String, exportFileName)
        db.AddInParameter(cmd, "@exportData", DbType.String, exportDataString)
        ' The status output is sized to 25 characters.
        db.AddOutParameter(cmd, "@exportStatusCode", DbType.String, 25)

        Try
            Call db.ExecuteNonQuery(cmd)
            ' The status is trimmed, and a NULL status becomes an empty string. If execution
            ' throws, this line is skipped and exportStatusCode keeps the value the caller passed
            ' in.
            exportStatusCode = Trim(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@exportStatusCode"), String.Empty))
        Catch ex As Exception
            ' Add Entry to our Result Entries
            result.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Exception))
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves a thermowell's design values under its parent assembly, whose Id and unit standard are
    ''' used. Every nested part (ProcessConnection, Thread, SanitaryWell, Flange, materials,
    ''' MatchingSensorConfiguration) must be non-Nothing, because those reads happen before the Try
    ''' block. Only execution and id read-back are caught.
    ''' </summary>
    Public Function UpdateThermowell(ByRef tw As Core.Engineering.Thermowells.ThermowellDesignConfiguration, ByRef a As Core.Engineering.Assemblies.LANDAVELAssembly, ByVal revUp As Boolean, ByVal actionBy As String) As ActionResult
        ' Return Result Item
        Dim result As New ActionResult

        ' Get Database
        Dim db As Data.DataBase = GetDatabase(Databases.Assembly)
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateThermowell")
        db.AddInOutParameter(cmd, "@thermowellId", DbType.Int32, TextUtil.ParseInt(tw.Id))
        db.AddInParameter(cmd, "@assemblyId", DbType.Int32, TextUtil.ParseInt(a.Id))
        ' The unit standard comes from the assembly, not the thermowell, so the numeric sizes
        ' below are stored in the assembly's display units.
        db.AddInParameter(cmd, "@unitStandard", DbType.String, a.DisplayUnitStandard.ToString)
        db.AddInParameter(cmd, "@processConnectionType", DbType.String, tw.ProcessConnection.Type.ToString)
        db.AddInParameter(cmd, "@internalConnectionType", DbType.String, tw.InternalConnectionType.ToString)
        db.AddInParameter(cmd, "@shankStyleType", DbType.String, tw.ShankStyle.ToString)
        db.AddInParameter(cmd, "@thermowellMaterial", DbType.String, tw.ThermowellMaterial.Name)
        db.AddInParameter(cmd, "@processConnectionSize", DbType.Double, tw.ProcessConnection.Size)
        db.AddInParameter(cmd, "@boreSize", DbType.Double, tw.BoreSize)
        db.AddInParameter(cmd, "@insertionDepth", DbType.Double, tw.InsertionDepth)
        db.AddInParameter(cmd, "@lagExtension", DbType.Double, tw.LagExtension)
        db.AddInParameter(cmd, "@rootDiameter", DbType.Double, tw.RootDiameter)
        db.AddInParameter(cmd, "@rootFillet", DbType.Double, tw.RootFillet)
        db.AddInParameter(cmd, "@tipDiameter", DbType.Double, tw.TipDiameter)
        db.AddInParameter(cmd, "@tipThickness", DbType.Double, tw.TipThickness)
        db.AddInParameter(cmd, "@stepLength", DbType.Double, tw.StepLength)
        db.AddInParameter(cmd, "@plugAndChain", DbType.Boolean, tw.IncludePlugAndChain)

        db.AddInParameter(cmd, "@threadType", DbType.String, tw.Thread.ThreadType.ToString)
        db.AddInParameter(cmd, "@threadLength", DbType.Double, tw.Thread.ThreadLength)
        db.AddInParameter(cmd, "@includeThreadFitting", DbType.Boolean, tw.Thread.IncludeFitting)
        db.AddInParameter(cmd, "@threadFittingDiameter", DbType.Double, tw.Thread.FittingDiameter)
        db.AddInParameter(cmd, "@threadFittingLength", DbType.Double, tw.Thread.FittingLength)
        db.AddInParameter(cmd, "@threadFittingMaterial", DbType.String, tw.Thread.FittingMaterial.Name)

        db.AddInParameter(cmd, "@sanitaryPolish", DbType.String, tw.SanitaryWell.Polish.ToString)
        db.AddInParameter(cmd, "@sanitaryShankResponse", DbType.String, tw.ShankResponse.ToString)
        db.AddInParameter(cmd, "@sanitaryCapStyle", DbType.String, tw.SanitaryWell.CapStyle.ToString)
        db.AddInParameter(cmd, "@sanitaryCapSize", DbType.String, tw.SanitaryWell.CapSize.ToString)

        db.AddInParameter(cmd, "@flangeSize", DbType.String, tw.Flange.Size.ToString)
        db.AddInParameter(cmd, "@flangeFacing", DbType.String, tw.Flange.Facing.ToString)
        db.AddInParameter(cmd, "@flangeMaterial", DbType.String, tw.Flange.Material.Name)
        db.AddInParameter(cmd, "@flangeRating", DbType.String, tw.Flange.Rating.ToString)
        db.AddInParameter(cmd, "@flange_LDPExam", DbType.Boolean, tw.Flange.NDEWeldInspection)
        db.AddInParameter(cmd, "@flange_FullPenetrationWeld", DbType.Boolean, tw.Flange.FullPenetrationWeld)

        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, tw.LANDAVELPartNumber)
        ' The internal part number is read from the "InternalLANDAVELPartNumber" attribute, and
        ' the public part number is the fallback when that attribute is absent.
        db.AddInParameter(cmd, "@landavelPartNumber_Internal", DbType.String, tw.GetAttributeString("InternalLANDAVELPartNumber", tw.LANDAVELPartNumber))
        db.AddInParameter(cmd, "@thermowellNote", DbType.String, tw.Note)
        ' Links the well to its matching sensor by that sensor configuration's parsed Id.
        db.AddInParameter(cmd, "@matchingSensorId", DbType.Int32, TextUtil.ParseInt(tw.MatchingSensorConfiguration.Id))

        db.AddInParameter(cmd, "@revUp", DbType.Boolean, If(revUp, 1, 0))
        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        Try
            db.ExecuteNonQuery(cmd)

            ' Writes the possibly new thermowell id back into tw. A NULL return keeps the old id.
            tw.Id = TextUtil.ParseInt(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@thermowellId"), tw.Id))
        Catch ex As Exception
            ' Add Entry to our Result Entries
            result.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Exception))
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Saves a probe (sensor) configuration under its parent assembly. Like the header update, it
    ''' has no Try block, so failures propagate and the returned ActionResult is always empty.
    ''' </summary>
    Public Function UpdateSensor(ByRef s As Core.Engineering.Probes.ProbeConfiguration, ByRef a As Core.Engineering.Assemblies.LANDAVELAssembly, ByVal revUp As Boolean, ByVal actionBy As String) As ActionResult
        ' Return Result Item
        Dim result As New ActionResult

        ' Get Database
        Dim db As DataBase = GetDatabase(Databases.Assembly)
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_updateSensor")
        db.AddInOutParameter(cmd, "@sensorId", DbType.Int32, TextUtil.ParseInt(s.Id))
        db.AddInParameter(cmd, "@assemblyId", DbType.Int32, TextUtil.ParseInt(a.Id))
        db.AddInParameter(cmd, "@unitStandard", DbType.String, a.DisplayUnitStandard.ToString)
        db.AddInParameter(cmd, "@sensorLength", DbType.Double, s.Length)
        db.AddInParameter(cmd, "@sheathDiameter", DbType.Double, s.Diameter)
        db.AddInParameter(cmd, "@coldEndTermination", DbType.String, s.ColdEndTermination.Type.ToString)
        ' Cold-end Boolean flags are sent as 1 or 0, matching the revUp convention.
        db.AddInParameter(cmd, "@breakawayChain", DbType.Boolean, If(s.ColdEndTermination.BreakawayChain, 1, 0))
        db.AddInParameter(cmd, "@exUnion", DbType.Boolean, If(s.ColdEndTermination.ExUnion, 1, 0))
        db.AddInParameter(cmd, "@transmitterPartNumber", DbType.String, s.ColdEndTermination.TransmitterPartNumber)
        db.AddInParameter(cmd, "@sheathMaterial", DbType.String, s.SheathMaterial.Name)
        db.AddInParameter(cmd, "@sheathMaterialOther", DbType.String, s.SheathMaterialOther.Name)
        db.AddInParameter(cmd, "@sensorType", DbType.String, s.ProbeType.Family.ToString)
        db.AddInParameter(cmd, "@attachingDevice", DbType.String, s.AttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@elementType", DbType.String, s.ElementType.ToString)
        db.AddInParameter(cmd, "@customAssemblyDesign", DbType.String, s.CustomNippleUnionAssembly.Type.ToString)
        db.AddInParameter(cmd, "@customAssemblyLength", DbType.Double, s.CustomNippleUnionAssembly.Length)
        db.AddInParameter(cmd, "@customAssemblyMaterial", DbType.String, s.CustomNippleUnionAssembly.Material.Name)
        db.AddInParameter(cmd, "@customAssemblyPressureRating", DbType.String, s.CustomNippleUnionAssembly.PressureRating.ToString)
        db.AddInParameter(cmd, "@customAssemblySpringAttachingDevice", DbType.String, s.CustomNippleUnionAssembly.SpringAttachingDeviceType.ToString)
        db.AddInParameter(cmd, "@customAssemblyCompressionFitting", DbType.String, s.CustomNippleUnionAssembly.CompressionFittingType.ToString)
        db.AddInParameter(cmd, "@tcType", DbType.String, s.TCType.ToString)
        db.AddInParameter(cmd, "@tcLimitsOfError", DbType.String, s.TCLimitsOfErrorType.ToString)
        db.AddInParameter(cmd, "@tcMeasuringJunction", DbType.String, s.TCMeasuringJunctionType.ToString)
        db.AddInParameter(cmd, "@rtdTolerance", DbType.String, s.RTDTolerance.ToString)
        db.AddInParameter(cmd, "@rtdElementConstruction", DbType.String, s.RTDElementConstructionType.ToString)
        db.AddInParameter(cmd, "@rtdWireConfiguration", DbType.String, s.RTDWireConfigurationType.ToString)
        ' Double.MaxValue in MaxTempAtTip.Second is treated as "no value" and stored as DBNull.
        ' CObj gives both branches of If the common type Object. For example, 650 is sent as 650,
        ' while Double.MaxValue is sent as NULL.
        db.AddInParameter(cmd, "@maxTempAtTipC", DbType.Double, If(s.MaxTempAtTip.Second < Double.MaxValue, CObj(s.MaxTempAtTip.Second), DBNull.Value))
        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, s.LANDAVELPartNumber)
        db.AddInParameter(cmd, "@landavelPartNumber_Internal", DbType.String, s.GetAttributeString("InternalLANDAVELPartNumber", s.LANDAVELPartNumber))
        ' The spare part number uses the "InternalLANDAVELPartNumber_Spare" attribute and falls
        ' back to LANDAVELSparePartNumber, not to the main part number.
        db.AddInParameter(cmd, "@landavelPartNumber_Spare", DbType.String, s.GetAttributeString("InternalLANDAVELPartNumber_Spare", s.LANDAVELSparePartNumber))
        db.AddInParameter(cmd, "@sensorNote", DbType.String, s.Note)

        db.AddInParameter(cmd, "@revUp", DbType.Boolean, If(revUp, 1, 0))
        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        ' The sensor id is read back only after a successful execution, and a NULL return keeps
        ' s.Id unchanged.
        db.ExecuteNonQuery(cmd)

        ' Save Id
        s.Id = TextUtil.ParseInt(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@sensorId"), s.Id))

        Return result
    End Function

#End Region

End Class
