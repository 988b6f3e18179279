<%@ Page Language="C#" Inherits="ValraNix.UI.ExportFieldValue" %>
