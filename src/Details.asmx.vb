Imports System.Web.Services

''' <summary>
''' The XML namespace set here qualifies every SOAP message and the generated WSDL, so changing it
''' breaks client proxies already built against this service.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://services.fenvilor.example/owsi/samples")> _
Public Class Details
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Calls InitializeComponent so the components container exists before Dispose can reach it.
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
    ''' Releases the designer container only when disposing is True, then always passes the call on
    ''' to the base WebService.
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
    ''' ASP.NET creates a new instance of a web service class for each request, so this SQLData
    ''' object serves only the one call made in that request. Every method below uses it in the same
    ''' order: AddStoredProc, then any AddParameter calls, then a single Execute method.
    ''' </summary>
    Dim datClass As New SQLData

    ''' <summary>
    ''' Assigning to the function name sets the SOAP result, and whatever ExecuteSimple yields is
    ''' converted to String on assignment.
    ''' </summary>
    <WebMethod()> Public Function CustomerName(ByVal CustID As Integer) As String
        'This method returns the name of a Company based on the CustomerID argument.
        datClass.AddStoredProc("sp_wsSimple_CustomerName_ByCustomerID")
        ' The arguments are parameter name, value, type name and size, and 4 is the byte width of
        ' a 32-bit integer.
        datClass.AddParameter("@CustomerID", CustID, "Integer", 4)
        CustomerName = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' Because the return type is Integer, a value from ExecuteSimple that is not already an
    ''' Integer is converted, and one that cannot be converted makes the call fail.
    ''' </summary>
    <WebMethod()> Public Function CustomerID(ByVal sCustomerName As String) As Integer
        'This method returns the ID of a Company based on the Company's name.
        datClass.AddStoredProc("sp_wsSimple_CustomerID_ByCustomerName")
        datClass.AddParameter("@CustomerName", sCustomerName, "nVarChar", 50)
        CustomerID = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function CustomerRegion(ByVal sCustomerName As String) As String
        'This method returns the Shipping Region for a given Company name (as input).
        datClass.AddStoredProc("sp_wsSimple_CustomerRegion_ByCustomerName")
        datClass.AddParameter("@CustomerName", sCustomerName, "nVarChar", 50)
        CustomerRegion = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' ASMX serializes a DataSet result together with its schema, so clients receive the column
    ''' definitions along with the rows.
    ''' </summary>
    <WebMethod()> Public Function CustomersByRegion(ByVal Region As String) As DataSet
        'This method returns a list of Customers with a name, city and region.
        datClass.AddStoredProc("sp_wsDataSet_CustomerName_ByRegion")
        datClass.AddParameter("@Region", Region, "nVarChar", 50)
        CustomersByRegion = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function CustomerContacts(ByVal sCustomerName As String) As DataSet
        'This method returns a list of Customer Contacts associated with a Company name.
        datClass.AddStoredProc("sp_wsDataSet_CustomerContacts_ByCustomerName")
        datClass.AddParameter("@CustomerName", sCustomerName, "nVarChar", 50)
        CustomerContacts = datClass.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' With no input, only the procedure name is set before executing.
    ''' </summary>
    <WebMethod()> Public Function Customers() As DataSet
        'This method returns a DataSet with summary information for all Customers
        datClass.AddStoredProc("sp_wsDataSet_Customers")
        Customers = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function CustomerIDs() As DataSet
        'This method returns a DataSet with information for all Customer IDs, with their company name.
        datClass.AddStoredProc("sp_wsDataSet_CustomerIDs")
        CustomerIDs = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function Regions() As DataSet
        'This method returns a DataSet with all Regions
        datClass.AddStoredProc("sp_wsDataSet_Regions")
        Regions = datClass.ExecuteDataSet()
    End Function

End Class
