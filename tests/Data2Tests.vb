Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Sales
Imports Shenker.Library.Auditing

' CommonDB against MariaDB (db/setup.sh): reference lists, process and thermowell design
' configurations, projects, reports, thermowell quote requests, assemblies, carts and quote requests.
Public Class Data2Tests

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so every test works through its own
    ''' CommonDB object rather than one shared across tests.
    ''' </summary>
    Private ReadOnly db As New CommonDB

    ''' <summary>
    ''' Runs TestAppConfig.Keep before any test body, because each test method gets a fresh instance
    ''' and therefore a fresh call.
    ''' </summary>
    Public Sub New()
        TestAppConfig.Keep()
    End Sub

    ''' <summary>
    ''' Gives a 15-character id: "D2" plus the first 13 hex digits of a new GUID. Per-user lists
    ''' then see only this test's rows, so calls like Items.Single hold even when earlier runs left
    ''' data behind.
    ''' </summary>
    Private Shared Function NewUser() As String
        Return "D2" & Guid.NewGuid.ToString("N").Substring(0, 13)
    End Function

    ''' <summary>
    ''' Returns the Message of the entry with that name, e.g. "Output_NewConfigurationId" holds the
    ''' new row's id as text. Find yields Nothing for an absent name, so a missing key fails here
    ''' with a null reference rather than an assertion.
    ''' </summary>
    Private Shared Function Out(ar As ActionResult, key As String) As String
        Return ar.Entries.Find(Function(e) e.Name = key).Message
    End Function

    ' A liquid line in a 2" schedule 80 pipe, entered as a velocity.
    Private Function SaveProcess(user As String) As String
        ' EnterAsFlow False goes with FluidVelocity 10;
        ' ProcessConfiguration_IsSavedListedReadAndDeleted later expects that velocity back
        ' unchanged.
        Dim pc As New ProcessConfiguration With {.UserId = user, .Name = "Cooling water", .ProcessFluid = ProcessConfiguration.ProcessFluids.Liquid,
            .MaxTemperature = 200, .MaxPressure = 150, .EnterAsFlow = False, .FluidVelocity = 10, .FluidDensity = 62.4, .FluidViscosity = 0.3,
            .Pipe = EngineeringHelper.GetPipe(2.0)}
        ' The schedule is set on the Pipe object that GetPipe returned, after the initializer has
        ' run.
        pc.Pipe.Schedule = Pipe.Schedules._80
        ' Every call inserts a new row and returns its new id, which is how the list test gets
        ' three distinct ids from identical content.
        Return Out(db.UpdateProcessConfiguration(pc, user), "Output_NewConfigurationId")
    End Function

    ' A threaded, tapered 316 SS thermowell on that process, with a matching RTD and one tag.
    Private Function NewDesign(user As String, processId As String) As ThermowellDesignConfiguration
        ' The process is read back from the database by id, so the design refers to the stored
        ' row, whose name "Cooling water" later returns through the design.
        Dim c As New ThermowellDesignConfiguration With {.UserId = user, .Name = "TW-101", .ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes.Tapered,
            .ThermowellMaterial = EngineeringHelper.GetMaterialByName("316 SS"), .InsertionDepth = 4.5, .UnsupportedLength = 4.5,
            .RootDiameter = 0.875, .TipDiameter = 0.625, .TipThickness = 0.25, .BoreSize = 0.26,
            .ProcessConfiguration = db.GetProcessConfiguration(processId)}
        ' The connection, thread and tag objects already exist on a new configuration; their
        ' fields are set in place instead of being replaced.
        c.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Threaded
        c.ProcessConnection.Size = 0.75
        c.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT
        c.TagNumberProfile.TagNumber1.Name = "TT-101"
        Return c
    End Function

    <Fact>
    Public Sub MaterialsAndPipes_ComeFromTheDatabaseThroughTheEngineeringCaches()
        Dim ss316 = EngineeringHelper.GetMaterialByName("316 SS")
        ' Id 4 is also what the design test expects back for this material.
        Assert.Equal(4, ss316.Id)
        ' These tables are keyed lookups: the elastic modulus by temperature, including negative
        ' keys, and the flange pressures by two keys in turn, so (150)(200) yields 235.
        Assert.Equal(28300000, ss316.ElasticModulusTable(70))
        Assert.Equal(30300000, ss316.ElasticModulusTable(-325))
        Assert.Equal(17.3, ss316.MAWSTable(200))
        Assert.Equal(235, ss316.FlangeWorkingPressuresTable(150)(200))
        ' known starts True so the assertion below shows that GetMaterial clears the ByRef flag
        ' for a name it cannot find. It still returns a material carrying that name.
        Dim known As Boolean = True
        Assert.Equal("Unobtainium", EngineeringHelper.GetMaterial(0, "Unobtainium", known).Name)
        Assert.False(known)

        Dim pipe = EngineeringHelper.GetPipe(2.0)
        Assert.Equal(2.375, pipe.OuterDiameter)
        ' The third argument is the precision, so the diameter only has to match to 3 decimal
        ' places.
        Assert.Equal(1.939, pipe.InnerDiameterSchedules(Pipe.Schedules._80), 3)
        ' A size with no stored pipe returns a pipe whose Size is 0, not Nothing.
        Assert.Equal(0, EngineeringHelper.GetPipe(2.1).Size)
    End Sub

    <Fact>
    Public Sub ProcessConfiguration_IsSavedListedReadAndDeleted()
        Dim user = NewUser()
        Dim id = SaveProcess(user)
        Dim back = db.GetProcessConfiguration(id)
        Assert.Equal("Cooling water", back.Name)
        Assert.Equal(ProcessConfiguration.ProcessFluids.Liquid, back.ProcessFluid)
        Assert.Equal(2.375, back.Pipe.OuterDiameter)
        Assert.Equal(10, back.FluidVelocity)
        ' Single also proves that the fresh user owns exactly this one configuration.
        Assert.Equal(id, db.GetProcessConfigurationsByUser(user).Items.Single.Id)

        ' Deletion takes a list of ids and the acting user. Afterwards the user's list is empty
        ' rather than holding a marked row.
        db.DeleteProcessConfigurations(New List(Of String) From {id}, False, user)
        Assert.Empty(db.GetProcessConfigurationsByUser(user).Items)
    End Sub

    <Fact>
    Public Sub Lists_FollowTheSortExpression_ThenPage()
        Dim user = NewUser()
        ' The three saves differ only in id, so sorting by id fixes their order.
        Dim ids = {SaveProcess(user), SaveProcess(user), SaveProcess(user)}
        ' Page 0 with 0 rows returns every row, as the next assertion shows by comparing all three
        ' ids.
        Dim read = Function(sort As String, rows As Integer) db.GetProcessConfigurationsByUser(user, 0, rows, sort, "").Items.Select(Function(c) c.Id).ToList()
        Dim ascending = read("ProcessConfigurationId", 0)
        ' Ids are strings, so the expected order uses ordinal string comparison.
        Assert.Equal(ids.OrderBy(Function(i) i, StringComparer.Ordinal), ascending)
        Assert.Equal(Enumerable.Reverse(ascending), read("ProcessConfigurationId DESC", 0))
        ' The sort is applied before paging: ids a < b < c under DESC with 2 rows give [c, b], not
        ' the first two rows in default order.
        Assert.Equal(Enumerable.Reverse(ascending).Take(2), read("ProcessConfigurationId DESC", 2))
        ' Text that names no column keeps the default order (name, then id).
        Assert.Equal(ascending, read("1; DROP TABLE ProcessConfigurations DESC", 0))
    End Sub

    <Fact>
    Public Sub ThermowellDesign_IsSavedWithSensorTagsAndProcess_AndReadBack()
        Dim user = NewUser()
        ' The design is saved together with a fresh process, and the result's entries carry the
        ' new ids.
        Dim ar = db.UpdateThermowellDesignConfiguration(NewDesign(user, SaveProcess(user)), user)
        Dim id = Out(ar, "Output_NewConfigurationId")

        ' The save carries no sensor dimensions; they are set in the table as another application would.
        Dim common = CommonDB.GetDatabase(CommonDB.Databases.Common)
        ' The update goes through GetSqlStringCommand with a named parameter, bypassing CommonDB's
        ' save methods.
        Dim cmd = common.GetSqlStringCommand("UPDATE MatchingSensorConfigurations SET sensorlength = 9.5, sheathdiameter = 0.25 WHERE thermowellconfigurationid = @p0")
        common.AddInParameter(cmd, "@p0", Data.DbType.String, id)
        common.ExecuteNonQuery(cmd)

        Dim back = db.GetThermowellDesignConfiguration(id)
        Assert.Equal("TW-101", back.Name)
        Assert.Equal(ProcessConnection.ProcessConnectionTypes.Threaded, back.ProcessConnection.Type)
        Assert.Equal(4, back.ThermowellMaterial.Id)
        Assert.Equal("Cooling water", back.ProcessConfiguration.Name)
        ' The design save also creates a matching sensor configuration and reports its id in a
        ' second output entry.
        Assert.Equal(Out(ar, "Output_NewMSConfigurationId"), back.MatchingSensorConfiguration.Id)
        ' Length and Diameter come back from the sensorlength and sheathdiameter columns written
        ' above.
        Assert.Equal(9.5, back.MatchingSensorConfiguration.Length)
        Assert.Equal(0.25, back.MatchingSensorConfiguration.Diameter)
        Assert.Equal("TT-101", back.TagNumberProfile.TagNumber1.Name)
        ' The tag profile is also readable directly by design id, without loading the whole
        ' design.
        Assert.Equal("TT-101", db.GetAssemblyTagNumberProfile(id).TagNumber1.Name)
        Assert.Equal(id, db.GetThermowellDesignConfigurationsByUser(user, False).Items.Single.Id)
    End Sub

    <Fact>
    Public Sub DesignReports_AreComputedFromStoredDesigns()
        Dim user = NewUser()
        Dim id = Out(db.UpdateThermowellDesignConfiguration(NewDesign(user, SaveProcess(user)), user), "Output_NewConfigurationId")

        ' Reports are looked up by a list of design ids; an empty list gives an empty result
        ' rather than an error.
        Dim report = db.GetThermowellDesignReports(New List(Of String) From {id}, True, False).Single
        Assert.Equal(id, report.ThermowellConfiguration.Id)
        Assert.True(report.RatingCalculable)
        Assert.True(report.NaturalFrequency > 0)
        Assert.Empty(db.GetThermowellDesignReports(New List(Of String), True, False))
    End Sub

    <Fact>
    Public Sub Project_WithAConfiguration_IsSavedAndReadWithItsReports()
        Dim user = NewUser()
        Dim project As New ThermowellDesignProject With {.UserId = user, .Name = "Unit 4 revamp"}
        Dim projectId = Out(db.UpdateThermowellDesignProject(project, user), "Output_NewProjectId")
        Dim design = NewDesign(user, SaveProcess(user))
        ' The project link is set through design.Project.Id before the project-specific save.
        design.Project.Id = projectId
        Dim ar = db.UpdateThermowellDesignProjectConfiguration(design, user)
        Assert.Equal(IActionResultItem.ActionStatus.Success, ar.Status)

        Dim back = db.GetThermowellDesignProject(projectId, True)
        Assert.Equal("Unit 4 revamp", back.Name)
        ' The design uses a threaded connection, so its report appears under ThreadedReports.
        Assert.Equal(Out(ar, "Output_NewConfigurationId"), back.ThreadedReports.Single.ThermowellConfiguration.Id)
        ' Existence is checked by project name together with the user; the method name is used as
        ' it stands.
        Assert.True(db.ThemowellDesignProjectExists("Unit 4 revamp", user))
        Assert.False(db.ThemowellDesignProjectExists("Unit 5", user))
    End Sub

    <Fact>
    Public Sub ThermowellQuoteRequest_IsSavedReadWithItsDesignAndDeleted()
        Dim user = NewUser()
        Dim designId = Out(db.UpdateThermowellDesignConfiguration(NewDesign(user, SaveProcess(user)), user), "Output_NewConfigurationId")
        ' Configuration is the stored design read back, so the request refers to the saved row.
        Dim qr As New ThermowellDesignQuoteRequest With {.UserId = user, .Quantity = 3, .CompanyName = "Acme Refining Co",
            .Status = LANDAVELQuoteRequest.RequestStatus.QuoteSent, .Configuration = db.GetThermowellDesignConfiguration(designId)}
        Dim id = Out(db.UpdateThermowellDesignQuoteRequest(qr, user), "Output_NewQuoteRequestId")

        Dim back = db.GetThermowellDesignQuoteRequest(id)
        Assert.Equal(3, back.Quantity)
        Assert.Equal("Acme Refining Co", back.CompanyName)
        Assert.Equal(LANDAVELQuoteRequest.RequestStatus.QuoteSent, back.Status)
        Assert.Equal(designId, back.Configuration.Id)
        Assert.Equal("TW-101", back.Configuration.Name)
        Assert.Equal(id, db.GetThermowellDesignQuoteRequests(user).Items.Single.Id)

        db.DeleteQuoteRequests(New List(Of String) From {id}, True, user)
        ' Once deleted, the request reads back as Nothing.
        Assert.Null(db.GetThermowellDesignQuoteRequest(id))
    End Sub

    <Fact>
    Public Sub Assembly_WithItems_IsSavedAndReadBackAsTheStoredItemTypes()
        Dim user = NewUser()
        Dim a As New Assembly With {.Name = "RTD assembly", .UserId = user, .AssemblyType = Assembly.AssemblyTypes.SENSOR}
        ' An empty Entries list means success, and the save fills a.Id, which the item then uses.
        Assert.Empty(db.UpdateAssembly(a, "test", False, user).Entries)
        Dim item As AssemblyItem = New StandardSensor With {.AssemblyId = a.Id, .Name = "Sensor 1"}
        ' Saving the item assigns it a positive id.
        Assert.Empty(db.UpdateAssemblyItem(item, False, user).Entries)
        Assert.True(item.Id > 0)

        Dim back = db.GetAssembly(a.Id, 0, True)
        Assert.Equal("RTD assembly", back.Name)
        Assert.Equal(Assembly.AssemblyTypes.SENSOR, back.AssemblyType)
        ' Items come back as the subclass they were stored as, not as the AssemblyItem base type.
        Dim backItem = Assert.IsType(Of StandardSensor)(back.Items.Single)
        Assert.Equal(item.Id, backItem.Id)
        Assert.Equal(a.Id, backItem.AssemblyId)
    End Sub

    <Fact>
    Public Sub CartAndQuoteRequest_KeepTheirDatabaseIdsAcrossSaves()
        Dim user = NewUser()
        Dim a As New Assembly With {.Name = "Well", .UserId = user, .AssemblyType = Assembly.AssemblyTypes.SENSOR}
        db.UpdateAssembly(a, "test", False, user)
        Dim item As AssemblyItem = New StandardSensor With {.AssemblyId = a.Id}
        db.UpdateAssemblyItem(item, False, user)

        Dim cart As New QuoteRequestCart With {.UserId = user}
        ' A cart assembly is keyed by assembly id, and each cart item by both its item id and its
        ' assembly id.
        Dim cartAssembly As New QuoteRequestCartAssembly(a.Id)
        cartAssembly.UpdateItem(New QuoteRequestCartItem(item.Id, a.Id) With {.Quantity = 4})
        cart.Assemblies.Add(cartAssembly)
        ' The save sets cart.Id, and reading the user's cart back must give that same id.
        Assert.Empty(db.UpdateQuoteRequestCart(cart, user).Entries)
        Dim cartBack = db.GetQuoteRequestCart(user, True)
        Assert.Equal(cart.Id, cartBack.Id)
        ' The cart's default indexer reports whether it holds an assembly with that id.
        Assert.True(cartBack(a.Id))
        Assert.False(cartBack(a.Id + 1))
        Dim itemBack = cartBack.Assemblies.Single.Items.Single
        Assert.Equal(4, itemBack.Quantity)
        Assert.IsType(Of StandardSensor)(itemBack.AssemblyItem)

        ' GetQuoteRequestItems turns the cart's items into quote request items and carries the
        ' quantity of 4.
        Dim qr As New QuoteRequest With {.UserId = user, .Items = cartBack.GetQuoteRequestItems}
        qr.Contact.FirstName = "Pat"
        db.UpdateQuoteRequest(qr, user)
        Dim accessError As Boolean
        ' The id is passed as an Integer, and accessError is filled ByRef.
        Dim qrBack = db.GetQuoteRequest(CInt(qr.Id), user, accessError)
        Assert.Equal(qr.Id, qrBack.Id)
        Assert.False(accessError)
        Assert.Equal(4, qrBack.Items.Single.Quantity)
        ' A fractional quantity comes back unchanged from JSON.
        Dim itemCopy As New QuoteRequestItem
        ' FillFromObjectGraph reads the JSON that ObjectGraph produced.
        itemCopy.FillFromObjectGraph(New QuoteRequestItem With {.Quantity = 2.5}.ObjectGraph)
        Assert.Equal(2.5, itemCopy.Quantity)
        qrBack.Status = QuoteRequest.RequestStatus.Closed
        ' Saving a request that was read back updates its row, so qrBack keeps the same id.
        db.UpdateQuoteRequest(qrBack, user)
        Assert.Equal(qr.Id, qrBack.Id)
        Assert.NotEqual(QuoteRequest.RequestStatus.Submitted, db.GetQuoteRequest(CInt(qr.Id), user, accessError).Status)
        ' A different user reading the request sets accessError to True.
        db.GetQuoteRequest(CInt(qr.Id), NewUser(), accessError)
        Assert.True(accessError)
    End Sub

End Class
