' Reads thermowell project sheets from an Excel workbook into a DataSet, and loads, saves and
' deletes quote requests and design reports through stored procedures on the common database. The
' three report lookups each join their ids with "|", call a procedure that returns one or two
' named tables, turn the configuration rows into configurations with
' GetThermowellDesignConfigurations, and wrap each one in a report. Both quote request lookups
' fetch rows and then hand the DataSet to the shared DataSet overload of
' GetThermowellDesignQuoteRequests, which builds each request and swaps in its matching
' configuration. Reads turn any failure into a new Exception whose message starts with "Database
' Error: ". Writes report their outcome as ActionResult entries keyed "TransactionResult", driven
' by the procedure's @Error output parameter.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Web.UI
Imports Newtonsoft.Json

Imports Shenker.Library.Utilities
Imports Shenker.Library.Data
Imports Shenker.Library.Integration
Imports Shenker.Library.Auditing
Imports Shenker.Library.Collections

Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Core.Audit
Imports LANDAVEL.Apps.Common.Core.Sales
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.CAD
Imports LANDAVEL.Apps.Common.Core.Security
Imports LANDAVEL.Apps.Common.Core.Settings
Imports LANDAVEL.Apps.Common.Core.Integration
Imports LANDAVEL.Apps.Common.Core.Documentation

Imports LANDAVEL.Web

Imports System.Xml.Xsl
Imports System.IO
Imports System.Web.HttpServerUtility

Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering
Imports LANDAVEL.Apps.Common.Core.Sales.LANDAVELPriceListing
Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering.Primary
Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering.Primary.Sizing
Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering.Primary.DesignVariants
Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering.Primary.Spreadsheets
Imports LANDAVEL.Apps.Common.Core.Engineering.FlowMetering.Primary.Engineering_Change_Requests

Imports LANDAVEL.Apps.Common.Core.CAD.AutoCAD


Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase

#Region "Project"

''' <summary>
''' Opens the workbook through GetExcelConnection, passing the path and version straight through,
''' and fills five tables named after the worksheets into one DataSet. On success the DataSet is
''' returned and result is left untouched. When no connection comes back, an error entry is added to
''' result and Nothing is returned, so result must be an existing ActionResult and callers must
''' check for Nothing.
''' </summary>
Public Function GetSourceFileData(ByVal filePath As String, ByVal excelVersion As String, ByRef result As ActionResult) As DataSet
    Dim sdata As New DataSet
    Dim oledbConn As OleDb.OleDbConnection = GetExcelConnection(filePath, True, True, excelVersion)
    If Not (oledbConn Is Nothing) Then
        ' Project_Info is read in full. The four data sheets keep only rows whose Tag_Number is
        ' non-blank after trimming, so each of those sheets must have a Tag_Number column or its
        ' query fails.
        Dim infoCmd As New OleDb.OleDbCommand("select * from [Project_Info$]", oledbConn)
        Dim threadedDataCmd As New OleDb.OleDbCommand("SELECT * FROM [Threaded_Data$] where len(ltrim(rtrim(Tag_Number))) > 0", oledbConn)
        Dim flangedDataCmd As New OleDb.OleDbCommand("SELECT * FROM [Flanged_Data$] where len(ltrim(rtrim(Tag_Number))) > 0", oledbConn)
        Dim socketWeldDataCmd As New OleDb.OleDbCommand("SELECT * FROM [Socket_Weld_Data$] where len(ltrim(rtrim(Tag_Number))) > 0", oledbConn)
        Dim weldinDataCmd As New OleDb.OleDbCommand("SELECT * FROM [Weld_In_Data$] where len(ltrim(rtrim(Tag_Number))) > 0", oledbConn)
        ' A single adapter is reused by swapping SelectCommand before each Fill. Each Fill adds
        ' its own named table to sdata, so the tables end up in the order of these calls.
        Dim da As New OleDb.OleDbDataAdapter

        da.SelectCommand = infoCmd
        da.Fill(sdata, "Project_Info")

        da.SelectCommand = threadedDataCmd
        da.Fill(sdata, "Threaded_Data")

        da.SelectCommand = flangedDataCmd
        da.Fill(sdata, "Flanged_Data")

        da.SelectCommand = socketWeldDataCmd
        da.Fill(sdata, "Socket_Weld_Data")

        da.SelectCommand = weldinDataCmd
        da.Fill(sdata, "Weld_In_Data")

        'Strip out namespace concatonator Excel throws in when reading in multivalue columns
        Dim fixedColumnName As String
        ' Renames every column in every table until no double underscore remains. The While is
        ' needed because one Replace pass can leave a run behind: a name with three underscores in
        ' a row shrinks to two on the first pass and to one on the second.
        For Each dt As DataTable In sdata.Tables
            For Each dc As DataColumn In dt.Columns
                While dc.ColumnName.Contains("__")
                    fixedColumnName = dc.ColumnName
                    dc.ColumnName = TextUtil.Replace(fixedColumnName, "__", "_")
                End While
            Next
        Next
        Return sdata
    Else
        ' This branch is the only place the method writes to result. The method then falls through
        ' to return Nothing.
        result.Entries.Add(New ActionResultItem(IActionResultItem.ActionStatus.Error, "Could not establish connection to Excel file."))
    End If
    Return Nothing
End Function

Private Sub ImportFlangedConfigurations(ByRef proj As ThermowellDesignProject, ByVal dt As DataTable, ByRef result As ActionResult)
End Sub


Private Function BuildNewThermowellDesignConfiguration(ByVal dr As DataRow) As ThermowellDesignConfiguration
End Function

#End Region

#Region "Thermowell Design Reports"


    ''' <summary>
    ''' Joins the ids with "|", so {"A1", "B2"} becomes "A1|B2". When the joined string is empty, no
    ''' database call is made and an empty list is returned. Otherwise every configuration parsed
    ''' from the procedure's result becomes one report, in the order in which the configurations are
    ''' returned.
    ''' </summary>
    Public Function GetThermowellDesignReports(ByVal configurationIds As List(Of String), ByVal WithTagNumberProfile As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignReport)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If Not (db Is Nothing) Then
                Dim Ids As String = TextUtil.JoinFromListOfString(configurationIds, "|")
                If Not (String.IsNullOrEmpty(Ids)) Then
                    ' Names are applied to the returned result sets in order, so the first result
                    ' set becomes ThermowellDesignConfiguration and a second one becomes
                    ' TagNumberProfile.
                    Dim tableConstants() As String = New String() {"ThermowellDesignConfiguration"}

                    If WithTagNumberProfile Then
                        ' ReDim Preserve grows the array from one element to two, keeping
                        ' "ThermowellDesignConfiguration" at index 0, so the profile table name
                        ' lands at index 1.
                        ReDim Preserve tableConstants(tableConstants.GetUpperBound(0) + 1)
                        tableConstants(tableConstants.Length - 1) = "TagNumberProfile"
                    End If

                    ' The procedure receives the joined ids, the flag and the "|" delimiter it
                    ' needs to split them. In Visual Basic, CInt(True) is -1 and CInt(False) is 0,
                    ' so the flag arrives as -1 or 0, not 1 or 0.
                    Dim ds As DataSet = db.ExecuteDataSet(tableConstants,
                                                          "p_getThermowellDesignConfigurations",
                                                          Ids,
                                                          CInt(WithTagNumberProfile),
                                                          "|")

                    If Not (ds Is Nothing) Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            Dim reports As New RichList(Of ThermowellDesignReport)
                            Dim configurations As RichList(Of ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, String.Empty)
                            For Each c As ThermowellDesignConfiguration In configurations
                                Dim report As New ThermowellDesignReport(c, True, enableMaxFluidVelocityCalc)
                                reports.Add(report)
                            Next
                            Return reports
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message, not the
            ' original exception type.
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        ' This is reached when the database is unavailable, the ids are empty, no DataSet comes
        ' back or the configuration table is absent. In each of these cases an empty list is
        ' returned instead of Nothing.
        Return New RichList(Of ThermowellDesignReport)
    End Function


    ''' <summary>
    ''' Follows the same steps as GetThermowellDesignReports, including the -1/0 flag and the
    ''' empty-list fallbacks, but looks configurations up by their new ids through a different
    ''' procedure.
    ''' </summary>
    Public Function GetThermowellDesignReportsByNewId(ByVal newIds As List(Of String), ByVal WithTagNumberProfile As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignReport)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If Not (db Is Nothing) Then
                Dim ids As String = TextUtil.JoinFromListOfString(newIds, "|")
                If Not (String.IsNullOrEmpty(ids)) Then
                    Dim tableConstants() As String = New String() {"ThermowellDesignConfiguration"}

                    If WithTagNumberProfile Then
                        ReDim Preserve tableConstants(tableConstants.GetUpperBound(0) + 1)
                        tableConstants(tableConstants.Length - 1) = "TagNumberProfile"
                    End If

                    Dim ds As DataSet = db.ExecuteDataSet(tableConstants,
                                                          "p_getThermowellDesignConfigurationsByNewId",
                                                          ids,
                                                          CInt(WithTagNumberProfile),
                                                          "|")

                    If Not (ds Is Nothing) Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            Dim reports As New RichList(Of ThermowellDesignReport)
                            Dim configurations As RichList(Of ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, String.Empty)
                            For Each c As ThermowellDesignConfiguration In configurations
                                Dim report As New ThermowellDesignReport(c, True, enableMaxFluidVelocityCalc)
                                reports.Add(report)
                            Next
                            Return reports
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        Return New RichList(Of ThermowellDesignReport)
    End Function


    ''' <summary>
    ''' Follows the same steps as GetThermowellDesignReports, but calls the procedure for drawings.
    ''' The tables, flag handling and report building are identical.
    ''' </summary>
    Public Function GetThermowellDesignReportsForDrawings(ByVal configurationIds As List(Of String), ByVal WithTagNumberProfile As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean) As RichList(Of ThermowellDesignReport)
        Try
            Dim db As DataBase = GetDatabase(Databases.Common)
            If Not (db Is Nothing) Then
                Dim Ids As String = TextUtil.JoinFromListOfString(configurationIds, "|")
                If Not (String.IsNullOrEmpty(Ids)) Then
                    Dim tableConstants() As String = New String() {"ThermowellDesignConfiguration"}
                    If WithTagNumberProfile Then
                        ReDim Preserve tableConstants(tableConstants.GetUpperBound(0) + 1)
                        tableConstants(tableConstants.Length - 1) = "TagNumberProfile"
                    End If
                    Dim ds As DataSet = db.ExecuteDataSet(tableConstants,
                                                          "p_getThermowellDesignConfigurationsForDrawings",
                                                          Ids,
                                                          CInt(WithTagNumberProfile),
                                                          "|")
                    If Not (ds Is Nothing) Then
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            Dim reports As New RichList(Of ThermowellDesignReport)
                            Dim configurations As RichList(Of ThermowellDesignConfiguration) = GetThermowellDesignConfigurations(ds, String.Empty)
                            For Each c As ThermowellDesignConfiguration In configurations
                                Dim report As New ThermowellDesignReport(c, True, enableMaxFluidVelocityCalc)
                                reports.Add(report)
                            Next
                            Return reports
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try
        Return New RichList(Of ThermowellDesignReport)
    End Function

#End Region

#Region "Thermowell Design Quote Requests"

    ''' <summary>
    ''' An empty or Nothing id returns Nothing without touching the database. Otherwise one call
    ''' fetches the request rows and the configuration rows together, so the shared parser can
    ''' attach the configuration.
    ''' </summary>
    Public Function GetThermowellDesignQuoteRequest(ByVal quoteRequestId As String) As ThermowellDesignQuoteRequest

        If Not (String.IsNullOrEmpty(quoteRequestId)) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If Not (db Is Nothing) Then
                    Dim tableConstants() As String = New String() {"QuoteRequest", "ThermowellDesignConfiguration"}
                    Dim ds As DataSet = db.ExecuteDataSet(tableConstants,
                                                          "p_getQuoteRequest",
                                                          quoteRequestId)

                    If Not (ds Is Nothing) Then
                        ' A request is returned only when the QuoteRequest table comes back and
                        ' it yields exactly one request. Any other shape gives Nothing, not an
                        ' error.
                        If ds.Tables.Contains("QuoteRequest") Then
                            ' String.Empty switches off the user filter in the shared parser, so
                            ' the request is returned whichever user owns it.
                            Dim qrs As RichList(Of ThermowellDesignQuoteRequest) = GetThermowellDesignQuoteRequests(ds, String.Empty)
                            If qrs.Count = 1 Then
                                Return qrs(0)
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
    ''' Convenience overload that asks for the user's requests with zero start index and row count
    ''' and with no sort or filter text.
    ''' </summary>
    Public Function GetThermowellDesignQuoteRequests(ByVal userId As String) As FilteredResultset(Of ThermowellDesignQuoteRequest)
        Return GetThermowellDesignQuoteRequests(userId, 0, 0, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' The counts start as (0, 0), and the list starts empty. An empty userId therefore returns an
    ''' empty resultset with zero counts and makes no database call. The two counts are read from
    ''' stats in First and then Second order into the FilteredResultset constructor.
    ''' </summary>
    Public Function GetThermowellDesignQuoteRequests(ByVal userId As String, ByVal startIndex As Integer, ByVal maxRows As Integer, ByVal sortExpression As String, ByVal filterString As String) As FilteredResultset(Of ThermowellDesignQuoteRequest)
        Dim stats As Pair = New Pair(0, 0)
        Dim qrs As New RichList(Of ThermowellDesignQuoteRequest)
        If Not (String.IsNullOrEmpty(userId)) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If Not (db Is Nothing) Then
                    Dim tableConstants() As String = New String() {"ResultStats", "QuoteRequest"}
                    Dim ds As DataSet = db.ExecuteDataSet(tableConstants,
                                                          "p_getQuoteRequestsByUser",
                                                          userId,
                                                          startIndex,
                                                          maxRows,
                                                          sortExpression,
                                                          filterString)

                    If Not (ds Is Nothing) Then
                        If ds.Tables.Contains("QuoteRequest") Then
                            If ds.Tables.Contains("ResultStats") Then
                                ' Counts are taken only when the ResultStats table is present.
                                ' Without it the resultset still carries the requests, but both
                                ' counts stay 0.
                                stats = GetFilteredResultsetStats(ds, "ResultStats")
                            End If
                            ' userId is passed again, so rows belonging to any other user are
                            ' dropped here even if the procedure returned them.
                            qrs = GetThermowellDesignQuoteRequests(ds, userId)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        Return New FilteredResultset(Of ThermowellDesignQuoteRequest)(CInt(stats.First), CInt(stats.Second), qrs)
    End Function

    ''' <summary>
    ''' Shared row parser used by both lookups. ds must not be Nothing. A row is kept when userId is
    ''' empty or equals the row's trimmed UserId. Rows with a blank QuoteRequestId are skipped, and
    ''' so are rows whose id is already in the list. For rows with ids Q1, Q1 and Q2, two requests
    ''' come back, and the first Q1 row wins.
    ''' </summary>
    Public Function GetThermowellDesignQuoteRequests(ByVal ds As DataSet, ByVal userId As String) As RichList(Of ThermowellDesignQuoteRequest)
        Dim qrs As New RichList(Of ThermowellDesignQuoteRequest)
        If ds.Tables.Contains("QuoteRequest") Then

            For Each dr As DataRow In ds.Tables("QuoteRequest").Rows
                Dim currentuserId As String = Trim(CheckFieldForNull(dr, "UserId", String.Empty))
                ' Or does not short-circuit, but both operands are plain string checks, so
                ' evaluating both is harmless.
                If String.IsNullOrEmpty(userId) Or currentuserId = userId Then
                    Dim tempId As String = Trim(CheckFieldForNull(dr, "QuoteRequestId", String.Empty))
                    If Not (String.IsNullOrEmpty(tempId) Or qrs.ContainsId(tempId)) Then

                        Dim currentQuoteRequest As New ThermowellDesignQuoteRequest
                        HydrateThermowellDesignQuoteRequest(currentQuoteRequest, dr)
                        If ds.Tables.Contains("ThermowellDesignConfiguration") Then
                            ' This runs after hydration, so the request's own configuration from a
                            ' separate configuration table takes precedence over configuration
                            ' fields read from the request row.
                            Dim config As ThermowellDesignConfiguration = GetThermowellDesignConfigurations(ds, userId).Find(Function(c) c.Id = currentQuoteRequest.Configuration.Id)
                            ' Find returns Nothing when no configuration id matches. In that case
                            ' the configuration hydrated from the request row is kept.
                            If config IsNot Nothing Then currentQuoteRequest.Configuration = config
                        End If
                        qrs.Add(currentQuoteRequest)
                    End If
                End If
            Next

        End If
        Return qrs
    End Function

    ''' <summary>
    ''' Fills a request from one row. Text fields are decoded, counts default to 0 when null, and
    ''' the request's configuration is hydrated from the same row, which lets the parser work even
    ''' without a configuration table.
    ''' </summary>
    Private Sub HydrateThermowellDesignQuoteRequest(ByRef qr As ThermowellDesignQuoteRequest, ByVal dr As DataRow)

        HydrateLANDAVELMemberChild(qr, dr, "quoterequest")

        With qr
            ' The trimmed type name is parsed against RequestTypes. A null, empty or unrecognised
            ' name falls back to Unknown.
            .RequestType = CType(Shenker.Library.Utilities.Helper.GetEnumValueFromName(GetType(LANDAVELQuoteRequest.RequestTypes), Trim(DBUtil.CheckFieldForNull(dr, "quoterequesttype", String.Empty)), LANDAVELQuoteRequest.RequestTypes.Unknown), LANDAVELQuoteRequest.RequestTypes)
            ' Status parses the same way, but it falls back to Received, so a row with no status
            ' reads as a newly received request.
            .Status = CType(Shenker.Library.Utilities.Helper.GetEnumValueFromName(GetType(LANDAVELQuoteRequest.RequestStatus), Trim(DBUtil.CheckFieldForNull(dr, "quoterequeststatus", String.Empty)), LANDAVELQuoteRequest.RequestStatus.Received), LANDAVELQuoteRequest.RequestStatus)
            ' A null quantity becomes 0, and CInt converts the stored value, so a non-numeric
            ' value would throw.
            .Quantity = CInt(DBUtil.CheckFieldForNull(dr, "quantity", 0))
            .MatchingSensorQuantity = CInt(DBUtil.CheckFieldForNull(dr, "matchingsensorquantity", 0))
            .SpareSensorQuantity = CInt(DBUtil.CheckFieldForNull(dr, "sparesensorquantity", 0))
            ' Decode reverses the Encode applied to these same text fields in
            ' UpdateThermowellDesignQuoteRequest, so both sides must change together.
            .DeliveryTimeframe = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "deliverytimeframe", String.Empty)))
            .CompanyName = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "companyname", String.Empty)))
            .ContactName = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "contactname", String.Empty)))
            .ContactPhone = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "contactphone", String.Empty)))
            .ContactEmail = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "contactemail", String.Empty)))
            .Notes = DBUtil.Decode(CStr(DBUtil.CheckFieldForNull(dr, "notes", String.Empty)))
            HydrateThermowellDesignConfiguration(.Configuration, dr)
        End With
    End Sub

    ''' <summary>
    ''' Nothing here catches exceptions, so database failures reach the caller unwrapped.
    ''' qr.Configuration must be non-null because its Id is read. On success, result holds an OK
    ''' TransactionResult entry and an Output_NewQuoteRequestId entry. On a reported error, it holds
    ''' only the error entry.
    ''' </summary>
    Public Function UpdateThermowellDesignQuoteRequest(ByVal qr As ThermowellDesignQuoteRequest, ByVal actionBy As String) As ActionResult
        Dim result As New ActionResult

        Dim db As DataBase = GetCommonDatabase()
        Dim cmd As DbCommand
        TextUtil.ConfirmNull(qr.Id)
        TextUtil.ConfirmNull(qr.UserId)
        TextUtil.ConfirmNull(qr.Configuration.Id)
        TextUtil.ConfirmNull(qr.DeliveryTimeframe)
        TextUtil.ConfirmNull(qr.CompanyName)
        TextUtil.ConfirmNull(qr.ContactName)
        TextUtil.ConfirmNull(qr.ContactPhone)
        TextUtil.ConfirmNull(qr.ContactEmail)
        TextUtil.ConfirmNull(qr.Notes)

        cmd = db.GetStoredProcCommand("p_updateQuoteRequestForSwiftyCalc")

        db.AddInParameter(cmd, "@quoteRequestId", DbType.String, qr.Id)
        db.AddInParameter(cmd, "@userId", DbType.String, qr.UserId)
        ' Both enums are stored by member name and parsed back by name, so renaming a member
        ' makes existing rows read as Unknown or Received.
        db.AddInParameter(cmd, "@requestType", DbType.String, qr.RequestType.ToString)
        db.AddInParameter(cmd, "@status", DbType.String, qr.Status.ToString)


    db.AddInParameter(cmd, "@quantity", DbType.Int32, qr.Quantity)
    ' The configuration's id is sent as the reference id, and this is how the request stays linked
    ' to its configuration.
    db.AddInParameter(cmd, "@referenceId", DbType.String, qr.Configuration.Id)
    db.AddInParameter(cmd, "@matchingSensorQuantity", DbType.Int32, qr.MatchingSensorQuantity)
    db.AddInParameter(cmd, "@spareSensorQuantity", DbType.Int32, qr.SpareSensorQuantity)
    db.AddInParameter(cmd, "@deliveryTimeframe", DbType.String, DBUtil.Encode(qr.DeliveryTimeframe))
    db.AddInParameter(cmd, "@companyName", DbType.String, DBUtil.Encode(qr.CompanyName))
    db.AddInParameter(cmd, "@contactName", DbType.String, DBUtil.Encode(qr.ContactName))
    db.AddInParameter(cmd, "@contactPhone", DbType.String, DBUtil.Encode(qr.ContactPhone))
    db.AddInParameter(cmd, "@contactEmail", DbType.String, DBUtil.Encode(qr.ContactEmail))
    db.AddInParameter(cmd, "@notes", DbType.String, DBUtil.Encode(qr.Notes))
    db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
    ' The procedure reports its outcome through @Error and returns the request id through @newId,
    ' which is a fixed-length string of size 15.
    db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)
    db.AddOutParameter(cmd, "@newId", DbType.StringFixedLength, 15)

    db.ExecuteNonQuery(cmd)

    ' Success or failure is decided only by the @Error output. Neither a return value nor an
    ' exception is used for this.
    If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
        result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error))
    Else
        result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.OK))
        ' Callers read the id from the entry named Output_NewQuoteRequestId. A null @newId becomes
        ' an empty string.
        result.Entries.Add(New ActionResultItem("Output_NewQuoteRequestId", IActionResultItem.ActionStatus.OK, CStr(DBUtil.CheckValueForNull(db.GetParameterValue(cmd, "@newId"), String.Empty))))
    End If

    Return result

End Function

''' <summary>
''' Joins the ids with "|" and passes the same delimiter separately so the procedure can split them.
''' An empty id list makes no database call and returns an ActionResult with no entries. The
''' permanently flag is passed straight through to the procedure.
''' </summary>
Public Function DeleteQuoteRequests(ByVal requestIds As List(Of String), ByVal permanently As Boolean, ByVal actionBy As String) As ActionResult
    Dim result As New ActionResult
    Dim qrIds As String = TextUtil.JoinFromListOfString(requestIds, "|")

    If Not (String.IsNullOrEmpty(qrIds)) Then
        Dim db As DataBase = GetDatabase(Databases.Common)
        Dim cmd As DbCommand = db.GetStoredProcCommand("p_deleteQuoteRequests")
        db.AddInParameter(cmd, "@quoteRequestIds", DbType.String, qrIds)
        db.AddInParameter(cmd, "@permanently", DbType.Boolean, permanently)
        db.AddInParameter(cmd, "@delimiter", DbType.String, "|")
        db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

        db.ExecuteNonQuery(cmd)

        If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
            ' The raw error value is appended to the message, so an @Error of 3 gives
            ' "ErrorCode=3".
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Error, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
        Else
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.OK))
        End If
    End If
    Return result
End Function

#End Region

End Class
