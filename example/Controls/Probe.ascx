<%@ Control Language="C#" Inherits="LANDAVEL.Apps.Common.UI.AppUserControl" AutoEventWireup="false" %>
<div class="probe-control">Probe control</div>
