-- The plainest Northwind Customers table, with made-up rows, for the SQL Server stand-in.
CREATE TABLE Customers (
    CustomerID NCHAR(5) NOT NULL PRIMARY KEY,
    CompanyName NVARCHAR(40) NOT NULL,
    ContactName NVARCHAR(30) NULL,
    City NVARCHAR(15) NULL,
    Country NVARCHAR(15) NULL
);
INSERT INTO Customers VALUES ('ALFAC', 'Alfaces Comércio', 'Ana Souza', 'São Paulo', 'Brazil');
INSERT INTO Customers VALUES ('BORDO', 'Bordo Trading', 'Peter Lang', 'Berlin', 'Germany');
INSERT INTO Customers VALUES ('CASTE', 'Castelo Foods', NULL, 'Lisboa', 'Portugal');
INSERT INTO Customers VALUES ('DUNES', 'Dunes Market', 'Mary Hale', 'Seattle', 'USA');
