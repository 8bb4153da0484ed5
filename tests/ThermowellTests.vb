' Thermowell rating (ASME PTC 19.3 TW style), its searches and exports, the catalog part number,
' water/steam properties and the unit helpers. Expected figures are worked from the PTC 19.3 TW
' formulas (natural frequency fa·Hf·Has·Haf·Hc, Strouhal wake frequency, Sa = (E/Eref)·Sf, von Mises
' against 1.5·S, shank/tip pressure rating) and from IAPWS-IF97, not read back from the code.
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports Shenker.Library.Utilities
Imports Types = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes
Imports Shank = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellDesignConfiguration.ShankStyleTypes
Imports Status = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellRatingProfileElement.StatusTypes

Public Class ThermowellTests

    ' 316 stainless: density 0.289 lb/in³, fatigue class B; E by °F (psi, ASME II-D TM-1) with the
    ' 28.3e6 psi reference of the austenitic fatigue curve; allowable stress S by °F (ksi, II-D 1A);
    ' class 150 flange working pressure by °F (psig, B16.5 group 2.2).
    Private Shared Function Ss316() As Material
        Dim m As New Material("316 SS") With {.Density = 0.289D, .Classification = Material.ClassificactionTypes.B, .ElasticModulus_Reference = 28300000.0, .LANDAVELCatalogSymbol = "6"}
        Dim e() As Double = {28.3, 27.6, 27.0, 26.5, 25.8, 25.3, 24.8, 24.1}
        For i = 0 To 7
            m.ElasticModulusTable.Add(If(i = 0, 70, 100 * (i + 1)), e(i) * 1000000.0)
        Next
        Dim s() As Double = {20.0, 20.0, 17.3, 15.6, 14.3, 13.3, 12.6, 12.3, 12.1}
        For i = 0 To 8
            m.MAWSTable.Add(If(i = 0, -20, 100 * i), s(i))
        Next
        m.FlangeWorkingPressuresTable.Add(150, New SortedDictionary(Of Double, Double) From {{-20, 275}, {100, 275}, {200, 235}, {300, 215}})
        Return m
    End Function

    Private Shared Function Well(type As Types, shankStyle As Shank, u As Double, a As Double, b As Double) As ThermowellDesignConfiguration
        Dim cfg As New ThermowellDesignConfiguration("TW-1", "Well 1")
        cfg.ProcessConnection.Type = type : cfg.ProcessConnection.Size = 1
        cfg.ShankStyle = shankStyle : cfg.ThermowellMaterial = Ss316()
        cfg.BoreSize = 0.26 : cfg.InsertionDepth = u : cfg.RootDiameter = a : cfg.TipDiameter = b : cfg.TipThickness = 0.25
        Return cfg
    End Function

    ' Water at 100 °F, 100 psig (ρ 62 lb/ft³, μ 1.43e-5 lbf·s/ft² = 0.685 cP); velocity in ft/s.
    Private Shared Function WaterEnglish(velocity As Double, Optional pressure As Double = 100) As ProcessConfiguration
        Return New ProcessConfiguration("PC-1", "Water") With {.UnitStandard = UnitStandards.English, .MaxTemperature = 100, .MaxPressure = pressure, .FluidVelocity = velocity, .FluidDensity = 62, .FluidViscosity = 0.0000143}
    End Function

    ' The same water in Metric units (°C, MPa gauge, m/s, kg/m³, cP).
    Private Shared Function WaterMetric(velocityFtS As Double) As ProcessConfiguration
        Return New ProcessConfiguration("PC-2", "Water") With {.UnitStandard = UnitStandards.Metric, .MaxTemperature = (100 - 32) / 1.8, .MaxPressure = 100 * 0.00689475,
            .FluidVelocity = velocityFtS / 3.2808399, .FluidDensity = 62 * 16.018463374, .FluidViscosity = 0.0000143 * 47880.259}
    End Function

    Private Shared Sub Near(expected As Double, actual As Double, Optional relative As Double = 0.002)
        Assert.InRange(actual, expected - Math.Abs(expected) * relative, expected + Math.Abs(expected) * relative)
    End Sub

    Private Shared Function Line(text As String, label As String) As String
        Return text.Split({TextUtil.RenderNewLine()}, StringSplitOptions.None).First(Function(l) l.StartsWith(label))
    End Function

    <Fact>
    Public Sub RatesThermowellDesign_InEnglishAndMetricUnits()
        ' 1" NPT tapered well, U = L = 4.5", Q = 7/8", B = 5/8", d = 0.26", t = 1/4", water at 10 ft/s.
        ' Re = 7.02e4, St = 0.188, fs = St·V/B = 36.09 Hz; fa = (1.875²/2π)√(EI/m)/L² with I, m at
        ' Da = (A + B)/2 = 3/4" = 1063.3 Hz; Hf 1.3237, Has 0.97695, Haf 0.93792, Hc = 1 − 0.9·A/L =
        ' 0.825 → fnc = 1064.0 Hz, in-line limit 0.4·fnc = 425.6 Hz. Sa = (28.138e6/28.3e6)·5400 =
        ' 5369.2 psi; oscillating root stress 2.3·√(SL²+SD²) = 170.1 psi; von Mises 104.3 psi <
        ' 1.5·20 ksi; shank rating 7252.9 psi.
        ' The material comes from the database through EngineeringHelper, as the site takes it.
        TestAppConfig.Keep()
        Dim cfg = Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625)
        cfg.ThermowellMaterial = EngineeringHelper.GetMaterialByName("316 SS")
        Dim r As New ThermowellDesignReport(cfg, WaterEnglish(10))
        Assert.True(r.RatingCalculable)
        Near(36.089, r.WakeFrequency)
        Near(1064.0, r.InstalledNaturalFrequency)
        Near(425.59, r.ControllingFrequencyLimit)
        Dim p = r.ThermowellRatingProfile.ProfileElements
        Near(170.13, p("Oscillating Stress").Value) : Near(5369.18, p("Oscillating Stress").Limit)
        Assert.EndsWith(" psi", p("Oscillating Stress").ValueString)
        Near(104.31, p("Steady-State Stress").Value) : Near(30000, p("Steady-State Stress").Limit)
        Near(7252.92, p("Pressure").Limit) : Near(100, p("Pressure").Value)
        Assert.True({"Oscillating Stress", "Steady-State Stress", "Pressure", "Frequency", "Dimensional Limit"}.All(Function(k) p(k).Status = Status.Pass))
        Assert.Equal(Status.Pass, r.OverallStatus)
        Assert.False(r.HasWarnings)
        Dim details = r.GetDetails(UnitStandards.English)
        Assert.Equal("Modulus Ref: 28300000 psi", Line(details, "Modulus Ref:"))
        Near(36.089, Double.Parse(Line(details, "Wake Frequency:").Split(" "c)(2)))

        ' The same well and water entered in Metric: the profile reports MPa (psi × 0.00689475).
        Dim m As New ThermowellDesignReport(Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625), WaterMetric(10))
        Dim pm = m.ThermowellRatingProfile.ProfileElements
        Near(1.17299, pm("Oscillating Stress").Value) : Near(37.0192, pm("Oscillating Stress").Limit)
        Assert.EndsWith(" MPa", pm("Oscillating Stress").LimitString)
        Near(206.843, pm("Steady-State Stress").Limit) : Near(50.007, pm("Pressure").Limit)
        Assert.Equal(Status.Pass, m.OverallStatus)
        Dim metricDetails = m.GetDetails(UnitStandards.Metric)
        Assert.EndsWith(" MPa", Line(metricDetails, "Modulus Ref:"))
        Near(195121.4, Double.Parse(Line(metricDetails, "Modulus Ref:").Split(" "c)(2)))
        Near(1.17299, Double.Parse(Line(metricDetails, "Peak Combined Oscillating Stress (Root):").Split(" "c)(5)))

        ' A 24" straight 3/4" well in water at 30 ft/s: fnc ≈ 33 Hz against fs ≈ 95 Hz, oscillating
        ' stress ≈ 10,100 psi > Sa and von Mises ≈ 44,600 psi > 30,000 psi.
        Dim f As New ThermowellDesignReport(Well(Types.Threaded, Shank.Straight, 24, 0.75, 0.75), WaterEnglish(30))
        Assert.Equal(Status.Fail, f.OverallStatus)
        Assert.True(f.DoesNotPass And f.HasWarnings)
        Assert.Equal("This configuration failed the following rating profile(s): Oscillating Stress, Steady-State Stress, Frequency", f.WarningsString)
        Assert.Equal(Status.Pass, f.ThermowellRatingProfile.ProfileElements("Pressure").Status)
    End Sub

    <Fact>
    Public Sub RatingRules_IncompleteProcessFlowEntryStepTipFlangeLimitAndModulusReference()
        ' A process with no Id cannot be rated: every process check is Unknown, and so is the whole.
        Dim noProcess = WaterEnglish(10) : noProcess.Id = String.Empty
        Dim r As New ThermowellDesignReport(Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625), noProcess)
        Assert.False(r.RatingCalculable)
        Assert.Equal(Status.Unknown, r.OverallStatus)
        Assert.Contains("Incomplete", r.OverallStatusString)
        Assert.Equal("Unknown", r.GetJSON()("Status").ToString())

        ' Entered as flow: 52,011.9 lb/h of 62 lb/ft³ water through a 2" sch 40 bore (2.067") is
        ' 10 ft/s, so the well sees the same fs = 36.09 Hz.
        Dim byFlow = WaterEnglish(0) : byFlow.EnterAsFlow = True : byFlow.FlowRate = 52011.9
        byFlow.Pipe.OuterDiameter = 2.375 : byFlow.Pipe.WallThickness = 0.154
        Near(36.089, New ThermowellDesignReport(Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625), byFlow).WakeFrequency)

        ' Step shank: a 7/8" tip given as 0.8750001 still takes the 7/8" correlation column and the
        ' B/A ≥ 0.583 limit (7/8 ÷ 1.6 = 0.547 fails).
        Dim stepWell = Well(Types.Weld_In, Shank._Step, 10, 1.6, 0.875) : stepWell.StepLength = 2.5
        Dim exact As New ThermowellDesignReport(stepWell, WaterEnglish(10))
        Dim nearWell = Well(Types.Weld_In, Shank._Step, 10, 1.6, 0.8750001) : nearWell.StepLength = 2.5
        Dim closeTip As New ThermowellDesignReport(nearWell, WaterEnglish(10))
        Assert.True(exact.InstalledNaturalFrequency > 0)
        Near(exact.InstalledNaturalFrequency, closeTip.InstalledNaturalFrequency, 0.0001)
        Assert.Equal(Status.Fail, closeTip.DimensionalLimitStatus)

        ' A well turned into a step shank after its report was built still rates.
        Dim later = Well(Types.Weld_In, Shank.Tapered, 10, 1.0, 0.875)
        Dim laterReport As New ThermowellDesignReport(later, WaterEnglish(10))
        later.ShankStyle = Shank._Step : later.StepLength = 2.5
        Assert.True(laterReport.InstalledNaturalFrequency > 0)

        ' Class 150 flange in 316 at 100 °F is rated 275 psig and is the lowest part: 275 psig
        ' passes (≤), 300 psig fails, and the notes agree on a fresh report.
        Dim flanged = Well(Types.Flanged, Shank.Tapered, 4.5, 0.875, 0.625)
        flanged.Flange.Rating = FlangeProperties.FlangeRating._150 : flanged.Flange.Material = Ss316()
        Dim atRating As New ThermowellDesignReport(flanged, WaterEnglish(10, 275))
        Assert.Empty(atRating.PressureLimitStatusNotes)
        Assert.Equal(Status.Pass, atRating.PressureLimitStatus)
        Near(275, atRating.ThermowellRatingProfile.ProfileElements("Pressure").Limit, 0.000001)
        Dim over As New ThermowellDesignReport(flanged, WaterEnglish(10, 300))
        Assert.Equal("Process Pressure (300 psi) is greater than the pressure rating of the configured thermowell (275 psi).", Assert.Single(over.PressureLimitStatusNotes))
        Assert.Equal(Status.Fail, over.OverallStatus)

        ' Without a reference modulus the fatigue limit is not scaled: Sa = Sf = 5400 psi.
        Dim noRef = Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625) : noRef.ThermowellMaterial.ElasticModulus_Reference = 0
        Assert.Equal(5400, New ThermowellDesignReport(noRef, WaterEnglish(10)).AllowableStress.First)
    End Sub

    <Fact>
    Public Sub TheoreticalMaximums_AndSummaryJson()
        ' Sweeping L up from 2.5" in 0.1" steps, the in-line limit 0.4·fnc falls below fs = 36.09 Hz
        ' at 16.8" (36.03 Hz), so 16.7" is the longest passing well. Sweeping V (0.1 ft/s to 40, then
        ' 1 ft/s), the oscillating stress first exceeds Sa = 5369 psi at 55 ft/s (5372 psi; 5169 at 54).
        Dim cfg = Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625)
        cfg.DisplayUnitStandard = UnitStandards.Metric
        ' Entered in Metric, the velocity tiers are 0.1 and 1 m/s: 17.192 m/s (56.4 ft/s) fails and
        ' 16.192 m/s = 53.12 ft/s is kept.
        Dim r As New ThermowellDesignReport(cfg, WaterMetric(10), True, True)
        Assert.Equal(16.7, CDbl(r.StoredTheoreticalMaxUnsupportedLength.First), 2)
        Near(42.418, CDbl(r.StoredTheoreticalMaxUnsupportedLength.Second), 0.0001)
        Near(53.123, CDbl(r.StoredTheoreticalMaxFluidVelocity.First), 0.0001)
        Near(54.0, CDbl(New ThermowellDesignReport(Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625), WaterEnglish(10), True, True).StoredTheoreticalMaxFluidVelocity.First), 0.0001)
        Assert.Equal(4.5, cfg.InsertionDepth)
        Assert.Equal(10, r.ProcessConfiguration.FluidVelocity / 0.3048, 6)

        ' Lengths in inches and velocities in ft/s, whatever the display and process units.
        Dim json = r.GetJSON()
        Assert.Equal("Pass", json("Status").ToString())
        Assert.Equal(4.5, CDbl(json("Length")))
        Assert.Equal(10.0, CDbl(json("Velocity")))
        Assert.Equal(16.7, CDbl(json("TheoreticalMaxLength")))
        Assert.Equal(53.12, CDbl(json("TheoreticalMaxVelocity")))
    End Sub

    <Fact>
    Public Sub ExportsProject_DataSetAndInToolsCsv()
        Dim project As New ThermowellDesignProject
        Dim tapered = Well(Types.Threaded, Shank.Tapered, 4.5, 0.875, 0.625)
        tapered.TagNumberProfile.TagNumber1.Name = "TW-101" : tapered.TagNumberProfile.TagNumber2.Name = "TW-102"
        Dim stepped = Well(Types.Threaded, Shank._Step, 7.5, 1.0, 0.875) : stepped.StepLength = 2.5
        stepped.TagNumberProfile.TagNumber1.Name = "TW-103"
        project.ThreadedReports.Add(New ThermowellDesignReport(tapered, WaterEnglish(10)))
        project.ThreadedReports.Add(New ThermowellDesignReport(stepped, WaterEnglish(10)))
        Dim result As Shenker.Library.Auditing.ActionResult = Nothing

        Dim ds = project.GetDataSet(result)
        Assert.Equal({"TW-101", "TW-102", "TW-103"}, ds.Tables("Threaded").Rows.Cast(Of DataRow).Select(Function(row) CStr(row("Tag_Number"))))
        Assert.Equal("1"" NPT", ds.Tables("Threaded").Rows(0)("ProcessConnection_Size"))
        Assert.Equal(0, ds.Tables("Flanged").Rows.Count)

        Dim table = project.GetDataTable_InTools(result)
        Assert.Equal(132, table.Columns.Count)
        Assert.Equal(3, table.Rows.Count)

        ' One line per report, each with as many fields as the header; the step fillet of a 1" × 7/8"
        ' step ((1 − 7/8 − 1/32)/2, raised to 3/32) sits under its own column.
        Dim lines = project.CreateCSVFileContent_InTools(result).Split({vbCrLf}, StringSplitOptions.None)
        Dim header = lines(0).Split(","c).ToList()
        Assert.Equal(3, lines.Length)
        Assert.Equal(132, header.Count)
        For Each l In lines.Skip(1)
            Assert.Equal(header.Count, l.Split(","c).Length)
        Next
        Assert.Equal("N/A", lines(1).Split(","c)(header.IndexOf("Step_Fillet_String")))
        Assert.Equal("0.09375 in", lines(2).Split(","c)(header.IndexOf("Step_Fillet_String")))
        Assert.EndsWith("Ra or better", lines(2).Split(","c)(header.IndexOf("Finish")))
        Assert.Equal("Pass", lines(1).Split(","c)(header.IndexOf("Oscillating_Stress_Status")))
    End Sub

    <Fact>
    Public Sub StandardDimensionsCatalogListsAndPartNumber()
        ' 1" NPT tapered well with a 0.26" bore: the catalog standard is Q = 1-1/16", B = 5/8".
        Dim cfg = Well(Types.Threaded, Shank.Tapered, 4.5, 1.0625, 0.625)
        Assert.Equal(1.0625, cfg.StandardRootDiameter)
        Assert.Equal(0.625, cfg.StandardTipDiameter)
        ' 5 | size 1" → 3 | tapered T | threaded T | bore 0.26 → 2 | U 4.5 → C | no lag Z | 316 → 6.
        Assert.Equal("53TT2CZ6", cfg.GetLANDAVELPartNumber())
        cfg.RootDiameter = 0.875
        Assert.Equal("53XT2CZ6; X: Tapered Shank, Q=7/8"", B=5/8""", cfg.GetLANDAVELPartNumber())

        Assert.Equal({"2-1/2""", "4-1/2""", "6""", "7-1/2""", "10-1/2""", "13-1/2""", "16-1/2""", "22-1/2"""},
                     ThermowellDesignConfiguration.GetStandardInsertionDepthsList(UnitStandards.English, Types.Threaded).Keys)
        Assert.Equal({"2""", "4""", "7""", "10""", "13""", "16""", "22"""}, ThermowellDesignConfiguration.GetStandardInsertionDepthsList(UnitStandards.English, Types.Flanged).Keys)
        Assert.Equal({"6.6mm (Std)", "9.78mm"}, ThermowellDesignConfiguration.GetStandardBoreSizesList(UnitStandards.Metric, Types.Threaded, Shank.Tapered, ThermowellDesignConfiguration.ShankResponseOptions.Standard).Keys)
        Assert.Equal({"3"" (Std)", "No Lag"}, ThermowellDesignConfiguration.GetStandardLagExtensionsList(UnitStandards.English, Types.Threaded, 4.5).Keys)
        Assert.Equal({"12.7mm (Std)", "22.225mm"}, ThermowellDesignConfiguration.GetStandardTipDiametersList(UnitStandards.Metric).Keys)
    End Sub

    <Fact>
    Public Sub SteamPropertiesAndUnitHelpers()
        ' 400 °F, 100 psig = 477.59 K, 0.7908 MPa abs: IAPWS-IF97 region 2 gives v = 0.26705 m³/kg,
        ' ρ = 3.7446 kg/m³ = 0.23377 lb/ft³, and the IAPS-85 viscosity 0.01615 cP.
        Dim steam = EngineeringHelper.GetSteam(400, 100, UnitStandards.English)
        Near(0.23377, CDbl(steam.Density.First), 0.0005)
        Near(0.016149, CDbl(steam.Viscosity.Second), 0.001)
        Near(3.74464, CDbl(EngineeringHelper.GetSteam(204.4444, 0.689475, UnitStandards.Metric).Density.Second), 0.0005)
        ' IAPWS-IF97 check values (1997 release): regions 1, 2 and 5.
        Near(0.00100215168, CDbl(New Water(300, 3).SpecificVolume.Second), 0.000001)
        Near(39.4913866, CDbl(New Water(300, 0.0035).SpecificVolume.Second), 0.000001)
        Near(1.38455354, CDbl(New Water(1500, 0.5).SpecificVolume.Second), 0.000001)
        ' The shared function loads the region it is given, whatever an instance loaded before.
        Near(0.00100215168, CDbl(Water.GetSpecificVolume(300, 3, Water.ThermodynamicRegions.Region1).Second), 0.000001)
        ' 640 K, 20.4 MPa is liquid just above saturation (20.27 MPa): region 3 gives 486.5 kg/m³,
        ' not the 192.6 kg/m³ of the vapor branch. The Substances copy agrees (30.37 lb/ft³).
        Near(486.5, CDbl(New Water(640, 20.4).Density.Second))
        Near(30.37, CDbl(New Substances.Fluids.Water(1152, CDec(ConvertPressure(20.4, PressureUnits.MPa, PressureUnits.Psi))).Density))
        ' The Decimal-based Substances copy stores Rankine and psia; the same state reads back alike.
        Dim s = Substances.Fluids.Steam.GetSteam(400, 100, UnitStandards.English)
        Near(477.594, CDbl(s.AbsoluteTemperature_Kelvin), 0.0001)
        Near(0.790800, CDbl(s.AbsolutePressure_MPa), 0.0001)
        Near(0.23377, CDbl(s.Density), 0.0005)
        ' 900 °F, 100 psig (755.37 K, 0.7908 MPa abs), region 2: ρ = 2.283 kg/m³ = 0.14253 lb/ft³.
        Near(0.14253, CDbl(Substances.Fluids.Steam.GetSteam(900, 100, UnitStandards.English).Density), 0.0005)

        Assert.Equal(100, ConvertTemp(212, TemperatureUnits.DegF, TemperatureUnits.DegC), 9)
        Assert.Equal(6.89475, ConvertPressure(1000, PressureUnits.Psi, PressureUnits.MPa), 9)
        Assert.Equal(62.4, ConvertDensity(ConvertDensity(62.4, DensityUnits.PoundPerCubicFoot, DensityUnits.KilogramPerCubicMeter), DensityUnits.KilogramPerCubicMeter, DensityUnits.PoundPerCubicFoot), 9)
        Assert.Equal("2-3/8", FormatAsFraction(2.375))
        Assert.Equal("-1/2", FormatAsFraction(-0.5))
        Assert.Equal((-2.33).ToString(), FormatAsFraction(-2.33))
        Assert.Equal("7/8""", GetDimensionString(UnitStandards.English, 0.875))
        Assert.Equal(50.8.ToString() & " mm", GetDimensionString(UnitStandards.Metric, 2))
    End Sub

End Class
