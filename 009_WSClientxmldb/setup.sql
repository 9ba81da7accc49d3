-- The part's own schema: the invoices that the xmldb endpoint's web methods insert.
CREATE TABLE dbo.invoices (id int identity(1,1) PRIMARY KEY, invoicedoc xml);
GO
CREATE PROCEDURE insert_invoice @invoicedoc xml, @ident int OUTPUT
AS
INSERT INTO invoices (invoicedoc) VALUES (@invoicedoc);
SET @ident = SCOPE_IDENTITY();
GO
CREATE PROCEDURE insert_invoice_resultset @invoicedoc xml
AS
INSERT INTO invoices (invoicedoc) VALUES (@invoicedoc);
SELECT id, invoicedoc FROM invoices WHERE id = SCOPE_IDENTITY();
GO
