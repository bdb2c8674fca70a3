-- Report pages: Leave_History (RepLeaveHistory), eLeaveReportsLeaveBalances (RepLeaveBalances), myAttendance.
-- A leave counts as approved when the first-level officer approved it, the second-level officer did not
-- disapprove it, and it is not cancelled (sp_LeaveBalanceComplete_All, sp_TK_Attendance_Inquiry).

-- Employees a user may pick, as (EmpCode, Biocode, Employee). EmpCode carries the biocode: myAttendance
-- preselects the row whose Empcode equals the session Biocode and hands it to sp_TK_Attendance_Inquiry.
--   pBioCode: the viewer ('' = no viewer filter). The viewer, the employees under them (first or second
--     level), and for an HR viewer everyone, unless pOwnTeam = 1 (my attendance: self and own team only).
--   pWithAll = 1: an 'ALL' row first. pCompCode: one company ('' or 'ALL' = every company).
CREATE FUNCTION sp_List_Employees(pBioCode varchar DEFAULT '', pOwnTeam int DEFAULT 0, pWithAll int DEFAULT 0,
                                  pCompCode varchar DEFAULT '')
RETURNS TABLE (EmpCode varchar, Biocode varchar, Employee varchar) LANGUAGE sql STABLE AS $$
  SELECT c, b, n FROM (
    SELECT 0 AS k, 'ALL'::varchar AS c, 'ALL'::varchar AS b, 'ALL'::varchar AS n WHERE $3 = 1
    UNION ALL
    SELECT 1, e.BioCode, e.BioCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar
    FROM hr.Employees e
    WHERE e.Active
      AND (trim(coalesce($4, '')) IN ('', 'ALL') OR e.CompCode = trim($4))
      AND (trim(coalesce($1, '')) = '' OR e.BioCode = trim($1)
           OR e.SuperiorCode = trim($1) OR e.Superior2Code = trim($1)
           OR ($2 = 0 AND EXISTS (SELECT 1 FROM hr.Employees v WHERE v.BioCode = trim($1) AND v.IsHR)))
  ) x ORDER BY k, n
$$;

-- Companies, with an 'ALL' row first (the balance page treats its first two entries, blank and ALL, alike).
CREATE FUNCTION sp_List_Companies()
RETURNS TABLE (compcode varchar, compname varchar) LANGUAGE sql STABLE AS $$
  SELECT c, n FROM (SELECT 0 AS k, 'ALL'::varchar AS c, 'ALL'::varchar AS n
                    UNION ALL SELECT 1, CompCode, CompName FROM hr.Companies) x ORDER BY k, n
$$;

-- Leave history: leaves filed (DateFiled) from FromDate to ToDate ('MM/dd/yyyy'), of one employee (EmpCode or
-- biocode; 'ALL' or '' = everyone), of one leave type (Status = a LeaveCode) or, for 'ALL', every type but
-- only approved and not disapproved leaves. 39 columns read by position: 0-18 shown (11 full remarks for the
-- download, 12 the remarks the page cuts to 100 characters from 30), 19-38 hidden copies.
CREATE FUNCTION sp_RepLeaveHistory(EmpCode varchar, Status varchar, FromDate varchar, ToDate varchar)
RETURNS TABLE ("Company" varchar, "Emp Code" varchar, "Date Filed" varchar, "Employee" varchar,
               "Leave Type" varchar, "From" varchar, "To" varchar, "Days" float8, "Deduction" float8,
               "Reason" varchar, "Approving Officer" varchar, "Full Remarks" varchar, "Remarks" varchar,
               "Status" varchar, "Deducted" varchar, "Cancelled" varchar, "Charge To VL" varchar,
               "HR Processed By" varchar, "HR Remarks" varchar,
               h_company varchar, h_empcode varchar, h_datefiled varchar, h_employee varchar, h_leavecode varchar,
               h_from varchar, h_to varchar, h_days float8, h_deduction float8, h_reason varchar,
               h_officer varchar, h_remarks varchar, h_status varchar, h_deducted varchar, h_cancelled varchar,
               h_chargetovl varchar, h_hrprocessedby varchar, h_hrremarks varchar, h_iosremarks varchar,
               h_managersremarks varchar)
LANGUAGE sql STABLE AS $$
  SELECT c.CompName, e.EmpCode, to_char(h.DateFiled, 'MM/DD/YYYY'), x.full_name, l.LeaveDesc,
         to_char(h.LeaveDateFrom, 'MM/DD/YYYY'), to_char(h.LeaveDateTo, 'MM/DD/YYYY'),
         h.LeaveConsumed::float8, h.DaysDeductible::float8, x.reason, x.officer, x.remarks, x.remarks,
         x.status, x.deducted, x.cancelled, x.chargetovl, x.hrby, h.HRRemarks,
         c.CompName, e.EmpCode, to_char(h.DateFiled, 'MM/DD/YYYY HH24:MI'), x.full_name, h.LeaveCode,
         to_char(h.LeaveDateFrom, 'MM/DD/YYYY'), to_char(h.LeaveDateTo, 'MM/DD/YYYY'),
         h.LeaveConsumed::float8, h.DaysDeductible::float8, x.reason, x.officer, x.remarks, x.status, x.deducted,
         x.cancelled, x.chargetovl, x.hrby, h.HRRemarks, h.ApproverRemarks, h.EndorserRemarks
  FROM LeaveH h
  JOIN hr.Employees e ON e.EmpCode = h.EmpCode
  LEFT JOIN hr.Companies c ON c.CompCode = e.CompCode
  LEFT JOIN Leave l ON l.LeaveCode = h.LeaveCode
  CROSS JOIN LATERAL (SELECT
      (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar AS full_name,
      (SELECT min(d.Reason) FROM LeaveD d WHERE d.LeaveHID = h.RowID)::varchar AS reason,
      (SELECT o.EmpLName || ', ' || o.EmpFName || ' ' || o.EmpMName FROM hr.Employees o
        WHERE o.BioCode = coalesce(h.ApprovedBy, h.Officer) OR o.EmpCode = coalesce(h.ApprovedBy, h.Officer)
        LIMIT 1)::varchar AS officer,
      coalesce(nullif(h.EmpRemarks, ''), h.Remarks)::varchar AS remarks,
      (CASE WHEN h.Status = 'Disapproved' OR h.Status2 = 'Disapproved' THEN 'Disapproved'
            WHEN h.Status = 'Approved' THEN 'Approved' ELSE 'Pending' END)::varchar AS status,
      (CASE WHEN h.Status = 'Approved' AND h.Status2 <> 'Disapproved' AND NOT h.Cancelled AND h.DaysDeductible > 0
            THEN 'Yes' ELSE 'No' END)::varchar AS deducted,
      (CASE WHEN h.Cancelled THEN 'Yes' ELSE 'No' END)::varchar AS cancelled,
      (CASE WHEN h.ChargeToVL THEN 'Yes' ELSE 'No' END)::varchar AS chargetovl,
      (SELECT p.EmpLName || ', ' || p.EmpFName || ' ' || p.EmpMName FROM hr.Employees p
        WHERE p.BioCode = h.HRCheckedBy LIMIT 1)::varchar AS hrby) x
  WHERE (trim(coalesce($1, '')) IN ('', 'ALL') OR e.EmpCode = trim($1) OR e.BioCode = trim($1))
    AND (CASE WHEN trim(coalesce($2, '')) IN ('', 'ALL')
              THEN h.Status = 'Approved' AND h.Status2 <> 'Disapproved'
              ELSE h.LeaveCode = trim($2) END)
    AND h.DateFiled::date BETWEEN to_date($3, 'MM/DD/YYYY') AND to_date($4, 'MM/DD/YYYY')
  ORDER BY h.DateFiled, x.full_name
$$;

-- Leave balances as of a date: per employee (pBioCode) or company (pCompCode; '' or 'ALL' = all), for each
-- leave type its credits (LeaveBal), the days used (days charged to credits of approved, not cancelled leave days from
-- 1 January of the as-of year up to the as-of date; a leave charged to VL counts as VL) and what remains.
-- pAsOfDate is the user's text ('01/31/2026', 'January 31, 2026'); empty or not a date gives no rows.
CREATE FUNCTION sp_LeaveBalanceComplete_All(pAsOfDate varchar, pBioCode varchar DEFAULT '', pCompCode varchar DEFAULT '')
RETURNS TABLE ("Employee" varchar, "Biocode" varchar, "Company" varchar,
               "VL Credits" float8, "VL Used" float8, "VL Balance" float8,
               "SL Credits" float8, "SL Used" float8, "SL Balance" float8,
               "ML Credits" float8, "ML Used" float8, "ML Balance" float8,
               "PL Credits" float8, "PL Used" float8, "PL Balance" float8,
               "SPL Credits" float8, "SPL Used" float8, "SPL Balance" float8,
               "EMLL Credits" float8, "EMLL Used" float8, "EMLL Balance" float8,
               "MCW Credits" float8, "MCW Used" float8, "MCW Balance" float8)
LANGUAGE plpgsql STABLE AS $$
DECLARE asof date;
BEGIN
  IF trim(coalesce(pAsOfDate, '')) = '' THEN RETURN; END IF;
  BEGIN
    asof := trim(pAsOfDate)::date;
  EXCEPTION WHEN others THEN
    RETURN;
  END;
  RETURN QUERY
  WITH used AS (
    SELECT h.EmpCode AS emp, CASE WHEN h.ChargeToVL THEN 'VL' ELSE d.LeaveCode END AS code, sum(d.PerDayConsumed) AS days
    FROM LeaveD d JOIN LeaveH h ON h.RowID = d.LeaveHID
    WHERE h.Status = 'Approved' AND h.Status2 <> 'Disapproved' AND NOT h.Cancelled
      AND d.LeaveDate::date BETWEEN date_trunc('year', asof)::date AND asof
    GROUP BY 1, 2),
  t AS (
    SELECT (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar AS n, e.BioCode AS b, c.CompName AS cn,
           coalesce(b.VL, 0)::float8 AS vl, coalesce(b.SL, 0)::float8 AS sl, coalesce(b.ML, 0)::float8 AS ml,
           coalesce(b.PL, 0)::float8 AS pl, coalesce(b.SPL, 0)::float8 AS spl, coalesce(b.EMLL, 0)::float8 AS emll,
           coalesce(b.MCW, 0)::float8 AS mcw,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'VL'), 0)::float8 AS uvl,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'SL'), 0)::float8 AS usl,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'ML'), 0)::float8 AS uml,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'PL'), 0)::float8 AS upl,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'SPL'), 0)::float8 AS uspl,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'EMLL'), 0)::float8 AS uemll,
           coalesce((SELECT u.days FROM used u WHERE u.emp = e.EmpCode AND u.code = 'MCW'), 0)::float8 AS umcw
    FROM hr.Employees e
    LEFT JOIN hr.Companies c ON c.CompCode = e.CompCode
    LEFT JOIN LeaveBal b ON b.EmpCode = e.EmpCode
    WHERE e.Active
      AND (trim(coalesce(pBioCode, '')) IN ('', 'ALL') OR e.BioCode = trim(pBioCode) OR e.EmpCode = trim(pBioCode))
      AND (trim(coalesce(pCompCode, '')) IN ('', 'ALL') OR e.CompCode = trim(pCompCode)))
  SELECT t.n, t.b, t.cn, t.vl, t.uvl, t.vl - t.uvl, t.sl, t.usl, t.sl - t.usl, t.ml, t.uml, t.ml - t.uml,
         t.pl, t.upl, t.pl - t.upl, t.spl, t.uspl, t.spl - t.uspl, t.emll, t.uemll, t.emll - t.uemll,
         t.mcw, t.umcw, t.mcw - t.umcw
  FROM t ORDER BY t.n;
END $$;

-- Time-keeping: one row per employee and day with up to three in/out pairs, an official business or trip
-- note and remarks.
CREATE TABLE TK_Attendance (
  BioCode varchar(5) NOT NULL,
  AttDate date NOT NULL,
  TimeIn1 time, TimeOut1 time, TimeIn2 time, TimeOut2 time, TimeIn3 time, TimeOut3 time,
  OBTrip varchar(100),
  Remarks varchar(200),
  PRIMARY KEY (BioCode, AttDate)
);

-- My attendance: every day from pDateFrom to pDateTo ('MM/dd/yyyy') for one employee (biocode or EmpCode).
-- Read by position: 0 the date as MM/dd/yyyy, 2-13 schedule, in/out pairs and minutes, 14 minutes late
-- (> 0 marks the row late), 15 approved leave days, 16 the leave's name, 17 official business/trip (both
-- mark a leave row), then holiday and remarks.
CREATE FUNCTION sp_TK_Attendance_Inquiry(pEmpCode varchar, pDateFrom varchar, pDateTo varchar)
RETURNS TABLE ("Date" varchar, "Day" varchar, "Schedule" varchar,
               "IN-1" varchar, "OUT-1" varchar, "IN-2" varchar, "OUT-2" varchar, "IN-3" varchar, "OUT-3" varchar,
               "Hours" float8, "Break" int, "Undertime" int, "Overtime" int, "Absent" int,
               "Late" int, "Leave" float8, "Leave Type" varchar, "OB/Trip" varchar,
               "Holiday" varchar, "Remarks" varchar)
LANGUAGE sql STABLE AS $$
  SELECT to_char(g.d, 'MM/DD/YYYY'), to_char(g.d, 'Dy'),
         to_char(e.TimeIn, 'HH24:MI') || '-' || to_char(e.TimeOut, 'HH24:MI'),
         to_char(a.TimeIn1, 'HH24:MI'), to_char(a.TimeOut1, 'HH24:MI'), to_char(a.TimeIn2, 'HH24:MI'),
         to_char(a.TimeOut2, 'HH24:MI'), to_char(a.TimeIn3, 'HH24:MI'), to_char(a.TimeOut3, 'HH24:MI'),
         round((coalesce(extract(epoch FROM a.TimeOut1 - a.TimeIn1), 0) + coalesce(extract(epoch FROM a.TimeOut2 - a.TimeIn2), 0)
                + coalesce(extract(epoch FROM a.TimeOut3 - a.TimeIn3), 0)) / 3600.0, 2)::float8,
         coalesce(extract(epoch FROM a.TimeIn2 - a.TimeOut1) / 60, 0)::int,
         CASE WHEN workday AND lastout < e.TimeOut THEN (extract(epoch FROM e.TimeOut - lastout) / 60)::int ELSE 0 END,
         CASE WHEN lastout > e.TimeOut THEN (extract(epoch FROM lastout - e.TimeOut) / 60)::int ELSE 0 END,
         CASE WHEN workday AND a.TimeIn1 IS NULL AND lv.days IS NULL AND coalesce(a.OBTrip, '') = ''
                   AND g.d <= current_date THEN 1 ELSE 0 END,
         CASE WHEN workday AND a.TimeIn1 > e.TimeIn THEN (extract(epoch FROM a.TimeIn1 - e.TimeIn) / 60)::int ELSE 0 END,
         coalesce(lv.days, 0)::float8, coalesce(lv.names, ''), coalesce(a.OBTrip, ''),
         coalesce(hol.descr, ''),
         coalesce(a.Remarks, CASE WHEN NOT workday AND hol.descr IS NULL AND a.TimeIn1 IS NULL THEN 'Rest day' ELSE '' END)
  FROM hr.Employees e
  CROSS JOIN generate_series(to_date(pDateFrom, 'MM/DD/YYYY'), to_date(pDateTo, 'MM/DD/YYYY'), interval '1 day') g(d)
  LEFT JOIN TK_Attendance a ON a.BioCode = e.BioCode AND a.AttDate = g.d::date
  LEFT JOIN LATERAL (SELECT string_agg(DISTINCT ho.Description, ', ')::varchar AS descr FROM Holidays ho
                     WHERE ho.HolidayDate::date = g.d::date) hol ON true
  LEFT JOIN LATERAL (SELECT sum(CASE WHEN d.PerDayConsumed > 0 THEN d.PerDayConsumed WHEN d.Deduct > 0 THEN d.Deduct ELSE 1 END) AS days,
                            string_agg(DISTINCT coalesce(l.LeaveDesc, d.LeaveCode), ', ')::varchar AS names
                     FROM LeaveD d JOIN LeaveH h ON h.RowID = d.LeaveHID LEFT JOIN Leave l ON l.LeaveCode = d.LeaveCode
                     WHERE h.EmpCode = e.EmpCode AND d.LeaveDate::date = g.d::date
                       AND h.Status = 'Approved' AND h.Status2 <> 'Disapproved' AND NOT h.Cancelled) lv ON true
  CROSS JOIN LATERAL (SELECT hol.descr IS NULL AND EXISTS (SELECT 1 FROM WorkDays w WHERE w.DayNo = extract(isodow FROM g.d)) AS workday,
                             coalesce(a.TimeOut3, a.TimeOut2, a.TimeOut1) AS lastout) k
  WHERE e.BioCode = trim(pEmpCode) OR e.EmpCode = trim(pEmpCode)
  ORDER BY g.d
$$;

-- Sample time logs for the users: the work days of last month and this month up to today, on time except
-- every seventh day of the month (late by 20 minutes).
INSERT INTO TK_Attendance (BioCode, AttDate, TimeIn1, TimeOut1, TimeIn2, TimeOut2)
SELECT e.BioCode, g.d::date,
       CASE WHEN extract(day FROM g.d)::int % 7 = 0 THEN e.TimeIn + interval '20 minutes' ELSE e.TimeIn - interval '5 minutes' END,
       '12:00', '13:00', e.TimeOut + interval '5 minutes'
FROM hr.Employees e
CROSS JOIN generate_series(date_trunc('month', current_date) - interval '1 month', current_date, interval '1 day') g(d)
WHERE extract(isodow FROM g.d) <= 5
  AND NOT EXISTS (SELECT 1 FROM Holidays h WHERE h.HolidayDate::date = g.d::date);
