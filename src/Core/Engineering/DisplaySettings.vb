' Holds two unit-standard choices, one for dimensions and one for environment values, both
' starting as English, plus a PDF-form flag. ObjectGraph writes the two unit settings into a
' JObject as enum names under optionally prefixed keys. FillFromObjectGraph reads them back from
' the same keys. IsPDFForm is never written or read by either path.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json.Linq

Namespace Core.Engineering


    ''' <summary>
    ''' Pertinent information for displaying data in a user-friendly manner.
    ''' </summary>
    <Serializable()>
Public Class DisplaySettings

        Private _dimensionUnitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English

        Private _environmentUnitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English

        Public Property DimensionUnits() As EngineeringUtil.UnitStandards
            Get
                Return _dimensionUnitStandard
            End Get
            Set(ByVal value As EngineeringUtil.UnitStandards)
                _dimensionUnitStandard = value
            End Set
        End Property

        Public Property EnvironmentUnits() As EngineeringUtil.UnitStandards
            Get
                Return _environmentUnitStandard
            End Get
            Set(ByVal value As EngineeringUtil.UnitStandards)
                _environmentUnitStandard = value
            End Set
        End Property

        Public Property IsPDFForm As Boolean

        Public ReadOnly Property ObjectGraph() As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        Public ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                Dim jObj As New JObject()
                ' The prefix is joined directly to the key, so prefix "Pdf" with English gives
                ' {"PdfDimensionUnits": "English"}; an empty prefix leaves the plain key name.
                jObj(keyPrefix + "DimensionUnits") = Me.DimensionUnits.ToString()
                jObj(keyPrefix + "EnvironmentUnits") = Me.EnvironmentUnits.ToString()
                Return jObj
            End Get
        End Property

        Public Sub FillFromObjectGraph(ByVal jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' The prefix must match the one given to ObjectGraph, or the lookups use different keys.
        ''' English is passed as the third argument to Helper.ParseEnum for each setting, and each
        ''' setting is parsed on its own.
        ''' </summary>
        Public Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            Me.DimensionUnits = Helper.ParseEnum(GetType(EngineeringUtil.UnitStandards), _
                   AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "DimensionUnits"), _
                   EngineeringUtil.UnitStandards.English)
            Me.EnvironmentUnits = Helper.ParseEnum(GetType(EngineeringUtil.UnitStandards), _
                   AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "EnvironmentUnits"), _
                   EngineeringUtil.UnitStandards.English)
        End Sub

    End Class


End Namespace
