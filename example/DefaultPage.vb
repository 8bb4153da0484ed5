' Code of Default.aspx (Mono has no VB page compiler, so the markup carries none): a page on
' AppBasePage that fills its menu from App_Data/Menu.xml, logs the visit of the member named in
' the query string (member, with reference id ref) through the application object, and loads the
' user controls named in the query string (uc; then other and uc again) into its placeholders.
Imports System.Web.UI.WebControls
Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Resources
Imports LANDAVEL.Apps.Common.UI
Imports LANDAVEL.Apps.Common.Utilities
Imports Telerik.Web.UI

Public Class DefaultPage
    Inherits AppBasePage

    Protected SiteMenu As RadMenu
    Protected Slot As PlaceHolder
    Protected OtherSlot As PlaceHolder

    Private Sub DefaultPage_Load(sender As Object, e As EventArgs) Handles Me.Load
        TelerikUtil.LoadMenuItems("~/App_Data/Menu.xml", SiteMenu)

        Dim member = Request.QueryString("member")
        If Not String.IsNullOrEmpty(member) Then
            Dim app = CType(New AppConfigurationResource().Retrieve(), App)
            Dim visit As New LANDAVELMemberActivity With {.Member = New LANDAVELMember(member), .ActivityCode = LANDAVELMemberActivity.MemberActivityCodes.ViewConnectionType, .ReferenceId = Request.QueryString("ref")}
            app.LogMemberActivityAsync(visit)
        End If

        Dim uc = Request.QueryString("uc")
        If String.IsNullOrEmpty(uc) Then Return
        Dim loaded = MyMaster.LoadMyUserControl(uc, Slot)
        LoadMyUserControl(uc, Slot)
        Dim other = Request.QueryString("other")
        If Not String.IsNullOrEmpty(other) Then
            LoadMyUserControl(other, OtherSlot)
            LoadMyUserControl(uc, Slot)
        End If
        RadAlert("Loaded " & loaded.ID)
    End Sub

End Class
