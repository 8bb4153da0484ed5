' Reads and writes GRMS cache entries through stored procedures on the RealCommon database, and
' queries customer rows from the GRMS database over ODBC. GetGRMSCacheObject builds on
' GetGRMSCacheData: it reads the "Object" column of the first "CachedObject" row and parses it as
' JSON. UpdateGRMSCache reports failures as ActionResult entries. GetGRMSData_Customers rethrows
' failures to its caller.
Option Strict On

Imports System.Data.Common
Imports System.Data.Odbc

Imports Newtonsoft.Json.Linq

Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Data
Imports Shenker.Library.Utilities

Imports LANDAVEL.Apps.Common.Core.Member

Partial Public Class CommonDB
	Inherits ObjectBase

#Region "Enums"

	''' <summary>
	''' GetDatabase takes these values to pick a connection; in this file RealCommon serves the
	''' cache procedures and GRMS serves the customer query.
	''' </summary>
	Public Enum Databases As Integer
		Common = 0
		Engineering = 1
		AccountStorage = 2
		Intranet = 3
		Assembly = 4
		RealCommon = 5
		GRMS = 6
	End Enum

#End Region

#Region "Methods"

#Region "Data Access"

#Region "GRMS Objects"

	''' <summary>
	''' Returns the cached GRMS data given a certain key.
	''' </summary>
	Public Function GetGRMSCacheData(objectName As String) As DataSet
		' A null or empty name skips the database call and falls through to an empty DataSet.
		If Not String.IsNullOrEmpty(objectName) Then
			Try
				Dim db As DataBase = Me.GetDatabase(Databases.RealCommon)
				If db IsNot Nothing Then
					Dim lResultSets As New List(Of String)
					' This names the single result table, so GetGRMSCacheObject can look it up as
					' "CachedObject".
					lResultSets.Add("CachedObject")
					Dim ds As DataSet = db.ExecuteDataSet(
					   lResultSets.ToArray, "p_getGRMSCache",
					   objectName)

					If ds IsNot Nothing Then
						Return ds
					End If
				End If
			Catch ex As Exception
			End Try
		End If

		' Reached on an empty name, a missing database, a null result or any exception, so callers
		' always receive a non-null DataSet.
		Return New DataSet
	End Function

	''' <summary>
	''' Returns the cached GRMS object given a certain key.
	''' </summary>
	Public Function GetGRMSCacheObject(objectName As String) As JObject
		Dim ds As DataSet = Me.GetGRMSCacheData(objectName)
		' The empty fallback DataSet has no tables, so this guard skips the row lookup for it.
		If ds.Tables.Count > 0 Then
			' A null "Object" field is read as String.Empty, which then yields an empty JObject.
			Dim lObjectValue As String = CType(DBUtil.CheckFieldForNull(DBUtil.GetFirstDataRow(ds, "CachedObject"), "Object", String.Empty), String)
			If Not String.IsNullOrEmpty(lObjectValue) Then
				' JObject.Parse throws on text that is not valid JSON, and nothing in this method
				' catches it.
				Return JObject.Parse(lObjectValue)
			End If
		End If

		Return New JObject
	End Function

	''' <summary>
	''' Updates the GRMS object in the cache.
	''' </summary>
	Public Function UpdateGRMSCache(
   objectName As String, objectValue As String,
   deleteAfterDays As Integer, actionBy As String) As ActionResult
		Dim lResult As New ActionResult
		Dim db As DataBase = Me.GetDatabase(Databases.RealCommon)
		Dim dbCmd As DbCommand = db.GetStoredProcCommand(
		   "p_updateGRMSCache")
		db.AddInParameter(
		   dbCmd, "@objectName", DbType.String, objectName)
		db.AddInParameter(
		   dbCmd, "@object", DbType.String, objectValue)
		db.AddInParameter(
		   dbCmd, "@deleteAfterDays", DbType.Int32, deleteAfterDays)
		db.AddInParameter(
		   dbCmd, "@actionBy", DbType.String, actionBy)
		db.AddOutParameter(
		   dbCmd, "@hasError", DbType.Boolean, 0)
		' Only the execution and the read-back of @hasError are inside the Try, so failures while
		' building the command reach the caller.
		Try
			db.ExecuteNonQuery(dbCmd)

			' The @hasError output is read after execution, with null treated as False. A true
			' flag adds a TransactionResult warning even though the call itself completed.
			If TextUtil.ParseBool(
		  CType(
			 DBUtil.CheckValueForNull(
				db.GetParameterValue(dbCmd, "@hasError"), False), String)) Then
				lResult.Entries.Add(
			 New ActionResultItem("TransactionResult", IActionResultItem.ActionStatus.WarningNotification))
			End If
		Catch ex As Exception
			' An exception becomes a CodeError warning that carries the message, and it is logged
			' under this method's name.
			lResult.Entries.Add(
		 New ActionResultItem("CodeError", IActionResultItem.ActionStatus.WarningNotification, ex.Message))
			Me.LogError(actionBy, "www.sample-site.example", "Website", "CommonDB.UpdateGRMSCache", String.Empty, ex.Message, ex.StackTrace, String.Empty)
		End Try

		' An empty Entries list means neither the procedure nor the call flagged a problem.
		Return lResult
	End Function

#End Region

#Region "GRMS data"

	''' <summary>
	''' Returns all Customers as objects in the system.
	''' </summary>
	Public Function GetGRMSData_Customers(customerClassCode As String, filterString As String) As DataSet
		Try
			Dim db As DataBase = Me.GetDatabase(Databases.GRMS)
			If db IsNot Nothing Then
				Dim lResultSets As New List(Of String)
				lResultSets.Add("Customer")
				' Rows with credit "HB" are left out and the class must be S or B,
				' case-insensitively. CUSTOMER_LINE reads "(credit) [number] name - address, city,
				' state, zip".
				Dim lSqlCmdText As String = "select CLASS, NUMBER, NAME, '(' || CREDIT || ') [' || NUMBER || '] ' || NAME || ' - ' || ADDRESS || ', ' || CITY || ', ' || STATE || ', ' || ZIP as CUSTOMER_LINE, ADDRESS, CITY, STATE, ZIP, CREDIT from CM where upper(CREDIT) <> 'HB' and upper(CLASS) in ('S', 'B') " +
	   If(Not String.IsNullOrEmpty(customerClassCode), " and upper(CLASS) = ?", String.Empty) +
	   If(Not String.IsNullOrEmpty(filterString), " and (upper(NUMBER) LIKE ? or upper(NAME) like ?)", String.Empty) +
	   " order by NAME, NUMBER, CLASS"
				' ODBC binds "?" markers by position, so the parameters below must be added in
				' clause order; their names play no part in binding.
				Dim lSqlCmd As OdbcCommand = CType(db.GetSqlStringCommand(lSqlCmdText), OdbcCommand)
				If Not String.IsNullOrEmpty(customerClassCode) Then
					lSqlCmd.Parameters.AddWithValue("@customerClass", customerClassCode.ToUpper)
				End If
				If Not String.IsNullOrEmpty(filterString) Then
					' The filter is upper-cased and wrapped in "%" for a substring match, e.g.
					' "ac" becomes "%AC%". It is added once for each "?" in the NUMBER/NAME
					' clause.
					lSqlCmd.Parameters.AddWithValue("@customerNumber", "%" + filterString.ToUpper + "%")
					lSqlCmd.Parameters.AddWithValue("@customerName", "%" + filterString.ToUpper + "%")
				End If
				Dim ds As DataSet = db.ExecuteDataSet(lSqlCmd, lResultSets.ToArray)
				If ds IsNot Nothing Then
					Return ds
				End If
			End If
		Catch ex As Exception
			Throw New Exception("Database Error: " + ex.Message)
		End Try

		' Reached only when no database is returned or the result is null.
		Return New DataSet
	End Function

#End Region

#End Region

#End Region

End Class
