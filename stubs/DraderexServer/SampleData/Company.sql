-- DRADEREX server stand-in: schema and sample rows of a company database, named
-- <ServerVersion><Company> (V1DEMO for company DEMO). DraderexServer.exe creates the database and applies
-- this file when the database holds none of its tables. The tables and columns are those the client's SQL reads
-- and writes (007 UserSettingsSavedInDatabaseOnServer and modGridSettingsManager, 028 favorites, files
-- pages, user toolbar, history, 022 select wizard and lookups). Pervasive CHAR fields are varchar here:
-- the client trims what it reads.

-- User settings, one row a setting, read and inserted by position: user, setting, value.
CREATE TABLE MuClientSysSettings (
    UserName     varchar(8)  NOT NULL,
    SettingName  varchar(40) NOT NULL,
    SettingValue varchar(60) NOT NULL DEFAULT '',
    PRIMARY KEY (UserName, SettingName)
);

-- Grid layouts: one row a layout (an empty Description is the grid's default layout) ...
CREATE TABLE MuClientGridSettings (
    RecId               varchar(36) NOT NULL PRIMARY KEY,
    UserID              varchar(8)  NOT NULL,
    Description         varchar(60) NOT NULL DEFAULT '',
    MenuOption          varchar(30) NOT NULL,
    Screen              varchar(30) NOT NULL,
    GridNumber          integer     NOT NULL,
    FontSize            real        NOT NULL,
    FrozenCols          integer     NOT NULL DEFAULT 0,
    AutoAdjustGrid      char(1)     NOT NULL DEFAULT 'Y',
    AllowTextToTruncate char(1)     NOT NULL DEFAULT 'Y'
);
CREATE INDEX MuClientGridSettings_Key ON MuClientGridSettings (UserID, MenuOption, Screen, GridNumber);

-- ... and its columns.
CREATE TABLE MuClientGridColumns (
    RecId              varchar(36) NOT NULL,
    ColumnName         varchar(40) NOT NULL,
    UserColumnPosition integer     NOT NULL,
    Width              integer     NOT NULL
);
CREATE INDEX MuClientGridColumns_RecId ON MuClientGridColumns (RecId);

-- The user-defined toolbar: ButtonTag is the menu option, ButtonIdx the order.
CREATE TABLE MuClientUDFToolbarID (
    ButtonText        varchar(60)  NOT NULL,
    ButtonTag         varchar(30)  NOT NULL,
    ButtonToolTipText varchar(100) NOT NULL DEFAULT '',
    ButtonImageName   varchar(60)  NOT NULL DEFAULT '',
    UserName          varchar(8)   NOT NULL,
    ButtonIdx         integer      NOT NULL
);

-- Pages of the Favorites (TabPageIndex 1) and Files (TabPageIndex 2) tabs ...
CREATE TABLE MuClientOutPages (
    OutPageIndex integer     NOT NULL,
    OutPageText  varchar(60) NOT NULL,
    TabPageIndex integer     NOT NULL,
    UserName     varchar(8)  NOT NULL,
    OutPageID    varchar(36) NOT NULL
);

-- ... and the menu options on a favorites page.
CREATE TABLE MuClientOutPageCmnds (
    CommandText     varchar(60)  NOT NULL,
    OutPageIndex    integer      NOT NULL,
    MenuOption      varchar(30)  NOT NULL,
    ModDescription  varchar(100) NOT NULL DEFAULT '',
    MenuOptionIndex integer      NOT NULL,
    TabPageIndex    integer      NOT NULL,
    OutPageId       varchar(36)  NOT NULL
);

-- Menu options run, inserted by position: user, option, description, when.
CREATE TABLE MuClientHistory (
    UserName    varchar(8)   NOT NULL,
    MenuOption  varchar(30)  NOT NULL,
    Description varchar(100) NOT NULL DEFAULT '',
    DateTimeRun timestamp    NOT NULL,
    PRIMARY KEY (UserName, MenuOption, DateTimeRun)
);

-- Lookup tables. TblId 'AAA' lists the tables: TblArg is the table's id, TblData its title in 30
-- characters, then two digits of value length and two digits of description length.
CREATE TABLE CentralTables (
    TblId   varchar(10) NOT NULL,
    TblArg  varchar(20) NOT NULL,
    TblData varchar(80) NOT NULL,
    PRIMARY KEY (TblId, TblArg)
);

-- The same for the modules whose name starts with BI; TbTableId 'AAA' lists the tables.
CREATE TABLE BiTables (
    TbTableId varchar(10) NOT NULL,
    TbCd      varchar(20) NOT NULL,
    TbDesc    varchar(80) NOT NULL,
    PRIMARY KEY (TbTableId, TbCd)
);

-- The company tables the select wizard looks up directly (LookupFlag CUST and PART): code, then name.
CREATE TABLE ctCustomer (
    CustomerCd varchar(10) NOT NULL PRIMARY KEY,
    Customer   varchar(40) NOT NULL
);

CREATE TABLE ctPart (
    PartCd varchar(15) NOT NULL PRIMARY KEY,
    Part   varchar(40) NOT NULL
);

-- Sample rows (users ADMIN and CLERK of the sample users.txt).
INSERT INTO CentralTables VALUES
    ('AAA', 'ST', 'STATE CODES                   0220'),
    ('AAA', 'TR', 'TERRITORIES                   0225'),
    ('ST', 'CA', 'California'),
    ('ST', 'NY', 'New York'),
    ('ST', 'TX', 'Texas'),
    ('TR', '01', 'Northern territory'),
    ('TR', '02', 'Southern territory');

INSERT INTO BiTables VALUES
    ('AAA', 'PT', 'PAYMENT TERMS                 0320'),
    ('PT', 'N10', 'Net 10 days'),
    ('PT', 'N30', 'Net 30 days'),
    ('PT', 'COD', 'Cash on delivery');

INSERT INTO ctCustomer VALUES
    ('1001', 'Acme Supply'),
    ('1002', 'Bayside Foods'),
    ('1003', 'Cedar Hardware');

INSERT INTO ctPart VALUES
    ('P-100', 'Widget, small'),
    ('P-200', 'Widget, large'),
    ('P-300', 'Bracket');

INSERT INTO MuClientSysSettings VALUES
    ('ADMIN', 'MenuTabWidth', '260'),
    ('ADMIN', 'RetentionDaysInbox', '30');

INSERT INTO MuClientUDFToolbarID VALUES
    ('Customers', 'AR.CUSTMNT', 'Customer Maintenance', '', 'ADMIN', 0);

INSERT INTO MuClientOutPages VALUES
    (0, 'My Favorites', 1, 'ADMIN', 'b1f4c1e2-0d6a-4c55-9a41-6e2f0a0c0001');

INSERT INTO MuClientOutPageCmnds VALUES
    ('Invoice Entry', 0, 'AR.INVENT', 'Invoice Entry', 1, 1, 'b1f4c1e2-0d6a-4c55-9a41-6e2f0a0c0001');

INSERT INTO MuClientHistory VALUES
    ('ADMIN', 'AR.CUSTMNT', 'Customer Maintenance', '2026-01-05 09:30:00');
