Imports System.Web.Services

''' <summary>
''' Shares the XML namespace of the sibling services, and renaming it would change the qualified
''' name of every operation for clients.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://services.fenvilor.example/owsi/samples")> _
Public Class MaterialData
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Builds the designer container through InitializeComponent.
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
    ''' The container is disposed only when disposing is True, and the base Dispose always runs
    ''' afterward.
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
    ''' A new instance, and so a new SQLData, is made for each request. The methods below set the
    ''' procedure, add parameters and execute, in that order.
    ''' </summary>
    Dim datClass As New SQLData

    ''' <summary>
    ''' The Integer ID is passed with type name "Int" and size 4, the pairing that every MaterialID
    ''' lookup in this class uses, and the SKU comes back as String.
    ''' </summary>
    <WebMethod()> Public Function SKU(ByVal MaterialID As Integer) As String
        'This function returns the SKU number of a given Material ID number
        datClass.AddStoredProc("sp_wsSimple_MaterialSku_ByMaterialID")
        datClass.AddParameter("@MaterialID", MaterialID, "Int", 4)
        SKU = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' Keyed by the Integer MaterialID, whereas DescriptionBySKU below takes the SKU text as its
    ''' key.
    ''' </summary>
    <WebMethod()> Public Function DescriptionByMaterialID(ByVal MaterialID As Integer) As String
        'This function returns the description of a Material depending on it's ID
        datClass.AddStoredProc("sp_wsSimple_MaterialDescription_ByMaterialID")
        datClass.AddParameter("@MaterialID", MaterialID, "Int", 4)
        DescriptionByMaterialID = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function MaterialName(ByVal MaterialID As Integer) As String
        'This function returns the name of a Material given its' ID
        datClass.AddStoredProc("sp_wsSimple_MaterialName_ByMaterialID")
        datClass.AddParameter("@MaterialID", MaterialID, "Int", 4)
        MaterialName = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function Category(ByVal MaterialID As Integer) As String
        'This function returns the category of a Material given its' ID
        datClass.AddStoredProc("sp_wsSimple_MaterialCategory_ByMaterialID")
        datClass.AddParameter("@MaterialID", MaterialID, "Int", 4)
        Category = datClass.ExecuteSimple
    End Function


    ''' <summary>
    ''' The ID is returned as String even though SKU, MaterialName and Category take it as Integer,
    ''' so a client chaining these calls must parse it first.
    ''' </summary>
    <WebMethod()> Public Function MaterialIDBySKU(ByVal SKU As String) As String
        'This function returns the ID number of a Material based on SKU characteristic input
        datClass.AddStoredProc("sp_wsSimple_MaterialID_BySKU")
        ' Every SKU parameter in this class is nVarChar with size 50.
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        MaterialIDBySKU = datClass.ExecuteSimple
    End Function


    ''' <summary>
    ''' The count is returned as String, so callers that need to do arithmetic with it must convert
    ''' it themselves.
    ''' </summary>
    <WebMethod()> Public Function CountPerUnit(ByVal SKU As String) As String
        'This function returns the number of pieces per unit.
        datClass.AddStoredProc("sp_wsSimple_MaterialCountPerUnit_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        CountPerUnit = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function DescriptionBySKU(ByVal SKU As String) As String
        'This function returns the description of a Material given its' unique SKU number
        datClass.AddStoredProc("sp_wsSimple_MaterialDescription_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        DescriptionBySKU = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' The price arrives as String; if the value from ExecuteSimple is numeric, its text form
    ''' follows the server's current culture when it is converted.
    ''' </summary>
    <WebMethod()> Public Function LowestPriceAvailable(ByVal SKU As String) As String
        'This function returns the Material's lowest price based on the SKU input
        datClass.AddStoredProc("sp_wsSimple_MaterialLowestPrice_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        LowestPriceAvailable = datClass.ExecuteSimple()
    End Function


    <WebMethod()> Public Function NameBySKU(ByVal SKU As String) As String
        'This function returns the name of a Material given its' (unique) SKU number
        datClass.AddStoredProc("sp_wsSimple_MaterialName_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        NameBySKU = datClass.ExecuteSimple
    End Function

    ''' <summary>
    ''' The result comes from the procedure named for the unit name and is returned as String.
    ''' </summary>
    <WebMethod()> Public Function UnitSize(ByVal SKU As String) As String
        'This function returns the unit size, given the Material's SKU as input
        datClass.AddStoredProc("sp_wsSimple_MaterialUnitName_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        UnitSize = datClass.ExecuteSimple
    End Function


    ''' <summary>
    ''' Both the SKU and the supplier name are required, each as a 50-wide nVarChar and added SKU
    ''' first, and the single price comes back as String.
    ''' </summary>
    <WebMethod()> Public Function PriceBySkuAndSupplier(ByVal SKU As String, ByVal SupplierName As String) As String
        'This function returns a Material's price based on its' SKU number and the supplier's name.
        datClass.AddStoredProc("sp_wsSimple_MaterialUnitPrice_BySKUSupplierName")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        datClass.AddParameter("@SupplierName", SupplierName, "nVarChar", 50)
        PriceBySkuAndSupplier = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' Takes the same SKU parameter as PriceBySkuAndSupplier but no supplier filter, so the result
    ''' is a DataSet rather than a single value.
    ''' </summary>
    <WebMethod()> Public Function PriceBySuppliers(ByVal SKU As String) As DataSet
        'This function returns a DataSet of all suppliers and unit prices for a given SKU number.
        datClass.AddStoredProc("sp_wsDataSet_MaterialUnitPriceBySuppliers_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        PriceBySuppliers = datClass.ExecuteDataSet
    End Function


    ''' <summary>
    ''' Only the SKU is passed, so the contents of the returned DataSet are fixed by the procedure.
    ''' </summary>
    <WebMethod()> Public Function CompleteDetails(ByVal SKU As String) As DataSet
        'This function returns all price information about a given material.
        datClass.AddStoredProc("sp_wsDataSet_MaterialDetails_BySKU")
        datClass.AddParameter("@SKU", SKU, "nVarChar", 50)
        CompleteDetails = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' Takes no input, and its result gives valid Integer IDs for the lookups keyed by MaterialID.
    ''' </summary>
    <WebMethod()> Public Function MaterialIDs() As DataSet
        'This function returns a DataSet with information for all Material IDs, with their name.
        datClass.AddStoredProc("sp_wsDataSet_MaterialIDs")
        MaterialIDs = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' Takes no input and pairs SKU numbers with names, which gives valid keys for the SKU-based
    ''' lookups above.
    ''' </summary>
    <WebMethod()> Public Function MaterialSKUs() As DataSet
        'This function returns a DataSet with information for all Material's SKU numbers, with their name.
        datClass.AddStoredProc("sp_wsDataSet_MaterialSKUNumbers")
        MaterialSKUs = datClass.ExecuteDataSet
    End Function

End Class
