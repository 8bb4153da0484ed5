' Wraps stored procedures that update a thermowell design configuration's part number and delete
' thermowell design configurations, and reads matching sensor configurations into
' ProbeConfiguration objects. Each write builds a DbCommand, adds an integer @Error output
' parameter, executes it, and turns that code into one TransactionResult entry on an ActionResult.
' The single lookup loads a DataSet whose table is named "MatchingSensorConfiguration", which is
' the table GetMatchingSensorConfigurations reads.
Imports System.Data.SqlClient
Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.DocManagement
Imports Shenker.Library.Core
Imports Shenker.Library.Collections
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities
Imports Shenker.Library.Globalization
Imports Shenker.Library.Tagging
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Security
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Interchangeability
Imports LANDAVEL.Apps.Common.Core.Engineering.Electrical
Imports LANDAVEL.Apps.Common.Core.Engineering.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Transmitters
Imports Shenker.Library.DynamicObjectPropertyTables
Imports LANDAVEL.Apps.Common.Core.Customers
Imports LANDAVEL.Apps.Common.Core.Finance
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Instruments
Imports LANDAVEL.Apps.Common.Core.Reporting
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes

Partial Public Class CommonDB
    Inherits ObjectBase

#Region " Thermowell "

    ''' <summary>
    ''' Update Thermowell Design Configuration's LANDAVEL Number
    ''' </summary>
    Public Function UpdateThermowellDesignConfigurationLANDAVELPartNumber(ByVal config As Core.Engineering.Thermowells.ThermowellDesignConfiguration, ByVal actionBy As String) As ActionResult
        ' create action result
        Dim result As New ActionResult

        Dim db As DataBase = GetCommonDatabase()

        ' check fields for null
        With config
            TextUtil.ConfirmNull(.Id)
            TextUtil.ConfirmNull(.LANDAVELPartNumber)
        End With

        ' get store procedure name
        Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_updateThermowellDesignConfigurationLANDAVELPartNumber")

        ' set parameters
        db.AddInParameter(cmd, "@configurationId", DbType.String, config.Id)
        db.AddInParameter(cmd, "@landavelPartNumber", DbType.String, config.LANDAVELPartNumber)
        ' The procedure reports failure through this 4-byte output parameter rather than by
        ' throwing, so callers must inspect the returned entry.
        db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

        ' execute the stored procedure
        db.ExecuteNonQuery(cmd)

        ' Output parameters hold their values only after execution, so this read must follow
        ' ExecuteNonQuery.
        Dim errorCode = db.GetParameterValue(cmd, "@Error")
        ' if error occurred
        If DBUtil.ErrorOccured(errorCode) Then
            ' add new AuditEntry - ERROR
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.ERROR))
        Else
            ' add new AuditEntry - OK
            result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.OK))
        End If

        ' Exactly one entry is added on either branch; exceptions from ExecuteNonQuery are not
        ' caught and reach the caller.
        Return result
    End Function

    ''' <summary>
    ''' Sends all ids in one call as a delimited string, e.g. {"A","B"} becomes "A|B".
    ''' </summary>
    Public Function DeleteThermowellDesignConfigurations(ByVal configurationIds As List(Of String), ByVal permanently As Boolean, ByVal actionBy As String) As ActionResult
        ' create action result
        Dim result As New ActionResult

        ' create list of data-row id
        Dim serial As String = TextUtil.JoinFromListOfString(configurationIds, "|")

        ' if action performed on any data row
        If Not String.IsNullOrEmpty(serial) Then
            ' create database object
            Dim db As DataBase = GetDatabase(Databases.Common)

            ' get store procedure name
            Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("p_deleteThermowellDesignConfigurations")

            ' set parameters
            db.AddInParameter(cmd, "@configurationIds", DbType.String, serial)
            ' The permanently flag is passed straight through; how a non-permanent delete differs
            ' is decided by the procedure.
            db.AddInParameter(cmd, "@permanently", DbType.Boolean, permanently)
            ' This delimiter must match the one used in the join above; an id that itself contains
            ' "|" would be split into two ids.
            db.AddInParameter(cmd, "@delimiter", DbType.String, "|")
            db.AddInParameter(cmd, "@actionBy", DbType.String, actionBy)
            db.AddOutParameter(cmd, "@Error", DbType.Int32, 4)

            ' execute the stored procedure
            db.ExecuteNonQuery(cmd)

            ' if error occure
            If DBUtil.ErrorOccured(db.GetParameterValue(cmd, "@Error")) Then
                ' add new AuditEntry - Error
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.ERROR, "ErrorCode=" & db.GetParameterValue(cmd, "@Error")))
            Else
                ' add new AuditEntry - OK
                result.Entries.Add(New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.OK))
            End If
        End If

        ' An empty or all-empty id list skips the database entirely and returns a result with no
        ' entries.
        Return result
    End Function

#End Region

#Region " Sensor - Thermowell Matching Tables "

    Public Function GetMatchingSensorConfiguration(ByVal configurationId As String, ByVal thermowellConfigurationId As String) As ProbeConfiguration
        ' The lookup is skipped only when both ids are empty; for example ("", "T1") still
        ' queries. And evaluates both operands, which is harmless here.
        If Not (String.IsNullOrEmpty(configurationId) And String.IsNullOrEmpty(thermowellConfigurationId)) Then
            Try
                Dim db As DataBase = GetDatabase(Databases.Common)
                If Not db Is Nothing Then
                    '// Get the data.
                    Dim ds As DataSet = db.ExecuteDataSet(New String() {"MatchingSensorConfiguration"}, "p_getMatchingSensorConfiguration", New Object() {configurationId, thermowellConfigurationId})
                    If Not ds Is Nothing Then
                        ' An empty userId turns off user filtering, so every row with a distinct
                        ' id is kept.
                        Dim configs As RichList(Of ProbeConfiguration) = GetMatchingSensorConfigurations(ds, String.Empty)
                        ' Zero matches or more than one distinct configuration both fall through
                        ' to the empty default below.
                        If configs.Count = 1 Then
                            Return (configs(0))
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception carrying only the original message,
                ' prefixed with "Database Error: ".
                Throw New Exception("Database Error: " & ex.Message)
            End Try
        End If
        ' Callers get a new empty ProbeConfiguration instead of Nothing when no single match is
        ' found.
        Return New ProbeConfiguration
    End Function

    Public Overloads Function GetMatchingSensorConfigurations(ByVal ds As DataSet, ByVal userId As String) As RichList(Of ProbeConfiguration)
        Dim configs As New RichList(Of ProbeConfiguration)
        If ds.Tables.Contains("MatchingSensorConfiguration") Then
            For Each row As DataRow In ds.Tables("MatchingSensorConfiguration").Rows
                Dim rowUserId As String = Trim(DBUtil.CheckFieldForNull(row, "UserId", String.Empty))
                ' A row passes if no user filter is given or its trimmed UserId equals userId
                ' exactly; for example, userId "u1" keeps "u1 " but drops "U1".
                If (String.IsNullOrEmpty(userId) Or rowUserId = userId) Then
                    Dim ConfigID As String = Trim(DBUtil.CheckFieldForNull(row, "MatchingSensorConfigurationId", String.Empty))
                    ' Rows with a blank id are dropped, and for a repeated id only the first row
                    ' is hydrated.
                    If Not (String.IsNullOrEmpty(ConfigID) Or configs.ContainsId(ConfigID)) Then
                        Dim config As New ProbeConfiguration(ConfigID)
                        HydrateMatchingSensorConfiguration(config, row)

                        configs.Add(config)
                    End If
                End If
            Next
        End If

        ' If the DataSet lacks the expected table, an empty list is returned.
        Return configs
    End Function

#End Region

End Class
