-- Stand-in for the outside databases the program reads: "data" (school details read by the views,
-- the watcher circuit query and the school-info lookup) and "distribution" (replication monitor).
-- Run by the SQL Server stand-in at start when database "data" is missing. Tables start empty.
CREATE DATABASE data
CREATE DATABASE distribution
GO
USE data
CREATE TABLE [5Districts] (DC nvarchar(4) NOT NULL, DCNAME nvarchar(50) NULL)
CREATE TABLE [96Address] (Computer varchar(9) NOT NULL, [School_Name:] nvarchar(120) NULL, District5 nvarchar(4) NULL,
  [Town:] nvarchar(60) NULL, [Type of School:] nvarchar(30) NULL, [Category of School:] nvarchar(30) NULL, EksSentrum nvarchar(10) NULL,
  [Principal Title] nvarchar(10) NULL, [Principal_Ini] nvarchar(10) NULL, [Principal Surn] nvarchar(60) NULL, DataYear int NULL,
  Closed nvarchar(10) NULL, Closed_EMIS varchar(9) NULL, [n/f] nvarchar(10) NULL, [Tel_Code:] nvarchar(10) NULL, [Tel_No:] nvarchar(20) NULL,
  Fax_Code nvarchar(10) NULL, [Fax_No:] nvarchar(20) NULL, EMail nvarchar(100) NULL, EmailAlt nvarchar(100) NULL, SMD int NULL,
  HealthFacility nvarchar(60) NULL, Section1 nvarchar(60) NULL, Municipal int NULL, LAT float NULL, LONG float NULL)
CREATE TABLE SMD (SMD_no int NOT NULL, DataYear int NOT NULL, District5 nvarchar(4) NOT NULL, Title nvarchar(10) NULL,
  Initials nvarchar(10) NULL, Surname nvarchar(60) NULL, Email nvarchar(100) NULL)
CREATE TABLE FSDistricts (Munisipal int NOT NULL, NAME nvarchar(100) NULL)
CREATE TABLE [Norms&StandardsSchoolFundingTable] (EMIS varchar(9) NOT NULL, DataYear int NOT NULL, Quintiles nvarchar(10) NULL)
CREATE TABLE masterinfo (EMIS varchar(9) NOT NULL, DC nvarchar(4) NULL, DataYear int NOT NULL, CircuitManager int NULL)
GO
CREATE PROCEDURE sp_SchoolInfo @EMIS varchar(9), @Year int
AS
BEGIN
SELECT Computer, [School_Name:], EMail AS email FROM [96Address] WHERE Computer = @EMIS AND DataYear = @Year
END
GO
USE distribution
CREATE TABLE PublisherStatus (publisher sysname NOT NULL, distribution_db sysname NULL, status int NOT NULL, warning int NULL,
  publicationcount int NULL, returnstamp nvarchar(30) NULL)
GO
CREATE PROCEDURE sp_replmonitorhelppublisher
AS
SELECT publisher, distribution_db, status, warning, publicationcount, returnstamp FROM PublisherStatus
