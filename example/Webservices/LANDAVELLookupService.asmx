<%@ WebService Language="C#" Class="LANDAVEL.Apps.Common.Webservices.LANDAVELLookupService" %>
