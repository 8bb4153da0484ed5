' Loads and saves quote request carts and quote requests through stored procedures on the Common
' database, and reads calibration points and material property tables from the Engineering
' database. Carts and requests are stored as one JSON document in a single column. Their Get
' methods fetch a DataSet, take its first row, parse that JSON into the object with
' FillFromObjectGraph, and then overwrite the id and audit fields from the row's own columns.
' Materials come back as one DataSet whose Material table drives the result. Optional child tables
' are matched to each material by materialid and pivoted from column names into temperature-keyed
' tables. Output parameters such as row counts and new ids are read only after the command has
' run.
Imports System.Data.Common
Imports LANDAVEL.Apps.Common.Core.Sales
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports System.Data.SqlClient
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials

Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase


#Region "Quote Request Cart"

    ''' <summary>
    ''' An empty or null userId skips the database and returns a new cart that carries only that
    ''' userId. A missing DataSet or an empty QuoteRequestCart table gives the same bare cart, so
    ''' callers cannot tell "no cart yet" from "nothing found".
    ''' </summary>
    Public Function GetQuoteRequestCart(userId As String, withAssemblyItems As Boolean) As QuoteRequestCart
        Dim qrc As New QuoteRequestCart
        qrc.UserId = userId

        If Not String.IsNullOrEmpty(userId) Then
            ' The same DataSet serves twice: once for the cart row and, when withAssemblyItems is
            ' set, again for the assembly item tables read by GetAssemblyItems. The data call must
            ' therefore be asked for those tables up front.
            Dim ds As DataSet = GetQuoteRequestCartData(userId, withAssemblyItems)
            If Not ds Is Nothing Then
                Dim dr As DataRow = Shenker.Library.Utilities.DBUtil.GetFirstDataRow(ds.Tables("QuoteRequestCart"))
                If Not dr Is Nothing Then
                    HydrateQuoteRequestCart(qrc, dr)

                    If withAssemblyItems Then
                        For Each cartAssembly As QuoteRequestCartAssembly In qrc.Assemblies
                            ' Assembly items are loaded once per cart assembly and shared by all
                            ' of that assembly's cart items, so each lookup below is a linear
                            ' search of one small list.
                            Dim aiL As List(Of IAssemblyItem) = GetAssemblyItems(cartAssembly.AssemblyId, ds)
                            For Each cartItem As QuoteRequestCartItem In cartAssembly.Items
                                Dim assemblyItem As IAssemblyItem = aiL.FirstOrDefault(Function(x) x.Id = cartItem.AssemblyItemId)
                                ' A cart item whose AssemblyItemId has no match keeps whatever
                                ' AssemblyItem and AssemblySettings the JSON gave it. Only matched
                                ' items also receive the assembly's settings.
                                If Not assemblyItem Is Nothing Then
                                    cartItem.AssemblyItem = assemblyItem
                                    cartItem.AssemblySettings = cartAssembly.AssemblySettings
                                End If
                            Next
                        Next
                    End If

                End If
            End If
        End If

        Return qrc
    End Function

    Private Sub HydrateQuoteRequestCart(ByRef qrc As QuoteRequestCart, dr As DataRow)
        ' CartContents holds the serialized cart. A null or blank value leaves the cart as
        ' constructed and goes straight on to the column-based fields below.
        Dim cc As String = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "CartContents", String.Empty))
        If Not String.IsNullOrEmpty(cc) Then
            Dim jobg As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(cc)
            qrc.FillFromObjectGraph(jobg)
        End If
        ' The database id is set after the JSON, whose own Id may be empty from a first save.
        qrc.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestCartId", String.Empty))

        qrc.UserId = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))

        ' CreatedBy and UpdatedBy only get their Id here; no name columns are read for the cart,
        ' unlike for quote requests.
        qrc.CreatedBy.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestCart_CreatedBy", String.Empty))
        ' A null date column yields Nothing, which the CreatedWhen and UpdatedWhen properties
        ' receive as is.
        qrc.CreatedWhen = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestCart_CreatedWhen", Nothing)

        qrc.UpdatedBy.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestCart_UpdatedBy", String.Empty))
        qrc.UpdatedWhen = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestCart_UpdatedWhen", Nothing)
    End Sub

    Public Function UpdateQuoteRequestCart(ByRef qrc As QuoteRequestCart, actionBy As String) As Shenker.Library.Auditing.ActionResult
        Dim ar As New Shenker.Library.Auditing.ActionResult

        Dim db As Shenker.Library.Data.DataBase = GetDatabase(CommonDB.Databases.Common)
        Dim dbc As DbCommand = db.GetStoredProcCommand("p_updateQuoteRequestCart")
        db.AddInParameter(dbc, "@userId", DbType.String, qrc.UserId)
        db.AddInParameter(dbc, "@cartContents", DbType.String, qrc.ObjectGraph.ToString())
        db.AddInParameter(dbc, "@actionBy", DbType.String, actionBy)
        db.AddOutParameter(dbc, "@quoteRequestCartId", DbType.Int32, 0)

        Try
            db.ExecuteNonQuery(dbc)

            ' qrc is ByRef, so the caller sees the id written here. A null output value becomes 0
            ' before parsing, so a cart whose id comes back as 0 was not given a row id.
            qrc.Id = Shenker.Library.Utilities.TextUtil.ParseInt(Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(dbc, "@quoteRequestCartId"), 0))

        Catch ex As Exception
            ar.Entries.Add(New Shenker.Library.Auditing.ActionResultItem("TransactionResult", Shenker.Library.Auditing.IActionResultItem.ActionStatus.Error, ex.Message))
        End Try

        Return ar
    End Function

#End Region

#Region "Quote Requests"

    ''' <summary>
    ''' Server-side paging and sorting: startIndex and maxRows choose the page, and sortBy/sortDesc
    ''' pick the order. virtualResultCount receives the total number of matches, not the page size,
    ''' so a pager can compute its page count from it.
    ''' </summary>
    Public Function GetQuoteRequestsBySearch(userId As String, quoteRequestIdFilter As String, quoteNumberFilter As String, requestStatus As String, startIndex As Integer, maxRows As Integer, sortBy As String, sortDesc As Boolean, ByRef virtualResultCount As Integer) As DataSet
        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(CommonDB.Databases.Common)
            If Not db Is Nothing Then
                Dim tableNames() As String = {"QuoteRequest"}
                Dim dbc As DbCommand = db.GetStoredProcCommand("p_getQuoteRequestsBySearch")
                db.AddInParameter(dbc, "@userId", DbType.String, userId)
                db.AddInParameter(dbc, "@quoteRequestIdFilter", DbType.String, quoteRequestIdFilter)
                db.AddInParameter(dbc, "@quoteNumberFilter", DbType.String, quoteNumberFilter)
                db.AddInParameter(dbc, "@requestStatus", DbType.String, requestStatus)
                db.AddInParameter(dbc, "@startIndex", DbType.Int32, startIndex)
                db.AddInParameter(dbc, "@maxRows", DbType.Int32, maxRows)
                db.AddInParameter(dbc, "@sortBy", DbType.String, sortBy)
                ' The flag is sent as 1 or 0 even though the parameter is declared Boolean.
                db.AddInParameter(dbc, "@sortDesc", DbType.Boolean, If(sortDesc = True, 1, 0))
                db.AddOutParameter(dbc, "@virtualResultCount", DbType.Int32, 0)
                ' The count is reset before execution, so a call that throws or returns no DataSet
                ' leaves the caller with 0 rather than an earlier total.
                virtualResultCount = 0

                Dim ds As DataSet = db.ExecuteDataSet(dbc, tableNames)
                If Not ds Is Nothing Then
                    virtualResultCount = Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(dbc, "@virtualResultCount"), 0)
                    Return ds
                End If

            End If
        Catch ex As Exception
            ' Exceptions are rethrown as a plain Exception that keeps only the message text; the
            ' original exception and its stack are not attached.
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        ' Reached only when no database or no DataSet is available, so callers get an empty
        ' DataSet with no tables instead of Nothing.
        Return New DataSet
    End Function

    ''' <summary>
    ''' Returns an empty DataSet without touching the database when quoteRequestId is 0 or less or
    ''' userId is blank. In that case accessError keeps whatever value the caller passed in.
    ''' </summary>
    Public Function GetQuoteRequestData(quoteRequestId As Integer, userId As String, ByRef accessError As Boolean) As DataSet
        GetQuoteRequestData = Nothing

        Dim ds As New DataSet
        Try
            If quoteRequestId > 0 And Not String.IsNullOrEmpty(userId) Then
                Dim db As Shenker.Library.Data.DataBase = GetDatabase(CommonDB.Databases.Common)
                If Not db Is Nothing Then
                    Dim tableNames() As String = {"QuoteRequest"}
                    Dim dbc As DbCommand = db.GetStoredProcCommand("p_getQuoteRequest_New")
                    db.AddInParameter(dbc, "@quoteRequestId", DbType.Int32, quoteRequestId)
                    db.AddInParameter(dbc, "@userId", DbType.String, userId)
                    ' The output parameter starts as True, and after the call a null value is read
                    ' as False. The procedure's own answer decides whether the user may see this
                    ' request.
                    db.AddOutParameter(dbc, "@accessError", DbType.Boolean, True)

                    ds = db.ExecuteDataSet(dbc, tableNames)
                    accessError = Shenker.Library.Utilities.DBUtil.CheckValueForNull(db.GetParameterValue(dbc, "@accessError"), False)

                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        GetQuoteRequestData = ds
    End Function

    Public Function GetQuoteRequest(quoteRequestId As Integer, userId As String, ByRef accessError As Boolean) As QuoteRequest
        ' accessError is filled by the data call before the request is built. Callers should check
        ' it, because a denied or missing request still comes back as an empty QuoteRequest, not
        ' Nothing.
        Return GetQuoteRequest(GetQuoteRequestData(quoteRequestId, userId, accessError), quoteRequestId)
    End Function
    ''' <summary>
    ''' Builds a QuoteRequest from the first QuoteRequest row of a DataSet. A null DataSet, a
    ''' missing table or an empty table all yield a new, unfilled QuoteRequest.
    ''' </summary>
    Public Function GetQuoteRequest(ds As DataSet, quoteRequestId As Integer) As QuoteRequest
        Dim qr As New QuoteRequest

        If Not ds Is Nothing Then
            If ds.Tables.Contains("QuoteRequest") Then
                Dim dr As DataRow = Shenker.Library.Utilities.DBUtil.GetFirstDataRow(ds.Tables("QuoteRequest"))
                If Not dr Is Nothing Then
                    HydrateQuoteRequest(qr, dr)
                End If
            End If
        End If

        Return qr
    End Function
    Private Sub HydrateQuoteRequest(ByRef qr As QuoteRequest, dr As DataRow)
        qr.UserId = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))
        ' RequestContents carries the serialized request. When it is blank, only the column-based
        ' fields below are set.
        Dim rc As String = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "RequestContents", String.Empty))
        If Not String.IsNullOrEmpty(rc) Then
            Dim jobg As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(rc)
            qr.FillFromObjectGraph(jobg)
        End If
        ' Id is assigned after the JSON is applied, so the row's QuoteRequestId always takes
        ' precedence over any id inside RequestContents.
        qr.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequestId", String.Empty))

        qr.AssociatedQuoteRequestInfo = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "AssociatedQuoteRequestInfo", String.Empty))
        qr.QuoteNumber = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteNumber", String.Empty))
        ' Blank or unrecognized status text falls back to Pending, so a request without a stored
        ' status reads as Pending.
        qr.Status = Shenker.Library.Utilities.TextUtil.ParseEnum(GetType(QuoteRequest.RequestStatus), Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "RequestStatus", String.Empty)), QuoteRequest.RequestStatus.Pending)

        qr.CreatedBy.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_CreatedBy", String.Empty))
        qr.CreatedBy.Name = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_CreatedByName", String.Empty))
        qr.CreatedWhen = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_CreatedWhen", Nothing)

        qr.UpdatedBy.Id = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_UpdatedBy", String.Empty))
        qr.UpdatedBy.Name = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_UpdatedByName", String.Empty))
        qr.UpdatedWhen = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "QuoteRequest_UpdatedWhen", Nothing)

    End Sub

#End Region


#Region "Code Point Functions"
    ''' <summary>
    ''' Returns the distinct calibration temperatures for a probe type, optionally limited by the
    ''' nullable minimum and maximum, in the order the procedure returns them. Any exception is
    ''' caught and the points gathered up to that moment are returned, so callers get a list in
    ''' every case.
    ''' </summary>
    Public Function GetStandardLotCalibrationPoints(probeTypeCode As String, minTempF As Nullable(Of Double), maxTempF As Nullable(Of Double)) As List(Of Double)
        Dim toReturn As New List(Of Double)

        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Engineering)
            If Not db Is Nothing Then
                Dim tableNames() As String = {"StandardLotCalibrationPoint"}

                ' Parameter values are passed by position, so their order must follow the
                ' procedure's parameter order: probe type, then minimum, then maximum.
                Dim ds As DataSet = db.ExecuteDataSet(
                                        tableNames,
                                        "p_getStandardLotCalibrationPoints",
                                        probeTypeCode,
                                        minTempF,
                                        maxTempF
                                    )

                If Not ds Is Nothing Then
                    For Each dr As DataRow In ds.Tables("StandardLotCalibrationPoint").Rows
                        Dim temp As Nullable(Of Double) = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "temp", Nothing)
                        If temp.HasValue Then
                            ' Duplicate temperatures from several rows appear once; rows with a
                            ' null temp are ignored.
                            If Not toReturn.Contains(temp.Value) Then
                                toReturn.Add(temp.Value)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Return toReturn
    End Function

#End Region

#Region "Material Methods"
    ''' <summary>
    ''' Loads the material list without property tables; the child-table steps in GetMaterials(ds)
    ''' are skipped because only the Material table is requested.
    ''' </summary>
    Public Function GetMaterials() As List(Of Material)
        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Engineering)
            If Not db Is Nothing Then
                Dim tableNames() As String = {"Material"}
                Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getMaterials", Nothing)
                If Not ds Is Nothing Then
                    Return GetMaterials(ds)

                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New List(Of Material)

    End Function

    Public Function GetMaterialProperties() As List(Of Material)
        Try
            Dim db As Shenker.Library.Data.DataBase = GetDatabase(Databases.Engineering)
            If Not db Is Nothing Then
                ' Table names are applied to the procedure's result sets in order, so this list
                ' must match the order of the sets that p_getMaterialProperties returns.
                Dim tableNames() As String = {"Material", "MaterialElasticModulus", "MaterialMAWS", "MaterialFlangeWorkingPressure", "MaterialApplication"}
                Dim ds As DataSet = db.ExecuteDataSet(tableNames, "p_getMaterialProperties", Nothing)
                If Not ds Is Nothing Then
                    Return GetMaterials(ds)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New List(Of Material)
    End Function

    ''' <summary>
    ''' Builds one Material per distinct positive materialid in the Material table. Later rows
    ''' repeating an id, and rows with id 0 or null, are ignored. Each child table present in the
    ''' DataSet is scanned in full once per material, so the work grows with materials times child
    ''' rows.
    ''' </summary>
    Public Function GetMaterials(ds As DataSet) As List(Of Material)
        Dim toReturn As New List(Of Material)
        Dim ids As New List(Of Integer)

        If ds.Tables.Contains("Material") Then
            For Each dr As DataRow In ds.Tables("Material").Rows
                Dim matId As Integer = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0)
                If matId > 0 And Not ids.Contains(matId) Then
                    Dim material As New Material
                    HydrateMaterial(material, dr)
                    If ds.Tables.Contains("MaterialElasticModulus") Then
                        material.ElasticModulusTable = GetMaterialElasticModuli(New DataView(ds.Tables("MaterialElasticModulus")), material.Id)
                    End If
                    If ds.Tables.Contains("MaterialMAWS") Then
                        material.MAWSTable = GetMaterialMAWS(New DataView(ds.Tables("MaterialMAWS")), material.Id)
                    End If
                    If ds.Tables.Contains("MaterialFlangeWorkingPressure") Then
                        material.FlangeWorkingPressuresTable = GetMaterialFlangeWorkingPressures(New DataView(ds.Tables("MaterialFlangeWorkingPressure")), material.Id)
                    End If
                    If ds.Tables.Contains("MaterialApplication") Then
                        material.Applications = GetMaterialApplications(New DataView(ds.Tables("MaterialApplication")), material.Id)
                    End If
                    toReturn.Add(material)
                    ' material.Id equals matId here, since HydrateMaterial sets the id whenever it
                    ' is positive.
                    ids.Add(material.Id)
                End If
            Next
        End If

        Return toReturn
    End Function




    ''' <summary>
    ''' Does nothing when materialid is 0 or null, leaving the Material at its defaults.
    ''' </summary>
    Private Sub HydrateMaterial(ByRef m As Material, dr As DataRow)
        Dim id As Integer = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0)
        If id > 0 Then
            m.Id = id
            m.Name = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialname", String.Empty))
            m.Specification = Trim(Shenker.Library.Utilities.DBUtil.Decode(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "spec", String.Empty)))
            m.Density = CDbl(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "density", 0))
            ' A null catalog symbol becomes "X" rather than an empty string.
            m.LANDAVELCatalogSymbol = Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "LANDAVELCatalogSymbol", "X"))

            ' Unknown or blank class text maps to classification A.
            m.Classification = Shenker.Library.Utilities.Helper.GetEnumValueFromName(GetType(Material.ClassificactionTypes), Trim(Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "class", String.Empty)), Material.ClassificactionTypes.A)

            m.ElasticModulus_Reference = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "elasticmodulusreference", 0)

            ' Null temperature limits default to the extreme Double values, so a material without
            ' limits never fails a range check against them.
            m.MinTempF = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "mintemp", Double.MinValue)
            m.MaxTempF = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "maxtemp", Double.MaxValue)

            m.RequiresPermisssions = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "RequiresPermissions", False)
        End If
    End Sub

    ''' <summary>
    ''' Pivots the wide Modulus_ columns of the rows for one material into a temperature-to-modulus
    ''' table sorted by temperature. Zero, null and non-positive moduli are dropped. When several
    ''' rows for the material give the same temperature, the first positive value wins. The loop
    ''' walks dv.Table.Rows, so any filter or sort set on the view is not applied.
    ''' </summary>
    Public Function GetMaterialElasticModuli(dv As DataView, materialId As Integer) As SortedDictionary(Of Double, Double)
        Dim toReturn As New SortedDictionary(Of Double, Double)

        For Each dr As DataRow In dv.Table.Rows
            Dim matId As Integer = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0)
            If matId > 0 And matId = materialId Then
                For Each dc As DataColumn In dr.Table.Columns
                    If dc.ColumnName.StartsWith("Modulus_") Then
                        Dim modulus As Double = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, dc.ColumnName, 0)
                        If modulus > 0 Then
                            ' The suffix after the last underscore becomes the key, e.g.
                            ' "Modulus_70" gives 70 and "Modulus_M3" gives -3; minus-marked
                            ' columns get negative keys, so they sort before every plain key.
                            Dim tempStr As String = Shenker.Library.Utilities.TextUtil.RightFromLast(dc.ColumnName, "_")
                            Dim isMinus As Boolean = False
                            ' Any "M" in the suffix marks a minus temperature; the text after it
                            ' is taken as the magnitude.
                            If tempStr.IndexOf("M") >= 0 Then
                                tempStr = Shenker.Library.Utilities.TextUtil.RightFrom(tempStr, "M")
                                isMinus = True
                            End If
                            ' A suffix that is not numeric after removing the minus marker is
                            ' skipped, not raised.
                            If IsNumeric(tempStr) Then
                                Dim tempF As Double = tempStr
                                If isMinus Then tempF = -tempF
                                If dc.ColumnName.StartsWith("Modulus_") And Not toReturn.ContainsKey(tempF) Then
                                    toReturn.Add(tempF, modulus)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next

        Return toReturn
    End Function

    ''' <summary>
    ''' Same pivot as the elastic moduli, for Maws_ columns. For example, a row with Maws_100 =
    ''' 20000 and Maws_M20 = 18000 gives the sorted pairs -20 -&gt; 18000 and 100 -&gt; 20000. Zero
    ''' or null values and non-numeric suffixes are skipped, and the first value seen for a
    ''' temperature is kept.
    ''' </summary>
    Public Function GetMaterialMAWS(dv As DataView, materialId As Integer) As SortedDictionary(Of Double, Double)
        Dim toReturn As New SortedDictionary(Of Double, Double)

        For Each dr As DataRow In dv.Table.Rows
            Dim matId As Integer = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0)
            If matId > 0 And matId = materialId Then
                For Each dc As DataColumn In dr.Table.Columns
                    If dc.ColumnName.StartsWith("Maws_") Then
                        Dim maws As Double = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, dc.ColumnName, 0)
                        If maws > 0 Then
                            Dim tempStr As String = Shenker.Library.Utilities.TextUtil.RightFromLast(dc.ColumnName, "_")
                            Dim isMinus As Boolean = False
                            If tempStr.IndexOf("M") >= 0 Then
                                tempStr = Shenker.Library.Utilities.TextUtil.RightFrom(tempStr, "M")
                                isMinus = True
                            End If
                            If IsNumeric(tempStr) Then
                                Dim tempF As Double = tempStr
                                If isMinus Then tempF = -tempF
                                If dc.ColumnName.StartsWith("Maws_") And Not toReturn.ContainsKey(tempF) Then
                                    toReturn.Add(tempF, maws)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next

        Return toReturn
    End Function

    ''' <summary>
    ''' Each matching row describes one temperature in FWPTemp, and each FWP_ column is one
    ''' schedule. The result maps schedule to a temperature-sorted pressure table. For example,
    ''' FWP_150 = 285 on a row with FWPTemp 100 gives 150 -&gt; {100 -&gt; 285}. The outer
    ''' dictionary is not sorted.
    ''' </summary>
    Public Function GetMaterialFlangeWorkingPressures(dv As DataView, materialId As Integer) As Dictionary(Of Double, SortedDictionary(Of Double, Double))
        Dim toReturn As New Dictionary(Of Double, SortedDictionary(Of Double, Double))

        For Each dr As DataRow In dv.Table.Rows
            Dim matId As Integer = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "materialid", 0)
            If matId > 0 And matId = materialId Then
                For Each dc As DataColumn In dr.Table.Columns
                    If dc.ColumnName.StartsWith("FWP_") Then
                        ' The text after the first underscore is converted to Double implicitly,
                        ' so every FWP_ column name must end in a number or the conversion throws.
                        Dim schedule As Double = Shenker.Library.Utilities.TextUtil.RightFrom(dc.ColumnName, "_")
                        ' A schedule entry is created as soon as its column is seen, even if no
                        ' row later gives it a positive pressure, so empty inner tables can occur.
                        If Not toReturn.ContainsKey(schedule) Then
                            toReturn.Add(schedule, New SortedDictionary(Of Double, Double))
                        End If
                        ' A null FWPTemp is read as 0, so such rows file their pressures under
                        ' temperature 0.
                        Dim temp As Double = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, "FWPTemp", 0)
                        Dim pressure As Double = Shenker.Library.Utilities.DBUtil.CheckFieldForNull(dr, dc.ColumnName, 0)
                        If pressure > 0 And Not toReturn(schedule).ContainsKey(temp) Then
                            toReturn(schedule).Add(temp, pressure)
                        End If
                    End If
                Next
            End If
        Next

        Return toReturn
    End Function

#End Region


End Class
