' Models a pipe by nominal size, schedule, outer diameter, wall thickness and material, and
' derives display names and an inner diameter from them. InnerDiameter prefers a per-schedule
' table entry for the current schedule, and otherwise computes the value from outer diameter and
' wall thickness. Process and ProcessConfiguration halve that value and divide it by 12 for their
' flow figures. ObjectGraph writes the scalar fields and the material name into a JObject, and
' FillFromObjectGraph reads them back, resolving the material by name; the per-schedule table
' takes no part in that round trip.
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Processes

    <Serializable> Public Class Pipe : Inherits Shenker.Library.ObjectBase : Implements IEquatable(Of Pipe)

#Region " Class Variables "

        ' diameter in inches or mm
        Private _size As Double

        ''' <summary>
        ''' Selects which entry of _innerDiameterSchedules InnerDiameter uses; Other, the default
        ''' value 0, skips the table.
        ''' </summary>
        Private _schedule As Schedules

        ''' <summary>
        ''' Together with _wallThickness this gives the fallback inner diameter when no table entry
        ''' applies.
        ''' </summary>
        Private _outerDiameter As Double
        Private _wallThickness As Double

        ''' <summary>
        ''' Inner diameter per schedule; created empty by the constructor, copied by DeepCopy and
        ''' not serialized.
        ''' </summary>
        Private _innerDiameterSchedules As Dictionary(Of Schedules, Double)
        Private _material As Material

#End Region

#Region " Size "

        Public Property Size() As Double
            Get
                Return _size
            End Get
            Set(value As Double)
                _size = value
            End Set
        End Property

#End Region

#Region " Schedule "

        Public Property Schedule() As Schedules
            Get
                Return _schedule
            End Get
            Set(value As Schedules)
                _schedule = value
            End Set
        End Property

        Public ReadOnly Property ScheduleName() As String
            Get
                Return GetScheduleName(_schedule)
            End Get
        End Property

        ''' <summary>
        ''' Passes the enum member name, such as "_40" for Schedules._40, to RightFrom with an
        ''' underscore; the members carry a leading underscore because Visual Basic identifiers
        ''' cannot begin with a digit.
        ''' </summary>
        Public Shared Function GetScheduleName(schedule As Schedules) As String
            Return Shenker.Library.Utilities.TextUtil.RightFrom(schedule.ToString, "_")
        End Function

        Public ReadOnly Property ScheduleNameShort() As String
            Get
                ' Same split as GetScheduleName, then Left keeps at most three characters and
                ' returns shorter strings whole.
                Return Left(Shenker.Library.Utilities.TextUtil.RightFrom(_schedule.ToString, "_"), 3)
            End Get
        End Property

        Public ReadOnly Property SizeName As String
            Get
                ' Zero or negative sizes, including the default of the parameterless constructor,
                ' display as Other; a size of 2.5 displays as 2.5 followed by a double-quote inch
                ' mark.
                If _size > 0 Then
                    Return _size & """"
                Else
                    Return "Other"
                End If
            End Get
        End Property

        Public ReadOnly Property SizeNameShort As String
            Get
                If _size > 0 Then
                    ' Relies on implicit conversion of the Double to the String result, so 2.5
                    ' gives "2.5" with no inch mark.
                    Return _size
                Else
                    Return "Oth"
                End If
            End Get
        End Property

#End Region

#Region " Diameter "

        Public Property OuterDiameter() As Double
            Get
                Return _outerDiameter
            End Get
            Set(value As Double)
                _outerDiameter = value
            End Set
        End Property

        Public Property InnerDiameterSchedules() As Dictionary(Of Schedules, Double)
            Get
                Return _innerDiameterSchedules
            End Get
            Set(value As Dictionary(Of Schedules, Double))
                _innerDiameterSchedules = value
            End Set
        End Property

        Public ReadOnly Property InnerDiameter() As Double
            Get
                ' A table entry for the current schedule wins over the computed value; Other never
                ' looks in the table.
                If _schedule <> Schedules.Other Then
                    If _innerDiameterSchedules.ContainsKey(_schedule) Then Return _innerDiameterSchedules(_schedule)
                End If

                ' Fallback of outer diameter minus both walls, e.g. 2.375 - 2 * 0.154 = 2.067;
                ' with no outer diameter, 0 is returned instead of minus twice the wall.
                If _outerDiameter > 0 Then
                    Return _outerDiameter - (2 * _wallThickness)
                Else
                    Return 0
                End If
            End Get
        End Property

        Public ReadOnly Property InnerRadius() As Double
            Get
                Return Me.InnerDiameter / 2
            End Get
        End Property

        Public ReadOnly Property InnerDiameterScheduleList() As List(Of String)
            Get
                Dim l As New List(Of String)
                ' Lists only schedules that have a table entry, in the dictionary's enumeration
                ' order, using the same underscore split as GetScheduleName.
                For Each schedule As Schedules In _innerDiameterSchedules.Keys
                    l.Add(Shenker.Library.Utilities.TextUtil.RightFrom(schedule.ToString, "_"))
                Next
                Return l
            End Get
        End Property

#End Region

#Region " Wall Thickness "

        Public Property WallThickness() As Double
            Get
                Return _wallThickness
            End Get
            Set(value As Double)
                _wallThickness = value
            End Set
        End Property

#End Region

#Region " Material "

        Public Property Material() As Material
            Get
                Return _material
            End Get
            Set(value As Material)
                _material = value
            End Set
        End Property

        Public ReadOnly Property HasMaterial As Boolean
            Get
                ' Depends on the name only, so a Material whose name is empty counts as no
                ' material.
                Return Not String.IsNullOrEmpty(Me.Material.Name)
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New()
            Me.New(0)
        End Sub

        Public Sub New(size As Double)
            Me.New(size, 0)
        End Sub

        ''' <summary>
        ''' Every constructor ends here; schedule starts as Other and wall thickness as 0, so
        ''' InnerDiameter is 0 unless an outer diameter is passed.
        ''' </summary>
        Public Sub New(size As Double, outerDiameter As Double)

            _size = size
            _outerDiameter = outerDiameter

            ' Creating the table and Material here lets InnerDiameter, HasMaterial and ObjectGraph
            ' dereference them on a new instance.
            _innerDiameterSchedules = New Dictionary(Of Schedules, Double)
            _material = New Material

        End Sub


#End Region

#Region " Schedules - Steel "

        ''' <summary>
        ''' ObjectGraph stores the member name, not the number, so saved graphs depend on these
        ''' names rather than their order.
        ''' </summary>
        Public Enum Schedules
            Other = 0
            _5S
            _10S
            _10
            _20
            _30
            _STD
            _40
            _60
            _XH
            _80
            _100
            _120
            _140
            _160
            _XXH
        End Enum

#End Region

#Region " Methods "

        Public Shared Operator =(left As Pipe, right As Pipe) As Boolean
            ' EqualityComparer(Of Pipe).Default returns True for two Nothing operands, False when
            ' only one is Nothing, and otherwise calls the IEquatable Equals below.
            Return EqualityComparer(Of Pipe).Default.Equals(left, right)
        End Operator

        Public Shared Operator <>(left As Pipe, right As Pipe) As Boolean
            Return Not EqualityComparer(Of Pipe).Default.Equals(left, right)
        End Operator

        ''' <summary>
        ''' The clone gets its own schedule table and its own copy of the Material.
        ''' </summary>
        Public Function DeepCopy() As Pipe
            ' MemberwiseClone copies the value-type fields as they are and leaves the dictionary
            ' and Material shared, so both are replaced next.
            Dim cpy As Pipe = CType(Me.MemberwiseClone(), Pipe)
            If Me.InnerDiameterSchedules IsNot Nothing Then cpy.InnerDiameterSchedules = New Dictionary(Of Schedules, Double)(Me.InnerDiameterSchedules)
            cpy.Material = CType(Me.Material.DeepCopy(), Material)
            Return cpy
        End Function

        Public Overloads Function Equals(other As Pipe) As Boolean Implements IEquatable(Of Pipe).Equals
            ' And binds tighter than Or, so two pipes are equal when their sizes match, or when
            ' both outer diameter and wall thickness match; schedule and material are not
            ' compared.
            Return Me.Size = other.Size Or Me.OuterDiameter = other.OuterDiameter And Me.WallThickness = other.WallThickness
        End Function
#End Region

#Region " Object Graph "


        Public Overridable Overloads ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Every key gets keyPrefix in front; Schedule is stored as its enum member name and
        ''' Material only by name.
        ''' </summary>
        Public Overridable Overloads ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim superObjGraph As New JObject

                superObjGraph(keyPrefix & "Size") = _size
                superObjGraph(keyPrefix & "Schedule") = _schedule.ToString
                superObjGraph(keyPrefix & "OuterDiameter") = _outerDiameter
                superObjGraph(keyPrefix & "WallThickness") = _wallThickness
                superObjGraph(keyPrefix & "Material") = _material.Name

                Return superObjGraph
            End Get
        End Property

        Public Overridable Overloads Sub FillFromObjectGraph(jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overridable Overloads Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)

            ' Missing numeric keys default to 0, and an unreadable schedule falls back to Other,
            ' the last argument of ParseEnum.
            _size = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Size", 0))
            _schedule = Helper.ParseEnum(GetType(Schedules), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Schedule"), Schedules.Other)
            _outerDiameter = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OuterDiameter", 0))
            _wallThickness = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WallThickness", 0))
            ' Replaces the Material with the one GetMaterialByName returns for the stored name
            ' instead of filling the existing object; the schedule table is left as it was.
            _material = EngineeringHelper.GetMaterialByName(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Material"))

        End Sub

#End Region

    End Class

End Namespace
