' Builds the single header line for a thermowell design report CSV export, as a shared function
' that needs no instance of the class. Column names are appended to a local list in a fixed order,
' and the list is then joined with commas in one call. No object state is read or written, so
' every call returns the same text. A column's position is set only by the order of the Add calls,
' so inserting, removing or moving a name shifts every column after it.
Imports LANDAVEL.Apps.Common.Core.Account
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells


    Partial Public Class ThermowellDesignReport
        Inherits LANDAVELAccountChild


        ''' <summary>
        ''' Returns the header row only. Each name is a literal emitted exactly as written,
        ''' including its spelling and casing, and no name contains a comma, so joining on commas
        ''' keeps one name per column.
        ''' </summary>
        Public Shared Function GetCSVExportHeader_InTools() As String
            ' The list is local and rebuilt on each call, so concurrent callers share nothing.
            Dim tmpList As New List(Of String)

            ' Process and operating-condition columns come first. Most measured quantities take
            ' two adjacent columns, the value and then its "_Unit" column, for example
            ' Max_Temperature followed by Temperature_Unit.
            tmpList.Add("Tag_Number")
            tmpList.Add("Service")
            tmpList.Add("P_ID_Number")
            tmpList.Add("Process_Fluid_Name")
            tmpList.Add("Process_Fluid_State")
            tmpList.Add("Max_Temperature")
            tmpList.Add("Temperature_Unit")
            tmpList.Add("Max_Pressure")
            tmpList.Add("Pressure_Unit")
            tmpList.Add("Pressure_Unit_Flag")
            tmpList.Add("Oper_Flow")
            tmpList.Add("Oper_Flow_Unit")
            tmpList.Add("Oper_Density")
            tmpList.Add("Oper_Density_Unit")
            tmpList.Add("Oper_Velocity")
            tmpList.Add("Oper_Velocity_Unit")
            tmpList.Add("Oper_Viscosity")
            tmpList.Add("Oper_Viscosity_Unit")

            ' Element columns. The same value-then-unit pairing applies to Element_Length and
            ' Diameter.
            tmpList.Add("Element_Type")
            tmpList.Add("Sheath_Material")
            tmpList.Add("Wire_Material_Gauge")
            tmpList.Add("Ground")
            tmpList.Add("TC_ISA_Type")
            tmpList.Add("Tolerance_Class")
            tmpList.Add("Insulator_Material")
            tmpList.Add("RTD_Material")
            tmpList.Add("RTD_Resistance")
            tmpList.Add("Wire_Configuration")
            tmpList.Add("Single_Double_or_Other")
            tmpList.Add("Element_Length")
            tmpList.Add("Element_Length_Unit")
            tmpList.Add("Diameter")
            tmpList.Add("Diameter_Unit")

            ' Fitting columns. Fitting_Size and Extension_Length each carry their own unit column.
            tmpList.Add("Fitting_Size")
            tmpList.Add("Fitting_Size_Unit")
            tmpList.Add("Fitting_Style")
            tmpList.Add("Extension_Type")
            tmpList.Add("Extension_Length")
            tmpList.Add("Extension_Length_Unit")
            tmpList.Add("Fitting_Material")

            ' These two RTD columns sit after the fitting group, apart from RTD_Material and
            ' RTD_Resistance earlier in the element group.
            tmpList.Add("RTD_Temp_Coefficient")
            tmpList.Add("RTD_Construction")

            ' Free fields come in header-then-data pairs keyed by a row number, here rows 30 and
            ' 31.
            tmpList.Add("Row_30_Free_Field_Header")
            tmpList.Add("Row_30_Free_Field_Data")
            tmpList.Add("Row_31_Free_Field_Header")
            tmpList.Add("Row_31_Free_Field_Data")

            ' Head and enclosure columns.
            tmpList.Add("Type")
            tmpList.Add("Cover_Style")
            tmpList.Add("Grounding_Terminal")
            tmpList.Add("Head_Material")
            tmpList.Add("Terminal_Block")
            tmpList.Add("Conduit")
            tmpList.Add("Nipple_Size")
            tmpList.Add("Nipple_Size_Unit")
            tmpList.Add("Union")
            tmpList.Add("Spring_Loaded")
            tmpList.Add("Cover_Chain")
            tmpList.Add("Enclosure_Class")
            tmpList.Add("Exp_Proof_Certifications")
            tmpList.Add("Process_Connection")
            tmpList.Add("Element_Connection")


            ' Well material columns. Density, modulus, allowable stress and fatigue limit each
            ' pair a value with a unit column.
            tmpList.Add("Construction_Type")
            tmpList.Add("Well_Material")
            tmpList.Add("Well_Material_Density")
            tmpList.Add("Well_Material_Density_Unit")
            tmpList.Add("Well_Material_Modulus")
            tmpList.Add("Well_Material_Modulus_Unit")
            tmpList.Add("Well_Material_AllowableStress")
            tmpList.Add("Well_Material_AllowableStress_Unit")
            tmpList.Add("Well_Material_FatigueLImit")
            tmpList.Add("Well_Material_FatigueLImit_Unit")

            ' Well dimension columns, again mostly value-then-unit pairs. Step_Fillet has a third
            ' column, Step_Fillet_String, after its unit.
            tmpList.Add("Sheathing")
            tmpList.Add("Coating")
            tmpList.Add("Length_Below_Thread_Flange_U_Dim")
            tmpList.Add("Length_Below_Thread_Flange_U_Dim_Unit")
            tmpList.Add("Step_Length")
            tmpList.Add("Step_Length_Unit")
            tmpList.Add("Lagging_Extension_T_Dim")
            tmpList.Add("Lagging_Extension_T_Dim_Unit")
            tmpList.Add("Overall_Length")
            tmpList.Add("Overall_Length_Unit")
            tmpList.Add("Bore_Diameter")
            tmpList.Add("Bore_Diameter_Unit")
            tmpList.Add("Tip_Thickness")
            tmpList.Add("Tip_Thickness_Unit")
            tmpList.Add("Outside_Diameter_at_Tip")
            tmpList.Add("Outside_Diameter_at_Tip_Unit")
            tmpList.Add("Outside_Diameter_at_Shank")
            tmpList.Add("Outside_Diameter_at_Shank_Unit")
            tmpList.Add("Shielded_Length")
            tmpList.Add("Shielded_Length_Unit")
            tmpList.Add("Root_Fillet")
            tmpList.Add("Root_Fillet_Unit")
            tmpList.Add("Step_Fillet")
            tmpList.Add("Step_Fillet_Unit")
            tmpList.Add("Step_Fillet_String")

            tmpList.Add("Treatments")
            tmpList.Add("Finish")
            tmpList.Add("Stamping")

            ' Free-field header/data pairs for rows 51, 52 and 53.
            tmpList.Add("Row_51_Free_Field_Header")
            tmpList.Add("Row_51_Free_Field_Data")
            tmpList.Add("Row_52_Free_Field_Header")
            tmpList.Add("Row_52_Free_Field_Data")
            tmpList.Add("Row_53_Free_Field_Header")
            tmpList.Add("Row_53_Free_Field_Data")

            ' Each stress and frequency check has four columns in the order value, limit, unit,
            ' status. Dimensional_Limit has only a value and a status, and Max_InsertionDepth has
            ' a value and a unit.
            tmpList.Add("Oscillating_Stress_Value")
            tmpList.Add("Oscillating_Stress_Limit")
            tmpList.Add("Oscillating_Stress_Unit")
            tmpList.Add("Oscillating_Stress_Status")
            tmpList.Add("SteadyState_Stress_Value")
            tmpList.Add("SteadyState_Stress_Limit")
            tmpList.Add("SteadyState_Stress_Unit")
            tmpList.Add("SteadyState_Stress_Status")
            tmpList.Add("Pressure_Stress_Value")
            tmpList.Add("Pressure_Stress_Limit")
            tmpList.Add("Pressure_Stress_Unit")
            tmpList.Add("Pressure_Stress_Status")
            tmpList.Add("Wake_Frequency_Value")
            tmpList.Add("Wake_Frequency_Limit")
            tmpList.Add("Wake_Frequency_Unit")
            tmpList.Add("Wake_Frequency_Status")
            tmpList.Add("Dimensional_Limit_Value")
            tmpList.Add("Dimensional_Limit_Status")
            tmpList.Add("Max_InsertionDepth_Value")
            tmpList.Add("Max_InsertionDepth_Unit")
            ' Vendor and model identification columns.
            tmpList.Add("Vendor")
            tmpList.Add("Manufacturer")
            tmpList.Add("Model")
            tmpList.Add("Detailed_Model")

            ' Free-field header/data pair for row 60. Plug_Chain is appended after it, away from
            ' Cover_Chain in the head group.
            tmpList.Add("Row_60_Free_Field_Header")
            tmpList.Add("Row_60_Free_Field_Data")
            tmpList.Add("Plug_Chain")

            ' Hands the ordered list and a comma separator to TextUtil.JoinFromListOfString and
            ' returns its result as the header line.
            Return TextUtil.JoinFromListOfString(tmpList, ",")
        End Function


    End Class

End Namespace
