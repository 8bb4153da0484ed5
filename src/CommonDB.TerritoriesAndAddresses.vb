' Reads reference and sales data from the common database through stored procedures and turns the
' returned rows into address, state/province, country, sales territory, rep company and quote
' request objects. Public methods ending in Data run a procedure and return the raw DataSet, and
' the matching list methods pass its first table to private hydrators. The hydrators read trimmed,
' null-defaulted columns, and a prefix argument lets one row carry columns for more than one
' object. Sales territories are built in two passes over one multi-table result: Territory rows
' create reps that hold only ids, then the RepUser table fills in each rep's details. Quote
' requests are saved through an update procedure whose in/out id parameter returns the stored id.
Imports System.Web.UI
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Business
Imports Shenker.Library.Collections
Imports Shenker.Library.Data.Simple
Imports Shenker.Library.Security
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Member
Imports Newtonsoft.Json.Linq
Imports LANDAVEL.Apps.Common.Core.Sales

Partial Public Class CommonDB
    Inherits ObjectBase


    ''' <summary>
    ''' Fills the shared base fields first, then the user id; the userid column is read without the
    ''' prefix, so it must be unprefixed in the row even when the other columns carry one.
    ''' </summary>
    Private Sub HydrateLANDAVELMemberChild(ByRef obj As IMemberChild, ByVal dr As DataRow, ByVal prefix As String)
        HydrateGenericObject(obj, dr, prefix)
        HydrateBusinessObject(obj, dr, prefix)
        With obj
            .UserId = Trim(DBUtil.CheckFieldForNull(dr, "userid", String.Empty))
        End With
    End Sub


#Region " GetAddress "

    ''' <summary>
    ''' The prefix lets one row hold several addresses, e.g. prefix "ship" reads "shipaddress",
    ''' "shipcity" and "shippostalcode".
    ''' </summary>
    Private Sub HydrateAddress(ByRef addr As IAddress, ByVal dr As DataRow, ByVal prefix As String)

        With addr
            .Country = AppHelper.GetCountry(Trim(DBUtil.CheckFieldForNull(dr, prefix & "countrycode", String.Empty)))
            .Line1 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address", String.Empty))
            .Line2 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address2", String.Empty))
            .Line3 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address3", String.Empty))
            .Line4 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address4", String.Empty))
            ' Only City and PostalCode go through DBUtil.Decode; the four address lines are stored
            ' as read, apart from trimming.
            .City.Name = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "city", String.Empty)))
            .PostalCode = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "postalcode", String.Empty)))
            ' A US address also gets its state and a zip code; other IAddress types keep only the
            ' generic fields.
            If TypeOf (addr) Is USAddress Then
                CType(addr, USAddress).State = AppHelper.GetStateProvince(Trim(DBUtil.CheckFieldForNull(dr, prefix & "stateabbreviation", String.Empty)))
                ' Built from the PostalCode assigned just above, so that assignment has to come
                ' first.
                CType(addr, USAddress).ZipCode = New USZipcode(.PostalCode)
            End If
        End With

    End Sub

    Private Sub HydrateUSAddress(ByRef addr As USAddress, ByVal dr As DataRow, ByVal prefix As String)

        With addr
            .Line1 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address", String.Empty))
            .Line2 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address2", String.Empty))
            .Line3 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address3", String.Empty))
            .Line4 = Trim(DBUtil.CheckFieldForNull(dr, prefix & "address4", String.Empty))
            .Country = AppHelper.GetCountry(Trim(DBUtil.CheckFieldForNull(dr, prefix & "countrycode", String.Empty)))
            .City.Name = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "city", String.Empty)))
            HydrateStateProvince(.State, dr, prefix)
            .State = AppHelper.GetStateProvince(Trim(DBUtil.CheckFieldForNull(dr, prefix & "stateabbreviation", String.Empty)))
            .PostalCode = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "postalcode", String.Empty)))
            ' Depends on PostalCode being set on the line before; moving this earlier would build
            ' the zip from a stale value.
            .ZipCode = New USZipcode(.PostalCode)
        End With

    End Sub

    Public Function GetStateProvincesData() As DataSet
        Dim db As DataBase = GetCommonDatabase()
        Return db.ExecuteDataSet("p_getStateProvinceCodes", Nothing)
    End Function

    ''' <summary>
    ''' Wraps any failure in a new Exception whose message is "Database Error: " followed by the
    ''' original message.
    ''' </summary>
    Public Function GetStateProvinces() As List(Of StateProvince)

        Try
            Dim ds As DataSet = GetStateProvincesData()

            If (ds IsNot Nothing) Then
                Return GetStateProvinces(New DataView(ds.Tables(0)))
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        ' Reached only when the data call returns Nothing, so callers get an empty list rather
        ' than Nothing.
        Return New RichList(Of StateProvince)

    End Function

    Private Function GetStateProvinces(ByVal dv As DataView) As List(Of StateProvince)

        Dim results As New List(Of StateProvince)

        ' Walks the view's underlying table rows directly, so any filter or sort on the view has
        ' no effect here.
        For Each dr As DataRow In dv.Table.Rows
            Dim sp As New StateProvince
            HydrateStateProvince(sp, dr)
            ' Rows with a blank abbreviation are dropped, so the result holds only usable codes.
            If Not String.IsNullOrEmpty(sp.Abbreviation) Then results.Add(sp)
        Next

        Return results

    End Function

    Private Sub HydrateStateProvince(ByRef sp As StateProvince, ByVal dr As DataRow)
        HydrateStateProvince(sp, dr, String.Empty)
    End Sub

    ''' <summary>
    ''' When the abbreviation is blank, nothing else is read and Name, Country and IsUSTerritory
    ''' keep their existing values.
    ''' </summary>
    Private Sub HydrateStateProvince(ByRef sp As StateProvince, ByVal dr As DataRow, ByVal prefix As String)
        sp.Abbreviation = Trim(DBUtil.CheckFieldForNull(dr, prefix & "stateabbreviation", String.Empty))
        If Not String.IsNullOrEmpty(sp.Abbreviation) Then
            ' A null statename falls back to the abbreviation, so a row with only "PR" gets Name
            ' "PR".
            sp.Name = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "statename", sp.Abbreviation)))
            ' The countrycode text is matched against the Countries enum names, with UnitedStates
            ' passed as the fallback value.
            sp.Country = Helper.GetEnumValueFromName(GetType(StateProvince.Countries), DBUtil.CheckFieldForNull(dr, prefix & "countrycode", String.Empty), StateProvince.Countries.UnitedStates)
            sp.IsUSTerritory = GetIsUSTerritory(sp.Abbreviation)
        End If
    End Sub


    Public Function GetCountriesData() As DataSet
        Dim db As DataBase = GetCommonDatabase()
        Return db.ExecuteDataSet("p_getCountryCodes", Nothing)
    End Function

    ''' <summary>
    ''' Same shape as GetStateProvinces: failures are rewrapped with the "Database Error: " prefix,
    ''' and a Nothing DataSet gives an empty list.
    ''' </summary>
    Public Function GetCountries() As List(Of Country)

        Try
            Dim ds As DataSet = GetCountriesData()

            If (ds IsNot Nothing) Then
                Return GetCountries(New DataView(ds.Tables(0)))
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        Return New List(Of Country)

    End Function

    Private Function GetCountries(ByVal dv As DataView) As List(Of Country)

        Dim results As New List(Of Country)

        For Each dr As DataRow In dv.Table.Rows
            Dim c As New Country
            HydrateCountry(c, dr)
            If Not String.IsNullOrEmpty(c.Abbreviation) Then results.Add(c)
        Next

        Return results

    End Function

    Private Sub HydrateCountry(ByRef c As Country, ByVal dr As DataRow)
        HydrateCountry(c, dr, String.Empty)
    End Sub

    ''' <summary>
    ''' Like HydrateStateProvince, a blank countrycode leaves the Country untouched apart from the
    ''' empty Abbreviation.
    ''' </summary>
    Private Sub HydrateCountry(ByRef c As Country, ByVal dr As DataRow, ByVal prefix As String)
        c.Abbreviation = Trim(DBUtil.CheckFieldForNull(dr, prefix & "countrycode", String.Empty))
        If Not String.IsNullOrEmpty(c.Abbreviation) Then
            c.Name = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, prefix & "countryname", String.Empty)))
            c.IsUSTerritory = GetIsUSTerritory(c.Abbreviation)
        End If
    End Sub

    ''' <summary>
    ''' Shared by countries and states/provinces, so the same eight two-letter codes flag both; any
    ''' other value, including an empty string, gives False.
    ''' </summary>
    Private Function GetIsUSTerritory(ByVal countryCode As String) As Boolean
        Select Case countryCode
            Case "AS",
                 "FM",
                 "GU",
                 "MH",
                 "MP",
                 "PR",
                 "PW",
                 "VI"
                Return True

        End Select

        Return False
    End Function

    ''' <summary>
    ''' startIndex, maxRows, sortExpression and filterString go straight to the procedure, which
    ''' does the paging and filtering.
    ''' </summary>
    Public Function GetSalesTerritories(ByVal startIndex As Integer,
                                        ByVal maxRows As Integer,
                                        ByVal sortExpression As String,
                                        ByVal filterString As String) As FilteredResultset(Of LANDAVELSalesTerritory)

        Dim pg As New Pair(0, 0)

        Dim resultset As New RichList(Of LANDAVELSalesTerritory)

        Try
            Dim db As DataBase = GetDatabase(Databases.Common)

            If (db IsNot Nothing) Then
                ' The name array gives the table names that the Contains checks below look for.
                Dim ds As DataSet = db.ExecuteDataSet({"ResultStats", "Territory", "RepUser"},
                                                      "p_getSalesTerritories", startIndex, maxRows, sortExpression, filterString)

                If ds IsNot Nothing Then
                    If ds.Tables.Contains("Territory") Then
                        resultset = GetSalesTerritories(ds)
                    End If
                    ' Page stats are read on their own, so a result with stats but no Territory
                    ' table still returns counts with an empty list.
                    If ds.Tables.Contains("ResultStats") Then pg = GetFilteredResultsetStats(ds, "ResultStats")
                End If

            End If

        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        ' Both counts stay 0 when no ResultStats table comes back.
        Return New FilteredResultset(Of LANDAVELSalesTerritory)(pg.First,
                                                           pg.Second,
                                                           resultset)

    End Function

    ''' <summary>
    ''' Territories are keyed by TerritoryId, and a repeated id is skipped, so the first row for
    ''' each id wins.
    ''' </summary>
    Public Function GetSalesTerritories(ByVal ds As DataSet) As RichList(Of LANDAVELSalesTerritory)

        Dim results As New RichList(Of LANDAVELSalesTerritory)

        If ds.Tables.Contains("Territory") Then
            Dim dv As New DataView(ds.Tables("Territory"))
            For Each dr As DataRow In dv.Table.Rows
                Dim countryCode As String = Trim(DBUtil.CheckFieldForNull(dr, "TerritoryId", String.Empty))
                ' Or evaluates both sides, but ContainsId on an empty string does no harm, so
                ' blank ids are still skipped.
                If Not (String.IsNullOrEmpty(countryCode) Or results.ContainsId(countryCode)) Then
                    Dim territory As New LANDAVELSalesTerritory
                    HydrateSalesTerritory(territory, dr)
                    ' Without a RepUser table the reps keep only the ids set by
                    ' HydrateSalesTerritory.
                    If ds.Tables.Contains("RepUser") Then
                        For Each outsideSalesRep As LANDAVELMember In territory.OutsideSalesReps
                            ' Each rep scans the full RepUser table, so the work grows with reps
                            ' times RepUser rows.
                            GetSalesTerritoryRep(ds.Tables("RepUser").DefaultView, outsideSalesRep)
                        Next
                        For Each insideSalesRep As LANDAVELMember In territory.InsideSalesReps
                            GetSalesTerritoryRep(ds.Tables("RepUser").DefaultView, insideSalesRep)
                        Next
                    End If
                    results.Add(territory)
                End If
            Next
        End If

        Return results

    End Function

    ''' <summary>
    ''' Fills the member from the first RepUser row whose UserId equals member.Id, then stops; with
    ''' no match the member keeps only its Id.
    ''' </summary>
    Public Sub GetSalesTerritoryRep(ByVal dv As DataView, ByRef member As LANDAVELMember)

        For Each dr As DataRow In dv.Table.Rows
            Dim memberId As String = Trim(DBUtil.CheckFieldForNull(dr, "UserId", String.Empty))

            ' And evaluates both sides; the empty check still keeps a blank row from matching a
            ' member whose Id is also blank.
            If Not String.IsNullOrEmpty(memberId) And member.Id = memberId Then
                member.Id = memberId
                member.Username = Trim(DBUtil.CheckFieldForNull(dr, "username", String.Empty))
                member.Info.Name.First = Trim(DBUtil.CheckFieldForNull(dr, "firstname", String.Empty))
                member.Info.Name.Last = Trim(DBUtil.CheckFieldForNull(dr, "lastname", String.Empty))
                ' Each matched rep's email is labelled "RepEmail".
                member.Info.Email = New EmailAddress("RepEmail", Trim(DBUtil.CheckFieldForNull(dr, "email", String.Empty)))
                member.Info.Phone = Trim(DBUtil.CheckFieldForNull(dr, "phone", String.Empty))
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Generic fields come from "Territory"-prefixed columns, while the rep company and location
    ''' fields use unprefixed columns from the same row.
    ''' </summary>
    Private Sub HydrateSalesTerritory(ByRef territory As LANDAVELSalesTerritory, ByVal dr As DataRow)
        HydrateGenericObject(territory, dr, "Territory")
        HydrateOutsideSalesRepCompany(territory.OutsideSalesRepCompany, dr)
        territory.Country.Id = Trim(DBUtil.CheckFieldForNull(dr, "countrycode", String.Empty))
        territory.StateProvince.Abbreviation = Trim(DBUtil.CheckFieldForNull(dr, "stateprovince", String.Empty))
        ' The range ends are kept as trimmed strings.
        territory.PostalCodeStart = Trim(DBUtil.CheckFieldForNull(dr, "postalcode_start", String.Empty))
        territory.PostalCodeEnd = Trim(DBUtil.CheckFieldForNull(dr, "postalcode_end", String.Empty))

        ' The column holds rep user ids separated by "|". Each becomes a LANDAVELMember that the
        ' RepUser pass later matches by Id.
        Dim outsideSalesRepUserIdList As List(Of String) = TextUtil.SplitIntoListOfString(Trim(DBUtil.CheckFieldForNull(dr, "OutsideSalesRepUserIds", String.Empty)), "|")
        For Each outsideSalesUserId As String In outsideSalesRepUserIdList
            territory.OutsideSalesReps.Add(New LANDAVELMember(outsideSalesUserId))
        Next

        ' Inside reps follow the same "|"-separated rule as outside reps.
        Dim insideSalesRepUserIdList As List(Of String) = TextUtil.SplitIntoListOfString(Trim(DBUtil.CheckFieldForNull(dr, "InsideSalesRepUserIds", String.Empty)), "|")
        For Each insideSalesUserId As String In insideSalesRepUserIdList
            territory.InsideSalesReps.Add(New LANDAVELMember(insideSalesUserId))
        Next

    End Sub

#End Region

#Region " Outside Sales Rep Company "
    ''' <summary>
    ''' The lookup runs when at least one argument is non-empty; with both empty it skips the
    ''' database and returns a blank company.
    ''' </summary>
    Public Function GetOutsideSalesRepCompany(ByVal outsideSalesRepCompanyId As String,
                                              ByVal postalCode As String) As LANDAVELOutsideSalesRepCompany

        If Not (String.IsNullOrEmpty(outsideSalesRepCompanyId) And String.IsNullOrEmpty(postalCode)) Then
            Dim db As DataBase = GetDatabase(Databases.Common)

            ' Unlike the list methods, this has no Try block, so database exceptions reach the
            ' caller unchanged.
            If db IsNot Nothing Then

                Dim ds As DataSet = db.ExecuteDataSet({"OutsideSalesCompany"},
                                                      "p_getOutsideSalesCompany",
                                                      outsideSalesRepCompanyId,
                                                      postalCode)
                If ds IsNot Nothing Then
                    Return GetOutsideSalesRepCompany(ds)
                End If

            End If

        End If

        Return New LANDAVELOutsideSalesRepCompany

    End Function

    ''' <summary>
    ''' Every row with a non-empty company id hydrates the same object, so with several rows the
    ''' last one's values are returned.
    ''' </summary>
    Public Function GetOutsideSalesRepCompany(ByVal ds As DataSet) As LANDAVELOutsideSalesRepCompany

        Dim results As New LANDAVELOutsideSalesRepCompany

        If ds.Tables.Contains("OutsideSalesCompany") Then
            Dim dv As New DataView(ds.Tables("OutsideSalesCompany"))
            For Each dr As DataRow In dv.Table.Rows
                ' Rows with a blank id are skipped, so a result with no usable rows returns an
                ' empty company.
                Dim companyId As String = Trim(DBUtil.CheckFieldForNull(dr, "OutsideSalesCompany_Id", String.Empty))
                If Not String.IsNullOrEmpty(companyId) Then
                    HydrateOutsideSalesRepCompany(results, dr)
                End If
            Next
        End If

        Return results

    End Function

    Private Sub HydrateOutsideSalesRepCompany(ByRef co As LANDAVELOutsideSalesRepCompany, ByVal dr As DataRow)
        co.Id = Trim(DBUtil.CheckFieldForNull(dr, "OutsideSalesCompany_Id", String.Empty))
        co.Name = Trim(DBUtil.CheckFieldForNull(dr, "OutsideSalesCompany_Name", String.Empty))
        co.ContactInfo = Trim(DBUtil.CheckFieldForNull(dr, "ContactInfo", String.Empty))
    End Sub
#End Region

    ''' <summary>
    ''' Saves the request and copies the returned id back into qr; success is signalled by an empty
    ''' Entries list, failure by one Failed entry.
    ''' </summary>
    Public Function UpdateQuoteRequest(ByRef qr As QuoteRequest,
                                       ByVal actionBy As String) As ActionResult

        Dim results As New ActionResult

        Dim db As DataBase = GetDatabase(Databases.Common)

        Try
            Dim dbCmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateQuoteRequest")

            ' In/out parameter: the current id goes in, and the procedure's value comes back out
            ' after execution.
            db.AddInOutParameter(dbCmd, "@quoteRequestId", DbType.Int32, TextUtil.ParseInt(qr.Id))
            db.AddInParameter(dbCmd, "@userId", DbType.String, qr.UserId)
            ' The status enum is sent by its name rather than its number.
            db.AddInParameter(dbCmd, "@requestStatus", DbType.String, qr.Status.ToString)
            db.AddInParameter(dbCmd, "@requestContents", DbType.String, qr.ObjectGraph.ToString)
            db.AddInParameter(dbCmd, "@actionBy", DbType.String, actionBy)

            db.ExecuteNonQuery(dbCmd)

            ' If the output comes back null, qr keeps its old Id.
            qr.Id = TextUtil.ParseInt(DBUtil.CheckValueForNull(db.GetParameterValue(dbCmd, "@quoteRequestId"), qr.Id))

        Catch ex As Exception
            ' The exception is swallowed and only this entry tells the caller the save failed.
            results.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.Failed))
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Returns the cart table, plus assembly items when asked, for one user; a blank user id skips
    ''' the database and gives an empty DataSet.
    ''' </summary>
    Public Function GetQuoteRequestCartData(ByVal userId As String, ByVal withAssemblyItems As Boolean) As DataSet

        Try
            If Not String.IsNullOrEmpty(userId) Then
                Dim db As DataBase = GetDatabase(Databases.Common)
                If db IsNot Nothing Then
                    Dim tables() As String = {"QuoteRequestCart"}
                    If withAssemblyItems Then
                        ' Grows the name array by one, e.g. {"QuoteRequestCart"} becomes
                        ' {"QuoteRequestCart", "AssemblyItem"}, so the second result table gets a
                        ' name.
                        ReDim Preserve tables(tables.GetUpperBound(0) + 1)
                        tables(tables.Length - 1) = "AssemblyItem"
                    End If
                    ' The flag is passed to the procedure as 1 or 0.
                    Return db.ExecuteDataSet(tables,
                                             "p_getQuoteRequestCart",
                                             userId,
                                             If(withAssemblyItems, 1, 0))
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Database Error: " & ex.Message)
        End Try

        ' Also reached when no database is returned; failures are rethrown with the "Database
        ' Error: " prefix.
        Return New DataSet

    End Function

End Class
