<%@ Application Language="C#" Inherits="LANDAVEL.Apps.Common.AppExtension" %>
