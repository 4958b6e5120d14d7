-- Stand-in for the other systems' tables that the library reads, which cannot be had here: the
-- directory (Intranet) and the work-assignment system (WIP). Run with src/Schema.sql.
CREATE SCHEMA Intranet
GO
CREATE SCHEMA WIP
GO

CREATE TABLE Intranet.users (
    UID int PRIMARY KEY,
    sAMAccountName varchar(50) NOT NULL,
    displayName varchar(100) NOT NULL,
    givenName varchar(50) NULL,
    sn varchar(50) NULL,
    mail varchar(100) NULL
);

CREATE TABLE Intranet.groupMembers (
    GID int NOT NULL,
    UID int NOT NULL,
    PRIMARY KEY (GID, UID)
);

CREATE TABLE WIP.courses (
    courseID int NOT NULL,
    userID int NOT NULL
);
