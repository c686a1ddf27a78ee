-- One function for each procedure the code calls, with the procedure's parameter names. Bits come
-- in as int; result columns keep the names the callers read.

CREATE FUNCTION GetLogHeaderType(IsEvtaRioServer int DEFAULT NULL)
RETURNS TABLE ("LogHeaderTypeSys" int, "LogHeaderTypeName" text) LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    RETURN QUERY SELECT t.LogHeaderTypeSys, t.LogHeaderTypeName FROM LogHeaderTypes t
        WHERE GetLogHeaderType.IsEvtaRioServer IS NULL OR t.IsEvtaRioServer = (GetLogHeaderType.IsEvtaRioServer <> 0)
        ORDER BY t.LogHeaderTypeName;
END $$;

CREATE FUNCTION GetLogStatusType() RETURNS TABLE ("LogStatusTypeSys" int, "LogStatusTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.LogStatusTypeSys, t.LogStatusTypeName FROM LogStatusTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetLogLineType() RETURNS TABLE ("LogLineTypeSys" int, "LogLineTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.LogLineTypeSys, t.LogLineTypeName FROM LogLineTypes t ORDER BY 1;
END $$;

CREATE FUNCTION InsertLogHeader(LogHeaderName text, LogHeaderTypeSys int, LogStatusTypeSys int, Runtime timestamp,
                                Message text DEFAULT NULL, Details text DEFAULT NULL, DetailsSys int DEFAULT NULL)
RETURNS TABLE ("LogHeaderSys" int) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY INSERT INTO LogHeaders (LogHeaderName, LogHeaderTypeSys, LogStatusTypeSys, Runtime, Message, Details, DetailsSys)
        VALUES ($1, $2, $3, $4, $5, $6, $7) RETURNING LogHeaders.LogHeaderSys;
END $$;

-- A header of 0 or less, or one that does not exist, is created from the header arguments; an
-- existing header takes the header status. Returns the line id, then the header used.
CREATE FUNCTION InsertLogLine(LogHeaderSys int, LogLineName text, LogLineTypeSys int, LogStatusTypeSys int, Runtime timestamp,
                              Message text DEFAULT NULL, Details text DEFAULT NULL, DetailsSys int DEFAULT NULL,
                              LogHeaderTypeSys int DEFAULT NULL, LogHeaderStatusTypeSys int DEFAULT NULL, LogHeaderName text DEFAULT NULL,
                              HeaderMessage text DEFAULT NULL, HeaderDetails text DEFAULT NULL)
RETURNS TABLE ("LogLineSys" int, "LogHeaderSys" int) LANGUAGE plpgsql AS $$
DECLARE header int := $1;
BEGIN
    UPDATE LogHeaders h SET LogStatusTypeSys = coalesce($10, h.LogStatusTypeSys) WHERE h.LogHeaderSys = header;
    IF header IS NULL OR header <= 0 OR NOT FOUND THEN
        INSERT INTO LogHeaders (LogHeaderName, LogHeaderTypeSys, LogStatusTypeSys, Runtime, Message, Details)
            VALUES ($11, $9, coalesce($10, $4), $5, $12, $13) RETURNING LogHeaders.LogHeaderSys INTO header;
    END IF;
    RETURN QUERY INSERT INTO LogLines (LogHeaderSys, LogLineName, LogLineTypeSys, LogStatusTypeSys, Runtime, Message, Details, DetailsSys)
        VALUES (header, $2, $3, $4, $5, $6, $7, $8) RETURNING LogLines.LogLineSys, header;
END $$;

CREATE FUNCTION GetLogHeader(LogHeaderTypeSys int DEFAULT NULL, FromDate timestamp DEFAULT NULL, ToDate timestamp DEFAULT NULL)
RETURNS TABLE ("LogHeaderSys" int, "LogHeaderName" text, "LogHeaderTypeSys" int, "LogStatusTypeSys" int, "LogStatusTypeName" text,
               "Runtime" timestamp, "Message" text, "Details" text, "DetailsSys" int) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT h.LogHeaderSys, h.LogHeaderName, h.LogHeaderTypeSys, h.LogStatusTypeSys, s.LogStatusTypeName,
                        h.Runtime, h.Message, h.Details, h.DetailsSys
        FROM LogHeaders h JOIN LogStatusTypes s ON s.LogStatusTypeSys = h.LogStatusTypeSys
        WHERE ($1 IS NULL OR h.LogHeaderTypeSys = $1) AND ($2 IS NULL OR h.Runtime >= $2) AND ($3 IS NULL OR h.Runtime <= $3)
        ORDER BY h.Runtime DESC, h.LogHeaderSys DESC;
END $$;

CREATE FUNCTION GetLogLine(LogHeaderSys int DEFAULT NULL, FromDate timestamp DEFAULT NULL, ToDate timestamp DEFAULT NULL)
RETURNS TABLE ("LogLineSys" int, "LogHeaderSys" int, "LogLineName" text, "LogLineTypeSys" int, "LogLineTypeName" text,
               "LogStatusTypeSys" int, "LogStatusTypeName" text, "Runtime" timestamp, "Message" text, "Details" text, "DetailsSys" int)
LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT l.LogLineSys, l.LogHeaderSys, l.LogLineName, l.LogLineTypeSys, t.LogLineTypeName,
                        l.LogStatusTypeSys, s.LogStatusTypeName, l.Runtime, l.Message, l.Details, l.DetailsSys
        FROM LogLines l JOIN LogLineTypes t ON t.LogLineTypeSys = l.LogLineTypeSys JOIN LogStatusTypes s ON s.LogStatusTypeSys = l.LogStatusTypeSys
        WHERE ($1 IS NULL OR l.LogHeaderSys = $1) AND ($2 IS NULL OR l.Runtime >= $2) AND ($3 IS NULL OR l.Runtime <= $3)
        ORDER BY l.Runtime, l.LogLineSys;
END $$;

-- Deletes the headers (and their lines) of one log type, or of every type when none is given.
CREATE FUNCTION DeleteLog(LogHeaderTypeSys int DEFAULT NULL) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM LogHeaders h WHERE $1 IS NULL OR h.LogHeaderTypeSys = $1;
END $$;

CREATE FUNCTION GetScheduleType() RETURNS TABLE ("ScheduleTypeSys" int, "ScheduleTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.ScheduleTypeSys, t.ScheduleTypeName FROM ScheduleTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetRecurrentType() RETURNS TABLE ("RecurrentTypeSys" int, "RecurrentTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.RecurrentTypeSys, t.RecurrentTypeName FROM RecurrentTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetDailyFrequencyType() RETURNS TABLE ("DailyFrequencyTypeSys" int, "DailyFrequencyTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.DailyFrequencyTypeSys, t.DailyFrequencyTypeName FROM DailyFrequencyTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetMonthlyFrequencyType() RETURNS TABLE ("MonthlyFrequencyTypeSys" int, "MonthlyFrequencyTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.MonthlyFrequencyTypeSys, t.MonthlyFrequencyTypeName FROM MonthlyFrequencyTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetWeekDay() RETURNS TABLE ("WeekDaySys" int, "WeekDayName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.WeekDaySys, t.WeekDayName FROM WeekDays t ORDER BY 1;
END $$;

CREATE FUNCTION GetWeekOrder() RETURNS TABLE ("WeekOrderSys" int, "WeekOrderName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.WeekOrderSys, t.WeekOrderName FROM WeekOrders t ORDER BY 1;
END $$;

CREATE FUNCTION GetScheduleActionType() RETURNS TABLE ("ScheduleActionTypeSys" int, "ScheduleActionTypeName" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT t.ScheduleActionTypeSys, t.ScheduleActionTypeName FROM ScheduleActionTypes t ORDER BY 1;
END $$;

CREATE FUNCTION GetSchedule(ScheduleSys int DEFAULT NULL)
RETURNS TABLE ("ScheduleSys" int, "ScheduleName" text, "ScheduleTypeSys" int, "IsBuiltIn" boolean, "RunOnceLaunchDateTime" timestamp,
               "RecurringTypeSys" int, "RecursEveryPeriod" int, "SelectedDayCode" int, "MonthlyFrequencyTypeSys" int, "MonthlyDay" int,
               "MonthlyWeekOrderSys" int, "DailyFrequencyTypeSys" int, "DailyOccursOnceTime" timestamp, "DailyStartTime" timestamp,
               "DailyEndTime" timestamp, "DailyOccursEvery" int, "DurationStartDate" timestamp, "DurationEndDate" timestamp,
               "Description" text, "LastRuntime" timestamp) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT s.ScheduleSys, s.ScheduleName, s.ScheduleTypeSys, s.IsBuiltIn, s.RunOnceLaunchDateTime, s.RecurringTypeSys,
                        s.RecursEveryPeriod, s.SelectedDayCode, s.MonthlyFrequencyTypeSys, s.MonthlyDay, s.MonthlyWeekOrderSys,
                        s.DailyFrequencyTypeSys, s.DailyOccursOnceTime, s.DailyStartTime, s.DailyEndTime, s.DailyOccursEvery,
                        s.DurationStartDate, s.DurationEndDate, s.Description, s.LastRuntime
        FROM Schedules s WHERE $1 IS NULL OR s.ScheduleSys = $1 ORDER BY s.ScheduleSys;
END $$;

-- Inserts a schedule when ScheduleSys is missing, otherwise replaces its fields. Returns its id.
CREATE FUNCTION InsertUpdateSchedule(ScheduleSys int DEFAULT NULL, ScheduleName text DEFAULT NULL, ScheduleTypeSys int DEFAULT NULL,
        IsBuiltIn int DEFAULT 0, RunOnceLaunchDateTime timestamp DEFAULT NULL, RecurringTypeSys int DEFAULT NULL,
        RecursEveryPeriod int DEFAULT 1, SelectedDayCode int DEFAULT NULL, MonthlyFrequencyTypeSys int DEFAULT NULL,
        MonthlyDay int DEFAULT NULL, MonthlyWeekOrderSys int DEFAULT NULL, DailyFrequencyTypeSys int DEFAULT 1,
        DailyOccursOnceTime timestamp DEFAULT NULL, DailyStartTime timestamp DEFAULT NULL, DailyEndTime timestamp DEFAULT NULL,
        DailyOccursEvery int DEFAULT NULL, DurationStartDate timestamp DEFAULT NULL, DurationEndDate timestamp DEFAULT NULL,
        Description text DEFAULT NULL)
RETURNS TABLE ("ScheduleSys" int) LANGUAGE plpgsql AS $$
DECLARE id int := $1;
BEGIN
    IF id IS NULL OR NOT EXISTS (SELECT 1 FROM Schedules s WHERE s.ScheduleSys = id) THEN
        INSERT INTO Schedules (ScheduleName, ScheduleTypeSys) VALUES ($2, $3) RETURNING Schedules.ScheduleSys INTO id;
    END IF;
    UPDATE Schedules s SET ScheduleName = $2, ScheduleTypeSys = $3, IsBuiltIn = coalesce($4, 0) <> 0, RunOnceLaunchDateTime = $5,
        RecurringTypeSys = $6, RecursEveryPeriod = coalesce($7, 1), SelectedDayCode = $8, MonthlyFrequencyTypeSys = $9,
        MonthlyDay = $10, MonthlyWeekOrderSys = $11, DailyFrequencyTypeSys = coalesce($12, 1), DailyOccursOnceTime = $13,
        DailyStartTime = $14, DailyEndTime = $15, DailyOccursEvery = $16, DurationStartDate = coalesce($17, localtimestamp(0)),
        DurationEndDate = $18, Description = $19
        WHERE s.ScheduleSys = id;
    RETURN QUERY SELECT id;
END $$;

CREATE FUNCTION DeleteSchedule(ScheduleSys int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM Schedules s WHERE s.ScheduleSys = $1 AND NOT s.IsBuiltIn;
END $$;

CREATE FUNCTION GetScheduleAction(ScheduleActionTypeSys int DEFAULT NULL, ScheduleActionSys int DEFAULT NULL, ScheduleSys int DEFAULT NULL)
RETURNS TABLE ("ScheduleActionSys" int, "ScheduleActionName" text, "ScheduleActionTypeSys" int, "ScheduleActionTypeName" text,
               "Command" text, "Enabled" boolean, "IsBuiltIn" boolean, "ScheduleSys" int, "ScheduleName" text,
               "DefaultTimeout" int, "LastRuntime" timestamp) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT a.ScheduleActionSys, a.ScheduleActionName, a.ScheduleActionTypeSys, t.ScheduleActionTypeName, a.Command,
                        a.Enabled, a.IsBuiltIn, a.ScheduleSys, s.ScheduleName, a.DefaultTimeout, a.LastRuntime
        FROM ScheduleActions a JOIN ScheduleActionTypes t ON t.ScheduleActionTypeSys = a.ScheduleActionTypeSys
             LEFT JOIN Schedules s ON s.ScheduleSys = a.ScheduleSys
        WHERE ($1 IS NULL OR a.ScheduleActionTypeSys = $1) AND ($2 IS NULL OR a.ScheduleActionSys = $2) AND ($3 IS NULL OR a.ScheduleSys = $3)
        ORDER BY a.ScheduleActionSys;
END $$;

-- Inserts an action when ScheduleActionSys is missing, otherwise replaces its fields. Returns its id.
CREATE FUNCTION InsertUpdateScheduleAction(ScheduleActionSys int DEFAULT NULL, ScheduleActionName text DEFAULT NULL, Command text DEFAULT NULL,
        Enabled int DEFAULT 1, ScheduleSys int DEFAULT NULL, ScheduleActionTypeSys int DEFAULT 3, IsBuiltIn int DEFAULT 0,
        DefaultTimeout int DEFAULT NULL)
RETURNS TABLE ("ScheduleActionSys" int) LANGUAGE plpgsql AS $$
DECLARE id int := $1;
BEGIN
    IF id IS NULL OR NOT EXISTS (SELECT 1 FROM ScheduleActions a WHERE a.ScheduleActionSys = id) THEN
        INSERT INTO ScheduleActions (ScheduleActionName, ScheduleActionTypeSys) VALUES ($2, coalesce($6, 3))
            RETURNING ScheduleActions.ScheduleActionSys INTO id;
    END IF;
    UPDATE ScheduleActions a SET ScheduleActionName = $2, Command = $3, Enabled = coalesce($4, 1) <> 0, ScheduleSys = $5,
        ScheduleActionTypeSys = coalesce($6, 3), IsBuiltIn = coalesce($7, 0) <> 0, DefaultTimeout = coalesce($8, a.DefaultTimeout)
        WHERE a.ScheduleActionSys = id;
    RETURN QUERY SELECT id;
END $$;

CREATE FUNCTION UpdateScheduleAction(ScheduleActionSys int, Enabled int DEFAULT NULL, LastRuntime timestamp DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE ScheduleActions a SET Enabled = coalesce($2 <> 0, a.Enabled), LastRuntime = coalesce($3, a.LastRuntime)
        WHERE a.ScheduleActionSys = $1;
END $$;

CREATE FUNCTION DeleteScheduleAction(ScheduleActionSys int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM ScheduleActions a WHERE a.ScheduleActionSys = $1 AND NOT a.IsBuiltIn;
END $$;

-- Records a run: the history row, and the last run time of the schedule and of the action.
CREATE FUNCTION InsertScheduleHistory(ScheduleSys int, ScheduleActionSys int DEFAULT NULL, StartTime timestamp DEFAULT NULL, EndTime timestamp DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO ScheduleHistory (ScheduleSys, ScheduleActionSys, StartTime, EndTime) VALUES ($1, $2, coalesce($3, localtimestamp(3)), $4);
    UPDATE Schedules s SET LastRuntime = coalesce($3, localtimestamp(3)) WHERE s.ScheduleSys = $1;
    UPDATE ScheduleActions a SET LastRuntime = coalesce($3, localtimestamp(3)) WHERE a.ScheduleActionSys = $2;
END $$;

CREATE FUNCTION GetScheduleHistory(ScheduleSys int DEFAULT NULL, ScheduleActionSys int DEFAULT NULL)
RETURNS TABLE ("ScheduleHistorySys" int, "ScheduleSys" int, "ScheduleActionSys" int, "StartTime" timestamp, "EndTime" timestamp)
LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT h.ScheduleHistorySys, h.ScheduleSys, h.ScheduleActionSys, h.StartTime, h.EndTime FROM ScheduleHistory h
        WHERE ($1 IS NULL OR h.ScheduleSys = $1) AND ($2 IS NULL OR h.ScheduleActionSys = $2) ORDER BY h.StartTime DESC;
END $$;

CREATE FUNCTION LogAnomaly(ErrorMessage text, ErrorNumber bigint DEFAULT 0, ProcedureName text DEFAULT NULL, Application text DEFAULT NULL,
                           UserSys int DEFAULT NULL, SQLString text DEFAULT NULL, ComputerName text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO Anomalies (ErrorMessage, ErrorNumber, ProcedureName, Application, UserSys, SQLString, ComputerName)
        VALUES ($1, $2, $3, $4, $5, $6, $7);
END $$;

-- The built-in "Backup Database" task: one file <folder>/<database>_<yyyymmdd_hhmiss>.bak with every
-- row of every table, a line per row (table name, tab, the row as JSON). The database server writes
-- it, so the folder must be writable by it; load.sh grants the role pg_write_server_files.
CREATE FUNCTION BackupDatabase(BackupLocation text) RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    query text;
BEGIN
    SELECT string_agg(format('SELECT %L, row_to_json(t)::text FROM %I t', c.relname, c.relname), ' UNION ALL ' ORDER BY c.relname) INTO query
        FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = 'public' AND c.relkind = 'r';
    EXECUTE format('COPY (%s) TO %L', query, rtrim($1, '/') || '/' || current_database() || '_' || to_char(localtimestamp, 'YYYYMMDD_HH24MISS') || '.bak');
END $$;
