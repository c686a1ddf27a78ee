-- The dispatch queue: e-mail jobs and their states (the ids of AvailableStatusTypes).
CREATE TABLE DispatchStatuses (DispatchStatusSys int PRIMARY KEY, DispatchStatusName text NOT NULL);
INSERT INTO DispatchStatuses VALUES (1, 'Not Processed'), (2, 'Assigned'), (3, 'Printing'), (4, 'Emailing'), (5, 'EDIing'),
    (6, 'Completed'), (7, 'Cancelled'), (8, 'Error');

CREATE TABLE DispatchQueue (
    DispatchQueueSys serial PRIMARY KEY,
    DispatchType int NOT NULL DEFAULT 1,
    ApplicationFlag int NOT NULL DEFAULT 1,
    Status int NOT NULL DEFAULT 1 REFERENCES DispatchStatuses,
    StatusMessage text,
    ToAddress text, ToName text, FromAddress text, FromName text, CCAddress text, BCCAddress text,
    Subject text, Message text,
    UserSys int,
    NumberOfRetries int NOT NULL DEFAULT 0,
    DateTimeInserted timestamp NOT NULL DEFAULT localtimestamp(0),
    DateTimeProcessed timestamp);

-- Queues an e-mail, or replaces a queued one and makes it unprocessed again.
CREATE FUNCTION InsertUpdateDispatchQueueEmail(DispatchQueueSys int DEFAULT NULL, ApplicationFlag int DEFAULT 1, ToAddress text DEFAULT NULL,
        FromAddress text DEFAULT NULL, ToName text DEFAULT NULL, FromName text DEFAULT NULL, BCCAddress text DEFAULT NULL,
        CCAddress text DEFAULT NULL, Subject text DEFAULT NULL, Message text DEFAULT NULL, UserSys int DEFAULT -1)
RETURNS TABLE ("DispatchQueueSys" int) LANGUAGE plpgsql AS $$
DECLARE id int := $1;
BEGIN
    IF id IS NULL OR NOT EXISTS (SELECT 1 FROM DispatchQueue q WHERE q.DispatchQueueSys = id) THEN
        INSERT INTO DispatchQueue (DispatchType) VALUES (1) RETURNING DispatchQueue.DispatchQueueSys INTO id;
    END IF;
    UPDATE DispatchQueue q SET ApplicationFlag = coalesce($2, 1), ToAddress = $3, FromAddress = $4, ToName = $5, FromName = $6,
        BCCAddress = $7, CCAddress = $8, Subject = $9, Message = $10, UserSys = $11, Status = 1, StatusMessage = NULL,
        NumberOfRetries = 0, DateTimeProcessed = NULL
        WHERE q.DispatchQueueSys = id;
    RETURN QUERY SELECT id;
END $$;

-- Sets the state of the jobs listed (comma-separated ids); a final state stamps the processing time.
CREATE FUNCTION UpdateDispatchQueueStatus(DispatchQueueSysString text, Status int, Message text DEFAULT NULL,
        ResetDateTimeInserted int DEFAULT 0, NumberOfRetries int DEFAULT 0) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE DispatchQueue q SET Status = $2, StatusMessage = $3, NumberOfRetries = coalesce($5, 0),
        DateTimeInserted = CASE WHEN coalesce($4, 0) <> 0 THEN localtimestamp(0) ELSE q.DateTimeInserted END,
        DateTimeProcessed = CASE WHEN $2 IN (6, 7, 8) THEN localtimestamp(0) ELSE NULL END
        WHERE q.DispatchQueueSys = ANY (string_to_array(replace($1, ' ', ''), ',')::int[]);
END $$;

-- Makes the jobs listed unprocessed again.
CREATE FUNCTION ReprintJob(DispatchQueueSysString text, Mode int DEFAULT 0, NonPrint int DEFAULT 0) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE DispatchQueue q SET Status = 1, StatusMessage = NULL, NumberOfRetries = 0, DateTimeProcessed = NULL
        WHERE q.DispatchQueueSys = ANY (string_to_array(replace($1, ' ', ''), ',')::int[]);
END $$;

-- The jobs whose state is asked for (ShowPrinted: completed, ShowErrored, ShowNotPrinted, ShowAssigned,
-- ShowPrinting: in process, ShowCancelled), or the unprocessed ones when no state is named; of the dispatch
-- type asked for (100: all) whose channel is enabled, inserted between the dates when they are given.
CREATE FUNCTION GetDispatchQueueStatus(SelectType int DEFAULT 0, TCPLatencyLimit int DEFAULT 0, DispatchServerSys int DEFAULT 0, Reprint int DEFAULT 0,
        ShowPrinted int DEFAULT NULL, ShowErrored int DEFAULT NULL, ShowNotPrinted int DEFAULT NULL, ShowAssigned int DEFAULT NULL,
        ShowPrinting int DEFAULT NULL, ShowCancelled int DEFAULT NULL, StartDate timestamp DEFAULT NULL, EndDate timestamp DEFAULT NULL,
        ApplicationFlag int DEFAULT 1, DispatchType int DEFAULT 100, PrintingEnabled int DEFAULT 1, EmailingEnabled int DEFAULT 1,
        EDIEnabled int DEFAULT 1, strEDISiteSys text DEFAULT NULL)
RETURNS TABLE ("DispatchQueueSys" int, "DispatchType" int, "Status" int, "StatusMessage" text, "DateTimeInserted" timestamp,
               "DateTimeProcessed" timestamp, "ToAddress" text, "ToName" text, "FromAddress" text, "FromName" text, "CCAddress" text,
               "BCCAddress" text, "Subject" text, "Message" text, "NumberOfRetries" int) LANGUAGE plpgsql AS $$
DECLARE anyState boolean := coalesce($5, $6, $7, $8, $9, $10) IS NOT NULL;
BEGIN
    RETURN QUERY SELECT q.DispatchQueueSys, q.DispatchType, q.Status, q.StatusMessage, q.DateTimeInserted, q.DateTimeProcessed,
                        q.ToAddress, q.ToName, q.FromAddress, q.FromName, q.CCAddress, q.BCCAddress, q.Subject, q.Message, q.NumberOfRetries
        FROM DispatchQueue q
        WHERE (CASE WHEN anyState THEN
                   (coalesce($5, 0) <> 0 AND q.Status = 6) OR (coalesce($6, 0) <> 0 AND q.Status = 8) OR
                   (coalesce($7, 0) <> 0 AND q.Status = 1) OR (coalesce($8, 0) <> 0 AND q.Status = 2) OR
                   (coalesce($9, 0) <> 0 AND q.Status IN (3, 4, 5)) OR (coalesce($10, 0) <> 0 AND q.Status = 7)
               ELSE q.Status IN (1, 2) END)
          AND (coalesce($14, 100) = 100 OR q.DispatchType = $14)
          AND (q.DispatchType <> 0 OR coalesce($15, 1) <> 0) AND (q.DispatchType <> 1 OR coalesce($16, 1) <> 0)
          AND (q.DispatchType <> 3 OR coalesce($17, 1) <> 0)
          AND ($11 IS NULL OR q.DateTimeInserted >= $11) AND ($12 IS NULL OR q.DateTimeInserted < $12 + interval '1 day')
        ORDER BY q.DispatchQueueSys;
END $$;

