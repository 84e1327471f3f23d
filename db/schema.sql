-- Schema and code rows of the payment-batch module, for the PostgreSQL database behind the SQL Server stand-in.
-- Unquoted names: PostgreSQL keeps them in lower case, and the callers' names match them whatever their case.

CREATE TABLE actPayeeMain (
    aceYear int NOT NULL, aceNo int NOT NULL, aceWordNum varchar, aceDataCnt int, aceMoney numeric(14,0),
    aceKind varchar, aceSDate varchar, aceEDate varchar, aceMemo varchar, aceTransferFlag varchar,
    aceModifyUser varchar, aceModifyDTime varchar,
    PRIMARY KEY (aceYear, aceNo));

CREATE TABLE actPayeeDtl (
    aceYear int NOT NULL, aceNo int NOT NULL, acdNo int NOT NULL,
    acnEmpCode varchar, acnEmpName varchar, acnDepCode varchar, acnDepName varchar, acnEMail varchar,
    acnPayKind varchar, acnPayCode varchar, acnPayID varchar, acnBankCode varchar, acnBranchCode varchar,
    acnBankName varchar, acnDepositorNo varchar, acnDepositor varchar, acnMoney numeric(14,0),
    acvOutlayYear int, acvPlanCode varchar, acvPlanName varchar, acvOutlayCode varchar, acvOutlayName varchar,
    acnSubKind varchar, acnSubKindName varchar, acnMemo varchar, acnInputSourFlag varchar,
    acnRejectFlag varchar, acnRejectMemo varchar,
    PRIMARY KEY (aceYear, aceNo, acdNo));

CREATE TABLE ZTempActPayeeDtl (LIKE actPayeeDtl INCLUDING ALL);
CREATE TABLE ZTempActPayeeDtlSelect (LIKE actPayeeDtl INCLUDING ALL);

-- Batch word numbers: the last one drawn in each year.
CREATE TABLE mixBatchNo (mbnYear int PRIMARY KEY, mbnLastNo int NOT NULL);

CREATE TABLE codActPayeeKind (pekCode varchar PRIMARY KEY, pekName varchar NOT NULL);
INSERT INTO codActPayeeKind VALUES ('E', '員工'), ('E1', '專任人員'), ('E2', '兼任人員'), ('V', '廠商');

CREATE TABLE codDepart (depCode varchar PRIMARY KEY, depName varchar NOT NULL);
INSERT INTO codDepart VALUES ('D01', '總務處'), ('D02', '會計室'), ('D03', '資訊中心');

CREATE TABLE codPayKind (pkdCode varchar PRIMARY KEY, pkdName varchar NOT NULL);
INSERT INTO codPayKind VALUES ('1', '員工'), ('2', '廠商'), ('3', '其他');

-- Plans and outlays, per code year (codCodeVer); a stop date ends a code.
CREATE TABLE codPlan (codCodeVer int, plnPlanCode varchar, plnPlanName varchar, plnCategory varchar, plnStopDate varchar,
    PRIMARY KEY (codCodeVer, plnPlanCode));
INSERT INTO codPlan SELECT y, c, n, k, NULL FROM generate_series(2020, 2040) y,
    (VALUES ('P01', '行政業務', 'A2'), ('P02', '研究計畫', 'B2'), ('P03', '基本設施', 'A1')) v(c, n, k);

CREATE TABLE codOutlay (codCodeVer int, oulOutlayCode varchar, oulOutlayName varchar, oulStopDate varchar,
    PRIMARY KEY (codCodeVer, oulOutlayCode));
INSERT INTO codOutlay SELECT y, c, n, NULL FROM generate_series(2020, 2040) y,
    (VALUES ('A01', '人事費'), ('B01', '業務費'), ('C01', '設備費')) v(c, n);

CREATE TABLE codBank (bankCode varchar, branchCode varchar, bankName varchar, PRIMARY KEY (bankCode, branchCode));
INSERT INTO codBank VALUES ('004', '0012', '臺灣銀行營業部'), ('700', '0021', '中華郵政台北郵局');

CREATE TABLE basPayee (payCode varchar PRIMARY KEY, payName varchar, depCode varchar, payKind varchar, bankCode varchar,
    branchCode varchar, depositorNo varchar, depositor varchar, payID varchar, email varchar);
INSERT INTO basPayee VALUES
    ('A001', '王小明', 'D01', '1', '004', '0012', '001234567890', '王小明', 'A123456789', 'ming@example.com'),
    ('A002', '陳美麗', 'D02', '1', '700', '0021', '00210987654321', '陳美麗', 'B234567890', 'mei@example.com');

-- Payees with their bank data, under the names that the line editor reads.
CREATE FUNCTION dbo.fn_GetBasPayNameAndBankDataDT()
RETURNS TABLE ("受款人代碼" varchar, "受款人名" varchar, "部門代碼" varchar, "受款人種類" varchar, "總行代碼" varchar,
    "分行代碼" varchar, "銀行名稱" varchar, "銀行帳號" varchar, "帳戶名稱" varchar, "身分證號" varchar, "電子信箱" varchar)
LANGUAGE sql AS $$
    SELECT p.payCode, p.payName, p.depCode, p.payKind, p.bankCode, p.branchCode, b.bankName, p.depositorNo, p.depositor,
        p.payID, p.email
    FROM basPayee p LEFT JOIN codBank b ON b.bankCode = p.bankCode AND b.branchCode = p.branchCode
$$;
