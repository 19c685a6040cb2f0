-- Schema of empty.mdb, the template the program copies to make a new database (catalog.mdb).
-- On Mono the file is an SQLite database used through the OLE DB/Jet stand-in (stubs/OleDb);
-- the build makes it with: sqlite3 empty.mdb < empty.sql
-- Types: Jet AutoNumber -> INTEGER PRIMARY KEY AUTOINCREMENT, Long Integer -> INT (read as
-- Int32), Byte -> TINYINT (read as Byte), Date/Time -> DATETIME (stored as 'yyyy-MM-dd HH:mm:ss',
-- read as DateTime), Text(n) -> VARCHAR(n) COLLATE NOCASE (Jet compares text ignoring case).
-- Column order matters: the patient grid addresses columns 1 to 10 by position.

CREATE TABLE tblPatient (
    InternalID  INTEGER PRIMARY KEY AUTOINCREMENT,
    LastName    VARCHAR(30)  COLLATE NOCASE,
    FirstName   VARCHAR(30)  COLLATE NOCASE,
    DateOfBirth DATETIME,
    ExternalID  VARCHAR(100) COLLATE NOCASE,
    Sex         TINYINT,
    Comment1    VARCHAR(50)  COLLATE NOCASE,
    Comment2    VARCHAR(50)  COLLATE NOCASE,
    Comment3    VARCHAR(50)  COLLATE NOCASE,
    Comment4    VARCHAR(50)  COLLATE NOCASE,
    Comment5    VARCHAR(50)  COLLATE NOCASE,
    FileName    VARCHAR(50)  COLLATE NOCASE
);

CREATE TABLE tblExamination (
    ExamID       INTEGER PRIMARY KEY AUTOINCREMENT,
    InternalID   INT,
    ExamIndex    INT,
    DateOfExam   DATETIME,
    DeviceNumber TINYINT,
    Eye          TINYINT,
    ExamTyp      VARCHAR(50)  COLLATE NOCASE,
    Comment      VARCHAR(100) COLLATE NOCASE,
    Result       VARCHAR(100) COLLATE NOCASE,
    Correction   VARCHAR(50)  COLLATE NOCASE,
    BitmapFile   VARCHAR(12)  COLLATE NOCASE
);

CREATE INDEX idxPatientFileName ON tblPatient (FileName);
CREATE INDEX idxPatientLastName ON tblPatient (LastName);
CREATE INDEX idxExaminationInternalID ON tblExamination (InternalID);

-- Jet's relation tblPatient-tblExamination with cascading delete: a patient's examinations go with it.
CREATE TRIGGER trgPatientDeleteExaminations AFTER DELETE ON tblPatient
BEGIN
    DELETE FROM tblExamination WHERE InternalID = OLD.InternalID;
END;
