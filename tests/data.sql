-- The tests' own rows, loaded by run.sh test over whatever was there. Dates are placed around the
-- database's own date so that the today, month and year procedures have rows inside and outside.
USE ZenlaNia;
DELETE FROM Customers; DELETE FROM Contacts; DELETE FROM Employees; DELETE FROM Suppliers; DELETE FROM Materials;
DELETE FROM MaterialPrices; DELETE FROM Products; DELETE FROM ProductComponents; DELETE FROM Orders; DELETE FROM OrderLines;
INSERT INTO Customers VALUES (1, 'Acme Builders', 'Leeds', 'North', '0113 100'), (2, 'Brook Joinery', 'York', 'North', '01904 200'),
  (3, 'Cove Interiors', 'Truro', 'South', '01872 300');
INSERT INTO Contacts VALUES (1, 1, 'Ann Archer', 'Buyer', '0113 101', 'ann@acme.test'),
  (2, 1, 'Alan Ash', 'Director', '0113 102', 'alan@acme.test'), (3, 2, 'Bea Brook', 'Owner', '01904 201', 'bea@brook.test');
INSERT INTO Employees VALUES ('E1', 'Sam', 'Seller', 'Sales Representative', '201', 'sam@zen.test'),
  ('E2', 'Tia', 'Trader', 'Sales Representative', '202', 'tia@zen.test'),
  ('E3', 'Max', 'Manager', 'Production Manager', '301', 'max@zen.test');
INSERT INTO Suppliers VALUES (1, 'Timber Co', 'Wood', 'Hull', '01482 1'), (2, 'Fixings Ltd', 'Hardware', 'Derby', '01332 2');
INSERT INTO Materials VALUES (10, 'OAK-01', 'Oak board', 'Oak board 2m', 'Timber', 'Board', 1),
  (11, 'SCR-50', 'Screw 50mm', 'Steel screws, 50mm', 'Fixings', 'Box', 200);
INSERT INTO MaterialPrices VALUES (10, 1, 12.50), (10, 2, 14.00), (11, 2, 4.25);
INSERT INTO Products VALUES (100, 'Classic', 'Oak table', 'Table', 'Hand finished', 100.00, 8.50, 150.00, 250.00),
  (101, 'Classic', 'Oak chair', 'Chair', 'Stackable', 40.00, 3.00, 60.00, 90.00),
  (102, 'Modern', 'Glass desk', 'Desk', NULL, 80.00, 4.00, 120.00, 200.00);
INSERT INTO ProductComponents VALUES (100, 10, 4), (100, 11, 1), (101, 10, 1);
INSERT INTO Orders VALUES (1, 1, 1, 'E1', CURDATE() + INTERVAL 9 HOUR, 'Open'),
  (2, 1, 2, 'E2', DATE_FORMAT(CURDATE() - INTERVAL 1 MONTH, '%Y-%m-05'), 'Closed'),
  (3, 2, 3, 'E1', DATE_FORMAT(CURDATE() - INTERVAL 2 MONTH, '%Y-%m-05'), 'Closed'),
  (4, 1, 1, 'E1', '2020-03-10', 'Closed'), (5, 1, 1, 'E1', '2020-06-20', 'Closed'), (6, 3, NULL, 'E2', '2020-04-01', 'Open'),
  (7, 2, 3, 'E2', CURDATE() - INTERVAL 1 YEAR, 'Closed');
INSERT INTO OrderLines VALUES (1, 10, 2, 12.50), (1, 11, 1, 4.25), (2, 10, 10, 12.00), (3, 11, 4, 4.00),
  (4, 10, 1, 11.00), (5, 11, 2, 4.00), (6, 10, 1, 13.00), (7, 10, 2, 20.00);
-- 100 orders from 2001, so that only the newest hundred of all orders come back from Last100.
INSERT INTO Orders WITH RECURSIVE n AS (SELECT 1000 AS i UNION ALL SELECT i + 1 FROM n WHERE i < 1099)
  SELECT i, 3, NULL, 'E3', '2001-01-01' + INTERVAL i MINUTE, 'Closed' FROM n;
