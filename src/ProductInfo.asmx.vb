Imports System.Web.Services

''' <summary>
''' Exposes catalogue lookups as SOAP operations, and each one runs exactly one stored procedure.
''' Every method follows the same sequence on the shared datClass helper: register the procedure
''' name, register any parameters, then execute. The single-value methods call ExecuteSimple, which
''' returns text that is then converted to the declared return type. The list methods call
''' ExecuteDataSet and hand back the whole result. The order matters because the helper reads only
''' the first registered procedure name, plus every registered parameter, when it executes.
''' </summary>
<WebService(Namespace:="http://services.example/owsi/samples")> _
Public Class ProductInfo
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'CODEGEN: This procedure is required by the Web Services Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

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
    ''' ASP.NET creates a new service object for each request, so this helper starts with empty
    ''' procedure and parameter tables on every call, and its constructor reads the connection
    ''' string each time.
    ''' </summary>
    Private datClass As New SQLData

    <WebMethod()> Public Function Description(ByVal ProductID As Integer) As String
        datClass.AddStoredProc("sp_wsSimple_ProductDescription_ByProductID")
        ' AddParameter takes strings, so ProductID 42 is stored as "42" and the size 4 as "4".
        ' Both are parsed back when dsSQLData builds the command.
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        ' ExecuteSimple returns the first column of the first row as text. A product with no row
        ' makes it throw instead of returning an empty string.
        Description = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function DescriptionAndLine(ByVal ProductID As Integer) As String
        ' Same single-value path as Description, against the procedure that combines range and
        ' description.
        datClass.AddStoredProc("sp_wsSimple_ProductRangeDescription_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        DescriptionAndLine = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function ProductType(ByVal ProductID As Integer) As String
        datClass.AddStoredProc("sp_wsSimple_ProductType_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        ProductType = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' This is the reverse lookup: it finds a product ID from its line name and its description
    ''' text together.
    ''' </summary>
    <WebMethod()> Public Function ProdID(ByVal Line As String, ByVal Description As String) As Integer
        datClass.AddStoredProc("sp_wsSimple_ProductID_ByDescriptionRange")
        datClass.AddParameter("@Line", Line, "nVarChar", 50)
        ' The sizes 50 and 200 become the parameter sizes, and SqlClient truncates longer input
        ' strings to that many characters before sending them.
        datClass.AddParameter("@Description", Description, "nVarChar", 200)
        ' CInt parses the returned text, so "17" becomes 17. Text that is not numeric raises
        ' InvalidCastException.
        ProdID = CInt(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function ProductionCost(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductCostPrice_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        ' CDbl parses the text using the server's current culture, so "12.50" becomes 12.5 where
        ' the decimal separator is a point.
        ProductionCost = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function ProductionHours(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductLabourHours_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        ProductionHours = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function Notes(ByVal ProductID As Integer) As String
        datClass.AddStoredProc("sp_wsSimple_ProductNotes_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        Notes = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function RetailMarkup(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductRetailMarkup_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        ' The markup arrives as text and is parsed by CDbl like the other numeric lookups.
        RetailMarkup = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function RetailPrice(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductRetailPrice_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        RetailPrice = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function RetailRatio(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductRetailRatio_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        RetailRatio = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function WholesalePrice(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductWholesalePrice_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        WholesalePrice = CDbl(datClass.ExecuteSimple())
    End Function

    <WebMethod()> Public Function WholesaleRatio(ByVal ProductID As Integer) As Double
        datClass.AddStoredProc("sp_wsSimple_ProductWholesaleRatio_ByProductID")
        datClass.AddParameter("@ProductID", ProductID, "Int", 4)
        WholesaleRatio = CDbl(datClass.ExecuteSimple())
    End Function

    ''' <summary>
    ''' This is the only list method that takes an argument. The line name is sent as a 50-character
    ''' nvarchar.
    ''' </summary>
    <WebMethod()> Public Function ProductsByLine(ByVal Line As String) As DataSet
        datClass.AddStoredProc("sp_wsDataSet_Products_ByRange")
        datClass.AddParameter("@Line", Line, "nVarChar", 50)
        ' The DataSet is returned as filled, one table per result set, with names such as Table
        ' and Table1 given by the adapter.
        ProductsByLine = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function ProductsComplete() As DataSet
        ' No parameters are registered, so the command carries only the return-value parameter.
        datClass.AddStoredProc("sp_wsDataSet_Products")
        ProductsComplete = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function ProductIDs() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_ProductIDs")
        ProductIDs = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function Products() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_ProductsLookup")
        Products = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function Ranges() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_Ranges")
        Ranges = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function ProductComponents() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_ProductComponents")
        ' As with the other list methods, the procedure's result sets are passed through to the
        ' SOAP client unchanged.
        ProductComponents = datClass.ExecuteDataSet
    End Function

End Class
