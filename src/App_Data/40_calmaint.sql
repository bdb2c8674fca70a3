-- HR leave calendar (eLeaveCalendarHR) and leave maintenance (eLeaveMaintenance).

-- Companies for the calendar's legend and filters.
CREATE FUNCTION fn_Companies() RETURNS TABLE (CompCode varchar, CompName varchar) LANGUAGE sql STABLE AS $$
  SELECT CompCode, CompName FROM hr.Companies
$$;

-- A leave counts on the calendar and in its report unless it was cancelled or turned down.
CREATE FUNCTION calmaint_leave_shown(h LeaveH) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
  SELECT NOT h.Cancelled AND h.Status <> 'Disapproved' AND h.Status2 <> 'Disapproved'
$$;

-- The leaves that touch a month (1-12) of a year. start/end are the first and last leave day (yyyy-mm-dd).
CREATE FUNCTION sp_Leave_Schedules_All(pMonth int, pYear int)
RETURNS TABLE (RowID int, CompCode varchar, LeaveCode varchar, start varchar, "end" varchar, name varchar)
LANGUAGE sql STABLE AS $$
  SELECT h.RowID, e.CompCode, h.LeaveCode,
         to_char(h.LeaveDateFrom, 'YYYY-MM-DD')::varchar, to_char(h.LeaveDateTo, 'YYYY-MM-DD')::varchar,
         (e.EmpFName || ' ' || e.EmpLName || ' - ' || l.LeaveDesc)::varchar
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode JOIN Leave l ON l.LeaveCode = h.LeaveCode
  WHERE calmaint_leave_shown(h)
    AND h.LeaveDateFrom < make_date(pYear, pMonth, 1) + interval '1 month'
    AND h.LeaveDateTo >= make_date(pYear, pMonth, 1)
  ORDER BY h.LeaveDateFrom, e.EmpLName
$$;

-- The report of the leaves whose days fall in a date range. The page shows the columns in this order and
-- formats column 6 as a date and time, columns 8 and 10 as dates.
CREATE FUNCTION sp_Leave_Report(pDateFrom date, pDateTo date)
RETURNS TABLE ("Company" varchar, "Biocode" varchar, "Employee Name" varchar, "Depot" varchar, "Position" varchar,
               "Leave No" int, "Date Filed" timestamp, "Leave Type" varchar, "Date From" timestamp, "From AM PM" varchar,
               "Date To" timestamp, "To AM PM" varchar, "Days" numeric, "Status" varchar, "Endorsement" varchar,
               "HR Status" varchar, "Remarks" varchar)
LANGUAGE sql STABLE AS $$
  SELECT c.CompName, e.BioCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar, e.DepotCode, e.Position,
         h.RowID, h.DateFiled, l.LeaveDesc, h.LeaveDateFrom, coalesce(h.AMPMFrom, ''), h.LeaveDateTo, coalesce(h.AMPMTo, ''),
         CASE WHEN h.LeaveConsumed > 0 THEN h.LeaveConsumed ELSE h.DaysDeductible END, h.Status, h.Status2, coalesce(h.HRStatus, 'Unchecked'), coalesce(h.EmpRemarks, '')
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode JOIN Leave l ON l.LeaveCode = h.LeaveCode
       LEFT JOIN hr.Companies c ON c.CompCode = e.CompCode
  WHERE calmaint_leave_shown(h) AND h.LeaveDateFrom < pDateTo + 1 AND h.LeaveDateTo >= pDateFrom
  ORDER BY h.LeaveDateFrom, e.EmpLName, e.EmpFName
$$;

-- A date typed on the page ('' or the grid's '&nbsp;' mean none); text that is no date raises an error.
CREATE FUNCTION calmaint_date(p text) RETURNS date LANGUAGE sql IMMUTABLE AS $$
  SELECT NULLIF(trim(replace(coalesce(p, ''), '&nbsp;', '')), '')::date
$$;

-- Leave credits per employee. pBiocode: 'ALL' or one employee's biocode. pEMLL = 0 (leave settings):
-- RowID, Biocode, EmpCode, Full Name, VL, SL, ML, PL, SPL, SPL validity, MCW, EMLL, Cut-Off.
-- pEMLL = 1 (EMLL maintenance): the grid shows Full Name, EMLL and Cut-Off, and the row's edit form reads
-- the EMLL credits and cut-off from the columns 4 and 5, so those carry them in this mode.
CREATE FUNCTION sp_Maintenance_Display(pBiocode varchar, pEMLL int)
RETURNS TABLE (RowID int, Biocode varchar, EmpCode varchar, "Full Name" varchar, "VL" float8, "SL" varchar,
               "ML" float8, "PL" float8, "SPL" float8, "SPL Validity" varchar, "MCW" float8, "EMLL" float8, "Cut-Off" varchar)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(b.RowID, 0), e.BioCode, e.EmpCode,
         (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar,
         coalesce(CASE WHEN pEMLL = 1 THEN b.EMLL ELSE b.VL END, 0)::float8,
         CASE WHEN pEMLL = 1 THEN coalesce(to_char(b.EMLLCutOff, 'MM/DD/YYYY'), '')
              ELSE coalesce(b.SL, 0)::float8::text END::varchar,
         coalesce(b.ML, 0)::float8, coalesce(b.PL, 0)::float8, coalesce(b.SPL, 0)::float8,
         coalesce(to_char(b.SPLValidity, 'MM/DD/YYYY'), '')::varchar,
         coalesce(b.MCW, 0)::float8, coalesce(b.EMLL, 0)::float8,
         coalesce(to_char(b.EMLLCutOff, 'MM/DD/YYYY'), '')::varchar
  FROM hr.Employees e LEFT JOIN LeaveBal b ON b.EmpCode = e.EmpCode
  WHERE e.Active AND (trim(pBiocode) = 'ALL' OR e.BioCode = trim(pBiocode))
  ORDER BY 4
$$;

-- EMLL credits and cut-off of one LeaveBal row.
CREATE FUNCTION sp_Maintenance_Update(pRowID int, pEMLL varchar, pCutOff varchar, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
DECLARE cutoff date;
BEGIN
  pErrMsg := '';
  IF coalesce(trim(pEMLL), '') !~ '^\d+(\.\d+)?$' THEN pErrMsg := 'EMLL credits must be a number.'; RETURN; END IF;
  BEGIN
    cutoff := calmaint_date(pCutOff);
  EXCEPTION WHEN others THEN pErrMsg := 'Cut-off is not a valid date.'; RETURN;
  END;
  UPDATE LeaveBal SET EMLL = trim(pEMLL)::numeric, EMLLCutOff = cutoff, DateUpdated = localtimestamp WHERE RowID = pRowID;
  IF NOT FOUND THEN pErrMsg := 'The employee has no leave credits record.'; END IF;
END $$;

-- Saves one employee's leave credits and the leave types allowed (creates the row if there is none).
CREATE FUNCTION sp_BO_Employees_Insert_LeaveBal(pempcode varchar, pVL float8, pSL float8, pML float8, pPL float8,
  pSPL float8, pEMLL float8, pblnVL boolean, pblnSL boolean, pblnML boolean, pblnPL boolean, pblnSPL boolean,
  puser varchar, pblnMCW boolean, pMCW float8, pEMLLCutOff varchar, pSPLValidity varchar, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
DECLARE cutoff date; validity date;
BEGIN
  pErrMsg := '';
  IF NOT EXISTS (SELECT 1 FROM hr.Employees WHERE EmpCode = trim(pempcode)) THEN
    pErrMsg := 'Employee ' || coalesce(trim(pempcode), '') || ' not found.'; RETURN;
  END IF;
  IF least(pVL, pSL, pML, pPL, pSPL, pEMLL, pMCW) < 0 THEN pErrMsg := 'Leave credits cannot be negative.'; RETURN; END IF;
  BEGIN
    cutoff := calmaint_date(pEMLLCutOff);
    validity := calmaint_date(pSPLValidity);
  EXCEPTION WHEN others THEN pErrMsg := 'SPL validity is not a valid date.'; RETURN;
  END;
  INSERT INTO LeaveBal (EmpCode, VL, SL, ML, PL, SPL, EMLL, MCW, blnVL, blnSL, blnML, blnPL, blnSPL, blnMCW,
                        SPLValidity, EMLLCutOff, UpdatedBy, DateUpdated)
  VALUES (trim(pempcode), pVL, pSL, pML, pPL, pSPL, pEMLL, pMCW, pblnVL, pblnSL, pblnML, pblnPL, pblnSPL, pblnMCW,
          validity, cutoff, puser, localtimestamp)
  ON CONFLICT (EmpCode) DO UPDATE SET VL = EXCLUDED.VL, SL = EXCLUDED.SL, ML = EXCLUDED.ML, PL = EXCLUDED.PL,
    SPL = EXCLUDED.SPL, EMLL = EXCLUDED.EMLL, MCW = EXCLUDED.MCW, blnVL = EXCLUDED.blnVL, blnSL = EXCLUDED.blnSL,
    blnML = EXCLUDED.blnML, blnPL = EXCLUDED.blnPL, blnSPL = EXCLUDED.blnSPL, blnMCW = EXCLUDED.blnMCW,
    SPLValidity = EXCLUDED.SPLValidity, EMLLCutOff = EXCLUDED.EMLLCutOff, UpdatedBy = EXCLUDED.UpdatedBy,
    DateUpdated = EXCLUDED.DateUpdated;
END $$;

-- The employee's credits row when solo parent leave is allowed and its validity has not passed.
CREATE FUNCTION fn_Check_SPL_Validity(pBiocode varchar)
RETURNS TABLE (RowID int, EmpCode varchar, BioCode varchar, SPL numeric, SPLValidity date) LANGUAGE sql STABLE AS $$
  SELECT b.RowID, b.EmpCode, e.BioCode, b.SPL, b.SPLValidity
  FROM LeaveBal b JOIN hr.Employees e ON e.EmpCode = b.EmpCode
  WHERE e.BioCode = trim(pBiocode) AND b.blnSPL AND (b.SPLValidity IS NULL OR b.SPLValidity >= current_date)
$$;

-- Yearly SL credits, and the SL resets done (at most one a year).
CREATE TABLE LeaveYearlyCredits (LeaveCode varchar(10) PRIMARY KEY REFERENCES Leave, Credits numeric(8,3) NOT NULL);
INSERT INTO LeaveYearlyCredits VALUES ('SL', 15);
CREATE TABLE SLResets (ResetYear int PRIMARY KEY, ResetBy varchar(5) NOT NULL, DateReset timestamp NOT NULL DEFAULT localtimestamp);

CREATE FUNCTION sp_Enable_ResetSL() RETURNS TABLE (Enabled boolean, ToolTip varchar) LANGUAGE sql STABLE AS $$
  SELECT r.ResetYear IS NULL,
         (CASE WHEN r.ResetYear IS NULL
               THEN 'Reset the SL credits of all employees to ' || (SELECT Credits::float8 FROM LeaveYearlyCredits WHERE LeaveCode = 'SL')
                    || ' for ' || extract(year FROM current_date)
               ELSE 'SL credits were reset on ' || to_char(r.DateReset, 'MM/DD/YYYY') || ' by ' || r.ResetBy END)::varchar
  FROM (SELECT 1) x LEFT JOIN SLResets r ON r.ResetYear = extract(year FROM current_date)
$$;

-- Resets the SL credits (of every employee allowed SL, or of pBiocode only) to the yearly SL credits, once a year.
CREATE FUNCTION sp_ResetSL_Credits(pHRDBiocode varchar, pBiocode varchar DEFAULT NULL, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
DECLARE yr int := extract(year FROM current_date); n int;
BEGIN
  pErrMsg := '';
  IF NOT EXISTS (SELECT 1 FROM hr.Employees WHERE BioCode = trim(pHRDBiocode) AND IsHR) THEN
    pErrMsg := 'Only HR may reset SL credits.'; RETURN;
  END IF;
  IF pBiocode IS NULL AND EXISTS (SELECT 1 FROM SLResets WHERE ResetYear = yr) THEN
    pErrMsg := 'SL credits were already reset this year.'; RETURN;
  END IF;
  UPDATE LeaveBal b SET SL = y.Credits, UpdatedBy = trim(pHRDBiocode), DateUpdated = localtimestamp
  FROM LeaveYearlyCredits y, hr.Employees e
  WHERE y.LeaveCode = 'SL' AND e.EmpCode = b.EmpCode AND e.Active AND b.blnSL
    AND (pBiocode IS NULL OR e.BioCode = trim(pBiocode));
  GET DIAGNOSTICS n = ROW_COUNT;
  IF pBiocode IS NULL THEN INSERT INTO SLResets (ResetYear, ResetBy) VALUES (yr, trim(pHRDBiocode)); END IF;
  INSERT INTO eLeave_Logs (LogActivity, BioCode, LogDesc)
    VALUES ('Reset SL Credits', trim(pHRDBiocode), 'SL credits reset for ' || n || ' employee(s)');
END $$;
