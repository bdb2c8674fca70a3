-- Functions and procedures that every page calls (menus, badges, logs, employees, leave codes, holidays).

CREATE FUNCTION fn_Employees()
RETURNS TABLE (EmpCode varchar, BioCode varchar, EmpLName varchar, EmpFName varchar, EmpMName varchar,
               EmailAdd varchar, CompCode varchar, DepotCode varchar,
               SuperiorCode varchar, Superior2Code varchar) LANGUAGE sql STABLE AS $$
  SELECT EmpCode, BioCode, EmpLName, EmpFName, EmpMName, EmailAdd, CompCode, DepotCode,
         SuperiorCode, Superior2Code
  FROM hr.Employees WHERE Active
$$;

-- HR badge: filed leaves that HR has not checked yet.
CREATE FUNCTION sp_CounterHRChecking() RETURNS TABLE (HRCount int) LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM LeaveH WHERE NOT Cancelled AND HRStatus IS NULL
$$;

-- Leaves waiting for the first-level officer whose biocode is given.
CREATE FUNCTION fn_Leave_ForApproval(pBiocode varchar)
RETURNS TABLE (RowID int, EmpCode varchar, BioCode varchar, "Full Name" varchar, LeaveCode varchar,
               LeaveDateFrom timestamp, LeaveDateTo timestamp, DaysDeductible numeric, DateFiled timestamp,
               Status varchar, Cancelled boolean) LANGUAGE sql STABLE AS $$
  SELECT h.RowID, h.EmpCode, e.BioCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar,
         h.LeaveCode, h.LeaveDateFrom, h.LeaveDateTo, h.DaysDeductible, h.DateFiled, h.Status, h.Cancelled
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode
  WHERE e.SuperiorCode = pBiocode AND h.Status = 'Pending' AND NOT h.Cancelled
$$;

-- Leaves of the employees under the given second-level officer; Status is the officer's own step.
CREATE FUNCTION fn_Leave_ForEndorsements(pBiocode varchar)
RETURNS TABLE (RowID int, EmpCode varchar, BioCode varchar, "Full Name" varchar, LeaveCode varchar,
               LeaveDateFrom timestamp, LeaveDateTo timestamp, DaysDeductible numeric, DateFiled timestamp,
               Status varchar, Cancelled int) LANGUAGE sql STABLE AS $$
  SELECT h.RowID, h.EmpCode, e.BioCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar,
         h.LeaveCode, h.LeaveDateFrom, h.LeaveDateTo, h.DaysDeductible, h.DateFiled, h.Status2,
         h.Cancelled::int
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode
  WHERE e.Superior2Code = pBiocode
$$;

CREATE FUNCTION sp_eLeave_Logs_Insert(pLogActivity varchar, pBioCode varchar, pLogDesc varchar, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
BEGIN
  INSERT INTO eLeave_Logs (LogActivity, BioCode, LogDesc) VALUES (pLogActivity, pBioCode, pLogDesc);
  pErrMsg := '';
END $$;

-- Leave types the employee may file: those the credits allow, plus undertime.
CREATE FUNCTION sp_GetLeaveCodes(pEmpCode varchar)
RETURNS TABLE (LeaveCode varchar, LeaveDesc varchar) LANGUAGE sql STABLE AS $$
  SELECT l.LeaveCode, l.LeaveDesc
  FROM Leave l JOIN LeaveBal b ON b.EmpCode = trim(pEmpCode)
  WHERE (l.LeaveCode = 'VL' AND b.blnVL) OR (l.LeaveCode = 'SL' AND b.blnSL) OR (l.LeaveCode = 'ML' AND b.blnML)
     OR (l.LeaveCode = 'PL' AND b.blnPL) OR (l.LeaveCode = 'SPL' AND b.blnSPL) OR (l.LeaveCode = 'MCW' AND b.blnMCW)
     OR (l.LeaveCode = 'EMLL' AND b.EMLL > 0) OR l.LeaveCode = 'UT'
  UNION SELECT LeaveCode, LeaveDesc FROM Leave WHERE trim(pEmpCode) = ''   -- '' (the leave history filter): every type
  ORDER BY LeaveCode
$$;

CREATE FUNCTION fn_Holidays()
RETURNS TABLE (RowID int, HolidayDate timestamp, Description varchar) LANGUAGE sql STABLE AS $$
  SELECT RowID, HolidayDate, Description FROM Holidays
$$;
