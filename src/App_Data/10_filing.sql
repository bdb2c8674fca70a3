-- The leave-filing page (eLeaveFiling.aspx, class eLeave): what it runs as it opens and when a leave is filed.
-- Days: a leave day is a work day (WorkDays) that is not a regular holiday (RegularHoliday, MM/dd), except for
-- ML and MCW, which count every calendar day; this is the day list SaveRecord walks, so the rows here match it.
-- LeaveConsumed / PerDayConsumed: days charged to the leave credits; DaysDeductible / PerDayDeductible: days
-- without credit (undertime or emergency leave not charged to VL), deducted from pay.

-- Employees on flexible working hours (their own day and a chosen electronic lunch break).
CREATE TABLE FlexibleWorkingHour (
  BioCode varchar(5) PRIMARY KEY, DesigCode varchar(10) NOT NULL DEFAULT '',
  TimeIn time NOT NULL DEFAULT '07:00', TimeOut time NOT NULL DEFAULT '16:00');

-- Tentative and filed attachments draw their RowID from one sequence, so a tentative attachment keeps its RowID
-- when the leave is filed and a RowID names one attachment in either table.
ALTER TABLE UploadFilesTentative ALTER COLUMN RowID SET DEFAULT nextval('uploadfiles_rowid_seq');

INSERT INTO Reasons (LeaveCode, Reason) VALUES
  ('PL', 'Birth of a child'), ('SPL', 'Parental duties'), ('ML', 'Childbirth'), ('MCW', 'Gynecological surgery');

-- Work days: English weekday names, as DayOfWeek.ToString() gives them.
CREATE FUNCTION sp_Display_WorkDays(pDepotCode varchar DEFAULT '', pBiocode varchar DEFAULT '')
RETURNS TABLE (WorkDay varchar) LANGUAGE sql STABLE AS $$
  SELECT WorkDay FROM WorkDays ORDER BY DayNo
$$;

-- Leave days the employee used per credit type (cancelled and disapproved leaves give theirs back;
-- undertime or emergency leave charged to VL uses VL).
CREATE FUNCTION filing_used(pEmpCode varchar)
RETURNS TABLE (VL float8, SL float8, ML float8, PL float8, SPL float8, EMLL float8, MCW float8) LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(c) FILTER (WHERE t = 'VL'), 0), coalesce(sum(c) FILTER (WHERE t = 'SL'), 0),
         coalesce(sum(c) FILTER (WHERE t = 'ML'), 0), coalesce(sum(c) FILTER (WHERE t = 'PL'), 0),
         coalesce(sum(c) FILTER (WHERE t = 'SPL'), 0), coalesce(sum(c) FILTER (WHERE t = 'EMLL'), 0),
         coalesce(sum(c) FILTER (WHERE t = 'MCW'), 0)
  FROM (SELECT CASE WHEN h.ChargeToVL THEN 'VL' ELSE h.LeaveCode END AS t, h.LeaveConsumed::float8 AS c
        FROM LeaveH h
        WHERE h.EmpCode = trim(pEmpCode) AND NOT h.Cancelled AND h.Status <> 'Disapproved' AND h.Status2 <> 'Disapproved') u
$$;

-- Credits, used and balance of an employee (by EmpCode), one row each: stat CREDIT, USED, BAL.
CREATE FUNCTION fn_LeaveBalanceComplete(pEmpCode varchar)
RETURNS TABLE (stat varchar, VL float8, SL float8, ML float8, PL float8, SPL float8, EMLL float8, MCW float8)
LANGUAGE sql STABLE AS $$
  SELECT 'CREDIT'::varchar, b.VL::float8, b.SL::float8, b.ML::float8, b.PL::float8, b.SPL::float8, b.EMLL::float8, b.MCW::float8
  FROM LeaveBal b WHERE b.EmpCode = trim(pEmpCode)
  UNION ALL
  SELECT 'USED', u.VL, u.SL, u.ML, u.PL, u.SPL, u.EMLL, u.MCW FROM filing_used(pEmpCode) u
  WHERE EXISTS (SELECT 1 FROM LeaveBal b WHERE b.EmpCode = trim(pEmpCode))
  UNION ALL
  SELECT 'BAL', round((b.VL - u.VL)::numeric, 3)::float8, round((b.SL - u.SL)::numeric, 3)::float8,
         round((b.ML - u.ML)::numeric, 3)::float8, round((b.PL - u.PL)::numeric, 3)::float8,
         round((b.SPL - u.SPL)::numeric, 3)::float8, round((b.EMLL - u.EMLL)::numeric, 3)::float8,
         round((b.MCW - u.MCW)::numeric, 3)::float8
  FROM LeaveBal b, filing_used(pEmpCode) u WHERE b.EmpCode = trim(pEmpCode)
$$;

-- Remaining credits of an employee, by biocode.
CREATE FUNCTION sp_BalanceStatus(pBiocode varchar)
RETURNS TABLE (VL float8, SL float8, ML float8, PL float8, SPL float8, EMLL float8, MCW float8) LANGUAGE sql STABLE AS $$
  SELECT c.VL, c.SL, c.ML, c.PL, c.SPL, c.EMLL, c.MCW
  FROM hr.Employees e, fn_LeaveBalanceComplete(e.EmpCode) c
  WHERE e.BioCode = trim(pBiocode) AND c.stat = 'BAL'
$$;

-- The officers of an employee: level 1 (first-level officer) and level 2 (second-level officer).
CREATE FUNCTION fn_GetSuperiorsList(pEmpCode varchar, pIsOfficer varchar DEFAULT '0')
RETURNS TABLE (SuperiorLevel int, BioCode varchar, EmpCode varchar, EmpName varchar, EmailAdd varchar)
LANGUAGE sql STABLE AS $$
  SELECT l.lvl, s.BioCode, s.EmpCode, (s.EmpLName || ', ' || s.EmpFName || ' ' || s.EmpMName)::varchar,
         coalesce(s.EmailAdd, '')::varchar
  FROM hr.Employees e
  CROSS JOIN LATERAL (VALUES (1, e.SuperiorCode), (2, e.Superior2Code)) l(lvl, code)
  JOIN hr.Employees s ON s.BioCode = l.code AND s.Active
  WHERE e.EmpCode = trim(pEmpCode)
  ORDER BY l.lvl
$$;

CREATE FUNCTION fn_DisplayElecLunchBreak()
RETURNS TABLE (BreakTimeID int, BreakTime varchar) LANGUAGE sql STABLE AS $$
  SELECT BreakTimeID, BreakTime FROM ElecLunchBreak ORDER BY BreakTimeID
$$;

CREATE FUNCTION fn_Employee_FlexibleWorkingHour()
RETURNS TABLE (BioCode varchar, DesigCode varchar, TimeIn time, TimeOut time) LANGUAGE sql STABLE AS $$
  SELECT BioCode, DesigCode, TimeIn, TimeOut FROM FlexibleWorkingHour
$$;

-- The hour range of the time drop-downs: from the employee's time in to the end of the day.
CREATE FUNCTION sp_Time(pBiocode varchar)
RETURNS TABLE ("from" int, "to" int, NightShift boolean) LANGUAGE sql STABLE AS $$
  SELECT extract(hour FROM least(coalesce(f.TimeIn, e.TimeIn), '08:00'))::int,
         CASE WHEN e.NightShift THEN 16 ELSE 18 END, e.NightShift
  FROM hr.Employees e LEFT JOIN FlexibleWorkingHour f ON f.BioCode = e.BioCode
  WHERE e.BioCode = trim(pBiocode)
$$;

CREATE FUNCTION sp_Reason_Display(pLeaveCode varchar)
RETURNS TABLE (RowID int, Reason varchar) LANGUAGE sql STABLE AS $$
  SELECT 0, ''::varchar
  UNION ALL
  SELECT * FROM (SELECT RowID, Reason FROM Reasons WHERE LeaveCode = trim(pLeaveCode) ORDER BY RowID) r
$$;

-- The work window of an employee's day and the lunch break that falls in it.
CREATE FUNCTION filing_day(pBiocode varchar, pElecBreakTime varchar DEFAULT '',
                           OUT DayStart time, OUT DayEnd time, OUT LunchStart time, OUT LunchEnd time, OUT Flexible boolean)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(f.TimeIn, e.TimeIn, '08:00'), coalesce(f.TimeOut, e.TimeOut, '17:00'),
         coalesce(split_part(b.BreakTime, '-', 1)::time, '12:00'), coalesce(split_part(b.BreakTime, '-', 2)::time, '13:00'),
         f.BioCode IS NOT NULL
  FROM (SELECT 1) one
  LEFT JOIN hr.Employees e ON e.BioCode = trim(pBiocode)
  LEFT JOIN FlexibleWorkingHour f ON f.BioCode = e.BioCode
  LEFT JOIN ElecLunchBreak b ON f.BioCode IS NOT NULL AND b.BreakTimeID::text = trim(pElecBreakTime)
$$;

CREATE FUNCTION sp_ComputeTime(pDateFrom timestamp, pDateTo timestamp)
RETURNS TABLE (InvalidTime boolean, Hours float8) LANGUAGE sql IMMUTABLE AS $$
  SELECT pDateTo <= pDateFrom, extract(epoch FROM pDateTo - pDateFrom)::float8 / 3600
$$;

-- One row per leave day in date order with the day's times and figures; every row also carries the totals,
-- the balance the leave is charged to and what remains of it.
CREATE FUNCTION sp_ComputeLeaveDeduction(pBiocode varchar, pDateFrom timestamp, pDateTo timestamp, pLeaveCode varchar,
                                         pChargeToVL boolean DEFAULT false, pWithLunchBreak varchar DEFAULT '1',
                                         pElecBreakTime varchar DEFAULT '')
RETURNS TABLE (LeaveDate timestamp, TimeFrom varchar, TimeTo varchar, PerDayConsumed float8, PerDayDeductible float8,
               TotalConsumed float8, TotalDeductible float8, AvailableBalance float8, RemainingBalance float8)
LANGUAGE sql STABLE AS $$
  WITH w AS (SELECT * FROM filing_day(pBiocode, pElecBreakTime)),
  k AS (SELECT c.code, CASE WHEN c.code IN ('UT', 'EL') AND coalesce(pChargeToVL, false) THEN 'VL'
                            WHEN c.code IN ('VL', 'SL', 'ML', 'PL', 'SPL', 'EMLL', 'MCW') THEN c.code END AS charged
        FROM (SELECT upper(trim(pLeaveCode))::varchar AS code) c),
  bal AS (SELECT coalesce((SELECT CASE k.charged WHEN 'VL' THEN b.VL WHEN 'SL' THEN b.SL WHEN 'ML' THEN b.ML WHEN 'PL' THEN b.PL
                                                 WHEN 'SPL' THEN b.SPL WHEN 'EMLL' THEN b.EMLL WHEN 'MCW' THEN b.MCW END
                           FROM sp_BalanceStatus(pBiocode) b), 0) AS bal FROM k),
  days AS (
    SELECT g::date AS d,
           CASE WHEN g::date = pDateFrom::date THEN pDateFrom::time ELSE w.DayStart END AS s,
           CASE WHEN g::date = pDateTo::date THEN pDateTo::time ELSE w.DayEnd END AS t
    FROM w, k, generate_series(pDateFrom::date, pDateTo::date, interval '1 day') g
    WHERE k.code IN ('ML', 'MCW')
       OR (EXISTS (SELECT 1 FROM WorkDays wd WHERE wd.WorkDay = trim(to_char(g, 'Day')))
           AND NOT EXISTS (SELECT 1 FROM RegularHoliday r WHERE r.Dates = to_char(g, 'MM/DD')))),
  f AS (
    SELECT days.d, days.s, days.t,
           CASE WHEN k.code IN ('ML', 'MCW') THEN 1
                ELSE least(1, round((greatest(0, x.hours - x.lunch) / x.dayhours)::numeric, 3))::float8 END AS frac
    FROM days, w, k,
    LATERAL (SELECT greatest(0, extract(epoch FROM least(days.t, w.DayEnd) - greatest(days.s, w.DayStart)) / 3600) AS hours,
                    CASE WHEN coalesce(trim(pWithLunchBreak), '1') <> '0'
                         THEN greatest(0, extract(epoch FROM least(days.t, w.LunchEnd) - greatest(days.s, w.LunchStart)) / 3600)
                         ELSE 0 END AS lunch,
                    extract(epoch FROM w.DayEnd - w.DayStart) / 3600
                    - greatest(0, extract(epoch FROM least(w.LunchEnd, w.DayEnd) - greatest(w.LunchStart, w.DayStart)) / 3600) AS dayhours) x)
  SELECT f.d::timestamp, to_char(f.s, 'HH24:MI')::varchar, to_char(f.t, 'HH24:MI')::varchar,
         CASE WHEN k.charged IS NOT NULL THEN f.frac ELSE 0 END,
         CASE WHEN k.charged IS NULL THEN f.frac ELSE 0 END,
         CASE WHEN k.charged IS NOT NULL THEN sum(f.frac) OVER () ELSE 0 END,
         CASE WHEN k.charged IS NULL THEN sum(f.frac) OVER () ELSE 0 END,
         bal.bal,
         round((bal.bal - CASE WHEN k.charged IS NOT NULL THEN sum(f.frac) OVER () ELSE 0 END)::numeric, 3)::float8
  FROM f, k, bal ORDER BY f.d
$$;

-- Which break drop-down the filing form shows: the electronic lunch break for flexible employees,
-- otherwise the with/without lunch break choice for a part of one day that spans the lunch hour.
CREATE FUNCTION sp_Display_dvDropDown(pBiocode varchar, pDateFrom timestamp, pDateTo timestamp, pLeaveCode varchar)
RETURNS TABLE (dropdown varchar, Enabled boolean) LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN w.Flexible THEN 'dvElecBreakTime' ELSE 'dvWithLunchBreak' END::varchar,
         w.Flexible OR (pDateFrom::date = pDateTo::date AND pDateFrom::time < w.LunchEnd AND pDateTo::time > w.LunchStart
                        AND NOT (pDateFrom::time <= w.DayStart AND pDateTo::time >= w.DayEnd))
  FROM filing_day(pBiocode) w
$$;

-- Filed leaves of an employee; the order of the columns is the grid's (cells 6 to 26).
CREATE FUNCTION fn_ViewLeave(pEmpCode varchar)
RETURNS TABLE (DateFiled varchar, Code varchar, DateFrom varchar, DateTo varchar, Days float8, Deduction float8,
               LeaveType varchar, Officer varchar, Email varchar, CC varchar, Reason varchar, Remarks varchar,
               Status varchar, Authorized varchar, Deductible varchar, Posted varchar, RowID int, Attachment varchar,
               IsLate varchar, Officer2 varchar, Email2 varchar) LANGUAGE sql STABLE AS $$
  SELECT to_char(h.DateFiled, 'MM/DD/YYYY HH12:MI AM')::varchar, h.LeaveCode,
         to_char(h.LeaveDateFrom, 'MM/DD/YYYY')::varchar, to_char(h.LeaveDateTo, 'MM/DD/YYYY')::varchar,
         h.LeaveConsumed::float8, h.DaysDeductible::float8, l.LeaveDesc,
         coalesce(o1.EmpLName || ', ' || o1.EmpFName || ' ' || o1.EmpMName, '')::varchar, coalesce(h.OfficerEmail, '')::varchar,
         coalesce(h.OtherEmail, '')::varchar, coalesce(d.Reason, h.Remarks, '')::varchar, coalesce(h.EmpRemarks, '')::varchar,
         (CASE WHEN h.Cancelled THEN 'Cancelled'
               WHEN 'Disapproved' IN (h.Status, h.Status2) THEN 'Disapproved'
               WHEN h.Status = 'Approved' AND (h.Officer2 IS NULL OR h.Officer2 = '' OR h.Status2 = 'Approved') THEN 'Approved'
               ELSE 'Pending' END)::varchar,
         (CASE WHEN h.Status = 'Approved' THEN 'Approved' ELSE '' END)::varchar,
         (CASE WHEN h.DaysDeductible > 0 THEN 'Yes' ELSE 'No' END)::varchar,
         coalesce(h.HRStatus, '')::varchar, h.RowID, coalesce(h.FileLoc, '')::varchar,
         (CASE WHEN d.Late THEN 'Yes' ELSE 'No' END)::varchar,
         coalesce(o2.EmpLName || ', ' || o2.EmpFName || ' ' || o2.EmpMName, '')::varchar, coalesce(h.OfficerEmail2, '')::varchar
  FROM LeaveH h
  JOIN Leave l ON l.LeaveCode = h.LeaveCode
  LEFT JOIN hr.Employees o1 ON o1.BioCode = h.Officer
  LEFT JOIN hr.Employees o2 ON o2.BioCode = h.Officer2
  LEFT JOIN LATERAL (SELECT min(x.Reason) AS Reason, bool_or(x.LateFiling) AS Late FROM LeaveD x WHERE x.LeaveHID = h.RowID) d ON true
  WHERE h.EmpCode = trim(pEmpCode)
$$;

-- A new leave header. The officers come from the employee's record (the page sends them blank).
CREATE FUNCTION sp_LeaveH_Insert(pEmpCode varchar, pLeaveCode varchar, pLeaveDateFrom timestamp, pLeaveDateTo timestamp,
    pAMPMFrom varchar DEFAULT NULL, pAMPMTo varchar DEFAULT NULL, pLeaveHrsFrom varchar DEFAULT NULL, pLeaveHrsTo varchar DEFAULT NULL,
    pLeaveConsumed float8 DEFAULT 0, pDaysDeductible float8 DEFAULT 0, pOfficer varchar DEFAULT '', pOfficerEmail varchar DEFAULT '',
    pOfficer2 varchar DEFAULT '', pOfficerEmail2 varchar DEFAULT '', pOtherEmail varchar DEFAULT '', pRemarks varchar DEFAULT '',
    pEmpRemarks varchar DEFAULT '', pFileLoc varchar DEFAULT '', pChargeToVL boolean DEFAULT false,
    OUT pErrMsg varchar, OUT pRowID int)
LANGUAGE plpgsql AS $$
DECLARE e hr.Employees%ROWTYPE; m1 varchar; m2 varchar;
BEGIN
  SELECT * INTO e FROM hr.Employees WHERE EmpCode = trim(pEmpCode);
  IF NOT FOUND THEN pErrMsg := 'Employee not found.'; pRowID := 0; RETURN; END IF;
  SELECT EmailAdd INTO m1 FROM hr.Employees WHERE BioCode = e.SuperiorCode;
  SELECT EmailAdd INTO m2 FROM hr.Employees WHERE BioCode = e.Superior2Code;
  INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, AMPMFrom, AMPMTo, LeaveHrsFrom, LeaveHrsTo,
                      LeaveConsumed, DaysDeductible, Officer, OfficerEmail, Officer2, OfficerEmail2, OtherEmail,
                      Remarks, EmpRemarks, FileLoc, ChargeToVL)
  VALUES (e.EmpCode, trim(pLeaveCode), pLeaveDateFrom, pLeaveDateTo, pAMPMFrom, pAMPMTo, pLeaveHrsFrom, pLeaveHrsTo,
          coalesce(pLeaveConsumed, 0), coalesce(pDaysDeductible, 0),
          coalesce(nullif(pOfficer, ''), e.SuperiorCode), coalesce(nullif(pOfficerEmail, ''), m1),
          coalesce(nullif(pOfficer2, ''), e.Superior2Code), coalesce(nullif(pOfficerEmail2, ''), m2),
          pOtherEmail, pRemarks, pEmpRemarks, pFileLoc, coalesce(pChargeToVL, false))
  RETURNING RowID INTO pRowID;
  pErrMsg := '';
END $$;

-- One leave day of a header.
CREATE FUNCTION sp_LeaveD_Insert(pEmpCode varchar, pLeaveCode varchar, pRemarks varchar, pDate timestamp,
    pTimeFrom varchar, pTimeTo varchar, pDeduct float8, pApprove boolean, pReason varchar, pLateFiling boolean,
    pLeaveHID int, pBiocode varchar, pPerDayConsumed float8 DEFAULT 0, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM LeaveH WHERE RowID = pLeaveHID) THEN
    pErrMsg := 'Leave application not found.'; RETURN;
  END IF;
  INSERT INTO LeaveD (LeaveHID, EmpCode, BioCode, LeaveCode, LeaveDate, TimeFrom, TimeTo, Deduct, PerDayConsumed,
                      Approve, Remarks, Reason, LateFiling)
  VALUES (pLeaveHID, trim(pEmpCode), trim(pBiocode), trim(pLeaveCode), pDate, pTimeFrom, pTimeTo, coalesce(pDeduct, 0),
          coalesce(pPerDayConsumed, 0), coalesce(pApprove, false), pRemarks, pReason, coalesce(pLateFiling, false));
  pErrMsg := '';
END $$;

-- An attachment of the filing being written (kept tentative); with no file name, the employee's tentative
-- attachments become the filed leave's attachments (same RowID).
CREATE FUNCTION sp_UploadFiles_Insert(pBiocode varchar, pFileName varchar, pSize varchar,
    pFrom timestamp DEFAULT NULL, pTo timestamp DEFAULT NULL, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(pFileName, '') = '' THEN
    INSERT INTO UploadFiles (RowID, Biocode, FileName, Size, "from", "to", DateUploaded)
      SELECT RowID, Biocode, FileName, Size, "from", "to", DateUploaded FROM UploadFilesTentative WHERE Biocode = trim(pBiocode);
    DELETE FROM UploadFilesTentative WHERE Biocode = trim(pBiocode);
  ELSE
    INSERT INTO UploadFilesTentative (Biocode, FileName, Size, "from", "to")
    VALUES (trim(pBiocode), pFileName, pSize, pFrom, pTo);
  END IF;
  pErrMsg := '';
END $$;

-- Attachments. pTentative 1: those of the filing being written (all of them when no date is given);
-- 0: the filed ones within the dates, or the one with pRowID (tentative first). Grid cells 2..8.
CREATE FUNCTION sp_UploadFiles(pBiocode varchar, pLeaveDate varchar, pTentative int, pDateFrom varchar, pDateTo varchar,
                               pRowID int DEFAULT NULL)
RETURNS TABLE ("Biocode" varchar, "Date Uploaded" timestamp, "FileName" varchar, "Size" varchar, "RowID" int,
               "From" timestamp, "Folder" timestamp) LANGUAGE sql STABLE AS $$
  SELECT Biocode, DateUploaded, FileName, coalesce(Size, '')::varchar, RowID, "from", "from" FROM (
    SELECT u.*, 0 AS pri FROM UploadFilesTentative u
    WHERE u.Biocode = trim(pBiocode)
      AND (CASE WHEN coalesce(pRowID, 0) <> 0 THEN u.RowID = pRowID
                WHEN pTentative = 1 THEN nullif(trim(pDateFrom), '') IS NULL OR u."from"::date = nullif(trim(pDateFrom), '')::date
                ELSE false END)
    UNION ALL
    SELECT f.*, 1 FROM UploadFiles f
    WHERE f.Biocode = trim(pBiocode) AND coalesce(pTentative, 0) = 0
      AND (CASE WHEN coalesce(pRowID, 0) <> 0 THEN f.RowID = pRowID
                ELSE f."from"::date BETWEEN nullif(trim(pDateFrom), '')::date AND coalesce(nullif(trim(pDateTo), '')::date, nullif(trim(pDateFrom), '')::date) END)
  ) a ORDER BY pri, RowID
$$;

-- The filed attachments of an employee's leave that covers the given day (the HR checking page).
CREATE FUNCTION sp_UploadFiles(pBiocode varchar, pLeaveDate varchar)
RETURNS TABLE ("FileName" varchar, "Size" varchar, "RowID" int, "Biocode" varchar) LANGUAGE sql STABLE AS $$
  SELECT FileName, coalesce(Size, '')::varchar, RowID, Biocode FROM UploadFiles
  WHERE Biocode = trim(pBiocode) AND nullif(trim(pLeaveDate), '')::date BETWEEN "from"::date AND coalesce("to", "from")::date
  ORDER BY RowID
$$;

-- Deletes one attachment (tentative first), or with pRowID 0 every tentative attachment of the employee.
CREATE FUNCTION sp_UploadFiles_Delete(pRowID int, pBiocode varchar)
RETURNS TABLE (Deleted int) LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  IF coalesce(pRowID, 0) = 0 THEN
    DELETE FROM UploadFilesTentative WHERE Biocode = trim(pBiocode);
  ELSE
    DELETE FROM UploadFilesTentative WHERE RowID = pRowID AND Biocode = trim(pBiocode);
    IF NOT FOUND THEN DELETE FROM UploadFiles WHERE RowID = pRowID AND Biocode = trim(pBiocode); END IF;
  END IF;
  GET DIAGNOSTICS n = ROW_COUNT;
  RETURN QUERY SELECT n;
END $$;

-- Who a leave's mails go to: the leave pRowID, or with pRowID 0 the employee's (pBiocode) latest leave.
CREATE FUNCTION sp_SendPanelToEmail(pRowID int, pCancel int DEFAULT 0, pBiocode varchar DEFAULT NULL)
RETURNS TABLE (RowID int, Employee varchar, EmailAdd varchar, Officer varchar, OfficerEmail varchar,
               Officer2 varchar, OfficerEmail2 varchar, OtherEmail varchar) LANGUAGE sql STABLE AS $$
  SELECT h.RowID, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar, coalesce(e.EmailAdd, '')::varchar,
         coalesce(h.Officer, '')::varchar, coalesce(h.OfficerEmail, '')::varchar,
         coalesce(h.Officer2, '')::varchar, coalesce(h.OfficerEmail2, '')::varchar, coalesce(h.OtherEmail, '')::varchar
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode
  WHERE h.RowID = CASE WHEN coalesce(pRowID, 0) <> 0 THEN pRowID
                       ELSE (SELECT max(x.RowID) FROM LeaveH x JOIN hr.Employees y ON y.EmpCode = x.EmpCode
                             WHERE y.BioCode = trim(pBiocode)) END
$$;

-- An employee (by biocode) and the first-level officer.
CREATE FUNCTION sp_GetEmployeeInfo(pBiocode varchar)
RETURNS TABLE (EmpCode varchar, BioCode varchar, EmpName varchar, EmailAdd varchar, "Superior Name" varchar,
               "Superior Email" varchar) LANGUAGE sql STABLE AS $$
  SELECT e.EmpCode, e.BioCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar, coalesce(e.EmailAdd, '')::varchar,
         coalesce(s.EmpLName || ', ' || s.EmpFName || ' ' || s.EmpMName, '')::varchar, coalesce(s.EmailAdd, '')::varchar
  FROM hr.Employees e LEFT JOIN hr.Employees s ON s.BioCode = e.SuperiorCode
  WHERE e.BioCode = trim(pBiocode)
$$;

-- Leave days the employee already has on the given day (cancelled and disapproved leaves, and the leave being
-- amended, pExceptRowID, left out).
CREATE FUNCTION sp_CheckExistingLeave(pBiocode varchar, pDate varchar, pLeaveCode varchar DEFAULT '', pExceptRowID int DEFAULT 0)
RETURNS TABLE ("Date" timestamp, Leave varchar, RowID int) LANGUAGE sql STABLE AS $$
  SELECT d.LeaveDate, d.LeaveCode, h.RowID
  FROM LeaveD d JOIN LeaveH h ON h.RowID = d.LeaveHID
  WHERE d.BioCode = trim(pBiocode) AND d.LeaveDate::date = nullif(trim(pDate), '')::date AND h.RowID <> pExceptRowID
    AND NOT h.Cancelled AND h.Status <> 'Disapproved' AND h.Status2 <> 'Disapproved'
  ORDER BY d.LeaveDate
$$;
