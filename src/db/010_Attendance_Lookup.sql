-- Settings of the attendance module, read by modSupport.GetLookupValue and written by SetLookupValue.
CREATE TABLE dbo.tblAttLookup (
    LookupCat nvarchar(50) NOT NULL,
    LookupKey nvarchar(100) NOT NULL,
    Description nvarchar(500) NULL,
    CONSTRAINT UQ_tblAttLookup UNIQUE (LookupCat, LookupKey)
);
GO
