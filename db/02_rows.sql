-- Lookup rows: their ids are the values of the code's enums.
INSERT INTO LogHeaderTypes VALUES
    (1, 'Chat', true), (2, 'Schedule', true), (3, 'EDI Site', false), (4, 'Security', true),
    (5, 'AD Synchronization', true), (6, 'Print', false), (7, 'Email', true), (8, 'TAPI', true),
    (9, 'Scheduled Import', false), (10, 'Real-Time Import', false), (11, 'EX Synchronization', true);
INSERT INTO LogStatusTypes VALUES (1, 'Successful'), (2, 'Warning'), (3, 'Failed'), (4, 'Pending'), (5, 'Canceled');
INSERT INTO LogLineTypes VALUES
    (1, 'None'), (2, 'Not Processed'), (3, 'Added'), (4, 'Added By AD'), (5, 'Disabled'), (6, 'Skipped'),
    (7, 'Match'), (8, 'Modified'), (9, 'Set As Deleted'), (10, 'Exchange User'), (11, 'Report'), (12, 'Warning'),
    (13, 'User Logged In'), (14, 'User Logged Off'), (15, 'Program Error'), (16, 'Enter Program'),
    (17, 'Exit Program'), (18, 'Windows Service');

INSERT INTO ScheduleTypes VALUES (1, 'Start automatically when the service starts'), (2, 'One time'), (3, 'Recurring');
INSERT INTO RecurrentTypes VALUES (1, 'Daily'), (2, 'Weekly'), (3, 'Monthly');
INSERT INTO DailyFrequencyTypes VALUES (1, 'Occurs once'), (2, 'Occurs every');
INSERT INTO MonthlyFrequencyTypes VALUES (1, 'Day'), (2, 'Week day');
INSERT INTO WeekDays VALUES
    (1, 'Sunday'), (2, 'Monday'), (3, 'Tuesday'), (4, 'Wednesday'), (5, 'Thursday'), (6, 'Friday'),
    (7, 'Saturday'), (8, 'Day'), (9, 'Weekday'), (10, 'Weekend day');
INSERT INTO WeekOrders VALUES (1, 'First'), (2, 'Second'), (3, 'Third'), (4, 'Fourth'), (5, 'Last');
INSERT INTO ScheduleActionTypes VALUES
    (1, 'AD Synchronization'), (2, 'Dispatch Queue'), (3, 'SQL Task'), (4, 'Batch Command'), (5, 'Exchange Synchronization');

INSERT INTO Sites (SiteSys, SiteName, SiteShortName) VALUES (100000, NULL, 'Main');

-- Built-in schedules and actions.
INSERT INTO Schedules (ScheduleSys, ScheduleName, ScheduleTypeSys, IsBuiltIn, RecurringTypeSys, RecursEveryPeriod,
                       DailyFrequencyTypeSys, DailyStartTime, DailyEndTime, DailyOccursEvery, DurationStartDate, Description)
VALUES (1, 'Every Minute', 3, true, 1, 1, 2, '2000-01-01 00:00:00', '2000-01-01 23:59:59', 1, '2000-01-01',
        'Occurs every day every 1 minute(s) between 00:00:00 and 23:59:59.'),
       (2, 'Daily At Midnight', 3, true, 1, 1, 1, NULL, NULL, NULL, '2000-01-01', 'Occurs every day at 00:00:00.');
UPDATE Schedules SET DailyOccursOnceTime = '2000-01-01 00:00:00' WHERE ScheduleSys = 2;
SELECT setval(pg_get_serial_sequence('schedules', 'schedulesys'), 100);

INSERT INTO ScheduleActions (ScheduleActionSys, ScheduleActionName, ScheduleActionTypeSys, Command, Enabled, IsBuiltIn, ScheduleSys) VALUES
    (1, 'Exchange Synchronization', 5, NULL, true, true, 1),
    (2, 'Check Queue', 2, NULL, true, true, 1),
    (3, 'Backup Database', 3, E'DECLARE @BackupLocation nvarchar(255)\nSET @BackupLocation = ''''\nExec BackupDatabase @BackupLocation', false, true, 2);
SELECT setval(pg_get_serial_sequence('scheduleactions', 'scheduleactionsys'), 100);
