Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

''' <summary>The drawing jobs: the assembly drawing PDF, item pictures and thumbnails, the
''' specification tables, the older sheet in AppHelper and the drawing records' JSON.</summary>
Public Class DrawingTests
    Implements IClassFixture(Of ExampleSite)

    Private ReadOnly _site As ExampleSite

    Public Sub New(site As ExampleSite)
        TestAppConfig.Keep()
        _site = site
    End Sub

    Private Shared Function NewThermowell(tags As Integer) As Thermowell
        Dim tw As New Thermowell()
        tw.ThermowellType = Thermowell.ThermowellTypes.Threaded
        tw.ProcessConnectionSize = 0.75
        tw.ShankStyle = Thermowell.ShankStyles.Tapered
        tw.StemLength = 7.5
        tw.Thread.ThreadType = Assemblies.Thermowells.ThreadProperties.ThreadTypes.NPT
        For i = 1 To tags
            tw.TaggingProperties.TagNumbers.Add("TW-" & (100 + i))
        Next
        If tags > 0 Then tw.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Well_StampedOnWell
        Return tw
    End Function

    Private Shared Function NewSensor(tags As Integer) As StandardSensor
        Dim s As New StandardSensor()
        s.SensorType = ISensor.SensorTypes.Thermocouple
        s.Thermocouple.ThermocoupleType = TCType.Types.K
        s.Thermocouple.OutsideDiameter = 0.25
        s.Thermocouple.Length = 12
        s.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded
        s.AttachingDevice.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
        s.AttachingDevice.ThreadType = AttachingDeviceProperties.ThreadTypes._Double
        s.AttachingDevice.ProcessNPTSize = 0.5
        s.ColdEndTermination.ColdEndType = ColdEndTermination.ColdEndTypes.Head
        s.ColdEndTermination.Head = ColdEndTermination.Heads.ScrewCover_Aluminum
        For i = 1 To tags
            s.TaggingProperties.TagNumbers.Add("TE-" & (100 + i))
        Next
        Return s
    End Function

    Private Shared Function NewTube() As ProtectionTube
        Dim pt As New ProtectionTube()
        pt.Type = ProtectionTube.ProtectionTubeTypes.Metal
        pt.Metal.ProcessConnectionType = MetalProtectionTubeProperties.ProcessConnectionTypes.Fixed_Bushing_SS
        pt.Metal.StemLength = 24
        pt.IncludeCapAndChain = True
        Return pt
    End Function

    ''' <summary>The drawing as the caller posts it: an AssemblyDrawing's JSON.</summary>
    Private Shared Function DrawingJson(ParamArray items As IAssemblyItem()) As String
        Dim asm As New Assembly(5, "A-5")
        asm.Items = items.ToList()
        asm.AssemblyType = Assembly.GetAssemblyTypeByItems(asm.Items)
        Dim dwg As New AssemblyDrawing(7) With {.Assembly = asm, .DrawingNumberString = "DWG-0007", .RevisionNumber = 2}
        dwg.Info.CompanyName = "Sample Co"
        dwg.Info.Initials = "AB"
        Return dwg.ObjectGraph.ToString()
    End Function

    Private Shared Function ToBitmap(data As Byte()) As Bitmap
        Return New Bitmap(New MemoryStream(data))
    End Function

    ' Pixels drawn (not transparent, not white) in a region, sampled every 4 pixels.
    Private Shared Function Inked(img As Bitmap, area As Rectangle) As Integer
        Dim n = 0
        For y = area.Top To area.Bottom - 1 Step 4
            For x = area.Left To area.Right - 1 Step 4
                Dim c = img.GetPixel(x, y)
                If c.A > 0 AndAlso (c.R < 200 OrElse c.G < 200 OrElse c.B < 200) Then n += 1
            Next
        Next
        Return n
    End Function

    Private Function GetPdf(json As String) As PdfDocument
        Dim answer = _site.PostDrawing("get=pdf", json)
        Assert.True(answer.Item1 = 200, Encoding.UTF8.GetString(answer.Item3))
        Assert.Equal("application/pdf", answer.Item2)
        Return PdfReader.Open(New MemoryStream(answer.Item3), PdfDocumentOpenMode.Import)
    End Function

    <Fact>
    Public Sub Pdf_OneLetterPagePerTagTablePage_WithTheDrawingRasterOnEach()
        Dim pdf = GetPdf(DrawingJson(NewThermowell(3), NewSensor(2)))
        Assert.Equal("LANDAVEL Drawing (5)", pdf.Info.Title)
        Assert.Equal("Example User", pdf.Info.Author)
        Assert.Equal(1, pdf.PageCount)

        ' Page 1 holds one column of tag rows (labels included) as tall as the blank area above the
        ' tables (24 rows with this title block and these tables); later pages hold 6 such
        ' columns. So 42 rows (2 labels, 40 tags) take two pages.
        pdf = GetPdf(DrawingJson(NewThermowell(38), NewSensor(2)))
        Assert.Equal(2, pdf.PageCount)
        For Each page As PdfPage In pdf.Pages
            Assert.Equal(792, page.Width.Point, 1)
            Assert.Equal(612, page.Height.Point, 1)
            ' Each page is one raster of 11 x 8.5 in at 300 px/in (template, tables, pictures).
            Dim xobjects = page.Resources.Elements.GetDictionary("/XObject")
            Dim images = xobjects.Elements.Values.Select(Function(v) CType(CType(v, PdfSharp.Pdf.Advanced.PdfReference).Value, PdfDictionary)).
                Where(Function(d) d.Elements.GetName("/Subtype") = "/Image").ToList()
            Assert.Equal(1, images.Count)
            Assert.Equal(3300, images(0).Elements.GetInteger("/Width"))
            Assert.Equal(2550, images(0).Elements.GetInteger("/Height"))
        Next
    End Sub

    <Fact>
    Public Sub TagTables_OneColumnOnPageOne_ThenSixColumnsAPage_WiderForLongTags()
        Dim asm As New Assembly(1, "T")
        asm.Items = New List(Of IAssemblyItem) From {NewThermowell(118)}
        Dim area As New Rectangle(0, 0, 1800, 1000)
        Dim columnWidth As Integer
        ' Rows of 46 px under a 58 px header give 19 rows a column. A label and 118 tags: 19 rows
        ' on page 1, 100 on page 2 (of 6 x 19); columns of 1800 / 6, 26 characters each.
        Assert.Equal(2, DrawingHelper.GetImage_Assembly_TagNumbers(1, asm, area, columnWidth).Count)
        Assert.Equal(300, columnWidth)
        ' A 30-character tag widens the columns to 30 x 12 px, so 5 fit a page: 19 + 95 + 5.
        asm.Items(0).TaggingProperties.TagNumbers(5) = New String("X"c, 30)
        Assert.Equal(3, DrawingHelper.GetImage_Assembly_TagNumbers(1, asm, area, columnWidth).Count)
        Assert.Equal(360, columnWidth)
    End Sub

    <Fact>
    Public Sub ItemPictures_AndThumbnails()
        Dim wellJson = DrawingJson(NewThermowell(1), NewSensor(1))
        Dim tubeJson = DrawingJson(NewTube(), NewSensor(0))

        ' Thermowell at scale 1: the 2400 x 300 well template (its markup is left out of the width).
        Dim answer = _site.PostDrawing("get=item&item=0", wellJson)
        Assert.True(answer.Item1 = 200, Encoding.UTF8.GetString(answer.Item3))
        Assert.Equal("image/png", answer.Item2)
        Dim well = ToBitmap(answer.Item3)
        Assert.Equal(New Size(2400, 300), well.Size)
        ' Half scale halves every part.
        Assert.Equal(New Size(1200, 150), ToBitmap(_site.PostDrawing("get=item&item=0&scale=0.5", wellJson).Item3).Size)

        ' Sensor: head, fitting, stem and tip left to right (blank templates), the L dimension above.
        Dim sensor = ToBitmap(_site.PostDrawing("get=item&item=1", wellJson).Item3)
        Assert.True(sensor.Width > 1500 AndAlso sensor.Height >= 440, sensor.Size.ToString())

        ' Protection tube: the 300 px cap, then the 2400 px tube drawn back over it by the well
        ' padding (450) and 90% of the 1/2" thread overlap (105).
        Assert.Equal(New Size(2145, 300), ToBitmap(_site.PostDrawing("get=item&item=0", tubeJson).Item3).Size)
        ' At half scale the overlap is scaled once: 1200 + 150 - (225 + 53).
        Assert.Equal(New Size(1072, 150), ToBitmap(_site.PostDrawing("get=item&item=0&scale=0.5", tubeJson).Item3).Size)

        ' Thumbnail: quarter scale, turned upright, 30 px padding, shrunk to the height asked for.
        answer = _site.PostDrawing("get=thumbnail&item=0&height=100", wellJson)
        Assert.Equal("image/jpeg", answer.Item2)
        Dim thumb = ToBitmap(answer.Item3)
        Assert.Equal(100, thumb.Height)
        Assert.True(thumb.Width < thumb.Height)
        ' Never enlarged: the quarter-scale well (600 + 30 long) stays as it is under a larger limit.
        Assert.Equal(New Size(75, 630), ToBitmap(_site.PostDrawing("get=thumbnail&item=0&height=1000", wellJson).Item3).Size)
    End Sub

    <Fact>
    Public Sub SpecificationTables_FillTheWidth_AndGrowWithTheOptionalRows()
        Dim ds As New DisplaySettings()
        Dim plain = DrawingHelper.GetImage_Thermowell_Inset(1, 1900, NewThermowell(0), ds)
        Dim tagged = DrawingHelper.GetImage_Thermowell_Inset(1, 1900, NewThermowell(2), ds)
        Assert.Equal(1900, plain.Width)
        Assert.True(tagged.Height > plain.Height, "the tagging row")
        Assert.True(Inked(CType(plain, Bitmap), New Rectangle(0, 0, plain.Width, plain.Height)) > 100)
        ' Every padding and font scales together (each rounded to whole pixels).
        Dim half = DrawingHelper.GetImage_Thermowell_Inset(0.5, 950, NewThermowell(0), ds)
        Assert.InRange(half.Height, CInt(plain.Height * 0.45), CInt(plain.Height * 0.55))

        Dim sensor = DrawingHelper.GetImage_Sensor_StandardSensor_Inset(1, 1900, NewSensor(0), ds)
        Assert.Equal(1900, sensor.Width)
        Assert.True(Inked(CType(sensor, Bitmap), New Rectangle(0, 0, sensor.Width, sensor.Height)) > 100)
        Dim tube = DrawingHelper.GetImage_ProtectionTube_Inset(1, 1900, NewTube(), ds)
        Assert.Equal(1900, tube.Width)
        ' Only metal and ceramic tubes have a table.
        Assert.Equal("Protection Tube Type Unknown", Assert.Throws(Of Exception)(Function() DrawingHelper.GetImage_ProtectionTube_Inset(1, 1900, New ProtectionTube(), ds)).Message)
    End Sub

    <Fact>
    Public Sub LegacySheet_OfASavedThermowellConfigurationAndItsSensor()
        Dim tw As New Core.Engineering.Thermowells.ThermowellDesignConfiguration() With {.Name = "Sheet test", .UserId = "drawings-test"}
        tw.ProcessConnection.Type = Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes.Threaded
        tw.Thread.ThreadType = Core.Engineering.Thermowells.ThreadProperties.ThreadTypes.NPT
        tw.ShankStyle = Core.Engineering.Thermowells.ThermowellDesignConfiguration.ShankStyleTypes.Tapered
        tw.IncludePlugAndChain = True
        Dim probe = tw.MatchingSensorConfiguration
        probe.ProbeType = TCType.GetTypeObject(TCType.Types.K)
        probe.AttachingDeviceType = Core.Engineering.Probes.ProbeConfiguration.AttachingDeviceTypes.Spring_Std
        probe.ColdEndTermination.Type = Core.Engineering.Probes.ColdEndTermination.Types.ScrewCoverHead_Alum
        Dim saved = New CommonDB().UpdateThermowellDesignConfiguration(tw, True, "drawings-test")
        Dim id = saved.Entries.Single(Function(e) e.Name = "Output_NewConfigurationId").Message

        Dim answer = _site.PostDrawing("get=sheet&configuration=" & id, Nothing)
        Assert.True(answer.Item1 = 200, Encoding.UTF8.GetString(answer.Item3))
        Dim sheet = ToBitmap(answer.Item3)
        Assert.Equal(New Size(2200, 1700), sheet.Size)
        ' Info boxes bottom left, drawing number top right (the sensor and well templates are blank placeholders).
        Assert.True(Inked(sheet, New Rectangle(25, 1500, 1000, 175)) > 100, "drawing info box")
        Assert.True(Inked(sheet, New Rectangle(1900, 25, 275, 80)) > 20, "drawing number box")
    End Sub

    <Fact>
    Public Sub DrawingRecords_RoundTripThroughJson_WithAKeyPrefix()
        Dim dwg As New EngineeringDrawing() With {.Id = 42, .Pages = 3, .DrawingDate = New Date(2024, 5, 6), .DrawingNumberString = "D-42", .RevisionNumber = 4}
        dwg.Info.Initials = "AB"
        dwg.Info.CompanyName = "Sample Co"
        dwg.Info.ReferenceData = "PO 1"
        dwg.Info.ProjectName = "Plant 9"
        Dim back As New EngineeringDrawing()
        back.FillFromObjectGraph(dwg.ObjectGraph("Dwg"), "Dwg")
        Assert.Equal(42, back.Id)
        Assert.Equal(3, back.Pages)
        Assert.Equal(New Date(2024, 5, 6), back.DrawingDate.Value)
        Assert.Equal("D-42", back.DrawingNumberString)
        Assert.Equal(4, back.RevisionNumber)
        Assert.Equal({"AB", "Sample Co", "PO 1", "Plant 9"}, {back.Info.Initials, back.Info.CompanyName, back.Info.ReferenceData, back.Info.ProjectName})

        ' Missing keys: one page, revision 0, empty info.
        Dim empty As New EngineeringDrawing()
        empty.FillFromObjectGraph(New Newtonsoft.Json.Linq.JObject())
        Assert.Equal(1, empty.Pages)
        Assert.Equal(0, empty.RevisionNumber)
        Assert.True(String.IsNullOrEmpty(empty.Info.CompanyName))

        Dim ds As New DisplaySettings() With {.DimensionUnits = EngineeringUtil.UnitStandards.Metric}
        Dim dsBack As New DisplaySettings()
        dsBack.FillFromObjectGraph(ds.ObjectGraph("Report"), "Report")
        Assert.Equal(EngineeringUtil.UnitStandards.Metric, dsBack.DimensionUnits)
        Assert.Equal(EngineeringUtil.UnitStandards.English, dsBack.EnvironmentUnits)
        ' Read under another prefix, the keys are not found and English stays.
        dsBack.FillFromObjectGraph(ds.ObjectGraph("Report"))
        Assert.Equal(EngineeringUtil.UnitStandards.English, dsBack.DimensionUnits)
    End Sub

End Class
