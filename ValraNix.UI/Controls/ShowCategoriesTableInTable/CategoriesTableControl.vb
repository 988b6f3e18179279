Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
  
Namespace Controls.ShowCategoriesTableInTable

''' <summary>
''' Adds no members to BaseCategoriesTableControl, so the page's category grid and its search
''' autocompletion run entirely on inherited code.
''' </summary>
Public Class CategoriesTableControl
  Inherits BaseCategoriesTableControl

End Class

End Namespace
