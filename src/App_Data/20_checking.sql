-- HR checking page (eLeaveChecking.aspx): HR's check of filed leaves.

-- HR check statuses. HRStatusCode is the value of the status lists; Description is what LeaveH.HRStatus
-- holds; HRStatusNo is the number the grid hands to the page (1 selects Review, 2 Dispute in cmbHRStatus).
CREATE TABLE HRStatusCodes (
  HRStatusCode varchar(5) PRIMARY KEY,
  Description varchar(20) NOT NULL UNIQUE,
  HRStatusNo int NOT NULL
);
INSERT INTO HRStatusCodes VALUES ('AP', 'Processed', 3), ('DI', 'Dispute', 2), ('RE', 'Review', 1);

-- One row per filed leave with what the checking page shows and filters on. AuthStatus, as fn_ViewLeave
-- gives it: a leave with a second-level officer (Officer2) is approved when both officers approved it.
CREATE VIEW v_HRChecking AS
  SELECT h.RowID, h.EmpCode, e.BioCode, e.CompCode,
         (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar AS EmpName,
         h.LeaveCode, h.LeaveDateFrom, h.LeaveDateTo, h.LeaveConsumed, h.DaysDeductible, h.DateFiled,
         h.Status, h.Status2, h.Cancelled, h.ChargeToVL, h.HRStatus, h.HRRemarks,
         coalesce(h.Officer, '')::varchar AS Officer, coalesce(h.Officer2, '')::varchar AS Officer2,
         CASE WHEN 'Disapproved' IN (h.Status, h.Status2) THEN 'Disapproved'
              WHEN h.Status = 'Approved' AND (coalesce(h.Officer2, '') = '' OR h.Status2 = 'Approved') THEN 'Approved'
              ELSE 'Pending' END::varchar AS AuthStatus
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode;

-- The four filter lists, each in the columns its list binds; status rows in code order AP, DI, RE.
CREATE FUNCTION sp_HRLoadDropDown(pDropDown varchar)
RETURNS TABLE (EmpCode varchar, Employee varchar, LeaveCode varchar, LeaveDesc varchar,
               Description varchar, HRStatusCode varchar, compcode varchar, compname varchar)
LANGUAGE sql STABLE AS $$
  SELECT * FROM (
    SELECT e.EmpCode, (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar, NULL::varchar, NULL::varchar,
           NULL::varchar, NULL::varchar, NULL::varchar, NULL::varchar
    FROM hr.Employees e WHERE pDropDown = 'cmbEmployees' AND e.Active
    ORDER BY 2) a
  UNION ALL
  SELECT * FROM (
    SELECT NULL, NULL, l.LeaveCode, l.LeaveDesc, NULL, NULL, NULL, NULL
    FROM Leave l WHERE pDropDown = 'cmbLeaveType' ORDER BY l.LeaveDesc) b
  UNION ALL
  SELECT * FROM (
    SELECT NULL, NULL, NULL, NULL, s.Description, s.HRStatusCode, NULL, NULL
    FROM HRStatusCodes s WHERE pDropDown = 'cmbStatus' ORDER BY s.HRStatusCode) c
  UNION ALL
  SELECT * FROM (
    SELECT NULL, NULL, NULL, NULL, NULL, NULL, c.CompCode, c.CompName
    FROM hr.Companies c WHERE pDropDown = 'cmbSubsidiary' ORDER BY c.CompName) d
$$;

-- The checking grid. "" in a filter means no filter; status "" lists the leaves still to check (as the HR
-- badge counts them), "ALL" every leave, else the HR status named. Dates (text) bound the leave dates.
-- Cell order is the page's contract: icon column, then these 28 columns.
CREATE FUNCTION sp_Leave_HRChecking(pEmployee varchar = '', pLeaveType varchar = '', pAuthorization varchar = '',
                                    pSubsidiary varchar = '', pStatus varchar = '', pFrom varchar = '', pTo varchar = '')
RETURNS TABLE ("DATE FILED" varchar, "EMPLOYEE" varchar, "DAYS" numeric, "DEDUCTION" numeric, "STATUS" varchar,
               DateFiled varchar, EmpCode varchar, EmpFullName varchar, Late int, NoOfDays numeric, DaysDeductible numeric,
               Auth varchar, Dedn varchar, Sent int, Cancelled int, CP int, RowID int, OfficerCode varchar,
               ApprovingOfficer varchar, Approve varchar, Approve2 varchar, Officer2 varchar, Authorize varchar,
               HRStatus varchar, HRStatusCode int, LeaveCode varchar, CompCode varchar, Biocode varchar)
LANGUAGE sql STABLE AS $$
  SELECT to_char(v.DateFiled, 'MM/DD/YYYY')::varchar, v.EmpName, trim_scale(v.LeaveConsumed), trim_scale(v.DaysDeductible),
         (CASE WHEN v.Cancelled THEN 'Cancelled' ELSE v.AuthStatus END)::varchar,
         to_char(v.DateFiled, 'MM/DD/YYYY HH12:MI AM')::varchar, v.EmpCode, v.EmpName,
         (EXISTS (SELECT 1 FROM LeaveD d WHERE d.LeaveHID = v.RowID AND d.LateFiling))::int,
         trim_scale(v.LeaveConsumed), trim_scale(v.DaysDeductible),
         v.AuthStatus, (CASE WHEN v.DaysDeductible > 0 THEN 'Yes' ELSE 'No' END)::varchar,
         (v.HRStatus IS NOT NULL)::int, v.Cancelled::int, v.ChargeToVL::int, v.RowID,
         v.Officer, coalesce(s.EmpLName || ', ' || s.EmpFName || ' ' || s.EmpMName, '')::varchar,
         v.Status, v.Status2, v.Officer2, v.Status,
         coalesce(v.HRStatus, ''), coalesce(c.HRStatusNo, 0), v.LeaveCode, coalesce(v.CompCode, ''), v.BioCode
  FROM v_HRChecking v
  LEFT JOIN hr.Employees s ON s.BioCode = v.Officer
  LEFT JOIN HRStatusCodes c ON c.Description = v.HRStatus
  WHERE (coalesce(pEmployee, '') = '' OR v.EmpCode = pEmployee)
    AND (coalesce(pLeaveType, '') = '' OR v.LeaveCode = pLeaveType)
    AND (coalesce(pAuthorization, '') = '' OR v.AuthStatus = pAuthorization)
    AND (coalesce(pSubsidiary, '') = '' OR v.CompCode = pSubsidiary)
    AND CASE coalesce(pStatus, '') WHEN '' THEN v.HRStatus IS NULL AND NOT v.Cancelled
                                   WHEN 'ALL' THEN true
                                   ELSE v.HRStatus = pStatus END
    AND (coalesce(pFrom, '') = '' OR v.LeaveDateTo >= pFrom::date)
    AND (coalesce(pTo, '') = '' OR v.LeaveDateFrom < pTo::date + 1)
  ORDER BY v.DateFiled DESC, v.RowID DESC
$$;

-- 1 when the employee has a supervisor below the manager (two officer levels), else 0.
CREATE FUNCTION fn_CheckEmpWithSupervisor(pBiocode varchar)
RETURNS TABLE (WithSupervisor int) LANGUAGE sql STABLE AS $$
  SELECT (e.SuperiorCode IS NOT NULL AND e.Superior2Code IS NOT NULL)::int FROM hr.Employees e WHERE e.BioCode = trim(pBiocode)
$$;

-- One row per leave day, by date. With a second-level officer: Authorize/"Supervisor Remarks" are the
-- first officer's, Authorize2/"Manager Remarks" the second's; else Authorize/"Manager Remarks" are the officer's.
CREATE FUNCTION sp_LeaveDetails_HRChecking(pEmpCode varchar, pRowID int, pAuthorization varchar = '', pLeaveType varchar = '')
RETURNS TABLE ("Date" varchar, LeaveConsumed numeric, "Time" varchar, Reason varchar, "Employee Remarks" varchar,
               "Leave" varchar, "Supervisor Remarks" varchar, "Manager Remarks" varchar, HRRemarks varchar,
               ChargeToVL int, Authorize varchar, Authorize2 varchar)
LANGUAGE sql STABLE AS $$
  SELECT to_char(d.LeaveDate, 'MM/DD/YYYY')::varchar, trim_scale(h.LeaveConsumed),
         (coalesce(d.TimeFrom, h.LeaveHrsFrom, '') || ' - ' || coalesce(d.TimeTo, h.LeaveHrsTo, ''))::varchar,
         coalesce(d.Reason, h.Remarks, ''), coalesce(h.EmpRemarks, ''), h.LeaveCode,
         CASE WHEN v.Officer2 = '' THEN '' ELSE coalesce(h.ApproverRemarks, '') END::varchar,
         CASE WHEN v.Officer2 = '' THEN coalesce(h.ApproverRemarks, '') ELSE coalesce(h.EndorserRemarks, '') END::varchar,
         coalesce(h.HRRemarks, ''), h.ChargeToVL::int, h.Status, h.Status2
  FROM LeaveH h JOIN v_HRChecking v ON v.RowID = h.RowID JOIN LeaveD d ON d.LeaveHID = h.RowID
  WHERE h.RowID = pRowID AND h.EmpCode = trim(pEmpCode)
    AND (coalesce(pAuthorization, '') = '' OR v.AuthStatus = pAuthorization)
    AND (coalesce(pLeaveType, '') = '' OR h.LeaveCode = pLeaveType)
  ORDER BY d.LeaveDate, d.RowID
$$;

-- Remaining credits of the leave's employee: the balance row of fn_LeaveBalanceComplete (10_filing.sql).
CREATE FUNCTION sp_ListRemainingCredits_HR(pRowID int)
RETURNS TABLE ("Employee" varchar, "VL" float8, "SL" float8, "ML" float8, "PL" float8, "SPL" float8, "EMLL" float8, "MCW" float8)
LANGUAGE sql STABLE AS $$
  SELECT (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar, c.VL, c.SL, c.ML, c.PL, c.SPL, c.EMLL, c.MCW
  FROM LeaveH h JOIN hr.Employees e ON e.EmpCode = h.EmpCode, fn_LeaveBalanceComplete(h.EmpCode) c
  WHERE h.RowID = pRowID AND c.stat = 'BAL'
$$;

-- HR's check: sets the leave's HR status and remarks. A processed leave is locked.
CREATE FUNCTION sp_LeaveH_HRStatus_Update(pStatusCode varchar, pRowID int, pHRRemarks varchar, pHRBiocode varchar,
                                          OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
DECLARE
  vStatus varchar;
  vCurrent varchar;
BEGIN
  pErrMsg := '';
  SELECT Description INTO vStatus FROM HRStatusCodes WHERE HRStatusCode = rtrim(pStatusCode);
  IF vStatus IS NULL THEN
    pErrMsg := 'Unknown HR status.';
    RETURN;
  END IF;
  SELECT coalesce(HRStatus, '') INTO vCurrent FROM LeaveH WHERE RowID = pRowID;
  IF NOT FOUND THEN
    pErrMsg := 'Leave application not found.';
  ELSIF vCurrent = 'Processed' THEN
    pErrMsg := 'This leave application has already been processed.';
  ELSE
    UPDATE LeaveH SET HRStatus = vStatus, HRRemarks = rtrim(pHRRemarks), HRCheckedBy = rtrim(pHRBiocode),
                      DateHRChecked = localtimestamp
    WHERE RowID = pRowID;
  END IF;
END $$;

-- HR's change of a leave's approval (1 approves, else disapproves) and of whether its days are deducted.
CREATE FUNCTION sp_LeaveH_ChangeStatusHR(pApprove int, pisDeductible int, pID int, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
BEGIN
  pErrMsg := '';
  UPDATE LeaveH SET Status = CASE WHEN pApprove = 1 THEN 'Approved' ELSE 'Disapproved' END,
                    DaysDeductible = CASE WHEN pisDeductible = 1 THEN LeaveConsumed ELSE 0 END
  WHERE RowID = pID;
  IF NOT FOUND THEN
    pErrMsg := 'Leave application not found.';
  END IF;
END $$;
