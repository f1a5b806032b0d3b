Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Xml

''' <summary>
''' Collects one stored-procedure call as rows in an in-memory DataSet, then runs it against SQL
''' Server. Callers add the procedure name with AddStoredProc and each argument with AddParameter.
''' An Execute method then calls dsSQLData, which turns those rows into a SqlCommand, fills a new
''' DataSet through a SqlDataAdapter, and closes the connection. ExecuteSimple, ExecuteDataSet and
''' ExecuteXmlDataDoc differ only in how they shape that result. The name and parameter rows live in
''' dsClass for the life of the instance and nothing here removes them.
''' </summary>
Public Class SQLData
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' The connection string comes from the appSettings key conSQLdb.ConnectionString in
    ''' InitializeComponent. AppSettingsReader throws if that key is missing.
    ''' </summary>
    Friend WithEvents conSQLdb As System.Data.SqlClient.SqlConnection
    Private components As System.ComponentModel.IContainer

    ' Initialise the Base Class with the Container (required for Windows Forms).
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chaining to the parameterless constructor means the connection and the tables exist
        ' before the component joins the container.
        Me.New()

        ' Required for Windows.Forms Class Composition Designer support.
        Container.Add(Me)
    End Sub

    ' Initialise the Base Class (required by the Component Model).
    Public Sub New()
        ' VB runs field initializers, including dsClass, right after this call, so CreateDataSet
        ' below finds the DataSet already created.
        MyBase.New()

        'This call is required by the Component Designer.
        Me.InitializeComponent()

        ' Build our DataSet
        CreateDataSet()

    End Sub

    ' Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Closing an already closed connection does not throw, so this works whether or not a
            ' query ran.
            conSQLdb.Close()
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> _
     Private Sub InitializeComponent()

        Dim appSettings As New System.Configuration.AppSettingsReader

        Me.conSQLdb = New System.Data.SqlClient.SqlConnection

        '
        'conSQLdb
        '
        Me.conSQLdb.ConnectionString = CType(appSettings.GetValue("conSQLdb.ConnectionString", GetType(System.String)), String)

    End Sub

#End Region

    Dim dsClass As New DataSet("SPSettings")

    'Next we'll create the function to build the DataSet.  If you don't like this method, you can actually
    'build the DataSet right here in the Class.  I choose not because it gets in the way of code reading.

    '!Do not delete the below line.
    '!Create the Private DataSet object

    Private Sub CreateDataSet()

        ' This table has a single Name column, and dsSQLData reads only its row 0.
        Dim Table As New DataTable("StoredProc")
        Dim Column As DataColumn

        'First, let's define the table that holds the Stored Procedure name.
        Column = New DataColumn
        ' You could specify the DataType as well as the ColumnName when creating a Column.
        Column.DataType = System.Type.GetType("System.String")
        Column.ColumnName = "Name"
        Table.Columns.Add(Column)
        dsClass.Tables.Add(Table)

        'This table will hold the Stored Procedures' Parameters.
        Table = New DataTable("Parameters")

        ' All four parameter columns are strings, so values, types and lengths are kept as text
        ' and parsed only when the command is built.
        Dim Parameter As New DataColumn("Parameter", System.Type.GetType("System.String"))
        Table.Columns.Add(Parameter)

        Dim Value As New DataColumn("Value", System.Type.GetType("System.String"))
        Table.Columns.Add(Value)

        Dim Type As New DataColumn("Type", System.Type.GetType("System.String"))
        Table.Columns.Add(Type)

        Dim Length As New DataColumn("Length", System.Type.GetType("System.String"))
        Table.Columns.Add(Length)
        dsClass.Tables.Add(Table)

    End Sub

    'We will start with procedures that make adding to the DataSet easier.
    Public Sub AddStoredProc(ByVal sName As String)

        ' Here we'll begin building a new Stored proc in the Sprocs table.
        Dim Row As DataRow = dsClass.Tables("StoredProc").NewRow
        ' Fill the fields.
        Row("Name") = sName
        ' This line tells the current Row to add itself to the table.
        Row.Table.Rows.Add(Row)

    End Sub

    ''' <summary>
    ''' sType must be one of the four names handled by the Select Case in dsSQLData, and sLength
    ''' must parse as an integer.
    ''' </summary>
    Public Sub AddParameter(ByVal sName As String, ByVal sValue As String, ByVal sType As String, ByVal sLength As String)

        'And now this sub will hold a just-built Parameter object to the Parameters table, which will later
        'populate actual Stored Procedure @Parameters
        Dim Row As DataRow = dsClass.Tables("Parameters").NewRow
        ' Fill the fields.
        Row("Parameter") = sName
        Row("Value") = sValue
        Row("Type") = sType
        Row("Length") = sLength
        ' This line tells the current Row to add itself to the table.

        Row.Table.Rows.Add(Row)

    End Sub

    Private Function dsSQLData() As DataSet

        Dim Table As DataTable = dsClass.Tables("StoredProc")
        Dim ParamTable As DataTable = dsClass.Tables("Parameters")

        Dim comSQLdb As New System.Data.SqlClient.SqlCommand
        With comSQLdb
            .CommandType = CommandType.StoredProcedure
            ' A name such as sp_wsDataSet_Ranges becomes dbo.[sp_wsDataSet_Ranges]. The brackets
            ' let the name contain characters that would otherwise need quoting.
            .CommandText = "dbo.[" & Table.Rows(0)("Name") & "]"
            .Connection = conSQLdb
        End With

        ' Create the return value parameter

        comSQLdb.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, 10, 0, "", System.Data.DataRowVersion.Current, Nothing))

        ' Now add the remaining parameters

        Dim Param, Value, Type, Length As String

        ' Every Parameters row is added in the order it was registered.
        For Each Row As DataRow In ParamTable.Rows
            Param = CStr(Row.Item("Parameter"))
            Value = CStr(Row.Item("Value"))
            Type = CStr(Row.Item("Type"))
            Length = CStr(Row.Item("Length"))

            Dim sqlType As Integer

            ' An unmatched type keeps the value from the previous row, because a Dim without an
            ' initializer inside a loop is not reset. On the first row that value is 0, which is
            ' SqlDbType.BigInt.
            Select Case Type
                Case "nVarChar"
                    sqlType = SqlDbType.NVarChar
                Case "Int"
                    sqlType = SqlDbType.Int
                Case "Float"
                    sqlType = SqlDbType.Float
                Case "DateTime"
                    sqlType = SqlDbType.DateTime
            End Select

            ' CInt turns the stored length text into the size, so "50" becomes 50.
            comSQLdb.Parameters.Add(New System.Data.SqlClient.SqlParameter(Param, sqlType, CInt(Length)))
            ' The value stays a string, and SqlClient converts it to the declared type at
            ' execution. For example, "42" is sent as int 42, while text that does not fit the
            ' type fails at that point.
            comSQLdb.Parameters(Param).Value = Value

        Next

        Dim daSQLdb As New System.Data.SqlClient.SqlDataAdapter
        daSQLdb.SelectCommand = comSQLdb

        Dim dsResult As New DataSet
        ' Fill opens the connection if it is closed and closes it again afterwards. It creates one
        ' table per result set.
        daSQLdb.Fill(dsResult)
        conSQLdb.Close()

        dsSQLData = dsResult

    End Function

    Public Function ExecuteSimple() As String

        Dim dsReturn As New DataSet

        ' Execute the dataset returning stored proc
        dsReturn = dsSQLData()

        ' Only the first column of the first row of the first table is read. An empty result
        ' throws IndexOutOfRangeException, and a NULL value makes CStr throw.
        ExecuteSimple = CStr(dsReturn.Tables(0).Rows(0).Item(0))

    End Function

    Public Function ExecuteDataSet() As DataSet

        Dim dsReturn As New DataSet
        ' The DataSet from dsSQLData replaces the new one created on the line above and is
        ' returned as is.
        dsReturn = dsSQLData()

        ExecuteDataSet = dsReturn

    End Function

    Public Function ExecuteXmlDataDoc() As XmlDataDocument

        Dim dsReturn As New DataSet

        ' Execute the dataset returning stored proc
        dsReturn = dsSQLData()

        ' The XmlDataDocument stays synchronized with dsReturn, so changes made through either one
        ' show in both.
        Dim MyXmlDataDoc As New XmlDataDocument(dsReturn)
        ExecuteXmlDataDoc = MyXmlDataDoc

    End Function

End Class
