' Produces a thermowell design report in three output shapes: a JSON summary, a four-table DataSet
' keyed by connection style, and a wide single-table layout. GetJSON reads the shared _thermowell
' and _process fields together with the computed status and theoretical maxima. CreateDataSet only
' builds empty tables; AddDataRow then fills one row in whichever table it is given, branching on
' that table's name. Those branches match CreateDataSet's column branches, so rows should go into
' tables built by CreateDataSet. CreateDataTable_InTools builds its own fixed column list, and
' nothing shown here fills it.
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Connections
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Account

Namespace Core.Engineering.Thermowells
  Partial Public Class ThermowellDesignReport
    Inherits LANDAVELAccountChild

#Region " Property Declarations "
    'Reference Configs

#End Region

    ''' <summary>
    ''' Builds the design summary: status, unsupported length and fluid velocity, plus the first
    ''' value of each theoretical maximum. Lengths are in inches and velocities in ft/s; velocity
    ''' is converted from the process's own unit standard.
    ''' </summary>
    Public Function GetJSON() As JObject
      Dim json As New JObject
      With _thermowell
        json("Id") = .Id
        json("UserId") = .UserId
        json("ConfigName") = .Name
        json("Status") = OverallStatus.ToString
        ' Rounding uses Math.Round's default to-even mode, so a midpoint such as 2.125 becomes
        ' 2.12, not 2.13.
        ' The configuration stores its lengths in inches whatever its display unit standard.
        json("Length") = Math.Round(ParseDbl(.UnsupportedLength), 2)
        ' For English processes the velocity is used as stored. Otherwise it goes through the
        ' length converter from meters to feet, which suits a per-second speed because the time
        ' part of the unit is unchanged. If the converter uses the standard factor, 2 m/s becomes
        ' about 6.56 ft/s.
        json("Velocity") = Math.Round(ParseDbl(If(_process.UnitStandard = EngineeringUtil.UnitStandards.English, _
                                                  _process.FluidVelocity, EngineeringUtil.ConvertLength(_process.FluidVelocity, _
                                                                                                        EngineeringUtil.LengthUnits.Meter, _
                                                                                                        EngineeringUtil.LengthUnits.Foot))), 2)
        ' ParseDbl turns the first theoretical value into a double before rounding, just as it
        ' does for the length and velocity above.
        json("TheoreticalMaxLength") = Math.Round(ParseDbl(Me.TheoreticalMaximumUnsupportedLength.First), 2)
        json("TheoreticalMaxVelocity") = Math.Round(ParseDbl(Me.TheoreticalMaximumFluidVelocity.First), 2)
      End With
      Return json
    End Function

#Region " Datasets "

    ''' <summary>
    ''' Builds empty tables named Threaded, Flanged, Socket_Weld and Weld_In. Their schemas share a
    ''' common core and differ only by connection style. AddDataRow relies on these exact names to
    ''' decide which columns to write.
    ''' </summary>
    Public Shared Function CreateDataSet() As DataSet
      Dim dataset As New DataSet

      ' Collecting the tables in a list first lets a single loop apply the column setup to all
      ' four. They are added to the DataSet in this same order.
      Dim datatables As New List(Of DataTable)

      Dim thr As New DataTable("Threaded")
      datatables.Add(thr)
      Dim fl As New DataTable("Flanged")
      datatables.Add(fl)
      Dim sw As New DataTable("Socket_Weld")
      datatables.Add(sw)
      Dim wi As New DataTable("Weld_In")
      datatables.Add(wi)

      ' Columns.Add with only a name creates a String column. Every cell therefore holds
      ' preformatted text rather than a number.
      For Each dt In datatables
        dt.Columns.Add("Tag_Number")
        dt.Columns.Add("Process_Fluid")
        dt.Columns.Add("Max_Temperature")
        dt.Columns.Add("Max_Pressure")
        dt.Columns.Add("Fluid_Velocity")
        dt.Columns.Add("Fluid_Viscosity")
        dt.Columns.Add("Fluid_Density")
        dt.Columns.Add("Shank_Style")
        dt.Columns.Add("Thermowell_Material")

        ' Column order follows the order of the Add calls. A Flanged table has no
        ' process-connection size, so Bore_Size comes straight after Thermowell_Material, while
        ' the other three tables get the size first.
        Select Case dt.TableName
          Case "Flanged"
            dt.Columns.Add("Bore_Size")
          Case Else
            dt.Columns.Add("ProcessConnection_Size")
            dt.Columns.Add("Bore_Size")
        End Select
        dt.Columns.Add("Lag_Extension")
        dt.Columns.Add("Internal_ConnectionType")
        dt.Columns.Add("Insertion_Depth")

        ' Only Socket_Weld tables carry Unsupported_Length. AddDataRow writes it under the same
        ' table-name test.
        Select Case dt.TableName
          Case "Socket_Weld"
            dt.Columns.Add("Unsupported_Length")
        End Select
        dt.Columns.Add("Shielded_Length")
        dt.Columns.Add("Root_Diameter")
        dt.Columns.Add("Tip_Diameter")
        dt.Columns.Add("Tip_Thickness")
        ' The empty Weld_In case leaves that table without Step_Length. The other three tables get
        ' it.
        Select Case dt.TableName
          Case "Weld_In"
          Case Else
            dt.Columns.Add("Step_Length")
        End Select

        ' The six flange columns exist only on the Flanged table and sit just before Plug_Chain,
        ' which closes every table.
        Select Case dt.TableName
          Case "Flanged"
            dt.Columns.Add("Flange_Size")
            dt.Columns.Add("Flange_Rating")
            dt.Columns.Add("Flange_Facing")
            dt.Columns.Add("Flange_Material")
            dt.Columns.Add("Flange_NDE")
            dt.Columns.Add("Flange_FPW")
        End Select
        dt.Columns.Add("Plug_Chain")
        ' Each table is new, so it can join this DataSet. A DataTable can belong to only one
        ' DataSet at a time.
        dataset.Tables.Add(dt)
      Next
      Return dataset

    End Function

    ''' <summary>
    ''' Writes one tag's row from ProcessConfiguration and ThermowellConfiguration. The table-name
    ''' tests mirror CreateDataSet. Any name other than Flanged, Socket_Weld or Weld_In falls into
    ''' the Case Else branches and gets ProcessConnection_Size and Step_Length written. If the table
    ''' lacks a column that a branch writes, the indexer throws.
    ''' </summary>
    Public Sub AddDataRow(ByRef dt As DataTable, ByVal tag As TagNumber)

      Dim Row As DataRow
      Row = dt.NewRow

      ' Commas in the tag name become spaces. Otherwise the tag would split into extra fields if
      ' the table is written out as comma-separated text.
      Row("Tag_Number") = TextUtil.Replace(tag.Name, ",", " ")

      With Me.ProcessConfiguration
        Dim visc = .FluidViscosity
        ' Viscosity is the only process value normalised here. English configurations are
        ' converted from lbf·s/ft² to cP, and others are written as stored. Temperature, pressure,
        ' velocity and density keep the configuration's own units.
        If .UnitStandard = EngineeringUtil.UnitStandards.English Then
          visc = EngineeringUtil.ConvertViscosity(visc, EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot, EngineeringUtil.ViscosityUnits.cP)
        End If

        Row("Process_Fluid") = StripQuotes(.ProcessFluidString)
        ' The "0.0000" format always gives four decimals, so 350.5 becomes "350.5000". ToString
        ' with a format string uses the current culture's decimal separator.
        Row("Max_Temperature") = .MaxTemperature.ToString("0.0000")
        Row("Max_Pressure") = .MaxPressure.ToString("0.0000")
        Row("Fluid_Velocity") = .FluidVelocity.ToString("0.0000")
        Row("Fluid_Viscosity") = visc.ToString("0.0000")
        Row("Fluid_Density") = .FluidDensity.ToString("0.0000")
      End With

      With Me.ThermowellConfiguration
        Row("Shank_Style") = .ShankStyle.ToString
        Row("Thermowell_Material") = .ThermowellMaterial.Name

        Select Case dt.TableName
          Case "Flanged"
          Case Else
            ' The connection size is shown as a fraction followed by Chr(34), the double-quote
            ' inch mark, and " NPT". Flanged rows skip this because their table has no such
            ' column.
            Row("ProcessConnection_Size") = EngineeringUtil.FormatAsFraction(.ProcessConnection.Size) & Chr(34) & " NPT"
        End Select
        Row("Bore_Size") = Me.ThermowellConfiguration.GetDimensionString(.BoreSize, 4)

        Row("Lag_Extension") = .LagExtension.ToString("0.0000")
        Row("Internal_ConnectionType") = .InternalConnectionTypeString

        Row("Insertion_Depth") = .InsertionDepth.ToString("0.0000")

        ' This matches the Socket_Weld-only column created in CreateDataSet.
        Select Case dt.TableName
          Case "Socket_Weld"
            Row("Unsupported_Length") = .UnsupportedLength.ToString("0.0000")
        End Select
        Row("Shielded_Length") = .ShieldedLength.ToString("0.0000")

        Row("Root_Diameter") = .RootDiameter.ToString("0.0000")
        Row("Tip_Diameter") = .TipDiameter.ToString("0.0000")
        Row("Tip_Thickness") = .TipThickness.ToString("0.0000")
        ' Weld_In rows skip the step length, matching the column CreateDataSet leaves out of that
        ' table.
        Select Case dt.TableName
          Case "Weld_In"
          Case Else
            Row("Step_Length") = .StepLength.ToString("0.0000")
        End Select

        Select Case dt.TableName
          Case "Flanged"
            Row("Flange_Size") = .Flange.SizeString
            ' The rating text gets a " lb" suffix, so the cell reads as the rating string followed
            ' by " lb".
            Row("Flange_Rating") = FlangeProperties.GetRatingString(.Flange.Rating) & " lb"
            ' Any "_Lapping" in the facing's text is replaced with " w/Lapping", so the
            ' underscore-joined form reads as words.
            Row("Flange_Facing") = TextUtil.Replace(.Flange.Facing.ToString, "_Lapping", " w/Lapping")
            Row("Flange_Material") = .Flange.Material.Name
            Row("Flange_NDE") = .Flange.NDEWeldInspectionYesNo
            Row("Flange_FPW") = .Flange.FullPenetrationWeldYesNo
        End Select
        Row("Plug_Chain") = .IncludePlugAndChainYesNo
      End With

      ' The row is appended only after every field is set. If a column write throws earlier, the
      ' table is left without a partial row.
      dt.Rows.Add(Row)
    End Sub

    ''' <summary>
    ''' Returns an unnamed table with a fixed string schema that is not attached to any DataSet.
    ''' Most measured values are paired with a matching _Unit column, and nothing here fills the
    ''' rows, so callers must set cells by column name.
    ''' </summary>
    Public Shared Function CreateDataTable_InTools() As DataTable

      Dim dt As New DataTable 'InTools is a CSV File
      dt.Columns.Add("Tag_Number")
      dt.Columns.Add("Service")
      dt.Columns.Add("P_ID_Number")
      dt.Columns.Add("Process_Fluid_Name")
      dt.Columns.Add("Process_Fluid_State")
      dt.Columns.Add("Max_Temperature")
      dt.Columns.Add("Temperature_Unit")
      dt.Columns.Add("Max_Pressure")
      dt.Columns.Add("Pressure_Unit")
      dt.Columns.Add("Pressure_Unit_Flag")
      dt.Columns.Add("Oper_Flow")
      dt.Columns.Add("Oper_Flow_Unit")
      dt.Columns.Add("Oper_Density")
      dt.Columns.Add("Oper_Density_Unit")
      dt.Columns.Add("Oper_Velocity")
      dt.Columns.Add("Oper_Velocity_Unit")
      dt.Columns.Add("Oper_Viscosity")
      dt.Columns.Add("Oper_Viscosity_Unit")
      dt.Columns.Add("Element_Type")
      dt.Columns.Add("Sheath_Material")
      dt.Columns.Add("Wire_Material_Gauge")
      dt.Columns.Add("Ground")
      dt.Columns.Add("TC_ISA_Type")
      dt.Columns.Add("Tolerance_Class")
      dt.Columns.Add("Insulator_Material")
      dt.Columns.Add("RTD_Material")
      dt.Columns.Add("RTD_Resistance")
      dt.Columns.Add("Wire_Configuration")
      dt.Columns.Add("Single_Double_or_Other")
      dt.Columns.Add("Element_Length")
      dt.Columns.Add("Element_Length_Unit")
      dt.Columns.Add("Diameter")
      dt.Columns.Add("Diameter_Unit")
      dt.Columns.Add("Fitting_Size")
      dt.Columns.Add("Fitting_Size_Unit")
      dt.Columns.Add("Fitting_Style")
      dt.Columns.Add("Extension_Type")
      dt.Columns.Add("Extension_Length")
      dt.Columns.Add("Extension_Length_Unit")
      dt.Columns.Add("Fitting_Material")
      dt.Columns.Add("RTD_Temp_Coefficient")
      dt.Columns.Add("RTD_Construction")
      ' The free-field columns come in Header/Data pairs, so each free field carries both its
      ' caption and its value.
      dt.Columns.Add("Row_30_Free_Field_Header")
      dt.Columns.Add("Row_30_Free_Field_Data")
      dt.Columns.Add("Row_31_Free_Field_Header")
      dt.Columns.Add("Row_31_Free_Field_Data")
      dt.Columns.Add("Type")
      dt.Columns.Add("Cover_Style")
      dt.Columns.Add("Grounding_Terminal")
      dt.Columns.Add("Head_Material")
      dt.Columns.Add("Terminal_Block")
      dt.Columns.Add("Conduit")
      dt.Columns.Add("Nipple_Size")
      dt.Columns.Add("Nipple_Size_Unit")
      dt.Columns.Add("Union")
      dt.Columns.Add("Spring_Loaded")
      dt.Columns.Add("Cover_Chain")
      dt.Columns.Add("Enclosure_Class")
      dt.Columns.Add("Exp_Proof_Certifications")
      dt.Columns.Add("Process_Connection")
      dt.Columns.Add("Element_Connection")
      dt.Columns.Add("Construction_Type")
      dt.Columns.Add("Well_Material")
      dt.Columns.Add("Well_Material_Density")
      dt.Columns.Add("Well_Material_Density_Unit")
      dt.Columns.Add("Well_Material_Modulus")
      dt.Columns.Add("Well_Material_Modulus_Unit")
      dt.Columns.Add("Well_Material_AllowableStress")
      dt.Columns.Add("Well_Material_AllowableStress_Unit")
      dt.Columns.Add("Well_Material_FatigueLImit")
      dt.Columns.Add("Well_Material_FatigueLImit_Unit")
      dt.Columns.Add("Sheathing")
      dt.Columns.Add("Coating")
      dt.Columns.Add("Length_Below_Thread_Flange_U_Dim")
      dt.Columns.Add("Length_Below_Thread_Flange_U_Dim_Unit")
      dt.Columns.Add("Step_Length")
      dt.Columns.Add("Step_Length_Unit")
      dt.Columns.Add("Lagging_Extension_T_Dim")
      dt.Columns.Add("Lagging_Extension_T_Dim_Unit")
      dt.Columns.Add("Overall_Length")
      dt.Columns.Add("Overall_Length_Unit")
      dt.Columns.Add("Bore_Diameter")
      dt.Columns.Add("Bore_Diameter_Unit")
      dt.Columns.Add("Tip_Thickness")
      dt.Columns.Add("Tip_Thickness_Unit")
      dt.Columns.Add("Outside_Diameter_at_Tip")
      dt.Columns.Add("Outside_Diameter_at_Tip_Unit")
      dt.Columns.Add("Outside_Diameter_at_Shank")
      dt.Columns.Add("Outside_Diameter_at_Shank_Unit")
      dt.Columns.Add("Shielded_Length")
      dt.Columns.Add("Shielded_Length_Unit")
      dt.Columns.Add("Root_Fillet")
      dt.Columns.Add("Root_Fillet_Unit")
      dt.Columns.Add("Step_Fillet")
      dt.Columns.Add("Step_Fillet_Unit")
      dt.Columns.Add("Step_Fillet_String")
      dt.Columns.Add("Treatments")
      dt.Columns.Add("Finish")
      dt.Columns.Add("Stamping")
      dt.Columns.Add("Row_51_Free_Field_Header")
      dt.Columns.Add("Row_51_Free_Field_Data")
      dt.Columns.Add("Row_52_Free_Field_Header")
      dt.Columns.Add("Row_52_Free_Field_Data")
      dt.Columns.Add("Row_53_Free_Field_Header")
      dt.Columns.Add("Row_53_Free_Field_Data")
      ' Each design check gets a group of Value, Limit, Unit and Status columns. Dimensional_Limit
      ' has no Limit or Unit column, and Max_InsertionDepth has only Value and Unit.
      dt.Columns.Add("Oscillating_Stress_Value")
      dt.Columns.Add("Oscillating_Stress_Limit")
      dt.Columns.Add("Oscillating_Stress_Unit")
      dt.Columns.Add("Oscillating_Stress_Status")
      dt.Columns.Add("SteadyState_Stress_Value")
      dt.Columns.Add("SteadyState_Stress_Limit")
      dt.Columns.Add("SteadyState_Stress_Unit")
      dt.Columns.Add("SteadyState_Stress_Status")
      dt.Columns.Add("Pressure_Stress_Value")
      dt.Columns.Add("Pressure_Stress_Limit")
      dt.Columns.Add("Pressure_Stress_Unit")
      dt.Columns.Add("Pressure_Stress_Status")
      dt.Columns.Add("Wake_Frequency_Value")
      dt.Columns.Add("Wake_Frequency_Limit")
      dt.Columns.Add("Wake_Frequency_Unit")
      dt.Columns.Add("Wake_Frequency_Status")
      dt.Columns.Add("Dimensional_Limit_Value")
      dt.Columns.Add("Dimensional_Limit_Status")
      dt.Columns.Add("Max_InsertionDepth_Value")
      dt.Columns.Add("Max_InsertionDepth_Unit")
      dt.Columns.Add("Vendor")
      dt.Columns.Add("Manufacturer")
      dt.Columns.Add("Model")
      dt.Columns.Add("Detailed_Model")
      dt.Columns.Add("Row_60_Free_Field_Header")
      dt.Columns.Add("Row_60_Free_Field_Data")
      ' Plug_Chain is the last column here, as it is in every table CreateDataSet builds.
      dt.Columns.Add("Plug_Chain")
      Return dt
    End Function
#End Region

  End Class
End Namespace
