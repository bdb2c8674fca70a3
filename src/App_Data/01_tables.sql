-- Core tables the pages share. HR's employee master lives in schema hr (the code reads [HR].dbo.Employees
-- and hr.dbo.v_Employees); the leave tables live in the eLeave database itself.
CREATE SCHEMA hr;

CREATE TABLE hr.Companies (
  CompCode varchar(10) PRIMARY KEY,
  CompName varchar(100) NOT NULL
);

CREATE TABLE hr.Employees (
  EmpCode varchar(10) PRIMARY KEY,
  BioCode varchar(5) NOT NULL UNIQUE,
  EmpLName varchar(50) NOT NULL DEFAULT '',
  EmpFName varchar(50) NOT NULL DEFAULT '',
  EmpMName varchar(50) NOT NULL DEFAULT '',
  EmailAdd varchar(100),
  CompCode varchar(10) REFERENCES hr.Companies,
  DepotCode varchar(10) NOT NULL DEFAULT '',
  Position varchar(50) NOT NULL DEFAULT '',
  SuperiorCode varchar(5),          -- biocode of the first-level officer
  Superior2Code varchar(5),         -- biocode of the second-level officer
  IsHR boolean NOT NULL DEFAULT false,
  IsOfficer boolean NOT NULL DEFAULT false,
  IsOfficer2 boolean NOT NULL DEFAULT false,
  TimeIn time NOT NULL DEFAULT '08:00',   -- working hours, for flexible time and late marks
  TimeOut time NOT NULL DEFAULT '17:00',
  NightShift boolean NOT NULL DEFAULT false,
  DateHired date,
  Password varchar(50) NOT NULL,
  Active boolean NOT NULL DEFAULT true
);

CREATE VIEW hr.v_Employees AS
  SELECT e.EmpCode, e.BioCode, e.EmpLName, e.EmpFName, e.EmpMName,
         e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName AS "Full Name",
         e.EmailAdd, e.CompCode, c.CompName, e.DepotCode, e.Position, e.SuperiorCode, e.Superior2Code, e.Active
  FROM hr.Employees e LEFT JOIN hr.Companies c ON c.CompCode = e.CompCode;

-- Leave types.
CREATE TABLE Leave (
  LeaveCode varchar(10) PRIMARY KEY,
  LeaveDesc varchar(50) NOT NULL,
  Color varchar(10) NOT NULL DEFAULT '#3a87ad'   -- calendar colour
);

-- Leave credits of each employee (one row per employee).
CREATE TABLE LeaveBal (
  RowID serial PRIMARY KEY,
  EmpCode varchar(10) NOT NULL UNIQUE REFERENCES hr.Employees,
  VL numeric(8,3) NOT NULL DEFAULT 0, SL numeric(8,3) NOT NULL DEFAULT 0, ML numeric(8,3) NOT NULL DEFAULT 0,
  PL numeric(8,3) NOT NULL DEFAULT 0, SPL numeric(8,3) NOT NULL DEFAULT 0, EMLL numeric(8,3) NOT NULL DEFAULT 0,
  MCW numeric(8,3) NOT NULL DEFAULT 0,
  blnVL boolean NOT NULL DEFAULT true, blnSL boolean NOT NULL DEFAULT true, blnML boolean NOT NULL DEFAULT false,
  blnPL boolean NOT NULL DEFAULT false, blnSPL boolean NOT NULL DEFAULT false, blnMCW boolean NOT NULL DEFAULT false,
  SPLValidity date,
  EMLLCutOff date,
  UpdatedBy varchar(20),
  DateUpdated timestamp
);

-- Filed leaves: one header per filing, one detail row per leave day.
CREATE TABLE LeaveH (
  RowID serial PRIMARY KEY,
  EmpCode varchar(10) NOT NULL REFERENCES hr.Employees,
  LeaveCode varchar(10) NOT NULL REFERENCES Leave,
  LeaveDateFrom timestamp NOT NULL,
  LeaveDateTo timestamp NOT NULL,
  AMPMFrom varchar(2), AMPMTo varchar(2),
  LeaveHrsFrom varchar(5), LeaveHrsTo varchar(5),
  LeaveConsumed numeric(8,3) NOT NULL DEFAULT 0,
  DaysDeductible numeric(8,3) NOT NULL DEFAULT 0,
  Officer varchar(10), OfficerEmail varchar(50), Officer2 varchar(10), OfficerEmail2 varchar(50),
  OtherEmail varchar(150), Remarks varchar(300), EmpRemarks varchar(300), FileLoc varchar(100),
  ChargeToVL boolean NOT NULL DEFAULT false,
  DateFiled timestamp NOT NULL DEFAULT localtimestamp,
  Status varchar(20) NOT NULL DEFAULT 'Pending',     -- Pending, Approved, Disapproved (first-level officer)
  ApprovedBy varchar(5), DateApproved timestamp, ApproverRemarks varchar(300),
  Status2 varchar(20) NOT NULL DEFAULT 'Pending',    -- second-level officer
  EndorsedBy varchar(5), DateEndorsed timestamp, EndorserRemarks varchar(300),
  Cancelled boolean NOT NULL DEFAULT false,
  CancelRemarks varchar(300), DateCancelled timestamp,
  HRStatus varchar(20),                              -- NULL until HR checks it: Processed, Dispute, Review
  HRRemarks varchar(300), HRCheckedBy varchar(5), DateHRChecked timestamp
);

CREATE TABLE LeaveD (
  RowID serial PRIMARY KEY,
  LeaveHID int NOT NULL REFERENCES LeaveH ON DELETE CASCADE,
  EmpCode varchar(10) NOT NULL,
  BioCode varchar(5) NOT NULL,
  LeaveCode varchar(10) NOT NULL,
  LeaveDate timestamp NOT NULL,
  TimeFrom varchar(10), TimeTo varchar(10),
  Deduct numeric(8,3) NOT NULL DEFAULT 0,
  PerDayConsumed numeric(8,3) NOT NULL DEFAULT 0,
  Approve boolean NOT NULL DEFAULT false,
  Remarks varchar(300), Reason varchar(1000),
  LateFiling boolean NOT NULL DEFAULT false
);

-- Work days (weekday names), the electronic lunch-break choices and holidays.
CREATE TABLE WorkDays (DayNo int PRIMARY KEY, WorkDay varchar(10) NOT NULL);
CREATE TABLE ElecLunchBreak (BreakTimeID serial PRIMARY KEY, BreakTime varchar(20) NOT NULL);
CREATE TABLE Holidays (RowID serial PRIMARY KEY, HolidayDate timestamp NOT NULL, Description varchar(100) NOT NULL);
CREATE TABLE RegularHoliday (Dates char(5) PRIMARY KEY, Description varchar(100) NOT NULL);   -- MM/dd, every year

-- Reasons offered per leave type.
CREATE TABLE Reasons (RowID serial PRIMARY KEY, LeaveCode varchar(10) NOT NULL, Reason varchar(200) NOT NULL);

-- Attachments: tentative while a filing is open, then tied to the leave dates.
CREATE TABLE UploadFilesTentative (
  RowID serial PRIMARY KEY, Biocode varchar(5) NOT NULL, FileName varchar(300) NOT NULL, Size varchar(10),
  "from" timestamp, "to" timestamp, DateUploaded timestamp NOT NULL DEFAULT localtimestamp);
CREATE TABLE UploadFiles (
  RowID serial PRIMARY KEY, Biocode varchar(5) NOT NULL, FileName varchar(300) NOT NULL, Size varchar(10),
  "from" timestamp, "to" timestamp, DateUploaded timestamp NOT NULL DEFAULT localtimestamp);

CREATE TABLE eLeave_Logs (
  RowID serial PRIMARY KEY, LogActivity varchar(50) NOT NULL, BioCode varchar(5), LogDesc varchar(100),
  LogDate timestamp NOT NULL DEFAULT localtimestamp);
