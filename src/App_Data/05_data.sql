-- Lookup data and the users to log in with (their passwords are in the README).
INSERT INTO hr.Companies VALUES ('C01', 'Main Company'), ('C02', 'Second Company');

INSERT INTO hr.Employees (EmpCode, BioCode, EmpLName, EmpFName, EmpMName, EmailAdd, CompCode, DepotCode, Position,
                          SuperiorCode, Superior2Code, IsHR, IsOfficer, IsOfficer2, DateHired, Password) VALUES
  ('E0001', '10001', 'Reyes', 'Helen', 'A', 'hr@eleave.test', 'C01', 'D01', 'HR Officer', '10003', NULL, true, false, false, '2015-01-05', 'hr123'),
  ('E0002', '10002', 'Santos', 'Oscar', 'B', 'officer2@eleave.test', 'C01', 'D01', 'Manager', NULL, NULL, false, false, true, '2012-03-01', 'off2123'),
  ('E0003', '10003', 'Cruz', 'Olivia', 'C', 'officer1@eleave.test', 'C01', 'D01', 'Supervisor', '10002', NULL, false, true, false, '2014-06-16', 'off1123'),
  ('E0004', '10004', 'Garcia', 'Emil', 'D', 'employee@eleave.test', 'C01', 'D01', 'Clerk', '10003', '10002', false, false, false, '2019-09-02', 'emp123'),
  ('E0005', '10005', 'Lim', 'Erin', 'E', 'employee2@eleave.test', 'C02', 'D02', 'Clerk', '10003', '10002', false, false, false, '2020-02-03', 'emp223');

INSERT INTO Leave (LeaveCode, LeaveDesc, Color) VALUES
  ('VL', 'Vacation Leave', '#3a87ad'), ('SL', 'Sick Leave', '#f0ad4e'), ('ML', 'Maternity Leave', '#d9534f'),
  ('PL', 'Paternity Leave', '#5cb85c'), ('SPL', 'Solo Parent Leave', '#5bc0de'), ('EMLL', 'Emergency Leave', '#777777'),
  ('MCW', 'Magna Carta for Women Leave', '#9b59b6'), ('UT', 'Undertime', '#34495e');

INSERT INTO LeaveBal (EmpCode, VL, SL, ML, PL, SPL, EMLL, MCW, blnML, blnPL, blnSPL, blnMCW) VALUES
  ('E0001', 15, 15, 0, 0, 0, 0, 0, false, false, false, false),
  ('E0002', 15, 15, 0, 7, 0, 0, 0, false, true, false, false),
  ('E0003', 15, 15, 105, 0, 0, 0, 60, true, false, false, true),
  ('E0004', 10, 8, 0, 7, 7, 3, 0, false, true, true, false),
  ('E0005', 12, 10, 105, 0, 0, 0, 60, true, false, false, true);

INSERT INTO WorkDays VALUES (1, 'Monday'), (2, 'Tuesday'), (3, 'Wednesday'), (4, 'Thursday'), (5, 'Friday');
INSERT INTO ElecLunchBreak (BreakTime) VALUES ('11:00-12:00'), ('12:00-13:00'), ('13:00-14:00');
INSERT INTO RegularHoliday VALUES ('01/01', 'New Year''s Day'), ('05/01', 'Labor Day'), ('12/25', 'Christmas Day'), ('12/30', 'Rizal Day');
INSERT INTO Holidays (HolidayDate, Description)
  SELECT make_date(y, 1, 1), 'New Year''s Day' FROM generate_series(2025, 2028) y
  UNION ALL SELECT make_date(y, 5, 1), 'Labor Day' FROM generate_series(2025, 2028) y
  UNION ALL SELECT make_date(y, 12, 25), 'Christmas Day' FROM generate_series(2025, 2028) y
  UNION ALL SELECT make_date(y, 12, 30), 'Rizal Day' FROM generate_series(2025, 2028) y;
INSERT INTO Reasons (LeaveCode, Reason) VALUES
  ('VL', 'Personal matters'), ('VL', 'Vacation'), ('SL', 'Illness'), ('SL', 'Medical check-up'),
  ('EMLL', 'Family emergency'), ('UT', 'Personal errand');
