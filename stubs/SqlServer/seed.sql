-- Rows of SQL Server's sample databases that the jobs read: AdventureWorks person.ContactType.
CREATE TABLE person.ContactType (ContactTypeID int identity(1,1) PRIMARY KEY, Name nvarchar(50), ModifiedDate datetime);
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Accounting Manager', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Assistant Sales Agent', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Assistant Sales Representative', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Coordinator Foreign Markets', '1998-06-01');
INSERT INTO person.ContactType (Name, ModifiedDate) VALUES ('Export Administrator', '1998-06-01');
GO
