-- The Northwind tables that EntityDiagrams.rlinq maps, with a little of Northwind's data.
CREATE TABLE Categories (CategoryID serial PRIMARY KEY, CategoryName varchar(15) NOT NULL, Description text, Picture bytea);
CREATE TABLE Suppliers (SupplierID serial PRIMARY KEY, CompanyName varchar(40) NOT NULL);
CREATE TABLE Products (ProductID serial PRIMARY KEY, ProductName varchar(40) NOT NULL,
  SupplierID int REFERENCES Suppliers, CategoryID int REFERENCES Categories, UnitPrice numeric(10,2));
CREATE TABLE Customers (CustomerID varchar(5) PRIMARY KEY, CompanyName varchar(40) NOT NULL);
CREATE TABLE Employees (EmployeeID serial PRIMARY KEY, LastName varchar(20) NOT NULL, FirstName varchar(10) NOT NULL);
CREATE TABLE Shippers (ShipperID serial PRIMARY KEY, CompanyName varchar(40) NOT NULL);
CREATE TABLE Orders (OrderID serial PRIMARY KEY, CustomerID varchar(5) REFERENCES Customers,
  EmployeeID int REFERENCES Employees, OrderDate timestamp, ShipVia int REFERENCES Shippers);
CREATE TABLE OrderDetails (OrderID int REFERENCES Orders, ProductID int REFERENCES Products,
  UnitPrice numeric(10,2) NOT NULL, Quantity int NOT NULL, PRIMARY KEY (OrderID, ProductID));
CREATE TABLE Region (RegionID int PRIMARY KEY, RegionDescription varchar(50) NOT NULL);

INSERT INTO Categories (CategoryName, Description) VALUES
  ('Beverages', 'Soft drinks, coffees, teas, beers, and ales'),
  ('Condiments', 'Sweet and savory sauces, relishes, spreads, and seasonings'),
  ('Confections', 'Desserts, candies, and sweet breads'),
  ('Dairy Products', 'Cheeses'),
  ('Grains/Cereals', 'Breads, crackers, pasta, and cereal'),
  ('Meat/Poultry', 'Prepared meats'),
  ('Produce', 'Dried fruit and bean curd'),
  ('Seafood', 'Seaweed and fish');
INSERT INTO Suppliers (CompanyName) VALUES ('Exotic Liquids'), ('New Orleans Cajun Delights');
INSERT INTO Products (ProductName, SupplierID, CategoryID, UnitPrice) VALUES
  ('Chai', 1, 1, 18), ('Chang', 1, 1, 19), ('Aniseed Syrup', 1, 2, 10), ('Chef Anton''s Cajun Seasoning', 2, 2, 22);
INSERT INTO Customers VALUES ('ALFKI', 'Alfreds Futterkiste'), ('ANATR', 'Ana Trujillo Emparedados y helados');
INSERT INTO Employees (LastName, FirstName) VALUES ('Davolio', 'Nancy'), ('Fuller', 'Andrew');
INSERT INTO Shippers (CompanyName) VALUES ('Speedy Express'), ('United Package'), ('Federal Shipping');
INSERT INTO Orders (CustomerID, EmployeeID, OrderDate, ShipVia) VALUES
  ('ALFKI', 1, '1997-08-25', 1), ('ANATR', 2, '1996-09-18', 3);
INSERT INTO OrderDetails VALUES (1, 1, 18, 15), (1, 3, 10, 20), (2, 2, 19, 6);
INSERT INTO Region VALUES (1, 'Eastern'), (2, 'Western'), (3, 'Northern'), (4, 'Southern');
