<%@ Control Language="C#" Inherits="ValraNix.UI.IncludeComponent" %>
