' Each job is called as a client calls it: over HTTP on the running host (./run.sh test starts it and
' loads data.sql), by HTTP POST form fields, or SOAP where a fault is what the client meets.
Public Class ServiceTests

    ''' <summary>
    ''' Every request URL below starts with this base, so the host must already be listening on this
    ''' loopback port before any test runs. Changing the port here moves all the tests at once.
    ''' </summary>
    Private Const Host = "http://127.0.0.1:8080/"

    ''' <summary>
    ''' These are the service types whose WSDL and help pages are checked. Each type's Name is also
    ''' used as its .asmx file name in the URLs, so a type and its endpoint must keep the same name.
    ''' </summary>
    Private Shared ReadOnly Services As Type() = {GetType(Details), GetType(EmployeeData), GetType(MaterialData),
        GetType(OrderHistory), GetType(ProductInfo), GetType(SupplierData)}

    ''' <summary>
    ''' The method argument is the path after the host, such as "Details.asmx/CustomerName", and
    ''' fields is a ready-made form body such as "FirstName=Tia&amp;LastName=Trader". An HTTP error
    ''' status makes UploadString throw WebException, and a reply that is not XML makes LoadXml
    ''' throw. Either way the calling test fails.
    ''' </summary>
    Private Shared Function Post(method As String, fields As String) As XmlDocument
        Using web As New WebClient()
            web.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            Dim answer As New XmlDocument()
            answer.LoadXml(web.UploadString(Host & method, fields))
            Return answer
        End Using
    End Function

    ' The single value that a method answers.
    Private Shared Function Value(method As String, Optional fields As String = "") As String
        ' InnerText of the root element is all the text under it joined together. This fits a
        ' scalar answer, whose root holds only the value, so numbers come back as text, for
        ' example "3" rather than 3.
        Return Post(method, fields).DocumentElement.InnerText
    End Function

    ' One column of the rows of a DataSet answer, in order.
    Private Shared Function Column(method As String, name As String, Optional fields As String = "") As String()
        ' GetElementsByTagName finds every element with that exact name anywhere in the answer, in
        ' document order. The result is an empty array when there is none, and it would mix values
        ' if two tables shared a column name. Because Assert.Equal compares arrays item by item,
        ' callers also check row order.
        Return Post(method, fields).GetElementsByTagName(name).Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray()
    End Function

    ' Calls a method over SOAP 1.1, expects an HTTP error, and returns the answer's body.
    Private Shared Function SoapError(service As Type, method As String, arguments As String) As String
        ' Taking the first WebServiceAttribute on the type keeps the SOAPAction header and the
        ' body's xmlns in the same namespace. A type without the attribute throws here.
        Dim ns = CType(service.GetCustomAttributes(GetType(WebServiceAttribute), False)(0), WebServiceAttribute).Namespace
        Using web As New WebClient()
            web.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            web.Headers("SOAPAction") = """" & ns & "/" & method & """"
            ' The arguments are inserted as raw XML, so callers pass ready child elements. For
            ' example, "<CustID>99</CustID>" gives a body of <CustomerName
            ' xmlns="ns"><CustID>99</CustID></CustomerName>.
            Dim envelope = "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" &
                method & " xmlns=""" & ns & """>" & arguments & "</" & method & "></soap:Body></soap:Envelope>"
            ' A SOAP 1.1 fault comes back with HTTP status 500, which WebClient raises as
            ' WebException. The fault body is then read from the exception's Response. If the call
            ' succeeds instead, Assert.Throws fails the test.
            Dim failure = Assert.Throws(Of WebException)(Sub() web.UploadString(Host & service.Name & ".asmx", envelope))
            Return New StreamReader(failure.Response.GetResponseStream()).ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' For each service, the WSDL must list one operation for every public method marked WebMethod.
    ''' The test matches the exact text &lt;wsdl:operation name="..."&gt;, so the prefix and quoting
    ''' in the WSDL matter. The help page only has to mention the service name.
    ''' </summary>
    <Fact> Public Sub EachServiceServesItsHelpPageAndWsdl()
        Using web As New WebClient()
            For Each service In Services
                Dim wsdl = web.DownloadString(Host & service.Name & ".asmx?WSDL")
                ' Assert.NotEmpty guards against a service whose methods lost the attribute.
                ' Without it, the inner loop would check nothing and the test would pass.
                Dim methods = service.GetMethods().Where(Function(m) m.IsDefined(GetType(WebMethodAttribute), False)).ToArray()
                Assert.NotEmpty(methods)
                For Each method In methods
                    Assert.Contains("<wsdl:operation name=""" & method.Name & """>", wsdl)
                Next
                Assert.Contains(service.Name, web.DownloadString(Host & service.Name & ".asmx"))
            Next
        End Using
    End Sub

    <Fact> Public Sub CustomerLookups()
        Assert.Equal("Brook Joinery", Value("Details.asmx/CustomerName", "CustID=2"))
        Assert.Equal("3", Value("Details.asmx/CustomerID", "sCustomerName=Cove Interiors"))
        Assert.Equal("South", Value("Details.asmx/CustomerRegion", "sCustomerName=Cove Interiors"))
    End Sub

    ''' <summary>
    ''' An unknown ID must produce a fault rather than a normal response with an empty result. The
    ''' DoesNotContain check makes sure no CustomerNameResult element appears anywhere in the body.
    ''' </summary>
    <Fact> Public Sub UnknownCustomerAnswersWithAFault()
        Dim answer = SoapError(GetType(Details), "CustomerName", "<CustID>99</CustID>")
        Assert.Contains("<faultstring>", answer)
        Assert.DoesNotContain("CustomerNameResult", answer)
    End Sub

    ''' <summary>
    ''' The expected arrays fix each procedure's row order as well as its rows. For example, the
    ''' cities are Leeds, York, Truro, which is not alphabetical.
    ''' </summary>
    <Fact> Public Sub CustomerLists()
        Assert.Equal({"Acme Builders", "Brook Joinery"}, Column("Details.asmx/CustomersByRegion", "CustomerName", "Region=North"))
        Assert.Equal({"Alan Ash", "Ann Archer"}, Column("Details.asmx/CustomerContacts", "ContactName", "sCustomerName=Acme Builders"))
        Assert.Equal({"Leeds", "York", "Truro"}, Column("Details.asmx/Customers", "City"))
        Assert.Equal({"1", "2", "3"}, Column("Details.asmx/CustomerIDs", "CustomerID"))
        Assert.Equal({"North", "South"}, Column("Details.asmx/Regions", "Region"))
    End Sub

    ''' <summary>
    ''' Form field names must equal the web method's parameter names, and several fields are joined
    ''' with &amp;. EmpRecord answers with a DataSet, so Column reads it, expecting exactly one row.
    ''' </summary>
    <Fact> Public Sub EmployeeLookups()
        Assert.Equal("E2", Value("EmployeeData.asmx/EmpID", "FirstName=Tia&LastName=Trader"))
        Assert.Equal("Sam Seller", Value("EmployeeData.asmx/FullName", "EmployeeID=E1"))
        Assert.Equal("Production Manager", Value("EmployeeData.asmx/JobTitle", "EmployeeID=E3"))
        Assert.Equal("202", Value("EmployeeData.asmx/PhoneExtension", "EmployeeID=E2"))
        Assert.Equal("max@zen.test", Value("EmployeeData.asmx/EMail", "EmployeeID=E3"))
        Assert.Equal({"Trader"}, Column("EmployeeData.asmx/EmpRecord", "LastName", "EmployeeID=E2"))
    End Sub

    <Fact> Public Sub EmployeeLists()
        Assert.Equal({"Manager", "Seller", "Trader"}, Column("EmployeeData.asmx/EmployeeList", "LastName"))
        Assert.Equal({"E1", "E2", "E3"}, Column("EmployeeData.asmx/EmployeeIDs", "EmployeeID"))
        Assert.Equal({"E1", "E2"}, Column("EmployeeData.asmx/EmployeeSalesIDs", "EmployeeID"))
    End Sub

    <Fact> Public Sub MaterialByID()
        Assert.Equal("SCR-50", Value("MaterialData.asmx/SKU", "MaterialID=11"))
        Assert.Equal("Oak board 2m", Value("MaterialData.asmx/DescriptionByMaterialID", "MaterialID=10"))
        Assert.Equal("Screw 50mm", Value("MaterialData.asmx/MaterialName", "MaterialID=11"))
        Assert.Equal("Timber", Value("MaterialData.asmx/Category", "MaterialID=10"))
    End Sub

    <Fact> Public Sub MaterialBySku()
        Assert.Equal("11", Value("MaterialData.asmx/MaterialIDBySKU", "SKU=SCR-50"))
        Assert.Equal("200", Value("MaterialData.asmx/CountPerUnit", "SKU=SCR-50"))
        Assert.Equal("Oak board 2m", Value("MaterialData.asmx/DescriptionBySKU", "SKU=OAK-01"))
        Assert.Equal("Oak board", Value("MaterialData.asmx/NameBySKU", "SKU=OAK-01"))
        Assert.Equal("Box", Value("MaterialData.asmx/UnitSize", "SKU=SCR-50"))
    End Sub

    ''' <summary>
    ''' The expected strings fix the exact text of each number, such as "14" and "12.5". A change in
    ''' column type that wrote trailing zeros would therefore fail these tests.
    ''' </summary>
    <Fact> Public Sub MaterialPrices()
        Assert.Equal("12.5", Value("MaterialData.asmx/LowestPriceAvailable", "SKU=OAK-01"))
        Assert.Equal("14", Value("MaterialData.asmx/PriceBySkuAndSupplier", "SKU=OAK-01&SupplierName=Fixings Ltd"))
        Assert.Equal({"Timber Co", "Fixings Ltd"}, Column("MaterialData.asmx/PriceBySuppliers", "SupplierName", "SKU=OAK-01"))
        Assert.Equal({"4.25"}, Column("MaterialData.asmx/CompleteDetails", "UnitPrice", "SKU=SCR-50"))
    End Sub

    <Fact> Public Sub MaterialLists()
        Assert.Equal({"10", "11"}, Column("MaterialData.asmx/MaterialIDs", "MaterialID"))
        Assert.Equal({"OAK-01", "SCR-50"}, Column("MaterialData.asmx/MaterialSKUs", "SKU"))
    End Sub

    <Fact> Public Sub OneOrder()
        Assert.Equal("Ann Archer", Value("OrderHistory.asmx/CustomerContact", "OrderID=1"))
        Assert.Equal("Brook Joinery", Value("OrderHistory.asmx/CustomerName", "OrderID=3"))
        ' VB date literals are always month/day/year, so #3/10/2020# is 10 March 2020 at midnight.
        ' Parsing with the invariant culture keeps the result independent of the test machine's
        ' settings, and the equality fails if the answer carries a time of day.
        Assert.Equal(#3/10/2020#, Date.Parse(Value("OrderHistory.asmx/OrderDate", "OrderID=4"), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("Tia Trader", Value("OrderHistory.asmx/Salesperson", "OrderID=2"))
        Assert.Equal("Open", Value("OrderHistory.asmx/OrderStatus", "OrderID=6"))
        Assert.Equal("29.25", Value("OrderHistory.asmx/OrderTotalAmount", "OrderID=1"))
        Assert.Equal({"Tia Trader"}, Column("OrderHistory.asmx/OrderOverview", "Salesperson", "OrderID=2"))
        Assert.Equal({"OAK-01", "SCR-50"}, Column("OrderHistory.asmx/OrderDetails", "SKU", "OrderID=1"))
        Assert.Equal({"Acme Builders"}, Column("OrderHistory.asmx/OrderDetails", "CustomerName", "OrderID=1"))
    End Sub

    <Fact> Public Sub CustomersOrders()
        ' Both the order IDs and their order 4, 5, 2, 1 are checked, so any change to the
        ' procedure's sorting breaks this test.
        Assert.Equal({"4", "5", "2", "1"}, Column("OrderHistory.asmx/CustomerOrderHistory", "OrderID", "CustomerName=Acme Builders"))
        Assert.Equal({"OAK-01", "SCR-50"}, Column("OrderHistory.asmx/CustomerOrderHistoryDetails", "SKU", "CustomerName=Brook Joinery"))
        ' Order 4 is dated 2020-03-10 (see OneOrder), exactly the FromDate here. Its presence
        ' shows that the lower bound is inclusive. Order 5, also an Acme Builders order, must fall
        ' outside the range.
        Assert.Equal({"4"}, Column("OrderHistory.asmx/CustomerOrderHistoryByTime", "OrderID",
                                   "CustomerName=Acme Builders&FromDate=2020-03-10&ToDate=2020-06-19"))
    End Sub

    <Fact> Public Sub SalespersonsOrders()
        Assert.Equal({"6", "7", "2"}, Column("OrderHistory.asmx/SalespersonOrderHistory", "OrderID", "EmployeeID=E2"))
        Assert.Equal({"4", "5"}, Column("OrderHistory.asmx/SalespersonOrderHistoryByTime", "OrderID",
                                        "EmployeeID=E1&FromDate=2020-01-01&ToDate=2020-12-31"))
    End Sub

    <Fact> Public Sub OrderListings()
        Assert.Equal(107, Column("OrderHistory.asmx/CompleteOrderHistory", "OrderID").Length)
        ' This passes only if order 1, and no other order, falls on the day the tests run.
        Assert.Equal({"1"}, Column("OrderHistory.asmx/OrdersToday", "OrderID"))
        ' Of the 107 orders, 100 come back, beginning 1, 2, 3. ID 1007 is among them and 1006 is
        ' not, so the selection is not simply the highest or lowest 100 IDs.
        Dim last100 = Column("OrderHistory.asmx/OrderHistoryLast100", "OrderID")
        Assert.Equal(100, last100.Length)
        Assert.Equal({"1", "2", "3"}, last100.Take(3))
        Assert.Contains("1007", last100)
        Assert.DoesNotContain("1006", last100)
        Assert.Equal(107, Column("OrderHistory.asmx/OrderIDs", "OrderID").Length)
        ' The order is 6 then 1, not ascending. Order 6 is the one OneOrder expects to have the
        ' status "Open".
        Assert.Equal({"6", "1"}, Column("OrderHistory.asmx/OpenOrders", "OrderID"))
    End Sub

    <Fact> Public Sub SalesSummaries()
        ' The expected values move with the date of the run. Run in January, for example,
        ' AddMonths(-1) gives December, so the months expected are "12" then "1", and the years
        ' are last year then this year.
        Dim lastMonth = Date.Today.AddMonths(-1)
        Assert.Equal({lastMonth.Month.ToString(), Date.Today.Month.ToString()}, Column("OrderHistory.asmx/MonthySales", "SalesMonth"))
        ' The current month's 29.25 is the same total OneOrder expects for order 1, the order
        ' OrdersToday returns.
        Assert.Equal({"120", "29.25"}, Column("OrderHistory.asmx/MonthySales", "TotalSales"))
        Assert.Equal({(Date.Today.Year - 1).ToString(), Date.Today.Year.ToString()}, Column("OrderHistory.asmx/AnnualSales", "SalesYear"))
        ' The yearly totals are parsed and summed as Double and compared exactly with 205.25. This
        ' checks their sum, not how the amount is split between the two years.
        Assert.Equal(205.25, Column("OrderHistory.asmx/AnnualSales", "TotalSales").Sum(Function(t) Double.Parse(t)))
    End Sub

    <Fact> Public Sub ProductLookups()
        Assert.Equal("Oak table", Value("ProductInfo.asmx/Description", "ProductID=100"))
        ' The expected text is the line, " - " and the description, so the separator is part of
        ' what is checked.
        Assert.Equal("Modern - Glass desk", Value("ProductInfo.asmx/DescriptionAndLine", "ProductID=102"))
        Assert.Equal("Chair", Value("ProductInfo.asmx/ProductType", "ProductID=101"))
        Assert.Equal("Stackable", Value("ProductInfo.asmx/Notes", "ProductID=101"))
        ' ProdID needs both fields, the line and the description, to find the ID.
        Assert.Equal("101", Value("ProductInfo.asmx/ProdID", "Line=Classic&Description=Oak chair"))
    End Sub

    <Fact> Public Sub ProductCostsAndPrices()
        Assert.Equal("40", Value("ProductInfo.asmx/ProductionCost", "ProductID=101"))
        Assert.Equal("8.5", Value("ProductInfo.asmx/ProductionHours", "ProductID=100"))
        ' For product 100, the expected markup of 150 and ratio of 2.5 agree as 1 + 150/100. The
        ' test still checks each figure on its own rather than deriving one from the other.
        Assert.Equal("150", Value("ProductInfo.asmx/RetailMarkup", "ProductID=100"))
        Assert.Equal("90", Value("ProductInfo.asmx/RetailPrice", "ProductID=101"))
        Assert.Equal("2.5", Value("ProductInfo.asmx/RetailRatio", "ProductID=100"))
        Assert.Equal("120", Value("ProductInfo.asmx/WholesalePrice", "ProductID=102"))
        Assert.Equal("1.5", Value("ProductInfo.asmx/WholesaleRatio", "ProductID=101"))
    End Sub

    <Fact> Public Sub ProductLists()
        Assert.Equal({"100", "101"}, Column("ProductInfo.asmx/ProductsByLine", "ProductID", "Line=Classic"))
        Assert.Equal({"Table", "Chair", "Desk"}, Column("ProductInfo.asmx/ProductsComplete", "ProductType"))
        Assert.Equal({"100", "101", "102"}, Column("ProductInfo.asmx/ProductIDs", "ProductID"))
        Assert.Equal({"Oak chair", "Oak table", "Glass desk"}, Column("ProductInfo.asmx/Products", "Description"))
        Assert.Equal({"Classic", "Modern"}, Column("ProductInfo.asmx/Ranges", "Line"))
        ' OAK-01 appears twice, so component rows are expected without duplicates removed.
        Assert.Equal({"OAK-01", "SCR-50", "OAK-01"}, Column("ProductInfo.asmx/ProductComponents", "SKU"))
    End Sub

    <Fact> Public Sub Suppliers()
        Assert.Equal("Fixings Ltd", Value("SupplierData.asmx/SupplierNameByID", "SupplierID=2"))
        Assert.Equal("Wood", Value("SupplierData.asmx/SupplierTypeByName", "SupplierName=Timber Co"))
        Assert.Equal({"Derby", "Hull"}, Column("SupplierData.asmx/SupplierList", "City"))
        Assert.Equal({"Hardware", "Wood"}, Column("SupplierData.asmx/Suppliers", "SupplierType"))
        Assert.Equal({"1", "2"}, Column("SupplierData.asmx/SupplierIDs", "SupplierID"))
    End Sub

    ''' <summary>
    ''' The value "abc" cannot be read as the numeric SupplierID. The test only requires some fault
    ''' string, not a particular message.
    ''' </summary>
    <Fact> Public Sub SupplierIDThatIsNotANumberAnswersWithAFault()
        Assert.Contains("<faultstring>", SoapError(GetType(SupplierData), "SupplierNameByID", "<SupplierID>abc</SupplierID>"))
    End Sub

    ''' <summary>
    ''' This test calls SQLData inside the test process instead of over HTTP. It passes the
    ''' parameter name with its @, the type name as text and a size of 50. The XML elements and the
    ''' document's DataSet must agree: two CustomerName elements and two rows in the first table.
    ''' </summary>
    <Fact> Public Sub ProcedureRowsAsXmlDataDocument()
        Dim data As New SQLData()
        data.AddStoredProc("sp_wsDataSet_CustomerName_ByRegion")
        data.AddParameter("@Region", "North", "nVarChar", 50)
        Dim document = data.ExecuteXmlDataDoc()
        Assert.Equal({"Acme Builders", "Brook Joinery"},
                     document.GetElementsByTagName("CustomerName").Cast(Of XmlNode)().Select(Function(n) n.InnerText))
        Assert.Equal(2, document.DataSet.Tables(0).Rows.Count)
    End Sub

End Class
