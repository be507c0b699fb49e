-- Schema of Database/Organisation.mdb (a SQLite file under the name the code opens): taxpayers,
-- their logins, accounting codes and the lookup lists.
CREATE TABLE Assessee (Id INTEGER PRIMARY KEY AUTOINCREMENT, ConstitutionID INTEGER, DisplayName TEXT COLLATE NOCASE, PAN TEXT COLLATE NOCASE, ASSESSEE_NAME TEXT COLLATE NOCASE, DelFlag INTEGER DEFAULT 0);
CREATE TABLE Login (Id INTEGER PRIMARY KEY AUTOINCREMENT, LoginName TEXT COLLATE NOCASE, LoginPassword TEXT COLLATE NOCASE, DelFlag INTEGER DEFAULT 0);
CREATE TABLE AsseesseeLogin (Id INTEGER PRIMARY KEY AUTOINCREMENT, AssesseeID INTEGER, LoginID INTEGER);
CREATE TABLE AccountingCode (ID INTEGER PRIMARY KEY AUTOINCREMENT, ServiceId INTEGER, Tax TEXT COLLATE NOCASE, Penalty TEXT COLLATE NOCASE);
CREATE TABLE Constitution (Id INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT COLLATE NOCASE, Payment_Mode TEXT COLLATE NOCASE);
CREATE TABLE STCODE (Id INTEGER PRIMARY KEY AUTOINCREMENT, SERVICE_NAME TEXT COLLATE NOCASE, SERVICE_CODE TEXT COLLATE NOCASE, Sub_ClauseNo TEXT COLLATE NOCASE);
CREATE TABLE State (Id INTEGER PRIMARY KEY AUTOINCREMENT, State_Name TEXT COLLATE NOCASE);
CREATE TABLE PaymentType (Id INTEGER PRIMARY KEY AUTOINCREMENT, PaymentType TEXT COLLATE NOCASE);
CREATE TABLE MonthHead (Id INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, Alias TEXT COLLATE NOCASE, Seq INTEGER);
CREATE TABLE QuarterHead (Id INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE, Alias TEXT COLLATE NOCASE);
CREATE TABLE PaymentMode (Id INTEGER PRIMARY KEY AUTOINCREMENT, Description TEXT COLLATE NOCASE, Remark TEXT COLLATE NOCASE);
CREATE TABLE Challan_PayMode (Id INTEGER PRIMARY KEY AUTOINCREMENT, Description TEXT COLLATE NOCASE);

INSERT INTO Constitution (Id, Name, Payment_Mode) VALUES (1, 'Individual / Proprietary', 'Quarterly'), (2, 'Partnership Firm', 'Quarterly'), (3, 'Registered Public Limited Company', 'Monthly'), (4, 'Registered Private Limited Company', 'Monthly'), (5, 'Registered Trust', 'Monthly'), (6, 'Society / Co-operative Society', 'Monthly'), (7, 'Others', 'Monthly');
INSERT INTO STCODE (Id, SERVICE_NAME, SERVICE_CODE, Sub_ClauseNo) VALUES (1, 'Advertising Agency', '00440001', '(e)'), (2, 'Consulting Engineer', '00440026', '(g)'), (3, 'Manpower Recruitment or Supply Agency', '00440060', '(k)'), (4, 'Commercial or Industrial Construction', '00440306', '(zzq)');
INSERT INTO State (Id, State_Name) VALUES (1, 'Delhi'), (2, 'Haryana'), (3, 'Karnataka'), (4, 'Maharashtra'), (5, 'Tamil Nadu'), (6, 'Uttar Pradesh'), (7, 'West Bengal');
INSERT INTO PaymentType (Id, PaymentType) VALUES (1, 'Cash'), (2, 'Cenvat Credit'), (3, 'Book Adjustment');
INSERT INTO MonthHead (Id, Description, Alias, Seq) VALUES (1, 'January', 'Jan', 10), (2, 'February', 'Feb', 11), (3, 'March', 'Mar', 12), (4, 'April', 'Apr', 1), (5, 'May', 'May', 2), (6, 'June', 'Jun', 3), (7, 'July', 'Jul', 4), (8, 'August', 'Aug', 5), (9, 'September', 'Sep', 6), (10, 'October', 'Oct', 7), (11, 'November', 'Nov', 8), (12, 'December', 'Dec', 9);
INSERT INTO QuarterHead (Id, Description, Alias) VALUES (13, 'April - June', 'Q1'), (14, 'July - September', 'Q2'), (15, 'October - December', 'Q3'), (16, 'January - March', 'Q4');
INSERT INTO PaymentMode (Id, Description, Remark) VALUES (1, 'Monthly', 'By the 6th of the next month'), (2, 'Quarterly', 'By the 6th of the month after the quarter');
INSERT INTO Challan_PayMode (Id, Description) VALUES (1, 'Cash'), (2, 'Cheque'), (3, 'Demand Draft'), (4, 'e-Payment');
INSERT INTO AccountingCode (ID, ServiceId, Tax, Penalty) VALUES (1, 1, '00440013', '00440016'), (2, 2, '00440026', '00440029'), (3, 3, '00440060', '00440063'), (4, 4, '00440306', '00440309');
