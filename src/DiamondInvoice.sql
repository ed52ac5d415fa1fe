CREATE TABLE InvoiceProduct (
    Quantity int,
    StockNumber varchar(15),
    ProductTitle varchar(75),
    CoverPrice money,
    DateProcessed datetime NULL
)
GO
CREATE PROCEDURE AddInvoiceProduct @Qty int, @StockNumber varchar(15), @ProductTitle varchar(75), @CoverPrice money
AS
INSERT INTO InvoiceProduct (Quantity, StockNumber, ProductTitle, CoverPrice) VALUES (@Qty, @StockNumber, @ProductTitle, @CoverPrice)
GO
-- Applies the staged lines not yet processed to the RMS items, creating the items not known yet.
CREATE PROCEDURE ProcessDiamondInvoice
AS
INSERT INTO Item (ItemLookupCode, Description, Price, Quantity)
SELECT StockNumber, MAX(ProductTitle), MAX(CoverPrice), 0 FROM InvoiceProduct
WHERE DateProcessed IS NULL AND StockNumber NOT IN (SELECT ItemLookupCode FROM Item)
GROUP BY StockNumber;
UPDATE Item SET Quantity = Quantity + (SELECT SUM(Quantity) FROM InvoiceProduct WHERE DateProcessed IS NULL AND StockNumber = Item.ItemLookupCode)
WHERE ItemLookupCode IN (SELECT StockNumber FROM InvoiceProduct WHERE DateProcessed IS NULL);
UPDATE InvoiceProduct SET DateProcessed = CURRENT_TIMESTAMP WHERE DateProcessed IS NULL
GO
