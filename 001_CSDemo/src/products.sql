-- Products.mdb for Demo10: an SQLite file that the OleDb stand-in in stubs/OleDb reads.
CREATE TABLE products (ProductID INTEGER PRIMARY KEY, ProductName TEXT, Category TEXT, UnitPrice NUMERIC, Discontinued BOOLEAN);
INSERT INTO products VALUES (1, 'Chai', 'Beverages', 18.00, 0);
INSERT INTO products VALUES (2, 'Aniseed Syrup', 'Condiments', 10.00, 0);
INSERT INTO products VALUES (3, 'Chocolade', 'Confections', 12.75, 1);
INSERT INTO products VALUES (4, 'Mozzarella', 'Dairy Products', 34.80, 0);
INSERT INTO products VALUES (5, 'Ravioli Angelo', 'Grains/Cereals', 19.50, 0);
INSERT INTO products VALUES (6, 'Ikura', 'Seafood', 31.00, 1);
