-- The columns of the module's configurable views: the select lists of the browser grids
-- ("EVT.RegListing", "EVT.ApplicantListing") and the editable assimilation list ("Asm", "Edit"),
-- with their captions and how an edited value is quoted (UpdateDBType: string, date, datetime,
-- shortdatetime, numeric, function, else nvarchar).
CREATE TABLE dbo.tblModuleTableCols (
    ModuleName nvarchar(50) NOT NULL,
    ViewName nvarchar(50) NOT NULL,
    ColName nvarchar(100) NOT NULL,
    Caption nvarchar(100) NULL,
    UpdateDBType nvarchar(20) NULL,
    Editable bit NOT NULL DEFAULT 0,
    KeyCol bit NOT NULL DEFAULT 0,
    DispOrder int NOT NULL DEFAULT 0,
    CONSTRAINT PK_tblModuleTableCols PRIMARY KEY (ModuleName, ViewName, ColName)
);
GO
INSERT INTO dbo.tblModuleTableCols (ModuleName, ViewName, ColName, Caption, DispOrder) VALUES
    (N'EVT', N'RegListing', N'RegID', N'Reg No', 1), (N'EVT', N'RegListing', N'RegDate', N'Date', 2), (N'EVT', N'RegListing', N'Status', N'Status', 3),
    (N'EVT', N'RegListing', N'DisplayName', N'Registrant', 4), (N'EVT', N'RegListing', N'Mobile', N'Mobile', 5), (N'EVT', N'RegListing', N'Email', N'Email', 6),
    (N'EVT', N'RegListing', N'TotalPax', N'Pax', 7), (N'EVT', N'RegListing', N'TotalFee', N'Fee', 8), (N'EVT', N'RegListing', N'PaidUp', N'Paid', 9),
    (N'EVT', N'RegListing', N'BalanceDue', N'Balance', 10), (N'EVT', N'RegListing', N'PayDetails', N'Payment', 11), (N'EVT', N'RegListing', N'InvoiceRecID', N'Invoice', 12),
    (N'EVT', N'ApplicantListing', N'RegID', N'Reg No', 1), (N'EVT', N'ApplicantListing', N'RegIndex', N'No', 2), (N'EVT', N'ApplicantListing', N'DisplayName', N'Name', 3),
    (N'EVT', N'ApplicantListing', N'Sex', N'Sex', 4), (N'EVT', N'ApplicantListing', N'Mobile', N'Mobile', 5), (N'EVT', N'ApplicantListing', N'Email', N'Email', 6),
    (N'EVT', N'ApplicantListing', N'EntityKey', N'NRIC', 7), (N'EVT', N'ApplicantListing', N'IndexCategory', N'Category', 8);
GO
