-- Stands in for the plant databases the program reads readings from, on the MariaDB server of
-- servers.sh; loaded by plantdb.sh. Each table has the columns the program reads and no rows:
-- a test or a trial puts its own.

-- SELLANEX Sanand's SQL Server, reached through sqlbridge.py (port 3398). The table is named
-- in ScanTableData with EngineNoFieldlNo 3 and DateTimesFieldlNo 2; readings follow from
-- column 4 (JobParameter.MappedSequence).
DROP DATABASE IF EXISTS sanand;
CREATE DATABASE sanand CHARACTER SET utf8mb4;
CREATE TABLE sanand.SanandReadings (
    SrNo INT,
    TestDateTime DATETIME,
    EngineNo VARCHAR(50),
    Reading1 DOUBLE, Reading2 DOUBLE, Reading3 DOUBLE, Reading4 DOUBLE, Reading5 DOUBLE,
    Reading6 DOUBLE, Reading7 DOUBLE, Reading8 DOUBLE, Reading9 DOUBLE, Reading10 DOUBLE
);

-- Mirabex's MySQL database, reached directly (port 3399). Column numbers for the settings:
-- part 1, process 2, component 3, date 4, time 5 (hours.minutes, as FORMAT(time, 2) reads it);
-- readings follow from column 6.
DROP DATABASE IF EXISTS mirabex;
CREATE DATABASE mirabex CHARACTER SET utf8mb4;
CREATE TABLE mirabex.MirabexReadings (
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    ComponentNo VARCHAR(50),
    ReadingDate DATE,
    ReadingTime DECIMAL(4,2),
    Reading1 DOUBLE, Reading2 DOUBLE, Reading3 DOUBLE, Reading4 DOUBLE, Reading5 DOUBLE,
    Reading6 DOUBLE, Reading7 DOUBLE, Reading8 DOUBLE, Reading9 DOUBLE, Reading10 DOUBLE
);

-- Telrevex's Oracle database, reached directly (port 3399) with sql_mode ORACLE (ROWNUM,
-- TO_CHAR). Column numbers for the settings: part 1, process 2, component 3, date and time 4,
-- parameter name 5 and reading 6 (one reading a row).
DROP DATABASE IF EXISTS telrevex;
CREATE DATABASE telrevex CHARACTER SET utf8mb4;
CREATE TABLE telrevex.TelrevexReadings (
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    ComponentNo VARCHAR(50),
    ReadingDateTime DATETIME,
    ParameterName VARCHAR(50),
    Reading DOUBLE
);

-- Oracle's TO_DATE(text, mask) for the masks the program writes (dd, mm, mon, yy, yyyy, hh,
-- hh12, hh24, mi, ss, am/pm; other characters match themselves).
CREATE FUNCTION telrevex.to_date(s VARCHAR(100), mask VARCHAR(100)) RETURNS DATETIME DETERMINISTIC
    RETURN STR_TO_DATE(s,
        REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(
            LOWER(mask), 'hh24', '%H'), 'hh12', '%h'), 'hh', '%h'), 'mi', '%i'), 'ss', '%s'),
            'yyyy', '%Y'), 'yy', '%y'), 'mon', '%b'), 'mm', '%m'), 'dd', '%d'), 'pm', '%p'), 'am', '%p'));
