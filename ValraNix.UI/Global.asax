<%@ Application Inherits="ValraNix.Global" Language="C#" %>
