Imports System.Web.Services

''' <summary>
''' Exposes supplier lookups as SOAP operations in the same way as the product service. Each method
''' registers one stored procedure and its parameters on the shared SQLData helper, then calls
''' ExecuteSimple for a single text value or ExecuteDataSet for a list.
''' </summary>
<WebService(Namespace:="http://services.example/owsi/samples")> _
Public Class SupplierData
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
    ''' This is a new helper for each request, and its constructor loads the connection string from
    ''' the same appSettings key as the product service.
    ''' </summary>
    Private datClass As New SQLData

    <WebMethod()> Public Function SupplierNameByID(ByVal SupplierID As String) As String
        datClass.AddStoredProc("sp_wsSimple_Supplier_BySupplierID")
        ' SupplierID arrives as text but is sent as an Int parameter, so it must hold an integer
        ' such as "7". Other text fails when the command runs.
        datClass.AddParameter("@SupplierID", SupplierID, "Int", 4)
        SupplierNameByID = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function SupplierTypeByName(ByVal SupplierName As String) As String
        datClass.AddStoredProc("sp_wsSimple_SupplierType_BySupplierName")
        ' Supplier names longer than 50 characters are truncated to the parameter size before the
        ' lookup.
        datClass.AddParameter("@SupplierName", SupplierName, "nVarChar", 50)
        SupplierTypeByName = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function SupplierList() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_Suppliers")
        ' Returns the procedure's result sets unchanged, with table names given by the adapter.
        SupplierList = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function Suppliers() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_SuppliersLookup")
        Suppliers = datClass.ExecuteDataSet
    End Function

    <WebMethod()> Public Function SupplierIDs() As DataSet
        datClass.AddStoredProc("sp_wsDataSet_SupplierIDs")
        SupplierIDs = datClass.ExecuteDataSet
    End Function

End Class
