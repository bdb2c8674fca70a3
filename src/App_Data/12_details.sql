-- A filed leave on eLeaveFiling.aspx: its details, signature names, the cancellation cut-off, cancelling and deleting.

-- Days after a leave's last day during which its filer may still cancel it (web.config AllowCancelAfterDays).
CREATE TABLE LeaveCancelCutOff (AllowCancelAfterDays int NOT NULL);
INSERT INTO LeaveCancelCutOff VALUES (7);

-- EXEC sp_LeaveD_Display '<EmpCode>', 1, <LeaveHID>: one row per leave day in date order (1 = that leave only,
-- otherwise every leave of the employee). The first row gives the start date, the last row the rest.
CREATE FUNCTION sp_LeaveD_Display(pEmpCode varchar, pMode int DEFAULT 1, pLeaveHID int DEFAULT 0)
RETURNS TABLE (LeaveHID int, Date date, Authorize varchar, Leave varchar, Reason varchar, "time" varchar,
               Deduct float8, Approve boolean, "Employee Remarks" varchar, "Supervisor Remarks" varchar,
               "Manager Remarks" varchar, Cancelled boolean, LeaveConsumed float8, ChargeToVL boolean)
LANGUAGE sql STABLE AS $$
  SELECT d.LeaveHID, d.LeaveDate::date,
         (CASE WHEN h.Cancelled THEN 'Cancelled' ELSE h.Status END)::varchar,
         d.LeaveCode, coalesce(d.Reason, ''),
         (coalesce(d.TimeFrom, h.LeaveHrsFrom, '') || ' - ' || coalesce(d.TimeTo, h.LeaveHrsTo, ''))::varchar,
         d.Deduct::float8, d.Approve,
         coalesce(nullif(trim(d.Remarks), ''), h.EmpRemarks, ''),
         coalesce(h.ApproverRemarks, ''), coalesce(h.EndorserRemarks, ''),
         h.Cancelled, h.LeaveConsumed::float8, h.ChargeToVL
  FROM LeaveD d JOIN LeaveH h ON h.RowID = d.LeaveHID
  WHERE h.EmpCode = trim(pEmpCode) AND (pMode <> 1 OR d.LeaveHID = pLeaveHID)
  ORDER BY d.LeaveHID, d.LeaveDate
$$;

-- SELECT * FROM fn_ViewLeaveDetail () WHERE LeaveHID = n: the leave days of every filing, in date order.
CREATE FUNCTION fn_ViewLeaveDetail()
RETURNS TABLE (LeaveHID int, RowID int, EmpCode varchar, BioCode varchar, Date date, Leave varchar, "time" varchar,
               Deduct float8, Reason varchar, Remarks varchar, Status varchar, Cancelled boolean)
LANGUAGE sql STABLE AS $$
  SELECT d.LeaveHID, d.RowID, d.EmpCode, d.BioCode, d.LeaveDate::date, d.LeaveCode,
         (coalesce(d.TimeFrom, h.LeaveHrsFrom, '') || ' - ' || coalesce(d.TimeTo, h.LeaveHrsTo, ''))::varchar,
         d.Deduct::float8, coalesce(d.Reason, ''), coalesce(d.Remarks, ''),
         (CASE WHEN h.Cancelled THEN 'Cancelled' ELSE h.Status END)::varchar, h.Cancelled
  FROM LeaveD d JOIN LeaveH h ON h.RowID = d.LeaveHID
  ORDER BY d.LeaveHID, d.LeaveDate
$$;

-- EXEC sp_SignaturesName_Display '<Biocode>': who signs a leave of this employee. With a second-level officer the
-- first-level officer endorses and the second approves; otherwise the first-level officer approves.
CREATE FUNCTION sp_SignaturesName_Display(pBiocode varchar)
RETURNS TABLE (Filler varchar, Endorser varchar, Approver varchar) LANGUAGE sql STABLE AS $$
  SELECT (e.EmpLName || ', ' || e.EmpFName || ' ' || e.EmpMName)::varchar,
         (CASE WHEN s2.BioCode IS NOT NULL THEN coalesce(s1.EmpLName || ', ' || s1.EmpFName || ' ' || s1.EmpMName, '')
               ELSE '' END)::varchar,
         coalesce(s2.EmpLName || ', ' || s2.EmpFName || ' ' || s2.EmpMName,
                  s1.EmpLName || ', ' || s1.EmpFName || ' ' || s1.EmpMName, '')::varchar
  FROM hr.Employees e
  LEFT JOIN hr.Employees s1 ON s1.BioCode = e.SuperiorCode
  LEFT JOIN hr.Employees s2 ON s2.BioCode = e.Superior2Code
  WHERE e.BioCode = trim(pBiocode)
$$;

-- EXEC sp_CutOff_LeaveCancellation '<LeaveHID>': MsgDisplay shows the cut-off message, BtnDisplay enables the cancel
-- link. A leave may be cancelled until AllowCancelAfterDays days after its last day; a cancelled or disapproved
-- leave cannot be cancelled (and shows no cut-off message).
CREATE FUNCTION sp_CutOff_LeaveCancellation(pLeaveHID varchar)
RETURNS TABLE (MsgDisplay boolean, BtnDisplay boolean, CutOffDate date) LANGUAGE sql STABLE AS $$
  SELECT x.past AND x.open, x.open AND NOT x.past, x.cutoff
  FROM (SELECT h.LeaveDateTo::date + c.AllowCancelAfterDays AS cutoff,
               current_date > h.LeaveDateTo::date + c.AllowCancelAfterDays AS past,
               NOT h.Cancelled AND h.Status <> 'Disapproved' AND h.Status2 <> 'Disapproved' AS open
        FROM LeaveH h CROSS JOIN (SELECT max(AllowCancelAfterDays) AS AllowCancelAfterDays FROM LeaveCancelCutOff) c
        WHERE h.RowID = nullif(trim(pLeaveHID), '')::int) x
$$;

-- sp_LeaveH_Cancel @pCancelRemarks, @pID, @pErrMsg OUTPUT: cancels a filed leave; its days stop counting against
-- the balance and it leaves the officers' queues. The error text is '' on success.
CREATE FUNCTION sp_LeaveH_Cancel(pCancelRemarks varchar, pID int, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
DECLARE h LeaveH%ROWTYPE;
BEGIN
  SELECT * INTO h FROM LeaveH WHERE RowID = pID FOR UPDATE;
  IF NOT FOUND THEN
    pErrMsg := 'Leave application not found.';
  ELSIF h.Cancelled THEN
    pErrMsg := 'This leave application is already cancelled.';
  ELSIF h.Status = 'Disapproved' OR h.Status2 = 'Disapproved' THEN
    pErrMsg := 'A disapproved leave application cannot be cancelled.';
  ELSE
    UPDATE LeaveH SET Cancelled = true, CancelRemarks = pCancelRemarks, DateCancelled = localtimestamp
    WHERE RowID = pID;
    pErrMsg := '';
  END IF;
END $$;

-- sp_LeaveH_Delete @pID, @pErrMsg OUTPUT: removes a filed leave that no officer has acted on yet (details go with it).
CREATE FUNCTION sp_LeaveH_Delete(pID int, OUT pErrMsg varchar)
LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM LeaveH WHERE RowID = pID AND Status = 'Pending' AND Status2 = 'Pending' AND NOT Cancelled AND HRStatus IS NULL;
  pErrMsg := CASE WHEN FOUND THEN '' ELSE 'Only a pending leave application can be deleted.' END;
END $$;
