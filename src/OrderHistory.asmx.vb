Imports System.Web.Services

''' <summary>
''' Uses the same XML namespace as the other services, so a client sees all of their operations
''' under one namespace.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://services.fenvilor.example/owsi/samples")> _
Public Class OrderHistory
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Creates the designer container through InitializeComponent as the instance is built.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' The container is disposed only when disposing is True, and the call always continues to the
    ''' base WebService.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Each request gets its own instance of this class and so its own SQLData. Every method below
    ''' names its procedure, adds parameters and then executes, in that fixed order.
    ''' </summary>
    Dim datClass As New SQLData
#Region "Single Order Methods"

    ''' <summary>
    ''' OrderID is a String sent as nVarChar with size 10, narrower than the 50 used for names, and
    ''' every single-order method below sends it the same way.
    ''' </summary>
    <WebMethod()> Public Function CustomerContact(ByVal OrderID As String) As String
        'This function returns the name of the contact for a given order.
        datClass.AddStoredProc("sp_wsSimple_OrderCustomerContact_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        CustomerContact = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' Shares its operation name with Details.CustomerName but sits on a different service, and it
    ''' is keyed by order ID text instead of an Integer customer ID.
    ''' </summary>
    <WebMethod()> Public Function CustomerName(ByVal OrderID As String) As String
        'This function returns the name of the company that placed the order specified by the order ID.
        datClass.AddStoredProc("sp_wsSimple_OrderCustomerName_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        CustomerName = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' The date is returned as String; if ExecuteSimple yields a date value, converting it to text
    ''' follows the server's current culture, so clients should not assume a fixed format.
    ''' </summary>
    <WebMethod()> Public Function OrderDate(ByVal OrderID As String) As String
        'This function returns the date that a given invoice (input is the ID) was entered.
        datClass.AddStoredProc("sp_wsSimple_OrderDate_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        OrderDate = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function Salesperson(ByVal OrderID As String) As String
        'This function returns the name of the Employee that marked an order.
        datClass.AddStoredProc("sp_wsSimple_OrderSalesperson_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        Salesperson = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function OrderStatus(ByVal OrderID As String) As String
        'This function returns the current status of a given order.
        datClass.AddStoredProc("sp_wsSimple_OrderStatus_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        OrderStatus = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' The Double return type forces a conversion of the single value, and a value that cannot be
    ''' converted to a number makes the call fail.
    ''' </summary>
    <WebMethod()> Public Function OrderTotalAmount(ByVal OrderID As String) As Double
        'This function returns the total amount made for a given order ID
        datClass.AddStoredProc("sp_wsSimple_OrderTotal_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        OrderTotalAmount = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' Returns in one DataSet, from one round trip, the fields that CustomerName, Salesperson and
    ''' OrderTotalAmount fetch separately.
    ''' </summary>
    <WebMethod()> Public Function OrderOverview(ByVal OrderID As String) As DataSet
        'This function returns a DataSet containing an order's Customer Name, Salesperson, and Total Amount
        datClass.AddStoredProc("sp_wsDataSet_OrderOverview_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        OrderOverview = datClass.ExecuteDataSet()
    End Function

    <WebMethod()> Public Function OrderDetails(ByVal OrderID As String) As DataSet
        'This function returns a DataSet for a specific order, containing account information and Materials.
        datClass.AddStoredProc("sp_wsDataSet_OrderDetails_ByOrderID")
        datClass.AddParameter("@OrderID", OrderID, "nVarChar", 10)
        OrderDetails = datClass.ExecuteDataSet
    End Function

#End Region
#Region "Order Detail By Customer"
    ''' <summary>
    ''' Keyed by company name rather than ID, and the name is sent as a 50-wide nVarChar, just as in
    ''' Details.
    ''' </summary>
    <WebMethod()> Public Function CustomerOrderHistory(ByVal CustomerName As String) As DataSet
        'This function returns order history of a customer, given the customer name as string
        datClass.AddStoredProc("sp_wsDataSet_Orders_ByCustomerName")
        datClass.AddParameter("@CustomerName", CustomerName, "nVarChar", 50)
        CustomerOrderHistory = datClass.ExecuteDataSet
    End Function


    ''' <summary>
    ''' Takes the same single parameter as CustomerOrderHistory, so the two results differ only in
    ''' what each procedure selects.
    ''' </summary>
    <WebMethod()> Public Function CustomerOrderHistoryDetails(ByVal CustomerName As String) As DataSet
        'This function returns order history details of a customer, given the Customer Name.
        datClass.AddStoredProc("sp_wsDataSet_OrdersDetails_ByCustomerName")
        datClass.AddParameter("@CustomerName", CustomerName, "nVarChar", 50)
        CustomerOrderHistoryDetails = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' The signature requires both dates, but nothing here compares them, so checking the range and
    ''' deciding whether its ends are inclusive are left to the procedure.
    ''' </summary>
    <WebMethod()> Public Function CustomerOrderHistoryByTime(ByVal CustomerName As String, _
                                                             ByVal FromDate As Date, ByVal ToDate As Date) As DataSet
        'This function returns customer order history of a customer between 2 given dates, 
        'given the customer name as string
        datClass.AddStoredProc("sp_wsDataSet_Orders_ByCustomerNameBetweenDates")
        datClass.AddParameter("@CustomerName", CustomerName, "nVarChar", 50)
        ' DateTime parameters use size 8, and they are added after the customer name in the order
        ' name, from, to.
        datClass.AddParameter("@FromDate", FromDate, "DateTime", 8)
        datClass.AddParameter("@ToDate", ToDate, "DateTime", 8)
        CustomerOrderHistoryByTime = datClass.ExecuteDataSet
    End Function

#End Region
#Region "Salesperson"
    ''' <summary>
    ''' Keyed by employee ID text of size 20, the same width that EmployeeData uses for its
    ''' EmployeeID parameters.
    ''' </summary>
    <WebMethod()> Public Function SalespersonOrderHistory(ByVal EmployeeID As String) As DataSet
        'This function returns order history of a salesperson, given the employee ID as string
        datClass.AddStoredProc("sp_wsDataSet_Orders_BySalesperson")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        SalespersonOrderHistory = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' Follows the same three-parameter pattern as CustomerOrderHistoryByTime, with the employee ID
    ''' in place of the customer name, and no check here ensures that FromDate precedes ToDate.
    ''' </summary>
    <WebMethod()> Public Function SalespersonOrderHistoryByTime(ByVal EmployeeID As String, _
                                                            ByVal FromDate As Date, ByVal ToDate As Date) As DataSet
        'This function returns the salesperson's order history, between 2 given dates, given the 
        'employee ID as string
        datClass.AddStoredProc("sp_wsDataSet_Orders_BySalespersonBetweenDates")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        datClass.AddParameter("@FromDate", FromDate, "DateTime", 8)
        datClass.AddParameter("@ToDate", ToDate, "DateTime", 8)
        SalespersonOrderHistoryByTime = datClass.ExecuteDataSet
    End Function
#End Region

    ''' <summary>
    ''' Takes no input and lists all orders, so the size of the DataSet grows with the number of
    ''' orders.
    ''' </summary>
    <WebMethod()> Public Function CompleteOrderHistory() As DataSet
        'This function returns a DataSet with information for all Order IDs
        datClass.AddStoredProc("sp_wsDataSet_OrdersCompleteListing")
        CompleteOrderHistory = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' No date is passed in, so "today" is decided by the stored procedure on the database side and
    ''' not by the web server's clock.
    ''' </summary>
    <WebMethod()> Public Function OrdersToday() As DataSet
        'This function returns a list of all orders that have been placed today
        datClass.AddStoredProc("sp_wsDataSet_OrdersMadeToday")
        OrdersToday = datClass.ExecuteDataSet
    End Function


    ''' <summary>
    ''' The limit of 100 lives in the procedure and there is no count parameter, so changing the
    ''' limit means changing the procedure.
    ''' </summary>
    <WebMethod()> Public Function OrderHistoryLast100() As DataSet
        'This function returns summary information on the last 100 orders made.
        datClass.AddStoredProc("sp_wsDataSet_OrdersListingLast100")
        OrderHistoryLast100 = datClass.ExecuteDataSet
    End Function


    <WebMethod()> Public Function OrderIDs() As DataSet
        'This function returns a DataSet with information for all Order IDs
        datClass.AddStoredProc("sp_wsDataSet_OrderIDs")
        OrderIDs = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' No date is passed in, so the procedure chooses which months are covered.
    ''' </summary>
    <WebMethod()> Public Function MonthySales() As DataSet
        'This function returns a DataSet summary of all sales this and last month
        datClass.AddStoredProc("sp_wsDataSet_OrdersMonthySales")
        MonthySales = datClass.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' Takes no input, so how the years are grouped is defined by the procedure.
    ''' </summary>
    <WebMethod()> Public Function AnnualSales() As DataSet
        'This function returns a DataSet summary of Annually broken summaries.
        datClass.AddStoredProc("sp_wsDataSet_OrdersAnnualSales")
        AnnualSales = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' No filter is sent, so the procedure decides which orders count as open.
    ''' </summary>
    <WebMethod()> Public Function OpenOrders() As DataSet
        'This function returns a DataSet with information for all Open orders
        datClass.AddStoredProc("sp_wsDataSet_OrdersCompleteListingOpen")
        OpenOrders = datClass.ExecuteDataSet()
    End Function
End Class
