-- Sample data for the SQL Server stand-in: one database, two tables.
CREATE DATABASE SampleDB
GO
USE SampleDB
GO
CREATE TABLE dbo.Customers (
    CustomerID int NOT NULL,
    Name nvarchar(50) NOT NULL,
    Kana nvarchar(50) NULL,
    Rank char(1) NULL,
    Active bit NOT NULL,
    Balance money NULL,
    Registered datetime NULL,
    CONSTRAINT PK_Customers PRIMARY KEY (CustomerID)
)
GO
CREATE TABLE dbo.Products (
    ProductCode varchar(10) NOT NULL,
    ProductName nvarchar(100) NOT NULL,
    Price decimal(10, 2) NOT NULL,
    Stock smallint NULL,
    Weight real NULL,
    Rating float NULL,
    Category tinyint NULL,
    Barcode bigint NULL,
    ReleaseDate date NULL,
    Note text NULL,
    CONSTRAINT PK_Products PRIMARY KEY (ProductCode)
)
GO
INSERT INTO dbo.Customers (CustomerID, Name, Kana, Rank, Active, Balance, Registered) VALUES (1, N'山田 太郎', N'ヤマダ タロウ', 'A', 1, 12000.50, '2024-04-01 09:30:00');
INSERT INTO dbo.Customers (CustomerID, Name, Kana, Rank, Active, Balance, Registered) VALUES (2, N'佐藤 花子', N'サトウ ハナコ', 'B', 1, 0, '2024-05-15 14:00:00');
INSERT INTO dbo.Customers (CustomerID, Name, Kana, Rank, Active, Balance, Registered) VALUES (3, N'鈴木 一郎', NULL, NULL, 0, NULL, NULL);
GO
INSERT INTO dbo.Products (ProductCode, ProductName, Price, Stock, Weight, Rating, Category, Barcode, ReleaseDate, Note) VALUES ('P001', N'ノート A4', 150.00, 120, 0.25, 4.5, 1, 4901234567894, '2023-10-01', 'standard');
INSERT INTO dbo.Products (ProductCode, ProductName, Price, Stock, Weight, Rating, Category, Barcode, ReleaseDate, Note) VALUES ('P002', N'ボールペン 黒', 98.50, 300, 0.0625, 3.75, 2, 4901234567801, '2024-01-20', NULL);
INSERT INTO dbo.Products (ProductCode, ProductName, Price, Stock, Weight, Rating, Category, Barcode, ReleaseDate, Note) VALUES ('P003', N'消しゴム', 60.00, NULL, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO dbo.Products (ProductCode, ProductName, Price, Stock, Weight, Rating, Category, Barcode, ReleaseDate, Note) VALUES ('P004', N'ファイル', 220.00, 45, 0.5, 4, 1, 4901234567825, '2022-03-03', 'clear');
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'顧客番号', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'CustomerID'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'氏名', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Name'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'フリガナ', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Kana'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'顧客ランク', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Rank'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'有効フラグ', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Active'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'残高', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Balance'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'登録日時', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Customers', @level2type = N'COLUMN', @level2name = N'Registered'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'商品コード', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Products', @level2type = N'COLUMN', @level2name = N'ProductCode'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'商品名', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Products', @level2type = N'COLUMN', @level2name = N'ProductName'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'単価', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Products', @level2type = N'COLUMN', @level2name = N'Price'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'在庫数', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Products', @level2type = N'COLUMN', @level2name = N'Stock'
GO
EXEC sp_addextendedproperty @name = N'MS_Description', @value = N'発売日', @level0type = N'SCHEMA', @level0name = N'dbo', @level1type = N'TABLE', @level1name = N'Products', @level2type = N'COLUMN', @level2name = N'ReleaseDate'
GO
