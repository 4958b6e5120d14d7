-- A few rows for every table, used by the example and the tests.
INSERT INTO Courses.course (courseNo, title, description, credits, breadth, level, hasWeb, isActive)
VALUES (110, 'Introduction to Flight', 'How airplanes fly.', '4', 'A', 'LL', 1, 1),
       (220, 'Aircraft Structures', 'Loads, stress and strain.', '3', 'B', 'LL', 0, 1),
       (310, 'Propulsion', 'Jets and rockets.', '4', 'C', 'UL', 0, 0),
       (575, 'Aero System Design: Rotorcraft', 'A design lab.', '1.5', NULL, 'GR', NULL, 1),
       (575, 'Aero System Design: Avionics', 'A design lab.', '2', NULL, 'GR', NULL, 1);

INSERT INTO Courses.offered (descr, term, timetable, isActive)
VALUES ('Autumn', 4, 'A1', 1),
       ('Winter', 1, 'W1', 1),
       ('Spring', 2, 'S1', 1),
       ('Summer', 3, 'Su1', 0);

INSERT INTO Courses.course_offered (courseID, offeredID)
VALUES (1, 1), (1, 2), (2, 3), (2, 4), (4, 3), (5, 1);

INSERT INTO Courses.schedule (term, courseID)
VALUES ('25SP', 1), ('24AU', 2);

INSERT INTO Courses.sections (scheduleID, theTime, theDays, place, instructor)
VALUES (1, '9:30', 'MWF', 'AER 120', 'Ada Lovelace'),
       (1, '13:30', 'TTh', 'AER 120', 'Ada Lovelace'),
       (1, '10:30', 'F', 'AER 210', ' '),
       (1, '15:30', 'W', 'AER 214', 'Orville Wright'),
       (2, '11:30', 'MW', 'AER 120', 'Orville Wright');

INSERT INTO Courses.syllabus (courseID, instructor, term, filename)
VALUES (1, 'Ada Lovelace', '24AU', 'aa110-24au.pdf'),
       (1, 'Ada Lovelace', '25SP', 'aa110-25sp.pdf'),
       (2, 'Orville Wright', '25SP', 'aa220-25sp.pdf');

-- The directory: Ada is faculty, Orville staff, Bessie neither; Chuck is staff but in no
-- instructor group (9 or 21).
INSERT INTO Intranet.users (UID, sAMAccountName, displayName, givenName, sn, mail)
VALUES (101, 'alovelace', 'Ada Lovelace', 'Ada', 'Lovelace', 'alovelace@department.example'),
       (102, 'owright', 'Orville Wright', 'Orville', 'Wright', 'owright@department.example'),
       (103, 'bcoleman', 'Bessie Coleman', 'Bessie', 'Coleman', 'bcoleman@department.example'),
       (104, 'cyeager', 'Chuck Yeager', 'Chuck', 'Yeager', 'cyeager@department.example');

INSERT INTO Intranet.groupMembers (GID, UID)
VALUES (9, 101), (2, 101), (21, 102), (3, 102), (9, 103), (3, 104);

-- Work assignments: everyone above is assigned to course 1.
INSERT INTO WIP.courses (courseID, userID)
VALUES (1, 101), (1, 102), (1, 103), (1, 104);
