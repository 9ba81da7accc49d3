-- Rows of SQL Server's sample databases that the jobs read: AdventureWorks person.ContactType.
CREATE TABLE person.ContactType (ContactTypeID int identity(1,1) PRIMARY KEY, Name nvarchar(50), ModifiedDate datetime);
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Accounting Manager', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Assistant Sales Agent', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Assistant Sales Representative', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Coordinator Foreign Markets', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Export Administrator', '1998-06-01');
GO
-- pubs: authors, titleauthor and the byroyalty procedure.
CREATE TABLE dbo.authors (au_id varchar(11) PRIMARY KEY, au_lname varchar(40), au_fname varchar(20), city varchar(20), state char(2));
INSERT INTO dbo.authors VALUES ('172-32-1176', 'White', 'Johnson', 'Menlo Park', 'CA');
INSERT INTO dbo.authors VALUES ('213-46-8915', 'Green', 'Marjorie', 'Oakland', 'CA');
INSERT INTO dbo.authors VALUES ('267-41-2394', 'O''Leary', 'Michael', 'San Jose', 'CA');
INSERT INTO dbo.authors VALUES ('341-22-1782', 'Smith', 'Meander', 'Lawrence', 'KS');
INSERT INTO dbo.authors VALUES ('409-56-7008', 'Bennet', 'Abraham', 'Berkeley', 'CA');
INSERT INTO dbo.authors VALUES ('672-71-3249', 'Yokomoto', 'Akiko', 'Walnut Creek', 'CA');
INSERT INTO dbo.authors VALUES ('722-51-5454', 'DeFrance', 'Michel', 'Gary', 'IN');
CREATE TABLE dbo.titleauthor (au_id varchar(11), title_id varchar(6), au_ord tinyint, royaltyper int);
INSERT INTO dbo.titleauthor VALUES ('409-56-7008', 'BU1032', 1, 60);
INSERT INTO dbo.titleauthor VALUES ('213-46-8915', 'BU1032', 2, 40);
INSERT INTO dbo.titleauthor VALUES ('172-32-1176', 'PS3333', 1, 100);
INSERT INTO dbo.titleauthor VALUES ('722-51-5454', 'MC3021', 1, 75);
INSERT INTO dbo.titleauthor VALUES ('672-71-3249', 'TC7777', 1, 40);
INSERT INTO dbo.titleauthor VALUES ('267-41-2394', 'TC7777', 2, 30);
GO
CREATE PROCEDURE byroyalty @percentage int
AS
select au_id from titleauthor
where titleauthor.royaltyper = @percentage
GO
