Imports Shenker.Library.Utilities


Namespace Core.Engineering.Utilities
    ''' <summary>
    ''' Shared conversion and formatting helpers. Lengths arrive in inches or feet, temperatures in
    ''' Fahrenheit and pressures in psi, and metric output is derived from those. Each Convert
    ''' function knows only the pair of units it lists. Any other combination, including the same
    ''' unit on both sides, returns the input unchanged.
    ''' </summary>
    Public NotInheritable Class EngineeringUtil

        Public Enum UnitType
            Length = 0
            Weight = 1
            Temperature = 2
            Pressure = 3
            Density = 4
            Viscosity = 5
        End Enum

#Region "Length Utilities"

        Public Enum UnitStandards
            Metric = 0
            English = 1
        End Enum

        Public Enum LengthUnits
            Meter = 0
            Foot = 1
        End Enum

        Public Const PRECISION_ENGLISH_LENGTH As Integer = 3
        Public Const PRECISION_METRIC_LENGTH As Integer = 2
        Public Const PRECISION_ENGLISH_LENGTH_PRECISE As Integer = 4
        Public Const PRECISION_METRIC_LENGTH_PRECISE As Integer = 3

        ''' <summary>
        ''' Formats a measurement derived from inches with rational significance into a fraction-based display format.
        ''' </summary>
        ''' <param name="measurement">The measurement to be converted into a fraction.</param>
        ''' <returns>Returns the formatted measurement string.</returns>
        Public Shared Function FormatAsFraction(measurement As Double) As String
            Dim sign As String = String.Empty
            ' Zero returns "0" straight away and never gets a fraction.
            If measurement = 0 Then
                Return measurement
            Else

                'If we have a negative value, temporarily set to positive
                If measurement < 0 Then
                    sign = "-"
                    ' The sign is removed by dropping the first character of the text form. The
                    ' rest of the routine always works on a positive value, and "-" is put back in
                    ' front of a fraction result.
                    measurement = Right(TextUtil.StripSpaces(measurement), Len(TextUtil.StripSpaces(measurement)) - 1)
                End If

                Dim wholeInteger As Integer = Math.Floor(measurement)
                ' Rounding to six places removes binary residue so the exact Case values below can
                ' match. For example, 2.3750000001 gives a whole part of 2 and 0.375. Only the
                ' listed fractions are recognised; anything else falls through to the plain
                ' number.
                Dim decimalValue As Double = Math.Round(measurement - wholeInteger, 6)
                Dim fractional As String = String.Empty

                Select Case decimalValue
                    Case 0.0625 : fractional = "1/16"
                    Case 0.1 : fractional = "1/10"
                    Case 0.125 : fractional = "1/8"
                    Case 0.1875 : fractional = "3/16"
                    Case 0.2 : fractional = "1/5"
                    Case 0.25 : fractional = "1/4"
                    Case 0.3 : fractional = "3/10"
                    Case 0.3125 : fractional = "5/16"
                    Case 0.375 : fractional = "3/8"
                    Case 0.4 : fractional = "2/5"
                    Case 0.4375 : fractional = "7/16"
                    Case 0.5 : fractional = "1/2"
                    Case 0.5625 : fractional = "9/16"
                    Case 0.6 : fractional = "3/5"
                    Case 0.625 : fractional = "5/8"
                    Case 0.6875 : fractional = "11/16"
                    Case 0.7 : fractional = "7/10"
                    Case 0.75 : fractional = "3/4"
                    Case 0.765625 : fractional = "49/64"
                    Case 0.8 : fractional = "4/5"
                    Case 0.8125 : fractional = "13/16"
                    Case 0.875 : fractional = "7/8"
                    Case 0.9 : fractional = "9/10"
                    Case 0.9375 : fractional = "15/16"
                End Select

                If Not String.IsNullOrEmpty(fractional) Then
                    ' A fractional reference was found so return the fraction-based display format
                    If wholeInteger > 0 Then Return sign & wholeInteger & "-" & fractional
                    Return sign & fractional
                End If
            End If

            'No fraction found. Return the original value in string format, with its sign.
            Return sign & measurement
        End Function

        ''' <summary>
        ''' Perform a simple conversion from one system of measurement to another for the provided length value.
        ''' </summary>
        ''' <param name="lengthValue">The length value to be converted.</param>
        ''' <param name="fromUnit">The original measurement unit.</param>
        ''' <param name="toUnit">The target measurement unit.</param>
        ''' <returns>Returns the converted value, if a conversion was needed. Otherwise, the original value is returned.</returns>
        Public Shared Function ConvertLength(lengthValue As Double, fromUnit As LengthUnits, toUnit As LengthUnits) As Double
            ' Foot to metre divides by 3.2808399 and metre to foot multiplies, so 10 ft gives
            ' about 3.048 m.
            Select Case toUnit
                Case LengthUnits.Meter
                    Select Case fromUnit
                        Case LengthUnits.Foot : Return lengthValue / 3.2808399 ' 1 meter = 3.2808399 feet
                    End Select
                Case LengthUnits.Foot
                    Select Case fromUnit
                        Case LengthUnits.Meter : Return lengthValue * 3.2808399 ' 1 meter = 3.2808399 feet
                    End Select
            End Select

            Return lengthValue
        End Function

        ''' <summary>
        ''' Convert the provided value in inches to its equivalent measurement in millimeters.
        ''' </summary>
        ''' <param name="inches">The dimension in inches to convert into millimeters.</param>
        ''' <returns>Returns the converted value (to the accuracy of the system).</returns>
        Public Shared Function ConvertInchesToMillimeters(inches As Double) As Double
            ' This goes through feet and metres instead of a direct factor. 1 inch becomes 1/12
            ' ft, then 0.0254 m, then 25.4 mm.
            Return (ConvertLength((inches / 12), LengthUnits.Foot, LengthUnits.Meter) * 1000)
        End Function

        ''' <summary>
        ''' Convert a dimension in millimeters to its equivalent value in inches.
        ''' </summary>
        ''' <param name="mm">The dimension in millimeters to convert.</param>
        ''' <returns>Returns the value converted to inches (to the accuracy of the system).</returns>
        Public Shared Function ConvertMillimetersToInches(mm As Double) As Double
            ' This is the reverse path: 25.4 mm becomes 0.0254 m, then about 0.08333 ft, then 1
            ' inch.
            Return (ConvertLength((mm / 1000), LengthUnits.Meter, LengthUnits.Foot) * 12)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="inches">The value to convert.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetInchesString(inches As Double) As String
            ' This is always English, so the result is inches with a trailing quote mark. With the
            ' empty unknown, zero and negative values are still formatted.
            Return GetDimensionString(UnitStandards.English, inches, String.Empty, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetInchesString(inches As Double, displayFranctions As Boolean) As String
            Return GetDimensionString(UnitStandards.English, inches, String.Empty, displayFranctions)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double) As String
            Return GetDimensionString(unitStandard, inches, String.Empty, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, displayFranctions As Boolean) As String
            Return GetDimensionString(unitStandard, inches, String.Empty, displayFranctions)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="unknown">The default value to return in the event the inches value is undefined (0 or negative).</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, unknown As String) As String
            ' The default precision follows the standard: 2 decimals for millimetres and 3 for
            ' inches.
            Return GetDimensionString(unitStandard, inches, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_LENGTH, PRECISION_ENGLISH_LENGTH), unknown, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="unknown">The default value to return in the event the inches value is undefined (0 or negative).</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, unknown As String, displayFranctions As Boolean) As String
            Return GetDimensionString(unitStandard, inches, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_LENGTH, PRECISION_ENGLISH_LENGTH), unknown, displayFranctions)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, precision As Integer) As String
            Return GetDimensionString(unitStandard, inches, precision, String.Empty, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, precision As Integer, displayFranctions As Boolean) As String
            Return GetDimensionString(unitStandard, inches, precision, String.Empty, displayFranctions)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a high-precision string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString_Precise(unitStandard As UnitStandards, inches As Double) As String
            Return GetDimensionString_Precise(unitStandard, inches, String.Empty, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a high-precision string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="unknown">The default value to return in the event the inches value is undefined (0 or negative).</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString_Precise(unitStandard As UnitStandards, inches As Double, unknown As String) As String
            ' The _Precise overloads only raise the default precision, to 3 decimals for
            ' millimetres and 4 for inches.
            Return GetDimensionString(unitStandard, inches, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_LENGTH_PRECISE, PRECISION_ENGLISH_LENGTH_PRECISE), unknown, True)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a high-precision string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="unknown">The default value to return in the event the inches value is undefined (0 or negative).</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString_Precise(unitStandard As UnitStandards, inches As Double, unknown As String, displayFranctions As Boolean) As String
            Return GetDimensionString(unitStandard, inches, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_LENGTH_PRECISE, PRECISION_ENGLISH_LENGTH_PRECISE), unknown, displayFranctions)
        End Function

        ''' <summary>
        ''' Converts the measurement value in inches to a presentable dimension string value in its respective system of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="inches">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <param name="unknown">The default value to return in the event the inches value is undefined (0 or negative).</param>
        ''' <param name="displayFranctions">Indicates whether to display the measurement as a fraction.</param>
        ''' <returns>Returns the formatted dimension string.</returns>
        Public Shared Function GetDimensionString(unitStandard As UnitStandards, inches As Double, precision As Integer, unknown As String, displayFranctions As Boolean) As String
            ' A zero or negative input returns unknown only when unknown is not empty. With an
            ' empty unknown every value, including 0, is formatted.
            If inches > 0 Or String.IsNullOrEmpty(unknown) Then
                If unitStandard = UnitStandards.Metric Then
                    ' Inches are converted to millimetres first and rounded afterwards, so 2
                    ' inches at precision 2 gives "50.8 mm".
                    Return Math.Round(ConvertInchesToMillimeters(inches), precision).ToString & " mm"
                Else
                    If displayFranctions Then
                        ' Rounding happens before the fraction lookup, so the value must still
                        ' equal a table entry after rounding. At precision 3, 0.0625 rounds to
                        ' 0.062 and prints as a decimal, while precision 4 keeps sixteenths such
                        ' as 3/16.
                        Return FormatAsFraction(Math.Round(inches, precision)) & """"
                    Else
                        Return Math.Round(inches, precision).ToString & """"
                    End If
                End If
            Else
                Return unknown
            End If
        End Function

#End Region

#Region "Weight Utilities"

        Public Enum WeightUnits
            Kilogram = 0
            Pound = 1
        End Enum

        ''' <summary>
        ''' Only kilograms and pounds are handled, with 1 kg = 2.20462262 lb, so 10 lb gives about
        ''' 4.536 kg.
        ''' </summary>
        Public Shared Function ConvertWeight(weightValue As Double, fromUnit As WeightUnits, toUnit As WeightUnits) As Double
            Select Case toUnit
                Case WeightUnits.Kilogram
                    Select Case fromUnit
                        Case WeightUnits.Pound : Return weightValue / 2.20462262 ' 1 Kilogram = 2.20462262 Pounds
                    End Select
                Case WeightUnits.Pound
                    Select Case fromUnit
                        Case WeightUnits.Kilogram : Return weightValue * 2.20462262 ' 1 Kilogram = 2.20462262 Pounds
                    End Select
            End Select

            Return weightValue
        End Function

#End Region

#Region "Temperature Utilities"

        Public Enum TemperatureUnits
            DegC = 0
            DegF = 1
            Kelvin = 2
            Rankin = 4
        End Enum

        Public Const ABSOLUTE_ZERO_CELSIUS As Double = -273.15
        Public Const ABSOLUTE_ZERO_FAHRENHEIT As Double = -459.67

        Public Const PRECISION_ENGLISH_TEMP As Integer = 2
        Public Const PRECISION_METRIC_TEMP As Integer = 2

        ''' <summary>
        ''' Gets the lowest possible boundary to a temperature scale.
        ''' </summary>
        ''' <param name="tempUnit">The temperature unit.</param>
        ''' <returns>Returns the absolute zero benchmark.</returns>
        Public Shared Function GetAbsoluteZero(tempUnit As TemperatureUnits) As Double
            ' Kelvin and Rankine are absolute scales, so the fallback 0 is their absolute zero.
            ' Any other unmatched value also gets 0.
            Select Case tempUnit
                Case TemperatureUnits.DegC : Return ABSOLUTE_ZERO_CELSIUS
                Case TemperatureUnits.DegF : Return ABSOLUTE_ZERO_FAHRENHEIT
            End Select

            Return 0
        End Function

        ''' <summary>
        ''' Gets the string label that represents a unit of temperature.
        ''' </summary>
        ''' <param name="tempUnit">The temperature unit.</param>
        ''' <param name="includeDegreeSymbol">True to include the degree symbol (prefixed); otherwise false to return just the unit label.</param>
        ''' <returns>Returns the label string that corresponds to the given temperature unit.</returns>
        Public Shared Function GetTemperatureUnitSymbolString(tempUnit As TemperatureUnits, includeDegreeSymbol As Boolean) As String
            Select Case tempUnit
                Case TemperatureUnits.DegC : Return If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty) & "C"
                Case TemperatureUnits.DegF : Return If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty) & "F"
                Case TemperatureUnits.Kelvin : Return If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty) & "K"
                Case TemperatureUnits.Rankin : Return If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty) & "R"
            End Select

            ' An unmatched unit yields only the degree symbol, or an empty string when the symbol
            ' is not wanted.
            Return If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty)
        End Function

        ''' <summary>
        ''' Gets the string label that represents the standard unit of temperature for a given unit standard.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard.</param>
        ''' <returns>Returns the label string that corresponds to the given unit standard's unit of temperature.</returns>
        Public Shared Function GetStandardTemperatureUnitSymbolString(unitStandard As UnitStandards) As String
            If unitStandard = UnitStandards.Metric Then
                Return GetTemperatureUnitSymbolString(TemperatureUnits.DegC, True)
            Else
                Return GetTemperatureUnitSymbolString(TemperatureUnits.DegF, True)
            End If
        End Function

        ''' <summary>
        ''' Basic conversion between degrees in different measures, such as converting between Celsius and Fahrenheit.
        ''' </summary>
        ''' <param name="degreeValue">The degree measure to be converted.</param>
        ''' <param name="fromUnit">The original temperature measure.</param>
        ''' <param name="toUnit">The target temperature measure.</param>
        ''' <returns>Returns the converted degree value.</returns>
        Public Shared Function ConvertDegrees(degreeValue As Double, fromUnit As TemperatureUnits, toUnit As TemperatureUnits) As Double
            ' This scales a temperature difference, not a reading, so no 32 or 273.15 offset is
            ' applied. An 18 degree Fahrenheit span becomes 10 degrees Celsius. Celsius and Kelvin
            ' share a degree size, as do Fahrenheit and Rankine, so pairs within one group come
            ' back unchanged.
            Select Case toUnit
                Case TemperatureUnits.DegC, TemperatureUnits.Kelvin
                    Select Case fromUnit
                        Case TemperatureUnits.DegF, TemperatureUnits.Rankin
                            Return (5 / 9) * degreeValue
                    End Select

                Case TemperatureUnits.DegF, TemperatureUnits.Rankin
                    Select Case fromUnit
                        Case TemperatureUnits.DegC, TemperatureUnits.Kelvin
                            Return 1.8 * degreeValue
                    End Select
            End Select

            Return degreeValue
        End Function

        ''' <summary>
        ''' Converts the degree value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard to be assessed.</param>
        ''' <param name="degreesValueF">The value to convert.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetDegreesString(unitStandard As UnitStandards, degreesValueF As Double?) As String
            Return GetDegreesString(unitStandard, degreesValueF, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_TEMP, PRECISION_ENGLISH_TEMP), String.Empty)
        End Function

        ''' <summary>
        ''' Converts the degree value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard to be assessed.</param>
        ''' <param name="degreesValueF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetDegreesString(unitStandard As UnitStandards, degreesValueF As Double?, precision As Integer) As String
            Return GetDegreesString(unitStandard, degreesValueF, precision, String.Empty)
        End Function

        ''' <summary>
        ''' Converts the degree value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard.</param>
        ''' <param name="degreesValueF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <param name="unknown">The default value to return in the event the degree value is undefined.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetDegreesString(unitStandard As UnitStandards, degreesValueF As Double?, precision As Integer, unknown As String) As String
            If degreesValueF.HasValue Then
                If unitStandard = UnitStandards.Metric Then
                    ' This goes through ConvertDegrees, so the value is treated as a span in
                    ' Fahrenheit degrees and 18 gives "10°C". GetTemperatureString applies the
                    ' offset for actual readings.
                    Return Math.Round(ConvertDegrees(degreesValueF.Value, TemperatureUnits.DegF, TemperatureUnits.DegC), precision) & TextUtil.SYMBOL_DEGREES & "C"
                Else
                    Return Math.Round(degreesValueF.Value, precision) & TextUtil.SYMBOL_DEGREES & "F"
                End If
            Else
                Return unknown
            End If
        End Function

        ''' <summary>
        ''' Converts the temperature value between units of measurement (assuming that the value in Fahrenheit is given).
        ''' </summary>
        ''' <param name="tempValue">The temperature value to convert.</param>
        ''' <param name="fromUnit">The output temperature unit.</param>
        ''' <param name="toUnit">The temperature unit to convert to.</param>
        ''' <returns>Returns the converted temperature.</returns>
        Public Shared Function ConvertTemp(tempValue As Double?, fromUnit As TemperatureUnits, toUnit As TemperatureUnits) As Double
            ' A missing value falls through to the final Return. Recognised pairs return early.
            ' Kelvin and Rankine targets go through Celsius or Fahrenheit first and then add the
            ' offset back.
            If tempValue.HasValue Then
                Select Case toUnit
                    Case TemperatureUnits.DegC
                        Select Case fromUnit
                            ' For example, 212°F gives (5/9) * 180 = 100°C.
                            Case TemperatureUnits.DegF : Return (5 / 9) * (tempValue - 32)
                            Case TemperatureUnits.Kelvin : Return (tempValue - 273.15)
                            ' Rankine has no direct Celsius formula here, so it passes through
                            ' Fahrenheit first.
                            Case TemperatureUnits.Rankin : Return ConvertTemp(ConvertTemp(tempValue, TemperatureUnits.Rankin, TemperatureUnits.DegF), TemperatureUnits.DegF, TemperatureUnits.DegC)
                        End Select

                    Case TemperatureUnits.DegF
                        Select Case fromUnit
                            Case TemperatureUnits.DegC : Return (1.8 * tempValue) + 32
                            ' Kelvin goes to Celsius, then Celsius goes to Fahrenheit, so 373.15 K
                            ' gives 212°F.
                            Case TemperatureUnits.Kelvin : Return ConvertTemp(ConvertTemp(tempValue, TemperatureUnits.Kelvin, TemperatureUnits.DegC), TemperatureUnits.DegC, TemperatureUnits.DegF)
                            Case TemperatureUnits.Rankin : Return (tempValue - 459.67)
                        End Select

                    Case TemperatureUnits.Kelvin
                        ' Any source unit is first taken to Celsius and then shifted, so 212°F
                        ' gives 100 + 273.15 = 373.15 K. A Kelvin source goes through Celsius and
                        ' comes back unchanged.
                        Return ConvertTemp(tempValue, fromUnit, TemperatureUnits.DegC) + 273.15

                    Case TemperatureUnits.Rankin
                        Return ConvertTemp(tempValue, fromUnit, TemperatureUnits.DegF) + 459.67
                End Select
            End If

            ' This is reached for a missing value and for pairs with no case, such as Celsius to
            ' Celsius, which return the input as given.
            Return tempValue
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard to be assessed.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureString(unitStandard As UnitStandards, tempF As Double?) As String
            Return GetTemperatureString(unitStandard, tempF, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_TEMP, PRECISION_ENGLISH_TEMP), String.Empty)
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard to be assessed.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureString(unitStandard As UnitStandards, tempF As Double?, precision As Integer) As String
            Return GetTemperatureString(unitStandard, tempF, precision, String.Empty)
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="unitStandard">The unit standard.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <param name="unknown">The default value to return in the event the temperature value is undefined (Nothing).</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureString(unitStandard As UnitStandards, tempF As Double?, precision As Integer, unknown As String) As String
            If tempF.HasValue Then
                If unitStandard = UnitStandards.Metric Then
                    ' Unlike GetDegreesString, this applies the 32 degree offset, so 212 gives
                    ' "100°C".
                    Return Math.Round(ConvertTemp(tempF.Value, TemperatureUnits.DegF, TemperatureUnits.DegC), precision) & TextUtil.SYMBOL_DEGREES & "C"
                Else
                    Return Math.Round(tempF.Value, precision) & TextUtil.SYMBOL_DEGREES & "F"
                End If
            Else
                Return unknown
            End If
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="tempUnit">The temperature unit to be assessed.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureUnitString(tempUnit As TemperatureUnits, tempF As Double?) As String
            Return GetTemperatureUnitString(tempUnit, tempF, If(tempUnit = TemperatureUnits.DegF, PRECISION_ENGLISH_TEMP, PRECISION_ENGLISH_TEMP), String.Empty)
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="tempUnit">The temperature unit to be assessed.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureUnitString(tempUnit As TemperatureUnits, tempF As Double?, precision As Integer) As String
            Return GetTemperatureUnitString(tempUnit, tempF, precision, String.Empty)
        End Function

        ''' <summary>
        ''' Converts the temperature value (in Fahrenheit) to a temperature string value in its respective unit of measurement.
        ''' </summary>
        ''' <param name="tempUnit">The temperature unit.</param>
        ''' <param name="tempF">The value to convert.</param>
        ''' <param name="precision">The accuracy of the measurement to the nearest decimal point.</param>
        ''' <param name="unknown">The default value to return in the event the temperature value is undefined (Nothing).</param>
        ''' <returns>Returns the formatted temperature string.</returns>
        Public Shared Function GetTemperatureUnitString(tempUnit As TemperatureUnits, tempF As Double?, precision As Integer, unknown As String) As String
            If tempF.HasValue Then
                Select Case tempUnit
                    ' The input is always Fahrenheit, and each target unit goes through
                    ' ConvertTemp and gets its own symbol. A unit outside these four cases also
                    ' returns unknown.
                    Case TemperatureUnits.DegC : Return Math.Round(ConvertTemp(tempF.Value, TemperatureUnits.DegF, TemperatureUnits.DegC), precision) & GetTemperatureUnitSymbolString(tempUnit, True)
                    Case TemperatureUnits.DegF : Return Math.Round(tempF.Value, precision) & GetTemperatureUnitSymbolString(tempUnit, True)
                    Case TemperatureUnits.Kelvin : Return Math.Round(ConvertTemp(tempF.Value, TemperatureUnits.DegF, TemperatureUnits.Kelvin), precision) & GetTemperatureUnitSymbolString(tempUnit, True)
                    Case TemperatureUnits.Rankin : Return Math.Round(ConvertTemp(tempF.Value, TemperatureUnits.DegF, TemperatureUnits.Rankin), precision) & GetTemperatureUnitSymbolString(tempUnit, True)
                End Select
            End If

            Return unknown
        End Function

#End Region

#Region "Pressure Utilities"

        Public Enum PressureUnits
            MPa = 0
            Psi = 1
        End Enum

        Public Const PRECISION_ENGLISH_PRESSURE As Integer = 3
        Public Const PRECISION_METRIC_PRESSURE As Integer = 4

        ''' <summary>
        ''' Perform a simple conversion from one system of measurement to another for the provided pressure value.
        ''' </summary>
        ''' <param name="pressureValue">The pressure value to be converted.</param>
        ''' <param name="fromUnit">The original measurement unit.</param>
        ''' <param name="toUnit">The target measurement unit.</param>
        ''' <returns>Returns the converted value, if a conversion was needed. Otherwise, the original value is returned.</returns>
        Public Shared Function ConvertPressure(pressureValue As Double, fromUnit As PressureUnits, toUnit As PressureUnits) As Double
            Select Case toUnit
                Case PressureUnits.MPa
                    Select Case fromUnit
                        ' 1 psi = 0.00689475 MPa, so 1000 psi gives 6.89475 MPa.
                        Case PressureUnits.Psi : Return pressureValue * 0.00689475 ' 1 Psi = 0.00689475 MPa
                    End Select
                Case PressureUnits.Psi
                    Select Case fromUnit
                        Case PressureUnits.MPa : Return pressureValue / 0.00689475 ' 1 Psi = 0.00689475 MPa
                    End Select
            End Select

            Return pressureValue
        End Function

        ''' <summary>
        ''' Converts the given pressure value in Psi to a presentable pressure string value.
        ''' </summary>
        ''' <param name="psi">The value to convert in Psi.</param>
        ''' <returns>Returns the formatted pressure string.</returns>
        Public Shared Function GetPSIString(psi As Double) As String
            Return GetPressureString(UnitStandards.English, psi)
        End Function

        ''' <summary>
        ''' Converts the given pressure value in Psi to a presentable pressure string value.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="psi">The value to convert in Psi.</param>
        ''' <returns>Returns the formatted pressure string.</returns>
        Public Shared Function GetPressureString(unitStandard As UnitStandards, psi As Double) As String
            Return GetPressureString(unitStandard, psi, If(unitStandard = UnitStandards.Metric, PRECISION_METRIC_PRESSURE, PRECISION_ENGLISH_PRESSURE), String.Empty)
        End Function

        ''' <summary>
        ''' Converts the given pressure value in Psi to a presentable pressure string value.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="psi">The value to convert in Psi.</param>
        ''' <param name="digits">The number of decimal points to round the result.</param>
        ''' <returns>Returns the formatted pressure string.</returns>
        Public Shared Function GetPressureString(unitStandard As UnitStandards, psi As Double, digits As Integer) As String
            Return GetPressureString(unitStandard, psi, digits, String.Empty)
        End Function

        ''' <summary>
        ''' Converts the given pressure value in Psi to a presentable pressure string value.
        ''' </summary>
        ''' <param name="unitStandard">The system of measurement.</param>
        ''' <param name="psi">The value to convert in Psi.</param>
        ''' <param name="digits">The number of decimal points to round the result.</param>
        ''' <param name="unknown">The default value to return in the event the pressure value is undefined (zero, negative or null).</param>
        ''' <returns>Returns the formatted pressure string.</returns>
        Public Shared Function GetPressureString(unitStandard As UnitStandards, psi As Double, digits As Integer, unknown As String) As String
            ' As with lengths, a zero or negative pressure returns unknown only when unknown is
            ' not empty. Any standard other than English is shown in MPa.
            If psi > 0 Or String.IsNullOrEmpty(unknown) Then
                Dim pressure As Double = If(unitStandard = UnitStandards.English, psi, ConvertPressure(psi, PressureUnits.Psi, PressureUnits.MPa))
                ' With the default metric precision of 4, 50 psi is 0.3447375 MPa and prints as
                ' "0.3447 MPa".
                Return Math.Round(pressure, digits) & If(unitStandard = UnitStandards.English, " psi", " MPa")
            Else
                Return unknown
            End If
        End Function

#End Region

#Region "Density Utilities"

        Public Enum DensityUnits
            KilogramPerCubicMeter = 0
            PoundPerCubicFoot = 1
        End Enum

        ''' <summary>
        ''' Perform a simple conversion from one system of measurement to another for the provided density value.
        ''' </summary>
        ''' <param name="densityValue">The density value to be converted.</param>
        ''' <param name="fromUnit">The original measurement unit.</param>
        ''' <param name="toUnit">The target measurement unit.</param>
        ''' <returns>Returns the converted value, if a conversion was needed. Otherwise, the original value is returned.</returns>
        Public Shared Function ConvertDensity(densityValue As Double, fromUnit As DensityUnits, toUnit As DensityUnits) As Double
            Select Case toUnit
                Case DensityUnits.KilogramPerCubicMeter
                    Select Case fromUnit
                        ' 1 lb/ft3 = 16.018463374 kg/m3, so 62.4 lb/ft3 gives about 999.55 kg/m3.
                        Case DensityUnits.PoundPerCubicFoot : Return densityValue * 16.018463374 ' 1 lb/ft3 = 16.018463374 kg/m3
                    End Select
                Case DensityUnits.PoundPerCubicFoot
                    Select Case fromUnit
                        Case DensityUnits.KilogramPerCubicMeter : Return densityValue / 16.018463374 ' 1 lb/ft3 = 16.018463374 kg/m3
                    End Select
            End Select

            Return densityValue
        End Function

        ''' <summary>
        ''' Perform a conversion from Specific Volume to its Density equivalent.
        ''' </summary>
        ''' <param name="specificVolumeValue">The specific volume value to be converted.</param>
        ''' <returns>Returns the converted density value, if applicable.</returns>
        Public Shared Function GetDensity(specificVolumeValue As Double) As Double
            ' Specific volume and density are reciprocals, so 0.001 m3/kg gives 1000 kg/m3. A zero
            ' or negative input returns 0 instead of dividing by zero.
            If specificVolumeValue > 0 Then Return 1 / specificVolumeValue
            Return 0
        End Function

        ''' <summary>
        ''' Perform a conversion from Density to its Specific Volume equivalent.
        ''' </summary>
        ''' <param name="densityValue">The density value to be converted.</param>
        ''' <returns>Returns the converted specific volume, if applicable.</returns>
        Public Shared Function GetSpecificVolume(densityValue As Double) As Double
            ' A density of 1000 kg/m3 gives 0.001 m3/kg. A zero or negative input returns 0, which
            ' callers downstream treat as a valid specific volume.
            If densityValue > 0 Then Return 1 / densityValue
            Return 0
        End Function

#End Region

#Region "Viscosity Utilities"

        Public Enum ViscosityUnits
            cP = 0
            PoundForceSecondPerSquareFoot = 1
        End Enum

        ''' <summary>
        ''' Perform a simple conversion from one system of measurement to another for the provided viscosity value.
        ''' </summary>
        ''' <param name="viscosityValue">The viscosity value to be converted.</param>
        ''' <param name="fromUnit">The original measurement unit.</param>
        ''' <param name="toUnit">The target measurement unit.</param>
        ''' <returns>Returns the converted value, if a conversion was needed. Otherwise, the original value is returned.</returns>
        Public Shared Function ConvertViscosity(viscosityValue As Double, fromUnit As ViscosityUnits, toUnit As ViscosityUnits) As Double
            Select Case toUnit
                Case ViscosityUnits.cP
                    Select Case fromUnit
                        ' 1 lbf·s/ft2 = 47880.259 cP, so 0.001 lbf·s/ft2 gives about 47.88 cP.
                        Case ViscosityUnits.PoundForceSecondPerSquareFoot : Return viscosityValue * 47880.259 ' 1 lbf•s/ft2 = 47880.259 cP
                    End Select
                Case ViscosityUnits.PoundForceSecondPerSquareFoot
                    Select Case fromUnit
                        Case ViscosityUnits.cP : Return viscosityValue / 47880.259 ' 1 lbf•s/ft2 = 47880.259 cP
                    End Select
            End Select

            Return viscosityValue
        End Function

#End Region

#Region "Miscellaneous Calculators"

        ''' <summary>
        ''' Calculates the theoretical velocity of fluid as it passes through a pipe of known dimension and volumetric flow rate per hour.
        ''' </summary>
        '''
        ''' <param name="pipeInnerRadiusFeet">The measured Inner radius of the pipe whose dimensions the volumetric flow rate will be traversing (in feet).
        ''' "Inner" in this context reference the area of greatest concern for friction loss assessment.</param>
        ''' <param name="fluidDensity">The specific density of the fluid to be measured.</param>
        ''' <param name="fluidFlowRatePerHour">Volumetric flow rate of the fluid per hour.</param>
        ''' <param name="unitStandard">The measurement system to convert between.</param>
        ''' <returns>The theoretical velocity speed of the fluid.</returns>
        Public Shared Function GetFluidVelocity(
                                          pipeInnerRadiusFeet As Double,
                                          fluidDensity As Double,
                                          fluidFlowRatePerHour As Double,
                                          unitStandard As UnitStandards) As Double

            ' The radius is always given in feet and becomes metres only for Metric, so density
            ' and flow rate must already be in the matching system.
            Dim r As Double = pipeInnerRadiusFeet
            If unitStandard = UnitStandards.Metric Then r = ConvertLength(r, LengthUnits.Foot, LengthUnits.Meter) 'Change to Metric system measurements

            ' A zero or negative radius throws instead of dividing by a zero area.
            If r > 0 Then
                ' The flow rate is multiplied by specific volume (1 / density), so it is handled
                ' as mass per hour and turned into volume per hour. Dividing by the bore area
                ' gives length per hour, and dividing by 3600 gives length per second. For
                ' example, r = 0.5 ft, density 62.4 lb/ft3 and 62400 lb/h give 1000 ft3/h over
                ' 0.7854 ft2, about 1273 ft/h or 0.354 ft/s. A density of zero or below gives a
                ' specific volume of 0 and so a velocity of 0, without an error.
                Return (fluidFlowRatePerHour * GetSpecificVolume(fluidDensity)) / (Math.PI * Math.Pow(r, 2)) / 3600.0 'Get velocity per second
            Else
                Throw New Exception("Pipe inner radius not provided.")
            End If
        End Function

        ''' <summary>
        ''' Calculates the rate of flow of a Fluid per Hour.
        ''' </summary>
        '''
        ''' <param name="pipeInnerRadiusFeet">The measured radius of the pipe in feet whose volumetric flow rate is to be derived.</param>
        ''' <param name="fluidDensity">The density of the named Fluid whose volumetric flow rate is to be derived.</param>
        ''' <param name="fluidVelocityPerSecond">The rate of velocity of the named Fluid per second.</param>
        ''' <param name="unitStandard">The measurement system to convert between.</param>
        ''' <returns>Rate of the volumetric flow of a given Fluid per hour.</returns>
        Public Shared Function GetFluidFlowRate(
                                          pipeInnerRadiusFeet As Double,
                                          fluidDensity As Double,
                                          fluidVelocityPerSecond As Double,
                                          unitStandard As UnitStandards) As Double

            ' Density is checked before the radius, so a call missing both reports the density.
            If fluidDensity > 0 Then
                Dim specificVolume As Double = GetSpecificVolume(fluidDensity)

                Dim r As Double = pipeInnerRadiusFeet
                If unitStandard = UnitStandards.Metric Then r = ConvertLength(r, LengthUnits.Foot, LengthUnits.Meter) 'Change to Metric system measurements
                If r > 0 Then
                    ' This is the inverse of GetFluidVelocity: area times 3600 times velocity
                    ' gives volume per hour, and dividing by specific volume gives mass per hour.
                    ' With r = 0.5 ft, 0.354 ft/s and 62.4 lb/ft3 this is about 62,460 lb/h.
                    Return (Math.PI * Math.Pow(r, 2)) * 3600.0 * fluidVelocityPerSecond / specificVolume
                Else
                    Throw New Exception("Pipe inner radius not provided.")
                End If
            Else
                Throw New Exception("Fluid density not provided.")
            End If
        End Function

#End Region

    End Class

End Namespace
