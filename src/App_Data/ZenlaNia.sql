-- The database behind the six services, for MariaDB. Loaded on every start (run.sh): it creates what
-- is missing and replaces the procedures, and keeps the rows. SQL Server's stand-in (stubs/TdsStub)
-- runs each procedure that a web method names as CALL name(...), parameters in the method's order.
CREATE DATABASE IF NOT EXISTS ZenlaNia CHARACTER SET utf8mb4;
USE ZenlaNia;
CREATE USER IF NOT EXISTS 'zenlania'@'localhost' IDENTIFIED BY 'zenlania';
GRANT EXECUTE ON ZenlaNia.* TO 'zenlania'@'localhost';

CREATE TABLE IF NOT EXISTS Customers (CustomerID INT PRIMARY KEY, CustomerName VARCHAR(50) NOT NULL UNIQUE,
  City VARCHAR(50), Region VARCHAR(50), Phone VARCHAR(30));
CREATE TABLE IF NOT EXISTS Contacts (ContactID INT PRIMARY KEY, CustomerID INT NOT NULL, ContactName VARCHAR(50),
  Title VARCHAR(50), Phone VARCHAR(30), EMail VARCHAR(80));
CREATE TABLE IF NOT EXISTS Employees (EmployeeID VARCHAR(20) PRIMARY KEY, FirstName VARCHAR(50), LastName VARCHAR(50),
  JobTitle VARCHAR(50), PhoneExtension VARCHAR(10), EMail VARCHAR(80));
CREATE TABLE IF NOT EXISTS Suppliers (SupplierID INT PRIMARY KEY, SupplierName VARCHAR(50) NOT NULL UNIQUE,
  SupplierType VARCHAR(50), City VARCHAR(50), Phone VARCHAR(30));
CREATE TABLE IF NOT EXISTS Materials (MaterialID INT PRIMARY KEY, SKU VARCHAR(50) NOT NULL UNIQUE,
  MaterialName VARCHAR(50), Description VARCHAR(200), Category VARCHAR(50), UnitName VARCHAR(20), CountPerUnit INT);
CREATE TABLE IF NOT EXISTS MaterialPrices (MaterialID INT, SupplierID INT, UnitPrice DECIMAL(10,2),
  PRIMARY KEY (MaterialID, SupplierID));
CREATE TABLE IF NOT EXISTS Products (ProductID INT PRIMARY KEY, Line VARCHAR(50), Description VARCHAR(200),
  ProductType VARCHAR(50), Notes VARCHAR(500), ProductionCost DECIMAL(10,2), LabourHours DECIMAL(6,2),
  WholesalePrice DECIMAL(10,2), RetailPrice DECIMAL(10,2));
CREATE TABLE IF NOT EXISTS ProductComponents (ProductID INT, MaterialID INT, Quantity INT,
  PRIMARY KEY (ProductID, MaterialID));
CREATE TABLE IF NOT EXISTS Orders (OrderID INT PRIMARY KEY, CustomerID INT NOT NULL, ContactID INT,
  EmployeeID VARCHAR(20), OrderDate DATETIME, Status VARCHAR(20));
CREATE TABLE IF NOT EXISTS OrderLines (OrderID INT, MaterialID INT, Quantity INT, UnitPrice DECIMAL(10,2),
  PRIMARY KEY (OrderID, MaterialID));

-- One row an order: its customer, contact, salesperson and total of its lines.
CREATE OR REPLACE VIEW OrderSummary AS
  SELECT o.OrderID, o.OrderDate, o.Status, c.CustomerName, c.City, c.Region, k.ContactName, o.EmployeeID,
    CONCAT(e.FirstName, ' ', e.LastName) AS Salesperson,
    (SELECT COALESCE(SUM(l.Quantity * l.UnitPrice), 0) FROM OrderLines l WHERE l.OrderID = o.OrderID) AS TotalAmount
  FROM Orders o JOIN Customers c ON c.CustomerID = o.CustomerID
  LEFT JOIN Contacts k ON k.ContactID = o.ContactID LEFT JOIN Employees e ON e.EmployeeID = o.EmployeeID;

-- Details
CREATE OR REPLACE PROCEDURE sp_wsSimple_CustomerName_ByCustomerID(pCustomerID BIGINT)
  SELECT CustomerName FROM Customers WHERE CustomerID = pCustomerID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_CustomerID_ByCustomerName(pCustomerName VARCHAR(50))
  SELECT CustomerID FROM Customers WHERE CustomerName = pCustomerName;
CREATE OR REPLACE PROCEDURE sp_wsSimple_CustomerRegion_ByCustomerName(pCustomerName VARCHAR(50))
  SELECT Region FROM Customers WHERE CustomerName = pCustomerName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_CustomerName_ByRegion(pRegion VARCHAR(50))
  SELECT CustomerName, City, Region FROM Customers WHERE Region = pRegion ORDER BY CustomerName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_CustomerContacts_ByCustomerName(pCustomerName VARCHAR(50))
  SELECT k.ContactName, k.Title, k.Phone, k.EMail FROM Contacts k JOIN Customers c ON c.CustomerID = k.CustomerID
  WHERE c.CustomerName = pCustomerName ORDER BY k.ContactName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Customers()
  SELECT CustomerID, CustomerName, City, Region, Phone FROM Customers ORDER BY CustomerName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_CustomerIDs()
  SELECT CustomerID, CustomerName FROM Customers ORDER BY CustomerID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Regions()
  SELECT DISTINCT Region FROM Customers ORDER BY Region;

-- EmployeeData
CREATE OR REPLACE PROCEDURE sp_wsSimple_EmployeeID_ByFullName(pFirstName VARCHAR(50), pLastName VARCHAR(50))
  SELECT EmployeeID FROM Employees WHERE FirstName = pFirstName AND LastName = pLastName;
CREATE OR REPLACE PROCEDURE sp_wsSimple_EmployeeFullName_ByEmployeeID(pEmployeeID VARCHAR(20))
  SELECT CONCAT(FirstName, ' ', LastName) FROM Employees WHERE EmployeeID = pEmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_EmployeeJobTitle_ByEmployeeID(pEmployeeID VARCHAR(20))
  SELECT JobTitle FROM Employees WHERE EmployeeID = pEmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_EmployeePhoneExtension_ByEmployeeID(pEmployeeID VARCHAR(20))
  SELECT PhoneExtension FROM Employees WHERE EmployeeID = pEmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_EmployeeEMail_ByEmployeeID(pEmployeeID VARCHAR(20))
  SELECT EMail FROM Employees WHERE EmployeeID = pEmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_EmployeeRecord_ByEmployeeID(pEmployeeID VARCHAR(20))
  SELECT EmployeeID, JobTitle, FirstName, LastName, PhoneExtension FROM Employees WHERE EmployeeID = pEmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Employees()
  SELECT EmployeeID, FirstName, LastName, JobTitle, PhoneExtension, EMail FROM Employees ORDER BY LastName, FirstName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_EmployeeIDs()
  SELECT EmployeeID, FirstName, LastName FROM Employees ORDER BY EmployeeID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_EmployeeSalesIDs()
  SELECT EmployeeID, FirstName, LastName FROM Employees WHERE JobTitle = 'Sales Representative' ORDER BY EmployeeID;

-- SupplierData
CREATE OR REPLACE PROCEDURE sp_wsSimple_Supplier_BySupplierID(pSupplierID INT)
  SELECT SupplierName FROM Suppliers WHERE SupplierID = pSupplierID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_SupplierType_BySupplierName(pSupplierName VARCHAR(50))
  SELECT SupplierType FROM Suppliers WHERE SupplierName = pSupplierName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Suppliers()
  SELECT SupplierID, SupplierName, SupplierType, City, Phone FROM Suppliers ORDER BY SupplierName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_SuppliersLookup()
  SELECT SupplierName, SupplierType FROM Suppliers ORDER BY SupplierName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_SupplierIDs()
  SELECT SupplierID, SupplierName FROM Suppliers ORDER BY SupplierID;

-- MaterialData
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialSku_ByMaterialID(pMaterialID INT)
  SELECT SKU FROM Materials WHERE MaterialID = pMaterialID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialDescription_ByMaterialID(pMaterialID INT)
  SELECT Description FROM Materials WHERE MaterialID = pMaterialID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialName_ByMaterialID(pMaterialID INT)
  SELECT MaterialName FROM Materials WHERE MaterialID = pMaterialID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialCategory_ByMaterialID(pMaterialID INT)
  SELECT Category FROM Materials WHERE MaterialID = pMaterialID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialID_BySKU(pSKU VARCHAR(50))
  SELECT MaterialID FROM Materials WHERE SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialCountPerUnit_BySKU(pSKU VARCHAR(50))
  SELECT CountPerUnit FROM Materials WHERE SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialDescription_BySKU(pSKU VARCHAR(50))
  SELECT Description FROM Materials WHERE SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialName_BySKU(pSKU VARCHAR(50))
  SELECT MaterialName FROM Materials WHERE SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialUnitName_BySKU(pSKU VARCHAR(50))
  SELECT UnitName FROM Materials WHERE SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialLowestPrice_BySKU(pSKU VARCHAR(50))
  SELECT MIN(p.UnitPrice) FROM MaterialPrices p JOIN Materials m ON m.MaterialID = p.MaterialID WHERE m.SKU = pSKU;
CREATE OR REPLACE PROCEDURE sp_wsSimple_MaterialUnitPrice_BySKUSupplierName(pSKU VARCHAR(50), pSupplierName VARCHAR(50))
  SELECT p.UnitPrice FROM MaterialPrices p JOIN Materials m ON m.MaterialID = p.MaterialID
  JOIN Suppliers s ON s.SupplierID = p.SupplierID WHERE m.SKU = pSKU AND s.SupplierName = pSupplierName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_MaterialUnitPriceBySuppliers_BySKU(pSKU VARCHAR(50))
  SELECT s.SupplierName, p.UnitPrice FROM MaterialPrices p JOIN Materials m ON m.MaterialID = p.MaterialID
  JOIN Suppliers s ON s.SupplierID = p.SupplierID WHERE m.SKU = pSKU ORDER BY p.UnitPrice, s.SupplierName;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_MaterialDetails_BySKU(pSKU VARCHAR(50))
  SELECT m.MaterialID, m.SKU, m.MaterialName, m.Description, m.Category, m.UnitName, m.CountPerUnit,
    s.SupplierName, s.SupplierType, p.UnitPrice
  FROM Materials m LEFT JOIN MaterialPrices p ON p.MaterialID = m.MaterialID
  LEFT JOIN Suppliers s ON s.SupplierID = p.SupplierID WHERE m.SKU = pSKU ORDER BY p.UnitPrice;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_MaterialIDs()
  SELECT MaterialID, MaterialName FROM Materials ORDER BY MaterialID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_MaterialSKUNumbers()
  SELECT SKU, MaterialName FROM Materials ORDER BY SKU;

-- OrderHistory
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderCustomerContact_ByOrderID(pOrderID VARCHAR(10))
  SELECT ContactName FROM OrderSummary WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderCustomerName_ByOrderID(pOrderID VARCHAR(10))
  SELECT CustomerName FROM OrderSummary WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderDate_ByOrderID(pOrderID VARCHAR(10))
  SELECT OrderDate FROM Orders WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderSalesperson_ByOrderID(pOrderID VARCHAR(10))
  SELECT Salesperson FROM OrderSummary WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderStatus_ByOrderID(pOrderID VARCHAR(10))
  SELECT Status FROM Orders WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_OrderTotal_ByOrderID(pOrderID VARCHAR(10))
  SELECT TotalAmount FROM OrderSummary WHERE OrderID = pOrderID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrderOverview_ByOrderID(pOrderID VARCHAR(10))
  SELECT CustomerName, Salesperson, TotalAmount FROM OrderSummary WHERE OrderID = pOrderID;
DELIMITER //
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrderDetails_ByOrderID(pOrderID VARCHAR(10))
BEGIN
  SELECT OrderID, OrderDate, Status, CustomerName, City, Region, ContactName, Salesperson, TotalAmount
    FROM OrderSummary WHERE OrderID = pOrderID;
  SELECT m.SKU, m.MaterialName, l.Quantity, l.UnitPrice, l.Quantity * l.UnitPrice AS Amount
    FROM OrderLines l JOIN Materials m ON m.MaterialID = l.MaterialID WHERE l.OrderID = pOrderID ORDER BY m.SKU;
END //
DELIMITER ;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Orders_ByCustomerName(pCustomerName VARCHAR(50))
  SELECT OrderID, OrderDate, Status, Salesperson, TotalAmount FROM OrderSummary
  WHERE CustomerName = pCustomerName ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersDetails_ByCustomerName(pCustomerName VARCHAR(50))
  SELECT s.OrderID, s.OrderDate, s.Status, m.SKU, m.MaterialName, l.Quantity, l.UnitPrice
  FROM OrderSummary s JOIN OrderLines l ON l.OrderID = s.OrderID JOIN Materials m ON m.MaterialID = l.MaterialID
  WHERE s.CustomerName = pCustomerName ORDER BY s.OrderDate, m.SKU;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Orders_ByCustomerNameBetweenDates(pCustomerName VARCHAR(50),
    pFromDate DATETIME, pToDate DATETIME)
  SELECT OrderID, OrderDate, Status, Salesperson, TotalAmount FROM OrderSummary
  WHERE CustomerName = pCustomerName AND OrderDate BETWEEN pFromDate AND pToDate ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Orders_BySalesperson(pEmployeeID VARCHAR(20))
  SELECT OrderID, OrderDate, Status, CustomerName, TotalAmount FROM OrderSummary
  WHERE EmployeeID = pEmployeeID ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Orders_BySalespersonBetweenDates(pEmployeeID VARCHAR(20),
    pFromDate DATETIME, pToDate DATETIME)
  SELECT OrderID, OrderDate, Status, CustomerName, TotalAmount FROM OrderSummary
  WHERE EmployeeID = pEmployeeID AND OrderDate BETWEEN pFromDate AND pToDate ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersCompleteListing()
  SELECT OrderID, OrderDate, Status, CustomerName, Salesperson, TotalAmount FROM OrderSummary ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersMadeToday()
  SELECT OrderID, OrderDate, Status, CustomerName, Salesperson, TotalAmount FROM OrderSummary
  WHERE OrderDate >= CURDATE() AND OrderDate < CURDATE() + INTERVAL 1 DAY ORDER BY OrderDate;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersListingLast100()
  SELECT OrderID, OrderDate, Status, CustomerName, Salesperson, TotalAmount FROM OrderSummary
  ORDER BY OrderDate DESC, OrderID DESC LIMIT 100;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrderIDs()
  SELECT OrderID, CustomerName FROM OrderSummary ORDER BY OrderID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersMonthySales()
  SELECT YEAR(OrderDate) AS SalesYear, MONTH(OrderDate) AS SalesMonth, COUNT(*) AS Orders,
    SUM(TotalAmount) AS TotalSales FROM OrderSummary
  WHERE OrderDate >= DATE_FORMAT(CURDATE() - INTERVAL 1 MONTH, '%Y-%m-01')
    AND OrderDate < DATE_FORMAT(CURDATE() + INTERVAL 1 MONTH, '%Y-%m-01')
  GROUP BY SalesYear, SalesMonth ORDER BY SalesYear, SalesMonth;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersAnnualSales()
  SELECT YEAR(OrderDate) AS SalesYear, COUNT(*) AS Orders, SUM(TotalAmount) AS TotalSales FROM OrderSummary
  WHERE YEAR(OrderDate) BETWEEN YEAR(CURDATE()) - 1 AND YEAR(CURDATE()) GROUP BY SalesYear ORDER BY SalesYear;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_OrdersCompleteListingOpen()
  SELECT OrderID, OrderDate, CustomerName, Salesperson, TotalAmount FROM OrderSummary
  WHERE Status = 'Open' ORDER BY OrderDate;

-- ProductInfo
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductDescription_ByProductID(pProductID INT)
  SELECT Description FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductRangeDescription_ByProductID(pProductID INT)
  SELECT CONCAT(Line, ' - ', Description) FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductType_ByProductID(pProductID INT)
  SELECT ProductType FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductID_ByDescriptionRange(pLine VARCHAR(50), pDescription VARCHAR(200))
  SELECT ProductID FROM Products WHERE Line = pLine AND Description = pDescription;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductCostPrice_ByProductID(pProductID INT)
  SELECT ProductionCost FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductLabourHours_ByProductID(pProductID INT)
  SELECT LabourHours FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductNotes_ByProductID(pProductID INT)
  SELECT Notes FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductRetailMarkup_ByProductID(pProductID INT)
  SELECT RetailPrice - ProductionCost FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductRetailPrice_ByProductID(pProductID INT)
  SELECT RetailPrice FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductRetailRatio_ByProductID(pProductID INT)
  SELECT RetailPrice / ProductionCost FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductWholesalePrice_ByProductID(pProductID INT)
  SELECT WholesalePrice FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsSimple_ProductWholesaleRatio_ByProductID(pProductID INT)
  SELECT WholesalePrice / ProductionCost FROM Products WHERE ProductID = pProductID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Products_ByRange(pLine VARCHAR(50))
  SELECT ProductID, Description, ProductType, RetailPrice FROM Products WHERE Line = pLine ORDER BY ProductID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Products()
  SELECT ProductID, Line, Description, ProductType, Notes, ProductionCost, LabourHours, WholesalePrice, RetailPrice
  FROM Products ORDER BY ProductID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_ProductIDs()
  SELECT ProductID, Description FROM Products ORDER BY ProductID;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_ProductsLookup()
  SELECT Line, Description FROM Products ORDER BY Line, Description;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_Ranges()
  SELECT DISTINCT Line FROM Products ORDER BY Line;
CREATE OR REPLACE PROCEDURE sp_wsDataSet_ProductComponents()
  SELECT p.ProductID, p.Description, m.SKU, m.MaterialName, c.Quantity FROM ProductComponents c
  JOIN Products p ON p.ProductID = c.ProductID JOIN Materials m ON m.MaterialID = c.MaterialID
  ORDER BY p.ProductID, m.SKU;
