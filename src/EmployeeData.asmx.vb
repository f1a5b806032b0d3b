Imports System.Web.Services

''' <summary>
''' Uses the same XML namespace as the other services in this namespace block, so all their
''' operations are qualified the same way for clients.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://services.fenvilor.example/owsi/samples")> _
Public Class EmployeeData
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Creates the designer container through InitializeComponent before any later Dispose call can
    ''' use it.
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
    ''' Disposes the container only on an explicit dispose, when disposing is True, and always
    ''' forwards the call to the base class.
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
    ''' Each request gets its own instance and therefore its own SQLData. Every web method here
    ''' registers the procedure, adds its parameters and then executes, in that order.
    ''' </summary>
    Dim datClass As New SQLData

    ''' <summary>
    ''' Returns the ID as String, because employee IDs in this service travel as text of up to 20
    ''' characters, unlike the Integer customer IDs in Details.
    ''' </summary>
    <WebMethod()> Public Function EmpID(ByVal FirstName As String, ByVal LastName As String) As String
        'This function returns the Employee ID of a given Employee's full name.
        datClass.AddStoredProc("sp_wsSimple_EmployeeID_ByFullName")
        ' The two names are sent as separate 50-wide nVarChar parameters, with the first name
        ' added before the last name.
        datClass.AddParameter("@FirstName", FirstName, "nVarChar", 50)
        datClass.AddParameter("@LastName", LastName, "nVarChar", 50)
        EmpID = datClass.ExecuteSimple()
    End Function


    ''' <summary>
    ''' The EmployeeID parameter is nVarChar with size 20, here and in every other EmployeeID lookup
    ''' in this class and in OrderHistory.
    ''' </summary>
    <WebMethod()> Public Function FullName(ByVal EmployeeID As String) As String
        'This function returns the full (first and last) name of the Employee with a given employee ID.
        datClass.AddStoredProc("sp_wsSimple_EmployeeFullName_ByEmployeeID")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        FullName = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function JobTitle(ByVal EmployeeID As String) As String
        'This function returns the Job Title of the Employee with a given Employee ID.
        datClass.AddStoredProc("sp_wsSimple_EmployeeJobTitle_ByEmployeeID")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        JobTitle = datClass.ExecuteSimple
    End Function

    <WebMethod()> Public Function PhoneExtension(ByVal EmployeeID As String) As String
        'This function returns the Phone Extension of the Employee with a given Employee ID.
        datClass.AddStoredProc("sp_wsSimple_EmployeePhoneExtension_ByEmployeeID")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        PhoneExtension = datClass.ExecuteSimple()
    End Function

    <WebMethod()> Public Function EMail(ByVal EmployeeID As String) As String
        'This function returns the E-mail address of the Employee with a given Employee ID.
        datClass.AddStoredProc("sp_wsSimple_EmployeeEMail_ByEmployeeID")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        EMail = datClass.ExecuteSimple()
    End Function

    ''' <summary>
    ''' One call yields in a DataSet the fields that FullName, JobTitle and PhoneExtension each
    ''' return separately as strings.
    ''' </summary>
    <WebMethod()> Public Function EmpRecord(ByVal EmployeeID As String) As DataSet
        'This function returns a record of the employee's ID, Job Title, First and Last Name and
        'Phone Extension.  Input is a valid Employee ID.
        datClass.AddStoredProc("sp_wsDataSet_EmployeeRecord_ByEmployeeID")
        datClass.AddParameter("@EmployeeID", EmployeeID, "nVarChar", 20)
        EmpRecord = datClass.ExecuteDataSet
    End Function

    ''' <summary>
    ''' Takes no input, so only the procedure name is registered before ExecuteDataSet runs.
    ''' </summary>
    <WebMethod()> Public Function EmployeeList() As DataSet
        'This function returns a detailed DataSet for ALL Employees
        datClass.AddStoredProc("sp_wsDataSet_Employees")
        EmployeeList = datClass.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' Because the result pairs IDs with names, a client can list it to pick an ID for the
    ''' single-employee lookups above.
    ''' </summary>
    <WebMethod()> Public Function EmployeeIDs() As DataSet
        'This function returns a DataSet with information for all Employee's IDs and Names.
        datClass.AddStoredProc("sp_wsDataSet_EmployeeIDs")
        EmployeeIDs = datClass.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' Like the other list methods, this passes no filter, so which employees count as sales
    ''' representatives is left entirely to the stored procedure.
    ''' </summary>
    <WebMethod()> Public Function EmployeeSalesIDs() As DataSet
        'This function returns a DataSet with information for all employees that are Sales Representatives.
        datClass.AddStoredProc("sp_wsDataSet_EmployeeSalesIDs")
        EmployeeSalesIDs = datClass.ExecuteDataSet()
    End Function

End Class
