Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection
Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Member
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Business
Imports Shenker.Library.Utilities

' CommonDB against the MariaDB database of db/setup.sh (connection strings in App.config): SQL helpers,
' settings, logs, temp items, reference and sales lists, user accounts, members, activity, GRMS over ODBC,
' and the business-object JSON.
Public Class DataTests

    ''' <summary>
    ''' The shared constructor runs once, before the first DataTests instance is built.
    ''' </summary>
    Shared Sub New()
        TestAppConfig.Keep()
    End Sub

    Private ReadOnly cdb As New CommonDB
    ''' <summary>
    ''' All assertions on status compare against this success value.
    ''' </summary>
    Private Const Success = IActionResultItem.ActionStatus.Success

    ' A new member (password "secret", middle initial Q, company address in Chicago) saved through UpdateMember.
    Private Function NewMember() As LANDAVELMember
        ' Username is "u" plus 12 hex digits, 13 characters, unique for each call.
        Dim m As New LANDAVELMember With {.Username = "u" & Guid.NewGuid().ToString("N").Substring(0, 12), .PasswordSalt = "NaCl"}
        m.Status = LANDAVELMember.MemberStatus.Unprocessed
        ' The stored hash covers the password followed by the salt. IsValidPassword later accepts
        ' "secret" and rejects "Secret", so the check is case-sensitive.
        m.PasswordHash = TextUtil.GetHash("secret" & m.PasswordSalt, "SHA1")
        m.Info.Name.First = "Ann" : m.Info.Name.Last = "Lee" : m.Info.Name.Middle = "Q"
        ' The email is derived from the username so EmailExists can find it by the same text.
        m.Info.Email = New EmailAddress("", m.Username & "@example.com")
        m.Profile.CompanyName = "Acme & Sons"
        m.Profile.CompanyAddress = New USAddress With {.Country = New Country With {.Abbreviation = "US"},
            .State = New StateProvince With {.Abbreviation = "IL"}, .Line1 = "1 Main St", .PostalCode = "60607"}
        ' City is an object that already exists on the new address; only its name is set.
        m.Profile.CompanyAddress.City.Name = "Chicago"
        ' UpdateMember must succeed, and Single requires exactly one "Output_NewUserId" entry,
        ' which supplies the id.
        Dim r = cdb.UpdateMember(m, "test")
        Assert.Equal(Success, r.Status)
        m.Id = r.Entries.Single(Function(e) e.Name = "Output_NewUserId").Message
        Return m
    End Function

    Private Shared Function P(value As Object) As SqlParameter
        Return New SqlParameter("@p0", value)
    End Function

    <Fact>
    Public Sub SqlHelpers_FindReadDeleteAndMakeIds()
        ' RecordExists takes the database, the table, a WHERE clause and its parameter.
        Assert.True(cdb.RecordExists(CommonDB.Databases.Common, "Countries", "countrycode=@p0", P("US")))
        Assert.False(cdb.RecordExists(CommonDB.Databases.Common, "Countries", "countrycode=@p0", P("ZZ")))
        Assert.Equal("Canada", cdb.GetScalar(CommonDB.Databases.Common, "Countries", "countryname", "countrycode=@p0", {P("CA")}))
        ' CreateUniqueId yields a 15-character id for the given table and column.
        Dim id = cdb.CreateUniqueId(CommonDB.Databases.Common, "Users", "user_id")
        Assert.Equal(15, id.Length)
        ' The temp item is deleted straight from RealCommon's TempItems; exactly one row is
        ' removed, and a later read gives an empty value instead of failing.
        Dim g = cdb.UpdateTempItemValue(Guid.Empty, "x", "test", "test")
        Assert.Equal(1, cdb.DeleteRecords(CommonDB.GetDatabase(CommonDB.Databases.RealCommon), "TempItems", "tempitemguid=@p0", {P(g.ToString())}))
        Assert.Equal("", cdb.GetTempItemValue(g))
    End Sub

    <Fact>
    Public Sub ConfigurationSettings_AreReadAndMatchTheKey()
        ' IsMatch accepts one key text and rejects another.
        Dim s = cdb.GetConfigurationSettings()
        Assert.Equal("Landavel-3DES-Key-24char", s.TripleDesKey)
        Assert.Equal("LdvIV-08", s.TripleDesIV)
        Assert.True(s.IsMatch("landavel-example-key"))
        Assert.False(s.IsMatch("another-key"))
    End Sub

    <Fact>
    Public Sub Logs_AreWritten()
        ' A GUID in the location ties each lookup to the rows written in this run.
        Dim where = "DataTests " & Guid.NewGuid().ToString("N")
        ' LogError is shared and writes to the RealCommon ErrorLog table.
        Assert.Equal(Success, CommonDB.LogError("test", "example", "tests", where, "E1", "boom", "", "").Status)
        Assert.Equal("boom", cdb.GetScalar(CommonDB.Databases.RealCommon, "ErrorLog", "message", "location=@p0", {P(where)}))
        cdb.InsertLoginLog("LOGINUSER000001", where)
        Assert.True(cdb.RecordExists(CommonDB.Databases.Common, "LoginLog", "loginsource=@p0", P(where)))
        ' maintenanceId is passed ByRef and receives the new log row's id.
        Dim maintenanceId = 0
        Assert.Equal(Success, cdb.CreateMaintenanceLogEntry(maintenanceId, "start").Status)
        Assert.True(maintenanceId > 0)
        Assert.Equal(Success, cdb.EndMaintenanceLogEntry(maintenanceId, "done").Status)
        ' The text given to EndMaintenanceLogEntry is stored in the enddata column of that row.
        Assert.Equal("done", cdb.GetScalar(CommonDB.Databases.Common, "MaintenanceLog", "enddata", "maintenanceid=@p0", {P(maintenanceId)}))
    End Sub

    <Fact>
    Public Sub TempItems_SaveReadReplaceDelete()
        Dim g = cdb.UpdateTempItemValue(Guid.Empty, "first", "cart", "ann")
        Assert.NotEqual(Guid.Empty, g)
        Assert.Equal("first", cdb.GetTempItemValue(g))
        ' Passing an existing guid replaces that item's value and returns the same guid.
        Assert.Equal(g, cdb.UpdateTempItemValue(g, "second", "cart", "ann"))
        Assert.Equal("second", cdb.GetTempItemValue(g))
        ' Deletion also takes the owner name given when saving.
        Assert.Equal(Success, cdb.DeleteTempItemValue(g, "ann").Status)
        Assert.Equal("", cdb.GetTempItemValue(g))
    End Sub

    <Fact>
    Public Sub ReferenceLists_CountriesStatesAndPipes()
        Dim countries = cdb.GetCountries()
        Assert.Equal("United States", countries.Single(Function(c) c.Abbreviation = "US").Name)
        Assert.True(countries.Single(Function(c) c.Abbreviation = "PR").IsUSTerritory)
        Dim il = cdb.GetStateProvinces().Single(Function(s) s.Abbreviation = "IL")
        Assert.Equal("Illinois", il.Name)
        ' Pipes from the database carry both sizes and schedule-keyed inner diameters; schedule 40
        ' is checked here.
        Dim pipe2 = cdb.GetPipes().Single(Function(x) x.Size = 2.0)
        Assert.Equal(2.375, pipe2.OuterDiameter)
        Assert.Equal(2.067, pipe2.InnerDiameterSchedules(Core.Engineering.Processes.Pipe.Schedules._40), 3)
    End Sub

    <Fact>
    Public Sub SalesTerritories_ComeWithCountsRepsAndCompany()
        ' Page 0 with 10 rows; VirtualCount is the total number of matching territories.
        Dim territories = cdb.GetSalesTerritories(0, 10, "", "")
        Assert.Equal(1, territories.VirtualCount)
        Dim t = territories.Items.Single()
        Assert.Equal("US - IL [60001 to 62999]", t.Description)
        Assert.Equal("Midwest Process Instruments", t.OutsideSalesRepCompany.Name)
        ' The rep is filled from the RepUser rows, not left with its id only.
        Assert.Equal("jsmith@example.com", t.OutsideSalesReps.Single().Info.Email.Value)
        ' The company is found by postal code within a territory range: 60607 lies in 60001 to
        ' 62999, while 10001 matches no range and gives a company with an empty Id rather than
        ' Nothing.
        Assert.Equal("Midwest Process Instruments", cdb.GetOutsideSalesRepCompany("", "60607").Name)
        Assert.Equal("", cdb.GetOutsideSalesRepCompany("", "10001").Id)
    End Sub

    <Fact>
    Public Sub UserAccounts_CreateFindCheckActivateDelete()
        Dim m = NewMember()
        Assert.Equal(m.Id, cdb.GetUserByUserName(m.Username).Id)
        Assert.True(cdb.UsernameExists(m.Username))
        Assert.True(cdb.EmailExists(m.Username & "@example.com"))
        Assert.True(cdb.IsValidPassword(m.Id, "secret"))
        Assert.False(cdb.IsValidPassword(m.Id, "Secret"))
        ' ProcessUser returns an activation code, but the user stays inactive until ActivateUser
        ' is called.
        Dim code = cdb.ProcessUser(m.Id, True, "G100", "test").Entries.Single(Function(e) e.Name = "Output_NewActivationCode").Message
        Assert.True(cdb.IsValidActivationCode(m.Username, code))
        Assert.True(cdb.GetUser(m.Id).IsNotActive)
        Assert.Equal(Success, cdb.ActivateUser(m.Id).Status)
        Assert.False(cdb.GetUser(m.Id).IsNotActive)
        ' The info read back carries its UserId, so it can be saved again.
        Dim info = cdb.GetUserInfo(m.Id)
        info.Phone = "555-0199"
        Assert.Single(cdb.UpdateUserInfo(info, "test").Entries, Function(e) e.Status = Success)
        Assert.Equal("555-0199", cdb.GetUserInfo(m.Id).Phone)
        ' After DeleteUsers, GetUser returns an object with an empty Id, not Nothing.
        Assert.Equal(Success, cdb.DeleteUsers({m.Id}.ToList(), "test").Status)
        Assert.Equal("", cdb.GetUser(m.Id).Id)
        Assert.False(cdb.UsernameExists(m.Username))
    End Sub

    <Fact>
    Public Sub UserAccounts_MistakesGetTheCodesOwnAnswer()
        ' An empty id comes back as an Error result with the message "Null UserId", not an
        ' exception.
        Dim r = cdb.ActivateUser("")
        Dim e = r.Entries.Single()
        Assert.Equal(IActionResultItem.ActionStatus.Error, r.Status)
        Assert.Equal("Null UserId", e.Message)
        Assert.Equal("", cdb.GetUser("NOSUCHUSER00000").Id)
        Assert.False(cdb.IsValidPassword("NOSUCHUSER00000", "secret"))
    End Sub

    <Fact>
    Public Sub Members_WithGroupsProfileAndAddressBook()
        Dim m = NewMember()
        ' GetMember returns the base member type, so it is cast to reach the profile and status.
        Dim got = DirectCast(cdb.GetMember(m.Id), LANDAVELMember)
        ' The middle name "Q" reads back as MiddleInitial.
        Assert.Equal("Q", got.Info.Name.MiddleInitial)
        Assert.Equal("Acme & Sons", got.Profile.CompanyName)
        ' The stored abbreviation "IL" reads back as the full state name.
        Assert.Equal("Illinois", got.Profile.CompanyState)
        Assert.Equal(LANDAVELMember.MemberStatus.Unprocessed, got.Status)
        ' Members are filtered by status; paging arguments of 0, 0 return the whole list.
        Assert.Contains(m.Id, cdb.GetMembers(LANDAVELMember.MemberStatus.Unprocessed, 0, 0, "", "").Items.Select(Function(x) x.Id))

        ' Groups are scoped to the member, so the name checks below also take the member id.
        Dim groupId = cdb.UpdateMemberGroup(New GenericObject With {.Name = "Plant A"}, m.Id).Entries.Single(Function(x) x.Name = "Output_NewGroupId").Message
        Assert.True(cdb.MemberGroupExists("Plant A", m.Id))
        Assert.Equal("Plant A", cdb.GetMemberGroups(m.Id).Single().Name)
        Assert.Equal(Success, cdb.DeleteMemberGroups({groupId}.ToList(), m.Id).Status)
        Assert.False(cdb.MemberGroupExists("Plant A", m.Id))

        got.Profile.CompanyName = "Acme Two"
        Assert.Equal(Success, cdb.UpdateMemberProfile(got.Profile, m.Id).Status)
        Assert.Equal("Acme Two", cdb.GetMemberProfile(m.Id).CompanyName)

        Dim home As New AddressInfo With {.Name = "Home", .Country = "US", .City = "Chicago", .StateProvince = "IL"}
        Dim plant As New AddressInfo With {.Name = "Plant", .Country = "US", .Address = "410 Mill Ave", .City = "Peoria", .StateProvince = "IL", .PostalCode = "61602"}
        cdb.UpdateMemberProfileAddress(home, m.Id, m.Id)
        Assert.Equal(Success, cdb.UpdateMemberProfileAddress(plant, m.Id, m.Id).Status)
        ' Saving fills plant.Id with a 36-character GUID string, which New Guid parses below.
        Assert.Equal(36, plant.Id.Length)
        cdb.AddMemberProfileAddressUse(New Guid(plant.Id), "Quote", m.Id)
        ' The last-used lookup takes the member's address list and a use name, here "Quote".
        Dim last = cdb.GetMemberProfileAddressLastUsed(cdb.GetMemberProfileAddresses(m.Id), "Quote")
        Assert.Equal("Plant", last.Name)
        ' The default indexer joins name, street and "city, state postal" with the given
        ' separator.
        Assert.Equal("Plant|410 Mill Ave|Peoria, IL 61602", CStr(last("|")))
        ' With no city the block still builds, and a foreign country comes last.
        Assert.Equal("Plant|410 Mill Ave|, 10115|Germany", CStr(New AddressInfo With {.Name = "Plant", .Address = "410 Mill Ave", .PostalCode = "10115", .Country = "DE"}("|")))
        ' With no "Invoice" use recorded, the lookup returns the Home address.
        Assert.Equal("Home", cdb.GetMemberProfileAddressLastUsed(cdb.GetMemberProfileAddresses(m.Id), "Invoice").Name)
    End Sub

    <Fact>
    Public Sub MemberActivity_IsLoggedAndListed()
        Dim m = NewMember()
        ' The activity code is passed to the constructor; the member, description and reference
        ' are set afterwards.
        Dim act As New LANDAVELMemberActivity(LANDAVELMemberActivity.MemberActivityCodes.Login) With {.Member = m, .Description = "signed in", .ReferenceId = "R1"}
        Assert.Single(cdb.LogMemberActivity(act).Entries, Function(e) e.Status = Success)
        Dim listed = cdb.GetMemberActivities(m.Id).Single()
        Assert.Equal(LANDAVELMemberActivity.MemberActivityCodes.Login, listed.ActivityCode)
        Assert.Equal("signed in", listed.Description)
        ' Listed activities return with their member filled in, including the username and the
        ' profile.
        Assert.Equal(m.Username, listed.Member.Username)
        Assert.Equal("Acme & Sons", listed.Member.Profile.CompanyName)
        Assert.True(listed.ActivityWhen.HasValue)
        ' Filtering by Registration finds nothing, since only a Login activity was logged.
        Assert.Empty(cdb.GetMemberActivities(m.Id, LANDAVELMemberActivity.MemberActivityCodes.Registration, Nothing, Nothing, "", ""))
        ' Notification activities since an hour ago come as a DataSet, which GetMemberActivities
        ' converts into activity objects.
        Dim ds = cdb.GetMemberActivitiesForNotifications(Date.UtcNow.AddHours(-1))
        Assert.Contains(cdb.GetMemberActivities(ds, ""), Function(a) a.Member.Id = m.Id)
    End Sub

    <Fact>
    Public Sub GrmsCustomers_AreReadThroughOdbc()
        ' Empty filters return all three customers in the DataSet's "Customer" table.
        Dim all = cdb.GetGRMSData_Customers("", "").Tables("Customer")
        Assert.Equal({"100015", "100023", "100049"}, all.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("NUMBER"))).OrderBy(Function(n) n))
        ' These two filter arguments narrow the rows to a single customer.
        Dim one = cdb.GetGRMSData_Customers("s", "refin").Tables("Customer").Rows.Cast(Of DataRow)().Single()
        Assert.Equal("(A) [100015] Acme Refining Co - 100 Refinery Rd, Houston, TX, 77001", one("CUSTOMER_LINE"))
    End Sub

    <Fact>
    Public Sub BusinessObject_JsonRoundTrip()
        Dim bo As New BusinessObject("42", "Widget") With {.UserId = "USER00000000001"}
        ' With the prefix "Owner", keys are named OwnerId and OwnerTypeClass, and the string id
        ' "42" is written as a JSON integer.
        Dim graph = bo.ObjectGraph("Owner")
        Assert.Equal(Newtonsoft.Json.Linq.JTokenType.Integer, graph("OwnerId").Type)
        Assert.Equal("LANDAVEL.Apps.Common.BusinessObject", CStr(graph("OwnerTypeClass")))
        Dim back As New BusinessObject
        ' Reading with the same prefix restores the id as the string "42", along with the name and
        ' the user id.
        back.FillFromObjectGraph(graph, "Owner")
        Assert.Equal({"42", "Widget", "USER00000000001"}, {back.Id, back.Name, back.UserId})
    End Sub

End Class
