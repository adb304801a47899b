-- Sample data for the SQLite stand-in. The declared types make the columns arrive as Int32,
-- String, Decimal and DateTime.
CREATE TABLE Customers (Id INT PRIMARY KEY, Name VARCHAR(50), Amount DECIMAL(10,2), Joined DATETIME);
INSERT INTO Customers VALUES
 (1, 'Alice', 120.50, '2024-01-15'),
 (2, 'Alan', 80, '2024-02-03'),
 (3, 'Albert', 310.25, '2024-01-15'),
 (4, 'Bob', 45, '2024-03-10'),
 (5, 'Carla', 99.99, '2024-03-22'),
 (6, 'Dmitri', 150, '2024-04-01'),
 (7, 'Eve', 12.75, '2024-04-18'),
 (8, 'Frank', 600, '2024-05-05'),
 (9, 'Grace', 230.40, '2024-05-30'),
 (10, 'Heidi', 75, '2024-06-12'),
 (11, 'Ivan', 18.20, '2024-07-07'),
 (12, 'Judy', 410, '2024-08-19'),
 (13, 'Karl', 55.55, '2024-09-09'),
 (14, 'O''Brien & Sons', 64, '2024-09-09');
