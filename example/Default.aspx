<%@ Page Language="C#" MasterPageFile="~/Site.master" Inherits="LANDAVEL.Apps.Example.DefaultPage" AutoEventWireup="false" Title="Example" %>
<asp:Content ContentPlaceHolderID="Main" runat="server">
    <telerik:RadMenu ID="SiteMenu" runat="server" />
    <asp:PlaceHolder ID="Slot" runat="server" />
    <asp:PlaceHolder ID="OtherSlot" runat="server" />
</asp:Content>
