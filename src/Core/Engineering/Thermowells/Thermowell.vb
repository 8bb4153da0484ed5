' Holds a thermowell design project and a quote request for a thermowell design. The project keeps
' its design reports in four lists, one per connection type: threaded, flanged, socket weld and
' weld-in. Every combined view and export walks those lists in that same order. GetDataSet writes
' one row per tag number into a separate table for each connection type. The InTools exports
' gather everything into one table or one CSV text, and skip any report whose process
' configuration has no Id. The quote request wraps one design configuration along with sensor
' quantities, and its constructors mark it as a thermowell request.
Imports LANDAVEL.Apps.Common.Core.Repair
Imports LANDAVEL.Apps.Common.Core.MasterData
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Core.Sales
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Catalog
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Extensions
Imports Shenker.Library.Collections
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells

    <Serializable()>
    Public Class ThermowellDesignProject
        Inherits BusinessObject
        Implements IMemberChild

        ''' <summary>
        ''' Unknown has the implicit value 0, so a field of this type starts as Unknown until it is
        ''' assigned. The named codes are spaced by 10.
        ''' </summary>
        Public Enum ExportShipCodes
            Unknown
            Accelerated = 10
            Estimated = 20
            MustShip = 30
            Est_RC = 40
            MSO_RC = 50
            Swifty = 60
        End Enum
        ''' <summary>
        ''' Only Est_RC and MSO_RC get fixed display text. Every other value, including Unknown,
        ''' passes its enum name to TextUtil.GetParsedOnTitleCase. For example, MustShip passes the
        ''' text "MustShip". An integer that matches no member passes its digits, because
        ''' Enum.ToString falls back to the number.
        ''' </summary>
        Public Shared Function GetExportShipCodeString(ByVal exportShipCode As ExportShipCodes)
            Select Case exportShipCode
                Case ExportShipCodes.Est_RC : Return "Est RC"
                Case ExportShipCodes.MSO_RC : Return "MSO RC"
                Case Else : Return TextUtil.GetParsedOnTitleCase(exportShipCode.ToString)
            End Select
        End Function

        ' Kept in BusinessObject's store, which its ObjectGraph writes and reads.
        Public Property UserId As String Implements IMemberChild.UserId
            Get
                Return MyBase.UserId
            End Get
            Set(ByVal value As String)
                MyBase.UserId = value
            End Set
        End Property
        ''' <summary>
        ''' Stored only on this class, unlike UserId, which goes through the base class.
        ''' </summary>
        Private _groupId As String
        Public Property GroupId As String
            Get
                Return Me._groupId
            End Get
            Set(ByVal value As String)
                Me._groupId = value
            End Set
        End Property

        ''' <summary>
        ''' Both unit standards start as English until they are set; the two can be set
        ''' independently of each other.
        ''' </summary>
        Private _processUnitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English
        Public Property ProcessUnitStandard As EngineeringUtil.UnitStandards
            Get
                Return Me._processUnitStandard
            End Get
            Set(ByVal value As EngineeringUtil.UnitStandards)
                Me._processUnitStandard = value
            End Set
        End Property
        Private _displayUnitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English
        Public Property DisplayUnitStandard As EngineeringUtil.UnitStandards
            Get
                Return Me._displayUnitStandard
            End Get
            Set(ByVal value As EngineeringUtil.UnitStandards)
                Me._displayUnitStandard = value
            End Set
        End Property

        ''' <summary>
        ''' A setter swaps the whole list. AllReports and the exports read the current list each
        ''' time they run, so they pick up the replacement.
        ''' </summary>
        Private _threadedReports As New RichList(Of ThermowellDesignReport)
        Public Property ThreadedReports As RichList(Of ThermowellDesignReport)
            Get
                Return Me._threadedReports
            End Get
            Set(ByVal value As RichList(Of ThermowellDesignReport))
                Me._threadedReports = value
            End Set
        End Property
        Private _flangedReports As New RichList(Of ThermowellDesignReport)
        Public Property FlangedReports As RichList(Of ThermowellDesignReport)
            Get
                Return Me._flangedReports
            End Get
            Set(ByVal value As RichList(Of ThermowellDesignReport))
                Me._flangedReports = value
            End Set
        End Property
        Private _socketWeldReports As New RichList(Of ThermowellDesignReport)
        Public Property SocketWeldReports As RichList(Of ThermowellDesignReport)
            Get
                Return Me._socketWeldReports
            End Get
            Set(ByVal value As RichList(Of ThermowellDesignReport))
                Me._socketWeldReports = value
            End Set
        End Property
        Private _weldInReports As New RichList(Of ThermowellDesignReport)
        Public Property WeldInReports As RichList(Of ThermowellDesignReport)
            Get
                Return Me._weldInReports
            End Get
            Set(ByVal value As RichList(Of ThermowellDesignReport))
                Me._weldInReports = value
            End Set
        End Property

        ''' <summary>
        ''' The fluid flag and the non-other count are plain stored values; nothing in this class
        ''' derives them from the reports.
        ''' </summary>
        Private _hasProcessFluid_Other As Boolean
        Public Property HasProcessFluid_Other As Boolean
            Get
                Return Me._hasProcessFluid_Other
            End Get
            Set(ByVal value As Boolean)
                Me._hasProcessFluid_Other = value
            End Set
        End Property
        Private _hasOnlyProcessFluid_Other As Boolean
        Private _processFluidNonOtherCount As Integer
        Public Property ProcessFluid_NonOther_Count As Integer
            Get
                Return Me._processFluidNonOtherCount
            End Get
            Set(ByVal value As Integer)
                Me._processFluidNonOtherCount = value
            End Set
        End Property

        Private _isImported As Boolean
        Public Property IsImported As Boolean
            Get
                Return Me._isImported
            End Get
            Set(ByVal value As Boolean)
                Me._isImported = value
            End Set
        End Property

#Region "Supporting Props"

        ''' <summary>
        ''' Builds a new list on every read, so adding to or removing from the result leaves the
        ''' four stored lists unchanged. The order is threaded, flanged, socket weld, then weld-in.
        ''' </summary>
        Public ReadOnly Property AllReports() As RichList(Of ThermowellDesignReport)
            Get
                ' Each loop reads the backing field directly, so the result reflects whichever
                ' list was most recently assigned through the matching setter.
                Dim returnReports As New RichList(Of ThermowellDesignReport)

                For Each report In Me._threadedReports
                    returnReports.Add(report)
                Next

                For Each report In Me._flangedReports
                    returnReports.Add(report)
                Next

                For Each report In Me._socketWeldReports
                    returnReports.Add(report)
                Next


                For Each report In Me._weldInReports
                    returnReports.Add(report)
                Next

                Return returnReports
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            MyClass.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            MyClass.New(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
        End Sub

#End Region

#Region "Reporting"

#Region "CSV"

        ''' <summary>
        ''' The tables named "Threaded", "Flanged", "Socket_Weld" and "Weld_In" come from
        ''' ThermowellDesignReport.CreateDataSet. Each report adds one row per tag number to the
        ''' table for its connection type. For example, a flanged report with three tag numbers adds
        ''' three rows to "Flanged". Unlike the InTools exports, reports are not filtered on their
        ''' process Id here.
        ''' </summary>
        Public Function GetDataSet(ByRef result As Shenker.Library.Auditing.ActionResult) As DataSet
            Dim returnDataSet As DataSet = ThermowellDesignReport.CreateDataSet

            For Each report In ThreadedReports
                ' The table is looked up by name once per report. It is the same table for every
                ' report in this list.
                Dim dataTable As DataTable = returnDataSet.Tables("Threaded")
                For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                    report.AddDataRow(dataTable, tagNumber)
                Next
            Next
            For Each report In FlangedReports
                Dim dataTable As DataTable = returnDataSet.Tables("Flanged")
                For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                    report.AddDataRow(dataTable, tagNumber)
                Next
            Next
            For Each report In SocketWeldReports
                Dim dataTable As DataTable = returnDataSet.Tables("Socket_Weld")
                For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                    report.AddDataRow(dataTable, tagNumber)
                Next
            Next
            For Each report In WeldInReports
                Dim dataTable As DataTable = returnDataSet.Tables("Weld_In")
                For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                    report.AddDataRow(dataTable, tagNumber)
                Next
            Next

            Return returnDataSet
        End Function

        ''' <summary>
        ''' Builds one combined table for all four connection types, in the same order as
        ''' AllReports. Reports without a process (empty process Id) add no rows.
        ''' </summary>
        Public Function GetDataTable_InTools(ByRef result As Shenker.Library.Auditing.ActionResult) As DataTable
            ' Each kept report adds one row per tag number. For example, a threaded report with
            ' two tag numbers and a weld-in report with one give three rows, threaded rows first.
            Dim returnDataTable As DataTable = ThermowellDesignReport.CreateDataTable_InTools
            For Each report In ThreadedReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                        report.AddDataRow_InTools(returnDataTable, tagNumber)
                    Next
                End If
            Next
            For Each report In FlangedReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                        report.AddDataRow_InTools(returnDataTable, tagNumber)
                    Next
                End If
            Next
            For Each report In SocketWeldReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                        report.AddDataRow_InTools(returnDataTable, tagNumber)
                    Next
                End If
            Next
            For Each report In WeldInReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    For Each tagNumber In report.ThermowellConfiguration.TagNumberProfile.TagNumberObjects
                        report.AddDataRow_InTools(returnDataTable, tagNumber)
                    Next
                End If
            Next
            Return returnDataTable
        End Function
        ''' <summary>
        ''' The If operator evaluates the CSV builder only when content is Nothing. Any string
        ''' passed in, including an empty one, is encoded as given. The text is stored as UTF-8
        ''' bytes in the returned file.
        ''' </summary>
        Public Function CreateCSVFile_InTools(ByVal content As String, ByRef result As Shenker.Library.Auditing.ActionResult) As Common.IO.LANDAVELFile
            Dim returnFile As New Common.IO.LANDAVELFile
            returnFile.BinaryContent = Text.Encoding.UTF8.GetBytes(If(content, Me.CreateCSVFileContent_InTools(result)))
            Return returnFile
        End Function
        ''' <summary>
        ''' Writes one line per kept report, not one per tag number as the InTools data table does.
        ''' The header comes first, and each report line is preceded by a newline, so the text never
        ''' ends with a newline. For example, two reports that have a process give header, newline,
        ''' line, newline, line. When no report has a process, only the header is returned.
        ''' </summary>
        Public Function CreateCSVFileContent_InTools(ByRef result As Shenker.Library.Auditing.ActionResult) As String
            Dim returnValue As New Text.StringBuilder
            ' The header comes from the report class, so the columns stay in step with
            ' GetCSVExportLine_InTools.
            returnValue.Append(ThermowellDesignReport.GetCSVExportHeader_InTools)

            For Each report In Me.ThreadedReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    returnValue.Append(TextUtil.RenderNewLine(TextUtil.RenderAsTypes.Text) + report.GetCSVExportLine_InTools)
                End If
            Next
            For Each report In Me.FlangedReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    returnValue.Append(TextUtil.RenderNewLine(TextUtil.RenderAsTypes.Text) + report.GetCSVExportLine_InTools)
                End If
            Next
            For Each report In Me.SocketWeldReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    returnValue.Append(TextUtil.RenderNewLine(TextUtil.RenderAsTypes.Text) + report.GetCSVExportLine_InTools)
                End If
            Next
            For Each report In Me.WeldInReports
                If Not String.IsNullOrEmpty(report.ProcessConfiguration.Id) Then
                    returnValue.Append(TextUtil.RenderNewLine(TextUtil.RenderAsTypes.Text) + report.GetCSVExportLine_InTools)
                End If
            Next

            Return returnValue.ToString
        End Function

#End Region

#End Region

    End Class

    <Serializable()>
    Public Class ThermowellDesignQuoteRequest
        Inherits LANDAVEL.Apps.Common.Core.Sales.LANDAVELQuoteRequest

        ''' <summary>
        ''' Starts as a new configuration, so Configuration is not Nothing unless a caller sets it
        ''' that way.
        ''' </summary>
        Private _configuration As New ThermowellDesignConfiguration
        Public Property Configuration As ThermowellDesignConfiguration
            Get
                Return Me._configuration
            End Get
            Set(ByVal value As ThermowellDesignConfiguration)
                Me._configuration = value
            End Set
        End Property

        ''' <summary>
        ''' The public property is Double but the value is stored as Int32. A set converts the value
        ''' to a whole number, and Visual Basic rounds halves to even on that conversion, so 2.5
        ''' reads back as 2 and 3.5 as 4.
        ''' </summary>
        Private _sensorQuantity As Int32
        Public Property MatchingSensorQuantity As Double
            Get
                Return _sensorQuantity
            End Get
            Set(ByVal value As Double)
                Me._sensorQuantity = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as Int32 behind a Double property, so a set rounds in the same way as
        ''' MatchingSensorQuantity.
        ''' </summary>
        Private _spareSensorQuantity As Int32
        Public Property SpareSensorQuantity As Double
            Get
                Return _spareSensorQuantity
            End Get
            Set(ByVal value As Double)
                Me._spareSensorQuantity = value
            End Set
        End Property

        Private _sensorLandavelPartNumber As String
        Private _spareSensorLandavelPartNumber As String
        Public Property SpareSensorLANDAVELPartNumber As String
            Get
                Return Me._spareSensorLandavelPartNumber
            End Get
            Set(ByVal value As String)
                Me._spareSensorLandavelPartNumber = value
            End Set
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Every constructor ends in the three-argument one, so all instances get the Thermowell
        ''' request type.
        ''' </summary>
        Public Sub New()
            MyClass.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            MyClass.New(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
            ' Set after the base constructor runs, so this value replaces whatever request type
            ' the base class assigned.
            RequestType = LANDAVELQuoteRequest.RequestTypes.Thermowell
        End Sub

#End Region
    End Class

End Namespace
