-- The sample screen's tables (ScreenModuleService, menu option SY.SAMPLE): customers and their orders.
-- Made in the company database the first time the screen reads it.
CREATE TABLE Customer (
    CustNo      varchar(4)    NOT NULL PRIMARY KEY,
    CustName    varchar(40)   NOT NULL,
    Since       date          NOT NULL,
    CreditLimit numeric(10,2) NOT NULL,
    Terms       varchar(3)    NOT NULL,
    CustType    varchar(10)   NOT NULL,
    Active      boolean       NOT NULL,
    SalesRep    varchar(3)    NOT NULL
);

CREATE TABLE CustOrder (
    OrderNo   varchar(8)    NOT NULL PRIMARY KEY,
    CustNo    varchar(4)    NOT NULL REFERENCES Customer,
    OrderDate date          NOT NULL,
    Amount    numeric(10,2) NOT NULL,
    Status    varchar(10)   NOT NULL
);

INSERT INTO Customer VALUES
    ('1001', 'Acme Supply', '2011-03-15', 25000.00, 'N30', 'Wholesale', true, 'R01'),
    ('1002', 'Bayside Foods', '2016-07-01', 5000.00, 'N10', 'Retail', true, 'R02'),
    ('1003', 'Cedar Hardware', '2009-11-20', 0.00, 'COD', 'Retail', false, 'R03');

INSERT INTO CustOrder VALUES
    ('SO01001', '1001', '2024-02-02', 137.01, 'Open'),
    ('SO01002', '1001', '2024-03-03', 174.02, 'Invoiced'),
    ('SO01003', '1001', '2024-04-04', 211.03, 'Paid'),
    ('SO01004', '1001', '2024-05-05', 248.04, 'Shipped'),
    ('SO01005', '1001', '2024-06-06', 285.05, 'Open'),
    ('SO01006', '1001', '2024-07-07', 322.06, 'Invoiced'),
    ('SO01007', '1001', '2024-08-08', 359.07, 'Paid'),
    ('SO01008', '1001', '2024-09-09', 396.08, 'Shipped'),
    ('SO01009', '1001', '2024-10-10', 433.09, 'Open'),
    ('SO01010', '1001', '2024-11-11', 470.10, 'Invoiced'),
    ('SO01011', '1001', '2024-12-12', 507.11, 'Paid'),
    ('SO01012', '1001', '2024-01-13', 544.12, 'Shipped'),
    ('SO01013', '1001', '2024-02-14', 581.13, 'Open'),
    ('SO01014', '1001', '2024-03-15', 618.14, 'Invoiced'),
    ('SO01015', '1001', '2024-04-16', 655.15, 'Paid'),
    ('SO01016', '1001', '2024-05-17', 692.16, 'Shipped'),
    ('SO01017', '1001', '2024-06-18', 729.17, 'Open'),
    ('SO01018', '1001', '2024-07-19', 766.18, 'Invoiced'),
    ('SO01019', '1001', '2024-08-20', 803.19, 'Paid'),
    ('SO01020', '1001', '2024-09-21', 840.20, 'Shipped'),
    ('SO01021', '1001', '2024-10-22', 877.21, 'Open'),
    ('SO01022', '1001', '2024-11-23', 914.22, 'Invoiced'),
    ('SO01023', '1001', '2024-12-24', 951.23, 'Paid'),
    ('SO01024', '1001', '2024-01-25', 988.24, 'Shipped'),
    ('SO01025', '1001', '2024-02-26', 1025.25, 'Open'),
    ('SO02001', '1002', '2024-05-03', 50.00, 'Open'),
    ('SO02002', '1002', '2024-05-06', 100.00, 'Open'),
    ('SO02003', '1002', '2024-05-09', 150.00, 'Open');
