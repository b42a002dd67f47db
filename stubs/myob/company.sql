-- Stand-in for a MYOB company file, which cannot be had here: a SQLite database reached through
-- the stand-in driver (myobodbc.c). It holds the tables and columns the program reads and the
-- Import_* tables it writes, with a small demo company. As in MYOB, an import adds what it
-- describes to the company: the triggers below create the cards, jobs and invoices that the
-- program reads back, apply received payments, and refuse a sale in the locked period.

CREATE TABLE DataFileInformation (LockPeriodDate DATE);
INSERT INTO DataFileInformation VALUES ('2023-12-31');

-- The stored procedure "Call GetProductID" is answered from this table by the driver.
CREATE TABLE GetProductID (MYOB_PRODID TEXT);
INSERT INTO GetProductID VALUES ('Premier');

CREATE TABLE Accounts (AccountID INTEGER PRIMARY KEY, AccountNumber TEXT, AccountName TEXT);
INSERT INTO Accounts VALUES (1, '1-1110', 'Cheque Account');
INSERT INTO Accounts VALUES (2, '1-1120', 'Undeposited Funds');

CREATE TABLE LinkedAccounts (UndepositedFundsID INTEGER);
INSERT INTO LinkedAccounts VALUES (2);

CREATE TABLE Terms (TermsID INTEGER PRIMARY KEY, ImportPaymentIsDue INTEGER, DiscountDays INTEGER,
    DiscountDate INTEGER, BalanceDueDays INTEGER, BalanceDueDate INTEGER,
    EarlyPaymentDiscountPercent REAL);
INSERT INTO Terms VALUES (1, 2, 0, 0, 30, 0, 0);

CREATE TABLE Taxcodes (TaxCodeID INTEGER PRIMARY KEY, TaxCode TEXT, Description TEXT,
    TaxPercentageRate REAL);
INSERT INTO Taxcodes VALUES (1, 'GST', 'Goods & Services Tax', 10);
INSERT INTO Taxcodes VALUES (2, 'FRE', 'GST Free', 0);

CREATE TABLE Items (ItemID INTEGER PRIMARY KEY, ItemNumber TEXT, ItemName TEXT,
    ItemIsInventoried TEXT, SellTaxCodeID INTEGER);
INSERT INTO Items VALUES (1, 'WIDGET-A', 'Widget A', 'Y', 1);
INSERT INTO Items VALUES (2, 'WIDGET-B', 'Widget B', 'Y', 1);
INSERT INTO Items VALUES (3, 'GADGET-1', 'Gadget', 'Y', 1);
INSERT INTO Items VALUES (4, 'REBATE', 'Carrier rebate', 'N', 1);
INSERT INTO Items VALUES (5, 'COMMISSION', 'Commission', 'N', 1);
INSERT INTO Items VALUES (6, 'ADDDED', 'Additions and deductions', 'N', 1);
INSERT INTO Items VALUES (7, 'BONUS', 'Bonus', 'N', 2);
INSERT INTO Items VALUES (8, 'MISC', 'Miscellaneous', 'N', 1);

CREATE TABLE Customers (CardRecordID INTEGER PRIMARY KEY, CardIdentification TEXT, Name TEXT,
    TermsID INTEGER);
INSERT INTO Customers VALUES (1, '1001', 'Smith Hardware', 1);

CREATE TABLE Suppliers (CardRecordID INTEGER PRIMARY KEY, CardIdentification TEXT, Name TEXT,
    TermsID INTEGER);
INSERT INTO Suppliers VALUES (1, '0101', 'Acme Supplies', 1);

CREATE TABLE Jobs (JobID INTEGER PRIMARY KEY, JobNumber TEXT, JobName TEXT, IsHeader TEXT,
    PercentComplete REAL);
INSERT INTO Jobs VALUES (1, 'HO', 'Head Office', 'N', 0);

-- InvoiceStatusID: 'O' open, 'C' closed.
CREATE TABLE Sales (SaleID INTEGER PRIMARY KEY, CardRecordID INTEGER, InvoiceNumber TEXT,
    InvoiceDate DATE, TotalAmount REAL, OutstandingBalance REAL, InvoiceStatusID TEXT);
INSERT INTO Sales VALUES (1, 1, 'INV-4001', '2024-02-01', 220, 220, 'O');

CREATE TABLE ImportErrors (ImportErrorID INTEGER PRIMARY KEY, Description TEXT);
INSERT INTO ImportErrors VALUES (1, 'The sale is dated in a locked period.');
CREATE TABLE ImportWarnings (ImportWarningID INTEGER PRIMARY KEY, Description TEXT);
CREATE TABLE InternalODBCErrors (NativeErrorNumber INTEGER PRIMARY KEY, Description TEXT);

-- Import tables: every value arrives as text.
CREATE TABLE Import_Customer_Cards (CoLastName TEXT, CardID TEXT, CardStatus TEXT,
    Address1AddressLine1 TEXT, Address1AddressLine2 TEXT, Address1AddressLine3 TEXT,
    Address1City TEXT, Address1State TEXT, Address1PostCode TEXT, Address1Phone1 TEXT,
    Address1Phone2 TEXT, Address1Phone3 TEXT, Address1Fax TEXT, Address1Email TEXT,
    Address1Website TEXT, Address1ContactName TEXT, Address1Salutation TEXT, PaymentIsDue TEXT,
    DiscountDays TEXT, BalanceDueDays TEXT, PercentDiscount TEXT, PercentMonthlyCharge TEXT,
    TaxCode TEXT, UseCustomersTaxCode TEXT, InvoiceDelivery TEXT);

CREATE TABLE Import_Supplier_Cards (CardID TEXT, CoLastName TEXT, PaymentIsDue TEXT,
    DiscountDays TEXT, BalanceDueDays TEXT, PercentDiscount TEXT, TaxCode TEXT,
    PurchaseDelivery TEXT);

CREATE TABLE Import_Jobs (JobNumber TEXT, JobName TEXT, Header TEXT, PercentComplete TEXT);

CREATE TABLE Import_Item_Sales (CoLastName TEXT, InvoiceNumber TEXT, SaleDate TEXT,
    CustomersNumber TEXT, ItemNumber TEXT, Quantity TEXT, Description TEXT, TaxCode TEXT,
    ExTaxPrice TEXT, IncTaxPrice TEXT, Discount TEXT, ExTaxTotal TEXT, IncTaxTotal TEXT, Memo TEXT,
    GSTAmount TEXT, CardID TEXT, RecordID TEXT, FreightTaxCode TEXT, FreightExTaxAmount TEXT,
    FreightIncTaxAmount TEXT, Location TEXT, PaymentIsDue TEXT, SaleStatus TEXT,
    DeliveryStatus TEXT, PercentDiscount TEXT, DiscountDays TEXT, BalanceDueDays TEXT, Job TEXT,
    FreightNonGSTLCTAmount TEXT, FreightGSTAmount TEXT, FreightLCTAmount TEXT,
    PercentMonthlyCharge TEXT, AmountPaid TEXT);

CREATE TABLE Import_Item_Purchases (CoLastName TEXT, PurchaseDate TEXT, SuppliersNumber TEXT,
    DeliveryStatus TEXT, ItemNumber TEXT, Quantity TEXT, Description TEXT, TaxCode TEXT,
    ExTaxPrice TEXT, IncTaxPrice TEXT, Discount TEXT, ExTaxTotal TEXT, IncTaxTotal TEXT, Job TEXT,
    Memo TEXT, GSTAmount TEXT, FreightExTaxAmount TEXT, FreightIncTaxAmount TEXT,
    FreightTaxCode TEXT, PaymentIsDue TEXT, DiscountDays TEXT, BalanceDueDays TEXT,
    PercentDiscount TEXT, Location TEXT, CardID TEXT);

CREATE TABLE Import_Receive_Payments (CoLastName TEXT, DepositAccount TEXT, TransactionID TEXT,
    ReceiptDate TEXT, InvoiceNumber TEXT, InvoiceDate TEXT, AmountApplied TEXT, Memo TEXT,
    PaymentMethod TEXT, CardID TEXT, RecordID TEXT);

-- A customer card is matched on its card ID, a supplier card on its name.
CREATE TRIGGER Import_Customer_Card AFTER INSERT ON Import_Customer_Cards
WHEN NOT EXISTS (SELECT 1 FROM Customers WHERE CardIdentification = NEW.CardID)
BEGIN
    INSERT INTO Customers (CardIdentification, Name) VALUES (NEW.CardID, NEW.CoLastName);
END;

CREATE TRIGGER Import_Supplier_Card AFTER INSERT ON Import_Supplier_Cards
WHEN NOT EXISTS (SELECT 1 FROM Suppliers WHERE Name = NEW.CoLastName)
BEGIN
    INSERT INTO Suppliers (CardIdentification, Name) VALUES (NEW.CardID, NEW.CoLastName);
END;

CREATE TRIGGER Import_Job AFTER INSERT ON Import_Jobs
WHEN NOT EXISTS (SELECT 1 FROM Jobs WHERE JobNumber = NEW.JobNumber)
BEGIN
    INSERT INTO Jobs (JobNumber, JobName, IsHeader, PercentComplete)
    VALUES (NEW.JobNumber, NEW.JobName, CASE NEW.Header WHEN 'H' THEN 'Y' ELSE 'N' END,
            CAST(NEW.PercentComplete AS REAL));
END;

-- An import error: MYOB refuses a sale dated on or before the lock period date and rolls back the
-- batch. The driver reports the raised '<number> <text>' as native error <number> (10000 + ID).
CREATE TRIGGER Import_Item_Sale_Locked BEFORE INSERT ON Import_Item_Sales
WHEN (CASE WHEN NEW.SaleDate LIKE '__/__/____'
           THEN substr(NEW.SaleDate, 7, 4) || '-' || substr(NEW.SaleDate, 4, 2) || '-'
                || substr(NEW.SaleDate, 1, 2)
           ELSE NEW.SaleDate END) <= (SELECT LockPeriodDate FROM DataFileInformation)
BEGIN
    SELECT RAISE(ABORT, '10001 The sale is dated in a locked period. Transaction rollback');
END;

-- Each line adds its total to the invoice of that number and card, which it opens if needed.
CREATE TRIGGER Import_Item_Sale AFTER INSERT ON Import_Item_Sales
BEGIN
    INSERT INTO Sales (CardRecordID, InvoiceNumber, InvoiceDate, TotalAmount, OutstandingBalance,
                       InvoiceStatusID)
    SELECT c.CardRecordID, NEW.InvoiceNumber,
           CASE WHEN NEW.SaleDate LIKE '__/__/____'  -- dd/MM/yyyy is stored as yyyy-MM-dd
                THEN substr(NEW.SaleDate, 7, 4) || '-' || substr(NEW.SaleDate, 4, 2) || '-'
                     || substr(NEW.SaleDate, 1, 2)
                ELSE NEW.SaleDate END, 0, 0, 'O'
    FROM Customers c WHERE c.CardIdentification = NEW.CardID
      AND NOT EXISTS (SELECT 1 FROM Sales s WHERE s.InvoiceNumber = NEW.InvoiceNumber
                      AND s.CardRecordID = c.CardRecordID);
    UPDATE Sales
    SET TotalAmount = TotalAmount + CAST(NEW.IncTaxTotal AS REAL),
        OutstandingBalance = OutstandingBalance + CAST(NEW.IncTaxTotal AS REAL)
                             - CAST(NEW.AmountPaid AS REAL)
    WHERE InvoiceNumber = NEW.InvoiceNumber
      AND CardRecordID = (SELECT CardRecordID FROM Customers WHERE CardIdentification = NEW.CardID);
END;

CREATE TRIGGER Import_Receive_Payment AFTER INSERT ON Import_Receive_Payments
BEGIN
    UPDATE Sales
    SET OutstandingBalance = OutstandingBalance - CAST(NEW.AmountApplied AS REAL),
        InvoiceStatusID = CASE WHEN OutstandingBalance - CAST(NEW.AmountApplied AS REAL) <= 0
                               THEN 'C' ELSE 'O' END
    WHERE InvoiceNumber = NEW.InvoiceNumber AND CardRecordID = CAST(NEW.RecordID AS INTEGER);
END;
