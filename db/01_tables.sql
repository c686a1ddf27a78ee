-- The database the suite expects (SQL Server's, here on PostgreSQL behind the SQL Server stand-in).
-- Bit columns are boolean; the procedures take them as int (1/0), as the callers send them.

CREATE OR REPLACE FUNCTION GetDate() RETURNS timestamp LANGUAGE sql AS $$ SELECT localtimestamp(3) $$;
CREATE OR REPLACE FUNCTION IsNull(value anycompatible, fallback anycompatible) RETURNS anycompatible
    LANGUAGE sql AS $$ SELECT coalesce(value, fallback) $$;

CREATE TABLE LogHeaderTypes (LogHeaderTypeSys int PRIMARY KEY, LogHeaderTypeName text NOT NULL, IsEvtaRioServer boolean NOT NULL DEFAULT true);
CREATE TABLE LogStatusTypes (LogStatusTypeSys int PRIMARY KEY, LogStatusTypeName text NOT NULL);
CREATE TABLE LogLineTypes (LogLineTypeSys int PRIMARY KEY, LogLineTypeName text NOT NULL);

CREATE TABLE LogHeaders (
    LogHeaderSys serial PRIMARY KEY,
    LogHeaderName text,
    LogHeaderTypeSys int NOT NULL REFERENCES LogHeaderTypes,
    LogStatusTypeSys int NOT NULL REFERENCES LogStatusTypes,
    Runtime timestamp NOT NULL,
    Message text,
    Details text,
    DetailsSys int);

CREATE TABLE LogLines (
    LogLineSys serial PRIMARY KEY,
    LogHeaderSys int NOT NULL REFERENCES LogHeaders ON DELETE CASCADE,
    LogLineName text,
    LogLineTypeSys int NOT NULL REFERENCES LogLineTypes,
    LogStatusTypeSys int NOT NULL REFERENCES LogStatusTypes,
    Runtime timestamp NOT NULL,
    Message text,
    Details text,
    DetailsSys int);

CREATE TABLE ScheduleTypes (ScheduleTypeSys int PRIMARY KEY, ScheduleTypeName text NOT NULL);
CREATE TABLE RecurrentTypes (RecurrentTypeSys int PRIMARY KEY, RecurrentTypeName text NOT NULL);
CREATE TABLE DailyFrequencyTypes (DailyFrequencyTypeSys int PRIMARY KEY, DailyFrequencyTypeName text NOT NULL);
CREATE TABLE MonthlyFrequencyTypes (MonthlyFrequencyTypeSys int PRIMARY KEY, MonthlyFrequencyTypeName text NOT NULL);
CREATE TABLE WeekDays (WeekDaySys int PRIMARY KEY, WeekDayName text NOT NULL);
CREATE TABLE WeekOrders (WeekOrderSys int PRIMARY KEY, WeekOrderName text NOT NULL);
CREATE TABLE ScheduleActionTypes (ScheduleActionTypeSys int PRIMARY KEY, ScheduleActionTypeName text NOT NULL);

CREATE TABLE Schedules (
    ScheduleSys serial PRIMARY KEY,
    ScheduleName text NOT NULL,
    ScheduleTypeSys int NOT NULL REFERENCES ScheduleTypes,
    IsBuiltIn boolean NOT NULL DEFAULT false,
    RunOnceLaunchDateTime timestamp,
    RecurringTypeSys int REFERENCES RecurrentTypes,
    RecursEveryPeriod int NOT NULL DEFAULT 1,
    SelectedDayCode int,
    MonthlyFrequencyTypeSys int REFERENCES MonthlyFrequencyTypes,
    MonthlyDay int,
    MonthlyWeekOrderSys int REFERENCES WeekOrders,
    DailyFrequencyTypeSys int NOT NULL DEFAULT 1 REFERENCES DailyFrequencyTypes,
    DailyOccursOnceTime timestamp,
    DailyStartTime timestamp,
    DailyEndTime timestamp,
    DailyOccursEvery int,
    DurationStartDate timestamp NOT NULL DEFAULT localtimestamp(0),
    DurationEndDate timestamp,
    Description text,
    LastRuntime timestamp);

CREATE TABLE ScheduleActions (
    ScheduleActionSys serial PRIMARY KEY,
    ScheduleActionName text NOT NULL,
    ScheduleActionTypeSys int NOT NULL REFERENCES ScheduleActionTypes,
    Command text,
    Enabled boolean NOT NULL DEFAULT true,
    IsBuiltIn boolean NOT NULL DEFAULT false,
    ScheduleSys int REFERENCES Schedules ON DELETE SET NULL,
    DefaultTimeout int,
    LastRuntime timestamp);

CREATE TABLE ScheduleHistory (
    ScheduleHistorySys serial PRIMARY KEY,
    ScheduleSys int NOT NULL REFERENCES Schedules ON DELETE CASCADE,
    ScheduleActionSys int REFERENCES ScheduleActions ON DELETE CASCADE,
    StartTime timestamp,
    EndTime timestamp);

CREATE TABLE Anomalies (
    AnomalySys serial PRIMARY KEY,
    ErrorMessage text,
    ErrorNumber bigint,
    ProcedureName text,
    Application text,
    UserSys int,
    SQLString text,
    ComputerName text,
    DateInserted timestamp NOT NULL DEFAULT localtimestamp(3));

CREATE TABLE Sites (
    SiteSys int PRIMARY KEY,
    SiteName text,
    SiteShortName text,
    MaintenanceModeEnabled boolean NOT NULL DEFAULT false);
