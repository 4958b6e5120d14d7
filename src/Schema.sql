-- The library's own tables (the Courses schema), in T-SQL.
CREATE SCHEMA Courses
GO

CREATE TABLE Courses.course (
    courseID int IDENTITY(1,1) PRIMARY KEY,
    courseNo smallint NOT NULL,
    title varchar(150) NULL,
    description varchar(8000) NULL,
    crosslist varchar(50) NULL,
    credits varchar(5) NULL,
    prereq varchar(255) NULL,
    breadth varchar(10) NULL,
    level char(2) NULL,
    hasWeb bit NULL,
    isActive bit NOT NULL,
    courseMaterials varchar(255) NULL,
    tmAdd datetime NOT NULL DEFAULT SYSDATETIME(),
    tmUpdate datetime NOT NULL DEFAULT SYSDATETIME()
);

CREATE TABLE Courses.offered (
    offeredID smallint IDENTITY(1,1) PRIMARY KEY,
    descr varchar(50) NOT NULL,
    term tinyint NOT NULL,
    timetable varchar(10) NOT NULL,
    isActive bit NOT NULL
);

CREATE TABLE Courses.course_offered (
    courseID int NOT NULL,
    offeredID smallint NOT NULL,
    PRIMARY KEY (courseID, offeredID)
);

CREATE TABLE Courses.schedule (
    scheduleID int IDENTITY(1,1) PRIMARY KEY,
    term char(4) NOT NULL,
    courseID int NOT NULL
);

CREATE TABLE Courses.sections (
    sectionsID int IDENTITY(1,1) PRIMARY KEY,
    scheduleID int NOT NULL,
    theTime varchar(50) NULL,
    theDays varchar(10) NULL,
    place varchar(50) NULL,
    instructor varchar(100) NULL
);

CREATE TABLE Courses.syllabus (
    syllabusID int IDENTITY(1,1) PRIMARY KEY,
    courseID int NOT NULL,
    instructor varchar(100) NULL,
    term char(4) NOT NULL,
    filename varchar(255) NULL
);
