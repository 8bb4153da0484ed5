' Stand-in for Shenker.Library.Utilities: text, database-value, math, enum and date helpers.
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text

Namespace Shenker.Library.Utilities

    Partial Public Module TextUtil

        Public Const SYMBOL_DEGREES As String = ChrW(176)
        Public Const SYMBOL_SLASHZERO As String = ChrW(216)
        Public Const SYMBOL_ANGLE As String = ChrW(8736)
        Public Const SYMBOL_PLUSMINUS As String = ChrW(177)
        Public Const SYMBOL_OMEGA As String = ChrW(937)
        Public Const SYMBOL_ALPHA_LOWER As String = ChrW(945)

        Public Enum RenderAsTypes
            Text
            Html
        End Enum

        Public Enum IDTypes
            Numeric
            Alpha
            AlphaNumeric
        End Enum

        Public Enum TextCase
            Lower
            Upper
            Mixed
        End Enum

        ''' <summary>Turns empty text into Nothing (so the database gets NULL); both in place and as the result.</summary>
        <Extension>
        Public Function ConfirmNull(ByRef value As String) As String
            If String.IsNullOrEmpty(value) Then value = Nothing
            Return value
        End Function

        Public Function ParseInt(value As Object, Optional defaultValue As Integer = 0) As Integer
            Dim d As Double
            If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Double.TryParse(value.ToString(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return CInt(Math.Truncate(d))
            Return defaultValue
        End Function

        Public Function ParseDbl(value As Object, Optional defaultValue As Double = 0) As Double
            Dim d As Double
            If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Double.TryParse(value.ToString(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return defaultValue
        End Function

        Public Function ParseDec(value As Object, Optional defaultValue As Decimal = 0) As Decimal
            Dim d As Decimal
            If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Decimal.TryParse(value.ToString(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return defaultValue
        End Function

        Public Function ParseBool(value As Object, Optional defaultValue As Boolean = False) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Dim s = value.ToString().Trim()
            Dim b As Boolean
            If Boolean.TryParse(s, b) Then Return b
            Select Case s.ToLowerInvariant()
                Case "1", "-1", "yes", "y", "on" : Return True
                Case "0", "no", "n", "off" : Return False
            End Select
            Return defaultValue
        End Function

        Public Function ParseDate(value As Object, Optional defaultValue As Date? = Nothing) As Date?
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            If TypeOf value Is Date Then Return CDate(value)
            Dim d As Date
            If Date.TryParse(value.ToString(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return defaultValue
        End Function

        Public Function ParseEnum(enumType As Type, value As String, defaultValue As Object) As Object
            Return Helper.ParseEnum(enumType, value, defaultValue)
        End Function

        Public Function ParseDictionaryVal(dict As Object, key As Object) As Object
            If dict Is Nothing OrElse key Is Nothing Then Return Nothing
            If dict.ContainsKey(key) Then Return dict(key)
            Return Nothing
        End Function

        Public Function SplitIntoListOfString(value As String, Optional delimiter As String = "|") As List(Of String)
            If String.IsNullOrEmpty(value) Then Return New List(Of String)
            Return value.Split({delimiter}, StringSplitOptions.None).ToList()
        End Function

        Public Function SplitIntoListOfKeyValuePair(value As String, itemDelimiter As String, keyValueDelimiter As String, defaultValue As String) As List(Of KeyValuePair(Of String, String))
            Dim rv As New List(Of KeyValuePair(Of String, String))
            For Each item In SplitIntoListOfString(value, itemDelimiter)
                Dim i = item.IndexOf(keyValueDelimiter, StringComparison.Ordinal)
                If i < 0 Then
                    rv.Add(New KeyValuePair(Of String, String)(item, defaultValue))
                Else
                    rv.Add(New KeyValuePair(Of String, String)(item.Substring(0, i), item.Substring(i + keyValueDelimiter.Length)))
                End If
            Next
            Return rv
        End Function

        <Extension>
        Public Function JoinFromListOfString(values As IEnumerable(Of String), Optional delimiter As String = "|") As String
            If values Is Nothing Then Return String.Empty
            Return String.Join(delimiter, values)
        End Function

        Public Function JoinFromListOfDouble(values As IEnumerable(Of Double), Optional delimiter As String = "|") As String
            If values Is Nothing Then Return String.Empty
            Return String.Join(delimiter, values.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>Text before the first marker (ending with the marker, with includeMarker), or the whole text when the marker is absent.</summary>
        Public Function LeftTo(value As String, marker As String, Optional includeMarker As Boolean = False) As String
            If value Is Nothing Then Return String.Empty
            Dim i = value.IndexOf(marker, StringComparison.Ordinal)
            Return If(i < 0, value, value.Substring(0, i + If(includeMarker, marker.Length, 0)))
        End Function

        Public Function LeftToLast(value As String, marker As String) As String
            If value Is Nothing Then Return String.Empty
            Dim i = value.LastIndexOf(marker, StringComparison.Ordinal)
            Return If(i < 0, value, value.Substring(0, i))
        End Function

        ''' <summary>Text after the first marker (starting with the marker, with includeMarker), or the whole text when the marker is absent.</summary>
        Public Function RightFrom(value As String, marker As String, Optional includeMarker As Boolean = False) As String
            If value Is Nothing Then Return String.Empty
            Dim i = value.IndexOf(marker, StringComparison.Ordinal)
            Return If(i < 0, value, value.Substring(i + If(includeMarker, 0, marker.Length)))
        End Function

        Public Function RightFromLast(value As String, marker As String) As String
            If value Is Nothing Then Return String.Empty
            Dim i = value.LastIndexOf(marker, StringComparison.Ordinal)
            Return If(i < 0, value, value.Substring(i + marker.Length))
        End Function

        Public Function Between(value As String, startMarker As String, endMarker As String) As String
            Return LeftTo(RightFrom(value, startMarker), endMarker)
        End Function

        Public Function BetweenCurlyBraces(value As String) As String
            Return Between(value, "{", "}")
        End Function

        ''' <summary>Replaces in place and returns the result.</summary>
        Public Function Replace(ByRef value As String, find As String, replacement As String) As String
            If value IsNot Nothing AndAlso Not String.IsNullOrEmpty(find) Then value = value.Replace(find, If(replacement, ""))
            Return value
        End Function

        ''' <summary>Removes every occurrence in place and returns the result.</summary>
        Public Function Strip(ByRef value As String, remove As String) As String
            Return Replace(value, remove, String.Empty)
        End Function

        Public Function StripSpaces(value As Object) As String
            Return If(value, "").ToString().Replace(" ", "")
        End Function

        Public Function StripQuotes(value As String) As String
            Return If(value, "").Replace("""", "").Replace("'", "")
        End Function

        Public Function Wrap(value As String, wrapper As String) As String
            Return wrapper & value & wrapper
        End Function

        Public Function EncodeScript(value As String) As String
            Return HttpUtility.JavaScriptStringEncode(If(value, ""))
        End Function

        ''' <summary>"MustShip" gives "Must Ship".</summary>
        Public Function GetParsedOnTitleCase(value As String) As String
            Return SeparateOnTitleCase(value)
        End Function

        Public Function SeparateOnTitleCase(value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Dim sb As New StringBuilder
            For i = 0 To value.Length - 1
                Dim c = value(i)
                If i > 0 AndAlso Char.IsUpper(c) AndAlso (Char.IsLower(value(i - 1)) OrElse (i + 1 < value.Length AndAlso Char.IsLower(value(i + 1)) AndAlso Char.IsLetter(value(i - 1)))) Then sb.Append(" "c)
                sb.Append(c)
            Next
            Return sb.ToString()
        End Function

        Public Function BooleanToYesNo(value As Boolean) As String
            Return If(value, "Yes", "No")
        End Function

        Public Function ApplyStyleClass(value As String, cssClass As String) As String
            Return $"<span class=""{cssClass}"">{value}</span>"
        End Function

        Public Function EmailLink(address As String) As String
            Return $"<a href=""mailto:{address}"">{address}</a>"
        End Function

        Public Function RenderNewLine(Optional renderAs As RenderAsTypes = RenderAsTypes.Html) As String
            Return If(renderAs = RenderAsTypes.Html, "<br />", vbCrLf)
        End Function

        Public Function RenderTab(Optional renderAs As RenderAsTypes = RenderAsTypes.Html) As String
            Return If(renderAs = RenderAsTypes.Html, "&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
        End Function

        Public Function RenderSpaces(count As Integer) As String
            Return String.Concat(Enumerable.Repeat("&nbsp;", Math.Max(0, count)))
        End Function

        Public Function GetHash(value As String, algorithm As String) As String
            Using h = HashAlgorithm.Create(algorithm)
                Return BitConverter.ToString(h.ComputeHash(Encoding.UTF8.GetBytes(If(value, "")))).Replace("-", "")
            End Using
        End Function

        Private ReadOnly _random As New Random()

        Public Function GenerateID(idType As IDTypes, length As Integer, Optional startWithLetter As Boolean = False, Optional textCase As TextCase = TextCase.Mixed) As String
            Const letters = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
            Const digits = "0123456789"
            Dim pool = If(idType = IDTypes.Numeric, digits, If(idType = IDTypes.Alpha, letters, letters & digits))
            Dim sb As New StringBuilder
            SyncLock _random
                For i = 0 To length - 1
                    Dim p = If(i = 0 AndAlso startWithLetter AndAlso idType <> IDTypes.Numeric, letters, pool)
                    sb.Append(p(_random.Next(p.Length)))
                Next
            End SyncLock
            Dim s = sb.ToString()
            Return If(textCase = TextCase.Lower, s.ToLowerInvariant(), If(textCase = TextCase.Upper, s.ToUpperInvariant(), s))
        End Function

    End Module

    Partial Public Module DBUtil

        ''' <summary>The column's value, or the default for DBNull and for a column the row does not have.</summary>
        Public Function CheckFieldForNull(row As DataRow, column As String, defaultValue As Object) As Object
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return defaultValue
            Return CheckValueForNull(row(column), defaultValue)
        End Function

        Public Function CheckFieldForNull(view As DataView, column As String, rowIndex As Integer, defaultValue As Object) As Object
            If view Is Nothing OrElse rowIndex >= view.Count OrElse Not view.Table.Columns.Contains(column) Then Return defaultValue
            Return CheckValueForNull(view(rowIndex)(column), defaultValue)
        End Function

        Public Function CheckValueForNull(value As Object, defaultValue As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Return value
        End Function

        ''' <summary>Text is stored HTML-encoded. WebUtility, not HttpUtility: on Mono HttpUtility's encoder reads the
        ''' web configuration, which switches ConfigurationManager away from an App.config outside a site.</summary>
        <Extension>
        Public Function Encode(value As String) As String
            If value Is Nothing Then Return Nothing
            Return System.Net.WebUtility.HtmlEncode(value)
        End Function

        <Extension>
        Public Function Decode(value As String) As String
            If value Is Nothing Then Return Nothing
            Return System.Net.WebUtility.HtmlDecode(value)
        End Function

        ''' <summary>True for a non-null, non-zero @Error value.</summary>
        Public Function ErrorOccured(value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            Return TextUtil.ParseInt(value, 1) <> 0
        End Function

        Public Function GetFirstDataTable(ds As DataSet) As DataTable
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Nothing
            Return ds.Tables(0)
        End Function

        Public Function GetFirstDataRow(dt As DataTable) As DataRow
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        Public Function GetFirstDataRow(ds As DataSet, tableName As String) As DataRow
            If ds Is Nothing OrElse Not ds.Tables.Contains(tableName) Then Return Nothing
            Return GetFirstDataRow(ds.Tables(tableName))
        End Function

        Public Sub AppendTableName(ByRef tableNames As String(), name As String)
            Dim l = If(tableNames, New String() {}).ToList()
            l.Add(name)
            tableNames = l.ToArray()
        End Sub

        Public Function GetDataDictionary(dt As DataTable, keyField As String) As Dictionary(Of Object, Dictionary(Of String, Object))
            Dim rv As New Dictionary(Of Object, Dictionary(Of String, Object))
            If dt Is Nothing Then Return rv
            For Each r As DataRow In dt.Rows
                Dim d As New Dictionary(Of String, Object)
                For Each c As DataColumn In dt.Columns
                    d(c.ColumnName) = CheckValueForNull(r(c), Nothing)
                Next
                rv(r(keyField)) = d
            Next
            Return rv
        End Function

    End Module

    Partial Public Module MathUtil

        Private ReadOnly _random As New Random()

        ''' <summary>Linear interpolation in a sorted table; outside the table the nearest end segment is extended.</summary>
        Public Function GetLinearInterpolation(x As Double, table As SortedDictionary(Of Double, Double)) As Double
            If table Is Nothing OrElse table.Count = 0 Then Throw New ArgumentException("The table is empty.")
            Dim keys = table.Keys.ToList()
            If keys.Count = 1 Then Return table(keys(0))
            Dim i = 1
            While i < keys.Count - 1 AndAlso x > keys(i)
                i += 1
            End While
            Dim x0 = keys(i - 1), x1 = keys(i)
            Return table(x0) + (x - x0) * (table(x1) - table(x0)) / (x1 - x0)
        End Function

        ''' <summary>The smallest value; 0 for an empty list.</summary>
        Public Function Min(values As List(Of Double)) As Double
            If values Is Nothing OrElse values.Count = 0 Then Return 0
            Return values.Min()
        End Function

        Public Function Min(a As Integer, b As Integer) As Integer
            Return Math.Min(a, b)
        End Function

        ''' <summary>The largest value; 0 for an empty list.</summary>
        Public Function Max(values As List(Of Double)) As Double
            If values Is Nothing OrElse values.Count = 0 Then Return 0
            Return values.Max()
        End Function

        Public Function Average(a As Double, b As Double) As Double
            Return (a + b) / 2
        End Function

        Public Function SquareRootOfSumOfSquares(values As List(Of Double)) As Double
            Return Math.Sqrt(values.Sum(Function(v) v * v))
        End Function

        ''' <summary>A random whole number from min to max, both included.</summary>
        Public Function GetRandomNext(min As Integer, max As Integer) As Integer
            SyncLock _random
                Return _random.Next(min, max + 1)
            End SyncLock
        End Function

    End Module

    Partial Public Module Helper

        ''' <summary>The enum member named by value (case-insensitive; a member written with a leading "_" matches too), else the default.</summary>
        Public Function ParseEnum(enumType As Type, value As String, defaultValue As Object) As Object
            If enumType Is Nothing OrElse String.IsNullOrWhiteSpace(value) Then Return defaultValue
            Dim s = value.Trim()
            For Each candidate In {s, "_" & s}
                For Each n In [Enum].GetNames(enumType)
                    If String.Equals(n, candidate, StringComparison.OrdinalIgnoreCase) Then Return [Enum].Parse(enumType, n)
                Next
            Next
            Dim number As Long
            If Long.TryParse(s, number) AndAlso [Enum].IsDefined(enumType, [Enum].ToObject(enumType, number)) Then Return [Enum].ToObject(enumType, number)
            Return defaultValue
        End Function

        Public Function GetEnumValueFromName(enumType As Type, name As String, defaultValue As Object) As Object
            Return ParseEnum(enumType, name, defaultValue)
        End Function

    End Module

    Partial Public Module DateUtil

        Private ReadOnly _eastern As TimeZoneInfo = FindEastern()

        Private Function FindEastern() As TimeZoneInfo
            For Each id In {"America/New_York", "Eastern Standard Time"}
                Try
                    Return TimeZoneInfo.FindSystemTimeZoneById(id)
                Catch ex As Exception
                End Try
            Next
            Return TimeZoneInfo.CreateCustomTimeZone("Eastern", TimeSpan.FromHours(-5), "Eastern", "Eastern")
        End Function

        Public Function UTCToEasternTimezone(value As Date?) As Date?
            If Not value.HasValue Then Return Nothing
            Return TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(value.Value, DateTimeKind.Utc), _eastern)
        End Function

    End Module

    Partial Public Module ObjectUtil
        Public Function GetTypeConverter(typeName As String) As ComponentModel.TypeConverter
            Return ComponentModel.TypeDescriptor.GetConverter(Type.GetType(typeName, True))
        End Function
    End Module

End Namespace
