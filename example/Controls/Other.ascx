<%@ Control Language="C#" Inherits="LANDAVEL.Apps.Common.UI.AppUserControl" AutoEventWireup="false" %>
<div class="other-control">Other control</div>
