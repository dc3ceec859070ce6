-- DRADEREX server stand-in: schema and sample rows of the programs database, named
-- <ServerVersion>Pgms (V1Pgms). DraderexServer.exe creates the database and applies this file when the
-- database holds none of its tables. The tables and columns are those the client's SQL reads and writes: the
-- delivered documents (028 Files tab, start menu, retention rules, 007 fax) and the data dictionary of
-- the select wizard (022). Pervasive CHAR fields are varchar here: the client trims what it reads.

-- A delivered document (its bytes: the file of that name in the Deliveries folder) ... The job's date
-- and time are a date and a time, as the Files tab reads them (DeliveryGrid GetFileInfo, Properties).
CREATE TABLE DeliverHdr (
    FileName   varchar(60)  NOT NULL PRIMARY KEY,
    JobName    varchar(10)  NOT NULL DEFAULT '',
    FileBytes  bigint       NOT NULL DEFAULT 0,
    JobDesc    varchar(60)  NOT NULL DEFAULT '',
    RepTitle   varchar(100) NOT NULL DEFAULT '',
    UserName   varchar(8)   NOT NULL,
    MenuOpt    varchar(30)  NOT NULL DEFAULT '',
    JoblibDate date         NOT NULL,
    JoblibTime time         NOT NULL,
    JoblibName varchar(30)  NOT NULL DEFAULT '',
    Acnt       varchar(8)   NOT NULL
);

-- ... and each delivery of it: Type I inbox, E e-mail, F fax; ClientLoc is the Files page
-- (INBOX, DELETED, DELETEDDELETED or a page of the user's); Via the user it went to; SeqNo four
-- characters (0001), as PUTROWS carries it; DoneSw Y once the file was put into the inbox.
CREATE TABLE DeliverDtl (
    FileName       varchar(60)  NOT NULL,
    SeqNo          varchar(6)   NOT NULL,
    Type           char(1)      NOT NULL,
    ViewSw         char(1)      NOT NULL DEFAULT 'N',
    PrintSw        char(1)      NOT NULL DEFAULT 'N',
    PdfSw          char(1)      NOT NULL DEFAULT 'N',
    DoneSw         char(1)      NOT NULL DEFAULT 'N',
    DestName       varchar(100) NOT NULL DEFAULT '',
    ClientLoc      varchar(30)  NOT NULL DEFAULT 'INBOX',
    SentDate       date         NOT NULL,
    SentTime       time         NOT NULL,
    BodySw         char(1)      NOT NULL DEFAULT 'N',
    AttachFlag     char(1)      NOT NULL DEFAULT 'N',
    BodyFileName   varchar(60)  NOT NULL DEFAULT '',
    BodySeqNo      varchar(6)   NOT NULL DEFAULT '',
    AttachSeqNo    varchar(6)   NOT NULL DEFAULT '',
    CoverLetterCd  varchar(10)  NOT NULL DEFAULT '',
    ClientSentFlag char(1)      NOT NULL DEFAULT 'N',
    Via            varchar(8)   NOT NULL,
    Acnt           varchar(8)   NOT NULL,
    DeleteDate     date         NOT NULL DEFAULT '1800-01-01',
    PRIMARY KEY (FileName, SeqNo)
);

-- The select wizard's data dictionary: the data sets a job's SORT statements may select on ...
CREATE TABLE JobDictionary (
    JobName       varchar(10) NOT NULL,
    StatementType varchar(10) NOT NULL,
    RecordType    char(1)     NOT NULL,
    StatementNo   varchar(3)  NOT NULL,
    DataSetSeq    integer     NOT NULL,
    ViewFieldNo   integer     NOT NULL DEFAULT 0,
    DatasetId     varchar(10) NOT NULL
);

-- ... the fields of a data set (TblId names a CentralTables/BiTables table, LookupFlag a company table) ...
CREATE TABLE DataDictionary (
    DsetId      varchar(10) NOT NULL,
    FieldId     varchar(30) NOT NULL,
    TblId       varchar(10) NOT NULL DEFAULT '',
    LookupFlag  varchar(10) NOT NULL DEFAULT '',
    Description varchar(60) NOT NULL DEFAULT '',
    DataType    char(1)     NOT NULL,
    PRIMARY KEY (DsetId, FieldId)
);

-- ... and the data sets.
CREATE TABLE DataSets (
    DsetId      varchar(10) NOT NULL PRIMARY KEY,
    Description varchar(60) NOT NULL
);

-- Sample rows (company DEMO, user ADMIN of the sample users.txt).
INSERT INTO DeliverHdr VALUES
    ('SALES01.ARF', 'ARRPT', 4096, 'Sales by customer', 'SALES BY CUSTOMER', 'ADMIN', 'AR.SALES', '2026-01-05', '09:30:00', 'ARLIB', 'DEMO'),
    ('AGING.TXT', 'ARAGE', 1024, 'Aged trial balance', 'AGED TRIAL BALANCE', 'ADMIN', 'AR.AGING', '2026-01-06', '16:15:00', 'ARLIB', 'DEMO');

INSERT INTO DeliverDtl (FileName, SeqNo, Type, ViewSw, DoneSw, DestName, ClientLoc, SentDate, SentTime, Via, Acnt) VALUES
    ('SALES01.ARF', '0001', 'I', 'Y', 'Y', '', 'INBOX', '2026-01-05', '09:30:05', 'ADMIN', 'DEMO'),
    ('AGING.TXT', '0001', 'I', 'Y', 'Y', '', 'INBOX', '2026-01-06', '16:15:10', 'ADMIN', 'DEMO');

INSERT INTO DataSets VALUES
    ('CUST', 'Customer master');

INSERT INTO DataDictionary VALUES
    ('CUST', 'CUSTCD', '', 'CUST', 'Customer code', 'S'),
    ('CUST', 'STATE', 'ST', '', 'State', 'C'),
    ('CUST', 'TERR', 'TR', '', 'Territory', 'C');

INSERT INTO JobDictionary VALUES
    ('ARKPOST', 'SORT', 'D', '1', 1, 1, 'CUST');
