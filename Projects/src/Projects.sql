-- Schema and seed of the projects database (SQLite). The start script runs it when the database
-- file is missing. Dates are kept as yyyy-mm-dd text, so that ORDER BY sorts them by date.
CREATE TABLE tblDepartments (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, DeptName VARCHAR(100));
CREATE TABLE tblStatusCodes (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, StatusText VARCHAR(50));
CREATE TABLE tblPriorityCodes (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, PriorityCode VARCHAR(50));
CREATE TABLE tblEmployees (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, FirstName VARCHAR(50),
	LastName VARCHAR(50), EmailAlias VARCHAR(50), DeptCode INTEGER);
CREATE TABLE tblProjects (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, Title VARCHAR(100),
	Description VARCHAR(1000), Owner INTEGER, StartDate VARCHAR(19), DueDate VARCHAR(19),
	PercentComplete INTEGER, StatusCode INTEGER, PriorityCode INTEGER, DeptCode INTEGER,
	CreatedBy INTEGER, LastModified VARCHAR(19));
CREATE TABLE tblTasks (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, Title VARCHAR(100),
	Description VARCHAR(1000), Owner INTEGER, StartDate VARCHAR(19), DueDate VARCHAR(19),
	PercentComplete INTEGER, StatusCode INTEGER, PriorityCode INTEGER, DeptCode INTEGER,
	CreatedBy INTEGER, LastModified VARCHAR(19), ProjectID INTEGER);
CREATE TABLE tblEmpPreferences (Row_ID INTEGER PRIMARY KEY AUTOINCREMENT, EmpID INTEGER,
	InitialView INTEGER, ShowArchievedTasks INTEGER, ShowArchievedProjs INTEGER,
	ShowCancelledTasks INTEGER, ShowCancelledProjs INTEGER, ProjectsSortOn VARCHAR(100),
	TasksSortOn VARCHAR(100), ProjFilterCriteria VARCHAR(500), TaskFilterCriteria VARCHAR(500));

-- Employee 1 has only NULL values: it stands for "no owner".
INSERT INTO tblEmployees (Row_ID) VALUES (1);
-- The lists hide status 6 (archived) and 8 (cancelled) unless the options show them.
INSERT INTO tblStatusCodes (StatusText) VALUES ('Not Started'), ('In Progress'), ('On Hold'),
	('Waiting'), ('Completed'), ('Archived'), ('Deferred'), ('Cancelled');
INSERT INTO tblPriorityCodes (PriorityCode) VALUES ('Low'), ('Normal'), ('High'), ('Critical');
INSERT INTO tblDepartments (DeptName) VALUES ('Development'), ('Sales'), ('Support');
