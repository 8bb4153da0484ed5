Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports LANDAVEL.Apps.Common.Utilities
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Telerik.Web.UI

Namespace Webservices
  <System.Web.Script.Services.ScriptService()>
  <System.Web.Services.WebService([Namespace]:="http://tempuri.org/")>
  <System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.None)>
  <ToolboxItem(False)>
  Public Class LANDAVELLookupService
    Inherits WebService

#Region " Private Members "

    Private dbCommon As New CommonDB

#End Region 'End Region


#Region " Public Web Methods "

    <WebMethod(MessageName:="GetLookupData1")>
    Public Function GetLookupData(connectToDatabase As CommonDB.Databases,
                                  lookupStoredProcName As String,
                                  userId As Object) As DataTable
      Return GetLookupData(connectToDatabase, lookupStoredProcName, String.Empty, userId, Nothing)
    End Function

    ''' <summary>
    ''' This method will return data from a lookup query (stored procedure) utilized to populate
    ''' any of the comboboxes on SIF.
    ''' </summary>
    ''' <param name="connectToDatabase">Database to which to point the connection.</param>
    ''' <param name="lookupStoredProcName">Stored procedure name used to return the lookup results.</param>
    ''' <param name="searchString">Search string if applicable for that stored procedure.</param>
    ''' <param name="userId">Id of the logged in user making the request.</param>
    ''' <returns>Datatable containing results of the lookup.</returns>
    <WebMethod(MessageName:="GetLookupData2")>
    Public Function GetLookupData(connectToDatabase As CommonDB.Databases,
                                  lookupStoredProcName As String,
                                  searchString As String,
                                  userId As Object) As DataTable
      Return GetLookupData(connectToDatabase, lookupStoredProcName, searchString, userId, Nothing)
    End Function

    ''' <summary>
    ''' This method will return data from a lookup query (stored procedure) utilized to populate
    ''' any of the comboboxes on SIF.
    ''' </summary>
    ''' <param name="connectToDatabase">Database to which to point the connection.</param>
    ''' <param name="lookupStoredProcName">Stored procedure name used to return the lookup results.</param>
    ''' <param name="searchString">Search string if applicable for that stored procedure.</param>
    ''' <param name="userId">Id of the logged in user making the request.</param>
    ''' <param name="additionalParameters">Additional parameters to be used by the stored procedure.  This is a string containing a list of values separated by | that represents
    ''' each parameter.  If a parameter is key:value , the key will be used as the value to pass,
    ''' and the value will be used to represent the type of the key value.  Example: "2:System.Int32|Abc|5|2011-01-01:System.DateTime".</param>
    ''' <returns>Datatable containing results of the lookup.</returns>
    <WebMethod(MessageName:="GetLookupData3")>
    Public Function GetLookupData(connectToDatabase As CommonDB.Databases,
                                  lookupStoredProcName As String,
                                  searchString As String,
                                  userId As Object,
                                  additionalParameters As List(Of Object)) As DataTable
      Return dbCommon.GetLookupData(connectToDatabase, lookupStoredProcName, searchString, userId, additionalParameters)
    End Function

#End Region 'End Region


#Region " Public Web Methods With Telerik "

    <WebMethod()>
    Public Function GetLookupForTelerikCombobox(context As Object) As RadComboBoxData
      Dim comboData As New RadComboBoxData()
      Dim contextDictionary = DirectCast(context, IDictionary(Of String, Object))

#Region " Get Options "

      Dim connectToDatabase = CType(Helper.ParseEnum(GetType(CommonDB.Databases), CStr(contextDictionary("ConnectToDatabase")), CommonDB.Databases.Common), CommonDB.Databases)
      Dim lookupStoredProcName = CStr(contextDictionary("LookupStoredProcName"))
      Dim searchString = CStr(contextDictionary("SearchString"))
      Dim userId = CStr(contextDictionary("UserId"))
      Dim additionalParameters = CStr(contextDictionary("AdditionalParameters"))
      Dim enableAllOption = TextUtil.ParseBool(CStr(contextDictionary("EnableAllOption")), False)
      Dim allOptionText = CStr(contextDictionary("AllOptionText"))
      Dim dataValueField = CStr(contextDictionary("DataValueField"))
      Dim dataTextField = CStr(contextDictionary("DataTextField"))
      Dim itemData As New List(Of RadComboBoxItemData)

#End Region 'End Region

      If (Not String.IsNullOrEmpty(lookupStoredProcName)) Then

#Region " Process Additional Parameters List "

        Dim parms As New List(Of Object)

        If (Not String.IsNullOrEmpty(additionalParameters)) Then
          Dim aParms = Shenker.Library.Utilities.TextUtil.SplitIntoListOfKeyValuePair(additionalParameters, "|", ":", String.Empty)

          For Each kvp In aParms

#Region " Build Dictionary With Parameter Values "

            If (kvp.Key IsNot Nothing AndAlso Not String.IsNullOrEmpty(kvp.Key.ToString())) Then
              Dim convertedValue As Object

              If (kvp.Key.ToString().ToLower() = "null") Then
                convertedValue = Nothing
              ElseIf (Not String.IsNullOrEmpty(kvp.Value)) Then
                Try
                  Dim typeConverter = Shenker.Library.Utilities.ObjectUtil.GetTypeConverter(kvp.Value)
                  convertedValue = typeConverter.ConvertFromString(kvp.Key)
                Catch ex As Exception
                  convertedValue = DBNull.Value
                End Try
              Else
                convertedValue = kvp.Key
              End If

              parms.Add(convertedValue)
            End If

#End Region 'End Region

          Next
        End If

#End Region 'End Region

        Dim dt = GetLookupData(connectToDatabase, lookupStoredProcName, searchString, userId, parms)
        Dim list = Shenker.Library.Utilities.DBUtil.GetDataDictionary(dt, dataValueField)
        itemData = TelerikUtil.GetComboBoxItemData(list, dataTextField)

#Region " Add All Option "

        If enableAllOption Then
          Dim allOption = New RadComboBoxItemData()
          allOption.Text = allOptionText
          allOption.Value = String.Empty
          itemData.Insert(0, allOption)
        End If

#End Region 'End Region

#Region " No Results Found Option "

        If (itemData.Count = 0) Then
          Dim notFoundOption = New RadComboBoxItemData()
          notFoundOption.Text = "No results found"
          notFoundOption.Value = String.Empty
          notFoundOption.Enabled = False
          itemData.Insert(0, notFoundOption)
        End If

#End Region 'End Region

      End If

      comboData.Items = itemData.ToArray()
      Return comboData
    End Function

    <WebMethod()>
    Public Function GetLookupForTelerikDropdownList() As DropDownListData
      Dim lookupData As New DropDownListData()

    End Function

    <WebMethod()>
    Public Function GetLookupForTelerikDropdownTree() As DropDownNodeData

    End Function

#End Region 'End Region

  End Class

End Namespace
