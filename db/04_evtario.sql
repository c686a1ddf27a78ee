-- The EvtaRio tables: organizations, their contacts and users, statuses and future statuses,
-- the Exchange and AD templates, and fingerprints; with the procedures the service, the sync
-- jobs and the web service call.

CREATE TABLE Organizations (
    OrganizationSys serial PRIMARY KEY,
    OrganizationName text NOT NULL,
    OrganizationKey text NOT NULL,
    PrimaryOrganizationSys int,
    ChatServer text,
    ChatServerPort int,
    EnableTAPIFromServer boolean NOT NULL DEFAULT false,
    UpdateTAPIFromServer boolean NOT NULL DEFAULT false);

CREATE TABLE Statuses (
    StatusSys serial PRIMARY KEY,
    OrganizationSys int NOT NULL REFERENCES Organizations,
    Status text NOT NULL,
    CurrentValue int NOT NULL DEFAULT 1);

CREATE TABLE Contacts (
    ContactSys serial PRIMARY KEY,
    OrganizationSys int NOT NULL REFERENCES Organizations,
    FirstName text,
    LastName text,
    EmailAddress text,
    Ext text,
    StatusSys int REFERENCES Statuses,
    StatusComment text,
    ReturningDate timestamp,
    ReturningTime text,
    StatusUpdatedByUserSys int,
    ChatStatus boolean NOT NULL DEFAULT false,
    TAPIActive boolean NOT NULL DEFAULT false,
    TAPIChangeType text,
    TAPIIsCaller boolean,
    TAPIRemotePartyName text,
    GroupSysList text);

CREATE TABLE Users (
    UserSys serial PRIMARY KEY,
    ContactSys int NOT NULL REFERENCES Contacts,
    UserName text NOT NULL,
    Password text,
    CurrentValue int NOT NULL DEFAULT 1,
    IsAddedByAD int NOT NULL DEFAULT 0);

CREATE TABLE OrganizationGroups (
    GroupSys serial PRIMARY KEY,
    OrganizationSys int NOT NULL REFERENCES Organizations,
    Name text NOT NULL);

CREATE TABLE FutureStatuses (
    FutureStatusSys serial PRIMARY KEY,
    ContactSys int NOT NULL REFERENCES Contacts,
    StatusSys int,
    StartDate timestamp,
    DateReturning timestamp,
    ReturningTime text,
    Comment text,
    UserSys int,
    AccountSys int,
    CompanyCalendar boolean NOT NULL DEFAULT false,
    AutoReturnStatus boolean NOT NULL DEFAULT false,
    ReturnStatusSys int,
    OutlookEntryID text,
    DateAdded timestamp NOT NULL DEFAULT localtimestamp(0),
    DateUpdated timestamp NOT NULL DEFAULT localtimestamp(0));

CREATE TABLE EXTemplates (
    OrganizationSys int PRIMARY KEY REFERENCES Organizations,
    AutoFreeSync boolean NOT NULL DEFAULT false, AutoFreeReturn boolean NOT NULL DEFAULT false,
    AutoFreeSyncStatus int NOT NULL DEFAULT -1, AutoFreeReturnStatus int NOT NULL DEFAULT -1,
    AutoTentativeSync boolean NOT NULL DEFAULT false, AutoTentativeReturn boolean NOT NULL DEFAULT false,
    AutoTentativeSyncStatus int NOT NULL DEFAULT -1, AutoTentativeReturnStatus int NOT NULL DEFAULT -1,
    AutoBusySync boolean NOT NULL DEFAULT false, AutoBusyReturn boolean NOT NULL DEFAULT false,
    AutoBusySyncStatus int NOT NULL DEFAULT -1, AutoBusyReturnStatus int NOT NULL DEFAULT -1,
    AutoOutOfOfficeSync boolean NOT NULL DEFAULT false, AutoOutOfOfficeReturn boolean NOT NULL DEFAULT false,
    AutoOutOfOfficeSyncStatus int NOT NULL DEFAULT -1, AutoOutOfOfficeReturnStatus int NOT NULL DEFAULT -1,
    NumberOfDays int NOT NULL DEFAULT 7,
    ShowLocationWithStatus boolean NOT NULL DEFAULT false,
    SetCommentForPrivateEvents boolean NOT NULL DEFAULT false,
    SetCommentForPersonalEvents boolean NOT NULL DEFAULT false,
    SetCommentForConfidentialEvents boolean NOT NULL DEFAULT false,
    SyncAll boolean NOT NULL DEFAULT true,
    ContactSysList text NOT NULL DEFAULT '');

CREATE TABLE ADTemplateHeaders (
    OrganizationSys int PRIMARY KEY REFERENCES Organizations,
    Intranet smallint NOT NULL DEFAULT 1,
    Filter text NOT NULL DEFAULT '(&(objectClass=user)(objectClass=person))',
    TemplateDate timestamp NOT NULL DEFAULT localtimestamp(0),
    LicenseKey text,
    ScheduleSys int REFERENCES Schedules ON DELETE SET NULL);

CREATE TABLE ADTemplateLines (
    ADTemplateLineSys serial PRIMARY KEY,
    OrganizationSys int NOT NULL REFERENCES ADTemplateHeaders ON DELETE CASCADE,
    ADItemTypeSys int NOT NULL,
    ADItemPath text NOT NULL);

CREATE TABLE UserFingerprints (
    UserSys int NOT NULL,
    OrganizationSys int NOT NULL,
    Template1 bytea, Template2 bytea, Template3 bytea,
    Image1 bytea, Image2 bytea, Image3 bytea,
    PRIMARY KEY (UserSys, OrganizationSys));

CREATE FUNCTION eb_GetOrganizationsChatServerAndPortNumber()
RETURNS TABLE ("OrganizationSys" int, "ChatServer" text, "ChatServerPort" int) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT o.OrganizationSys, o.ChatServer, coalesce(o.ChatServerPort, 0) FROM Organizations o ORDER BY 1;
END $$;

CREATE FUNCTION eb_UpdateOrganizationsChatServerAndPortNumber(ChatServer text, ChatServerPort int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Organizations o SET ChatServer = $1, ChatServerPort = $2;
END $$;

CREATE FUNCTION eb_UpdateOrganizationsTAPIServerSettings(EnableTAPIFromServer int, UpdateTAPIFromServer int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Organizations o SET EnableTAPIFromServer = $1 <> 0, UpdateTAPIFromServer = $2 <> 0;
END $$;

-- Sets one contact's chat presence, or, without arguments, every contact offline.
CREATE FUNCTION UpdateChatStatus(ContactSys int DEFAULT NULL, ChatStatus int DEFAULT 0) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Contacts c SET ChatStatus = coalesce($2, 0) <> 0 WHERE $1 IS NULL OR c.ContactSys = $1;
END $$;

-- Records a call on the contact whose extension it is.
CREATE FUNCTION eb_SetStatusForTAPI(Extension text, ChangeType text DEFAULT NULL, IsActive int DEFAULT 0, IsCaller int DEFAULT 0,
                                    RemotePartyName text DEFAULT NULL) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Contacts c SET TAPIActive = coalesce($3, 0) <> 0, TAPIChangeType = $2, TAPIIsCaller = coalesce($4, 0) <> 0,
        TAPIRemotePartyName = $5 WHERE c.Ext = $1;
END $$;

CREATE FUNCTION eb_GetOrganizationUsers(OrganizationSys int, ForExchange int DEFAULT 0)
RETURNS TABLE ("ContactSys" int, "UserSys" int, "UserName" text, "Email" text, "FirstName" text, "LastName" text, "GroupSysList" text)
LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT c.ContactSys, u.UserSys, u.UserName, c.EmailAddress, c.FirstName, c.LastName, c.GroupSysList
        FROM Users u JOIN Contacts c ON c.ContactSys = u.ContactSys
        WHERE c.OrganizationSys = $1 AND u.CurrentValue = 1 ORDER BY c.LastName, c.FirstName;
END $$;

CREATE FUNCTION eb_GetOrganizationGroups(OrganizationSys int DEFAULT NULL)
RETURNS TABLE ("GroupSys" int, "Name" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT g.GroupSys, g.Name FROM OrganizationGroups g WHERE $1 IS NULL OR g.OrganizationSys = $1 ORDER BY g.Name;
END $$;

-- Every organization with its Exchange template; HasTemplate tells whether it has one.
CREATE FUNCTION eb_GetEXTemplateHeader(AllOrganizations int DEFAULT 1)
RETURNS TABLE ("OrganizationSys" int, "OrganizationName" text, "HasTemplate" boolean, "ContactSysList" text,
               "AutoFreeSync" boolean, "AutoFreeReturn" boolean, "AutoFreeSyncStatus" int, "AutoFreeReturnStatus" int,
               "AutoTentativeSync" boolean, "AutoTentativeReturn" boolean, "AutoTentativeSyncStatus" int, "AutoTentativeReturnStatus" int,
               "AutoBusySync" boolean, "AutoBusyReturn" boolean, "AutoBusySyncStatus" int, "AutoBusyReturnStatus" int,
               "AutoOutOfOfficeSync" boolean, "AutoOutOfOfficeReturn" boolean, "AutoOutOfOfficeSyncStatus" int, "AutoOutOfOfficeReturnStatus" int,
               "NumberOfDays" int, "ShowLocationWithStatus" boolean, "SetCommentForPrivateEvents" boolean,
               "SetCommentForPersonalEvents" boolean, "SetCommentForConfidentialEvents" boolean, "SyncAll" boolean)
LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT o.OrganizationSys, o.OrganizationName, t.OrganizationSys IS NOT NULL, coalesce(t.ContactSysList, ''),
        coalesce(t.AutoFreeSync, false), coalesce(t.AutoFreeReturn, false), coalesce(t.AutoFreeSyncStatus, -1), coalesce(t.AutoFreeReturnStatus, -1),
        coalesce(t.AutoTentativeSync, false), coalesce(t.AutoTentativeReturn, false), coalesce(t.AutoTentativeSyncStatus, -1), coalesce(t.AutoTentativeReturnStatus, -1),
        coalesce(t.AutoBusySync, false), coalesce(t.AutoBusyReturn, false), coalesce(t.AutoBusySyncStatus, -1), coalesce(t.AutoBusyReturnStatus, -1),
        coalesce(t.AutoOutOfOfficeSync, false), coalesce(t.AutoOutOfOfficeReturn, false), coalesce(t.AutoOutOfOfficeSyncStatus, -1), coalesce(t.AutoOutOfOfficeReturnStatus, -1),
        coalesce(t.NumberOfDays, 7), coalesce(t.ShowLocationWithStatus, false), coalesce(t.SetCommentForPrivateEvents, false),
        coalesce(t.SetCommentForPersonalEvents, false), coalesce(t.SetCommentForConfidentialEvents, false), coalesce(t.SyncAll, true)
        FROM Organizations o LEFT JOIN EXTemplates t ON t.OrganizationSys = o.OrganizationSys
        WHERE coalesce($1, 1) <> 0 OR t.OrganizationSys IS NOT NULL ORDER BY o.OrganizationSys;
END $$;

CREATE FUNCTION eb_GetFutureStatuses(ContactSys int, StartDate timestamp DEFAULT NULL, EndDate timestamp DEFAULT NULL)
RETURNS TABLE ("FutureStatusSys" int, "ContactSys" int, "StatusSys" int, "StartDate" timestamp, "DateReturning" timestamp,
               "Comment" text, "UserSys" int, "CompanyCalendar" boolean, "AutoReturnStatus" boolean, "ReturnStatusSys" int,
               "OutlookEntryID" text, "DateAdded" timestamp, "DateUpdated" timestamp) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT f.FutureStatusSys, f.ContactSys, f.StatusSys, f.StartDate, f.DateReturning, f.Comment, f.UserSys,
                        f.CompanyCalendar, f.AutoReturnStatus, f.ReturnStatusSys, f.OutlookEntryID, f.DateAdded, f.DateUpdated
        FROM FutureStatuses f
        WHERE f.ContactSys = $1 AND ($2 IS NULL OR f.DateReturning >= $2) AND ($3 IS NULL OR f.StartDate <= $3)
        ORDER BY f.FutureStatusSys;
END $$;

-- Inserts a future status, or updates the one that FutureStatusSys names.
CREATE FUNCTION eb_SetFutureStatus(ContactSys int, StatusSys int DEFAULT NULL, FutureStatusSys int DEFAULT NULL, StartDate timestamp DEFAULT NULL,
        ReturningDate timestamp DEFAULT NULL, ReturningTime text DEFAULT NULL, Comment text DEFAULT NULL, UserSys int DEFAULT NULL,
        AccountSys int DEFAULT 0, CompanyCalendar int DEFAULT 0, AutoReturnStatus int DEFAULT 0, ReturnStatusSys int DEFAULT NULL,
        SessionSys int DEFAULT NULL, OutlookEntryID text DEFAULT NULL)
RETURNS TABLE ("FutureStatusSys" int) LANGUAGE plpgsql AS $$
DECLARE id int := $3;
BEGIN
    IF id IS NULL OR NOT EXISTS (SELECT 1 FROM FutureStatuses f WHERE f.FutureStatusSys = id) THEN
        INSERT INTO FutureStatuses (ContactSys) VALUES ($1) RETURNING FutureStatuses.FutureStatusSys INTO id;
    ELSE
        UPDATE FutureStatuses f SET DateUpdated = localtimestamp(0) WHERE f.FutureStatusSys = id;
    END IF;
    UPDATE FutureStatuses f SET ContactSys = $1, StatusSys = $2, StartDate = $4, DateReturning = $5, ReturningTime = $6, Comment = $7,
        UserSys = $8, AccountSys = $9, CompanyCalendar = coalesce($10, 0) <> 0, AutoReturnStatus = coalesce($11, 0) <> 0,
        ReturnStatusSys = $12, OutlookEntryID = $14 WHERE f.FutureStatusSys = id;
    RETURN QUERY SELECT id;
END $$;

CREATE FUNCTION eb_FutureStatusRemove(FutureStatusSys int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM FutureStatuses f WHERE f.FutureStatusSys = $1;
END $$;

CREATE FUNCTION eb_GetADTemplateHeader(OrganizationSys int DEFAULT NULL)
RETURNS TABLE ("OrganizationSys" int, "PrimaryOrganizationSys" int, "OrgName" text, "Intranet" smallint, "Filter" text,
               "TemplateDate" timestamp, "LicenseKey" text, "ScheduleSys" int) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT h.OrganizationSys, coalesce(o.PrimaryOrganizationSys, o.OrganizationSys), o.OrganizationName, h.Intranet,
                        h.Filter, h.TemplateDate, h.LicenseKey, h.ScheduleSys
        FROM ADTemplateHeaders h JOIN Organizations o ON o.OrganizationSys = h.OrganizationSys
        WHERE $1 IS NULL OR h.OrganizationSys = $1 ORDER BY 1;
END $$;

CREATE FUNCTION eb_GetADTemplateLine(OrganizationSys int, ADItemTypeSys int DEFAULT NULL, ADItemPath text DEFAULT NULL)
RETURNS TABLE ("ADItemTypeSys" int, "ADItemPath" text) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT l.ADItemTypeSys, l.ADItemPath FROM ADTemplateLines l
        WHERE l.OrganizationSys = $1 AND ($2 IS NULL OR l.ADItemTypeSys = $2) AND ($3 IS NULL OR l.ADItemPath = $3)
        ORDER BY l.ADTemplateLineSys;
END $$;

CREATE FUNCTION eb_InsertUpdateADTemplateHeader(OrganizationSys int, Filter text DEFAULT NULL, TemplateDate timestamp DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO ADTemplateHeaders (OrganizationSys) VALUES ($1) ON CONFLICT DO NOTHING;
    UPDATE ADTemplateHeaders h SET Filter = coalesce($2, h.Filter), TemplateDate = coalesce($3, h.TemplateDate) WHERE h.OrganizationSys = $1;
END $$;

CREATE FUNCTION eb_InsertUpdateADTemplateLine(OrganizationSys int, ADItemTypeSys int, ADItemPath text) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO ADTemplateLines (OrganizationSys, ADItemTypeSys, ADItemPath) VALUES ($1, $2, $3);
END $$;

-- Web service procedures.
CREATE FUNCTION eb_AuthenticateOrganization(OrganizationSys bigint, OrganizationKey text)
RETURNS TABLE ("OrganizationValidated" int) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT CASE WHEN EXISTS (SELECT 1 FROM Organizations o WHERE o.OrganizationSys = $1 AND o.OrganizationKey = $2) THEN 1 ELSE 0 END;
END $$;

CREATE FUNCTION eb_GetUserStatuses(OrganizationSys bigint DEFAULT NULL, ContactSys bigint DEFAULT NULL)
RETURNS TABLE ("ContactSys" int, "FirstName" text, "LastName" text, "StatusSys" int, "Status" text, "Comment" text,
               "ReturningDate" timestamp, "ReturningTime" text, "ChatStatus" boolean) LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT c.ContactSys, c.FirstName, c.LastName, c.StatusSys, s.Status, c.StatusComment, c.ReturningDate, c.ReturningTime, c.ChatStatus
        FROM Contacts c LEFT JOIN Statuses s ON s.StatusSys = c.StatusSys
        WHERE ($1 IS NULL OR c.OrganizationSys = $1) AND ($2 IS NULL OR c.ContactSys = $2) ORDER BY c.LastName, c.FirstName;
END $$;

CREATE FUNCTION eb_GetUserList(OrganizationSys bigint)
RETURNS TABLE ("UserSys" int, "ContactSys" int, "UserName" text, "FirstName" text, "LastName" text, "EmailAddress" text)
LANGUAGE plpgsql AS $$
BEGIN
    RETURN QUERY SELECT u.UserSys, c.ContactSys, u.UserName, c.FirstName, c.LastName, c.EmailAddress
        FROM Users u JOIN Contacts c ON c.ContactSys = u.ContactSys
        WHERE c.OrganizationSys = $1 AND u.CurrentValue = 1 ORDER BY c.LastName, c.FirstName;
END $$;

-- Sets a contact's status, with its return date and time and a comment.
-- ReturningDate comes as text: an empty one is 1900-01-01, as SQL Server reads '' for a datetime.
CREATE FUNCTION eb_SetStatus(ContactSys bigint, StatusSys bigint, ReturningDate text, ReturningTime text, Comment text, UpdatedByUserSys bigint)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE Contacts c SET StatusSys = $2, ReturningDate = CASE WHEN trim($3) = '' THEN timestamp '1900-01-01' ELSE $3::timestamp END,
        ReturningTime = $4, StatusComment = $5, StatusUpdatedByUserSys = $6
        WHERE c.ContactSys = $1;
END $$;

CREATE FUNCTION eb_InsertUpdateUserFingerprints(UserSys int, OrganizationSys int, Template1 bytea DEFAULT NULL, Template2 bytea DEFAULT NULL,
        Template3 bytea DEFAULT NULL, Image1 bytea DEFAULT NULL, Image2 bytea DEFAULT NULL, Image3 bytea DEFAULT NULL)
RETURNS TABLE ("UserSys" int) LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO UserFingerprints AS f VALUES ($1, $2, $3, $4, $5, $6, $7, $8)
        ON CONFLICT (UserSys, OrganizationSys) DO UPDATE SET Template1 = $3, Template2 = $4, Template3 = $5, Image1 = $6, Image2 = $7, Image3 = $8;
    RETURN QUERY SELECT $1;
END $$;

CREATE FUNCTION eb_DeleteUserFingerprints(UserSys int, OrganizationSys int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM UserFingerprints f WHERE f.UserSys = $1 AND f.OrganizationSys = $2;
END $$;
