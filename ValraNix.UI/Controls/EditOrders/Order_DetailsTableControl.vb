#Region "Imports statements"

Option Strict On
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports ValraNix.Business

#End Region


Namespace Controls.EditOrders

''' <summary>
''' Table of order-detail rows. Its DataBind override gives each data-source record to a matching
''' row control inside a repeater, then refreshes the column header and total labels.
''' </summary>
Public Class Order_DetailsTableControl
    Inherits BaseOrder_DetailsTableControl

#Region "Event Handlers"

        ''' <summary>
        ''' Binds in a fixed order: base binding, then the foreign-key prefetch and pagination, then
        ''' one row control per repeater item, and last the header and total labels.
        ''' </summary>
        Public Overrides Sub DataBind()

            MyBase.DataBind()
            
            ' Make sure that the DataSource is initialized.
            If DataSource is Nothing Then
                ' With no records loaded there is nothing to bind, so the rows and labels are left
                ' as they are.
                Return
            End If
            PreFetchForeignKeyValues()
            
            ' Setup the pagination controls.
            BindPaginationControls()

            ' Call the Set methods for each controls on the panel
            Dim recCount As Integer = 0
            ' The repeater is found by its markup ID. If the ID is renamed there, this lookup
            ' returns nothing and the method returns before any row is bound.
            Dim controlRepeater As Repeater = CType(Me.FindControl("Order_DetailsTableControlRepeater"), Repeater)

            If controlRepeater Is Nothing Then
                Return
            End If

            ' Binding the repeater first creates one RepeaterItem per record, so the loop below
            ' can pair item N with DataSource(N) by position.
            controlRepeater.DataSource = DataSource
            controlRepeater.DataBind()

            recCount = 0
            Dim repeaterItem As RepeaterItem

            for each repeaterItem in controlRepeater.Items

                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As Order_DetailsTableControlRow = CType(repeaterItem.FindControl("Order_DetailsTableControlRow"), Order_DetailsTableControlRow)
                ' recCount is the position index, so the third repeater item receives
                ' DataSource(2).
                recControl.DataSource = Me.DataSource(recCount)
                
                ' Call PreviousUIData from the base ControlRow
                If Me.UIData.Count > recCount Then
                        ' UIData holds row input from the previous request by position. It is
                        ' handed over only when an entry exists for this index, so rows beyond the
                        ' saved count start without it.
                        recControl.PreviousUIData = CType(Me.UIData(recCount), ControlRowUIData)
                End If

                recControl.DataBind()
                ' Rows whose record is marked for deletion are still bound but hidden.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                recCount += 1                
            Next

            Me.SetDiscountLabel()
            Me.SetExtendedPriceLabel()
            Me.SetProductIDLabel1()
            Me.SetQuantityLabel()
            Me.SetTotalLabel()
            Me.SetTotalQuantityOrdered()
            Me.SetUnitPriceLabel1()
            Me.SetTotal()
        End Sub

#End Region

End Class

End Namespace
