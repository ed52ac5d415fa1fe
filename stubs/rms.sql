-- Stand-in for the RMS store database of the host program: the Item table, with only the columns
-- that ProcessDiamondInvoice uses.
CREATE TABLE Item (
    ItemLookupCode varchar(25),
    Description varchar(75),
    Price money,
    Quantity float
)
GO
