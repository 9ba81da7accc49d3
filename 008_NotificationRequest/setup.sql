-- The part's own schema: the jobs that JobNotifier reads, and the queue and service that its
-- query notifications go to.
CREATE TABLE dbo.newjobs (job_id int, job_desc varchar(50));
INSERT INTO dbo.newjobs VALUES (1, 'New Hire - Job not specified');
INSERT INTO dbo.newjobs VALUES (2, 'Chief Executive Officer');
INSERT INTO dbo.newjobs VALUES (3, 'Business Operations Manager');
CREATE QUEUE notificationqueue;
CREATE SERVICE MyService ON QUEUE notificationqueue ([http://schemas.microsoft.com/SQL/Notifications/PostQueryNotification]);
GO
