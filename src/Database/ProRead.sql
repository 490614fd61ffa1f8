-- ProRead main database: every table and column the program reads or writes, for MariaDB
-- (lower_case_table_names=1) standing in for the SQL Server database; loaded by createdb.sh.
-- Dates the program writes through ChangeDateFormat, or as US text (a Date put into the SQL
-- string, which the bridge converts as SQL Server does), are DATETIME. Times, and dates it writes
-- in other text forms (VB6.Format text), are VARCHAR: they are stored, compared and read back as
-- the text the program wrote.

-- Jobs and their parameters, set up by the planning program

CREATE TABLE Job (
    JobSerialNo INT NOT NULL PRIMARY KEY,
    WorkOrderNo VARCHAR(50),
    WorkOrderDate DATETIME,
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    QapProcessSeqNo INT,
    MachineNo VARCHAR(50),
    BatchNo VARCHAR(50),
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    StationNo VARCHAR(100),
    ServerId VARCHAR(100),
    ImportedJob VARCHAR(10),
    TableNames VARCHAR(128),
    SingleInstrument VARCHAR(10),
    SingleSwitch VARCHAR(10)
);

CREATE TABLE JobParameter (
    JobSerialNo INT NOT NULL,
    WorkOrderNo VARCHAR(50),
    WorkOrderDate DATETIME,
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    PartParaCode VARCHAR(50) NOT NULL,
    PartParaType VARCHAR(10),
    MachineNo VARCHAR(50),
    BatchNo VARCHAR(50),
    StationNo VARCHAR(100),
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    ReadingMode VARCHAR(10),
    CentPercentInspInd VARCHAR(10),
    InstrumentNo VARCHAR(50),
    InstrumentType VARCHAR(50),
    InstrumentAddress VARCHAR(50),
    MappedSequence INT,
    FixtureCode VARCHAR(50),
    UomCode VARCHAR(50),
    LSLValue DOUBLE,
    USLValue DOUBLE,
    NominalValue DOUBLE,
    SampleSize INT,
    Quantity DOUBLE,
    SampleUnit VARCHAR(20),
    Formulae VARCHAR(255),
    RepetativeReCalc VARCHAR(10),
    ReCalcLimitAfterSamples INT,
    CpkPpkLastSamples INT,
    CpkCalcFlag VARCHAR(10),
    RefJobSerialNo INT,
    ReadingNumberToXBar INT,
    MonthCpk INT,
    MonthCtrlLimits INT,
    LCLXBar DOUBLE,
    UCLXBar DOUBLE,
    LCLr DOUBLE,
    UCLr DOUBLE,
    LCLs DOUBLE,
    UCLs DOUBLE,
    Cp DOUBLE,
    Cpk DOUBLE,
    Pp DOUBLE,
    Ppk DOUBLE,
    LastCp DOUBLE,
    LastCpk DOUBLE,
    LastPp DOUBLE,
    LastPpk DOUBLE,
    TCp DOUBLE,
    TCpk DOUBLE,
    TPp DOUBLE,
    TPpk DOUBLE,
    MCp DOUBLE,
    MCpk DOUBLE,
    MPp DOUBLE,
    MPpk DOUBLE,
    BestSample DOUBLE,
    ColorStatus VARCHAR(10),
    LastAccessDate VARCHAR(40),
    KEY (JobSerialNo, PartParaCode)
);

CREATE TABLE WoQapParameter (
    WorkOrderNo VARCHAR(50),
    WorkOrderDate DATETIME,
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    PartParaCode VARCHAR(50),
    PartParaSeqNo INT,
    PartParaType VARCHAR(10),
    MeasuringType VARCHAR(20),
    InterfaceCode VARCHAR(50),
    SampleFrequency INT,
    SettingValue DOUBLE,
    OneSidedInd VARCHAR(10),
    CriticalInd VARCHAR(10),
    PrecisionInd INT,
    Chart VARCHAR(20)
);

CREATE TABLE HistoryWoQapParameter LIKE WoQapParameter;

-- Samples, readings and what they raise

CREATE TABLE JobSample (
    JobSerialNo INT NOT NULL,
    PartParaCode VARCHAR(50) NOT NULL,
    SampleNo INT NOT NULL,
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    PartParaType VARCHAR(10),
    MachineNo VARCHAR(50),
    SampleDate DATETIME,
    SampleTime VARCHAR(30),
    XBar DOUBLE,
    SampleRange DOUBLE,
    StdDeviation DOUBLE,
    ReadingMode VARCHAR(10),
    SetFault VARCHAR(10),
    DisposalActionTakenInd VARCHAR(10),
    Operator VARCHAR(50),
    HomogenizationInd VARCHAR(10),
    DieCode VARCHAR(50),
    SupervisorCode VARCHAR(50),
    LCLx DOUBLE,
    UCLx DOUBLE,
    LCLr DOUBLE,
    UCLr DOUBLE,
    Cp DOUBLE,
    Cpk DOUBLE,
    Pp DOUBLE,
    Ppk DOUBLE,
    ColorStatus VARCHAR(10),
    KEY (JobSerialNo, PartParaCode, SampleNo)
);

CREATE TABLE HistoryJobSample LIKE JobSample;

CREATE TABLE JobReading (
    JobSerialNo INT NOT NULL,
    PartParaCode VARCHAR(50) NOT NULL,
    SampleNo INT NOT NULL,
    ReadingSerialNo INT,
    Reading DOUBLE,
    Variation DOUBLE,
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    ReadingDate DATETIME,
    ReadingTime VARCHAR(30),
    HomogenizationInd VARCHAR(10),
    BatchNo VARCHAR(50),
    RollNo VARCHAR(50),
    Operator VARCHAR(50),
    ReadingMode VARCHAR(10),
    KEY (JobSerialNo, PartParaCode, SampleNo)
);

CREATE TABLE HistoryJobReading LIKE JobReading;

CREATE TABLE OutOfSpecJobReading (
    JobSerialNo INT,
    PartParaCode VARCHAR(50),
    SampleNo INT,
    ReadingSerialNo INT,
    Reading DOUBLE,
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    ReadingDate DATETIME,
    ReadingTime VARCHAR(30),
    BatchNo VARCHAR(50),
    RollNo VARCHAR(50)
);

CREATE TABLE CorrectiveAction (
    WorkOrderNo VARCHAR(50),
    WorkOrderDate DATETIME,
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    JobSerialNo INT,
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    StationNo VARCHAR(100),
    BatchNo VARCHAR(50),
    MachineNo VARCHAR(50),
    PartParaCode VARCHAR(50),
    Levels VARCHAR(10),
    Trend INT,
    SampleNo INT,
    SampleDate DATETIME,
    SampleTime VARCHAR(30),
    Manned VARCHAR(10),
    TrendSampleNos VARCHAR(1000),
    CorrectiveAction VARCHAR(1000),
    RootCause VARCHAR(255),
    ResponsibilityAssignedTo VARCHAR(50),
    CorrectiveActionTakenBy VARCHAR(50),
    TargetDateToComplete DATETIME,
    CorrectiveActionTakenDate DATETIME,
    CorrectiveActionTakenTime VARCHAR(30)
);

CREATE TABLE HistCorrectiveAction LIKE CorrectiveAction;

CREATE TABLE TrendForXBar (
    WorkOrderNo VARCHAR(50),
    WorkOrderDate DATETIME,
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    JobSerialNo INT,
    JobStartDate DATETIME,
    JobStartTime VARCHAR(30),
    StationNo VARCHAR(100),
    BatchNo VARCHAR(50),
    MachineNo VARCHAR(50),
    PartParaCode VARCHAR(50),
    UpMeanRuns INT,
    DownMeanRuns INT,
    UpRangeRuns INT,
    DownRangeRuns INT,
    GreaterThanMeanRuns INT,
    LessThanMeansRuns INT,
    GreaterThanRangeRuns INT,
    LessThanRangeRuns INT
);

CREATE TABLE ControlLimitsRevision (
    JobSerialNo INT,
    PartParaCode VARCHAR(50),
    Month VARCHAR(20),
    Year INT,
    FromSample INT,
    ToSample INT,
    LCLXBar DOUBLE,
    UCLXBar DOUBLE,
    XDBar DOUBLE,
    LCLR DOUBLE,
    UCLR DOUBLE,
    RBar DOUBLE,
    Cp DOUBLE,
    Cpk DOUBLE,
    Pp DOUBLE,
    Ppk DOUBLE
);

-- The program inserts into MonthlyCpk without a column list: keep this column order.
CREATE TABLE MonthlyCpk (
    Month VARCHAR(20),
    Year INT,
    JobSerialNo INT,
    PartParaCode VARCHAR(50),
    XDBar DOUBLE,
    RBar DOUBLE,
    Cp DOUBLE,
    Cpk DOUBLE,
    Pp DOUBLE,
    Ppk DOUBLE,
    CpkCalcFlag VARCHAR(10),
    FromSample INT,
    ToSample INT,
    UCLXBar DOUBLE,
    LCLXBar DOUBLE,
    UCLr DOUBLE,
    LCLr DOUBLE
);

CREATE TABLE MachineEvent (
    SrNo INT,
    MachineNo VARCHAR(50),
    EventCode VARCHAR(50),
    EventDate DATETIME,
    EventTime VARCHAR(30),
    Status VARCHAR(10)
);

CREATE TABLE MachineEventDetail (
    SrNo INT,
    JobSerialNo INT,
    PartParaCode VARCHAR(50),
    Status VARCHAR(10)
);

CREATE TABLE EventRemarks (
    SrNo INT,
    JobSerialNo INT,
    PartParaCode VARCHAR(50),
    SampleNo INT,
    ReadingSerialNo INT,
    Reading DOUBLE,
    ReadingDate DATETIME,
    ReadingTime VARCHAR(30),
    Remarks VARCHAR(1000),
    UserCode VARCHAR(50),
    RemarksDate DATETIME,
    RemarksTime VARCHAR(30),
    MachineEvent VARCHAR(10)
);

CREATE TABLE Messages (
    SendDate DATETIME,
    FromMachineNo VARCHAR(100),
    Message VARCHAR(1000),
    UserCode VARCHAR(50)
);

-- Files, tables and servers scanned

CREATE TABLE CSVFileDate (
    FName VARCHAR(255),
    FileDate DATETIME
);

CREATE TABLE ScanUnscanFile (
    ShareFolderName VARCHAR(255),
    StationNo VARCHAR(100),
    FileDate DATETIME,
    FileTime VARCHAR(30),
    AllFile VARCHAR(255),
    ScanFile VARCHAR(255),
    UnscanFile VARCHAR(255)
);

CREATE TABLE ScanTableData (
    TableNames VARCHAR(128),
    LastScantime VARCHAR(40),
    EngineNoFieldlNo INT,
    DateTimesFieldlNo INT
);

CREATE TABLE ConfigureFolderPath (
    PCSFolderpath VARCHAR(255),
    ScanningFrequency INT,
    LastScanDateTime DATETIME
);

CREATE TABLE ZipDetail (
    ZipMonth VARCHAR(10),
    ZipYear VARCHAR(10),
    StationNo VARCHAR(100)
);

CREATE TABLE FurnaceStartStop (
    FurnaceStopDate DATETIME,
    StopRemarks VARCHAR(255),
    FurnaceStartDate DATETIME,
    StartRemarks VARCHAR(255)
);

CREATE TABLE TrapPlantScape (
    StartDateTime DATETIME,
    EndDateTime DATETIME,
    ServerName VARCHAR(100)
);

-- Settings

CREATE TABLE Company (
    CompanyName VARCHAR(100),
    ServerName VARCHAR(100),
    ArchivePath VARCHAR(255),
    AverageType VARCHAR(20),
    RequestTime INT,
    LastAccessDate VARCHAR(40),
    GlobalTrendSetting VARCHAR(10),
    ConfidenceLevel DOUBLE
);

CREATE TABLE LocalMachine (
    StationNo VARCHAR(100),
    ParallelPort VARCHAR(20),
    Manned VARCHAR(10)
);

CREATE TABLE Machine (
    MachineNo VARCHAR(50),
    MachineDesc VARCHAR(255),
    OPCServerUrl VARCHAR(255)
);

CREATE TABLE ConfigurableParameter (
    RejectReadingPercentage INT
);

CREATE TABLE XBarSettings (
    StationNo VARCHAR(100),
    CpkLimit DOUBLE,
    PpkLimit DOUBLE,
    RaisePpkTrend VARCHAR(10),
    LevelOneMandatory VARCHAR(10),
    LevelTwoMandatory VARCHAR(10),
    PointsOutsideLimitMean VARCHAR(10),
    PointsOutsideLimitRange VARCHAR(10),
    TrendsUpMean VARCHAR(10),
    TrendsDownMean VARCHAR(10),
    TrendsUpRange VARCHAR(10),
    TrendsDownRange VARCHAR(10),
    GreaterThanMean VARCHAR(10),
    LessThanMean VARCHAR(10),
    GreaterThanMeanRange VARCHAR(10),
    LessThanMeanRange VARCHAR(10),
    MiddleThirdMean VARCHAR(10),
    MiddleThirdRange VARCHAR(10),
    ZoneAMean VARCHAR(10),
    ZoneBMean VARCHAR(10),
    ZoneCMean VARCHAR(10),
    ZoneARange VARCHAR(10),
    ZoneBRange VARCHAR(10),
    ZoneCRange VARCHAR(10),
    TrendsUpMeanLevel2 VARCHAR(10),
    TrendsDownMeanLevel2 VARCHAR(10),
    TrendsUpRangeLevel2 VARCHAR(10),
    TrendsDownRangeLevel2 VARCHAR(10),
    GreaterThanMeanLevel2 VARCHAR(10),
    LessThanMeanLevel2 VARCHAR(10),
    GreaterThanMeanRangeLevel2 VARCHAR(10),
    LessThanMeanRangeLevel2 VARCHAR(10),
    TrendsRuns INT,
    TrendsRunsLevel2 INT,
    Runs INT,
    RunsLevel2 INT
);

CREATE TABLE Trends (
    Trend INT,
    CustomisedMessage VARCHAR(1000),
    RootCauseCode VARCHAR(50)
);

CREATE TABLE Users (
    UserCode VARCHAR(50),
    RoleID VARCHAR(20)
);

-- Masters

CREATE TABLE Part (
    PartNo VARCHAR(50),
    PartName VARCHAR(255)
);

CREATE TABLE Process (
    ProcessCode VARCHAR(50),
    ProcessDescription VARCHAR(255)
);

CREATE TABLE PartParameter (
    PartParaCode VARCHAR(50),
    PartParaDescription VARCHAR(255)
);

CREATE TABLE QapProcess (
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    QapProcessSeqNo INT,
    FinalInspectionProcessInd VARCHAR(10),
    PreparedBy VARCHAR(50),
    ReleasedBy VARCHAR(50)
);

CREATE TABLE QAPPartParameter (
    PartNo VARCHAR(50),
    ProcessCode VARCHAR(50),
    PartParaCode VARCHAR(50),
    PartParaSeqNo INT,
    PartParaType VARCHAR(10),
    UomCode VARCHAR(50),
    CriticalInd VARCHAR(10)
);

CREATE TABLE Instrument (
    InstrumentNo VARCHAR(50),
    Description VARCHAR(255)
);

CREATE TABLE InstrumentType (
    InstrumentType VARCHAR(50),
    InterfaceCode VARCHAR(50)
);

CREATE TABLE InstrumentInterface (
    InterfaceCode VARCHAR(50)
);

CREATE TABLE UnitOfMeasurement (
    UomCode VARCHAR(50),
    UomDescription VARCHAR(255)
);

CREATE TABLE Parameter (
    ParaCode VARCHAR(50),
    ParaDesc VARCHAR(255),
    ParaTypeCode VARCHAR(20)
);

CREATE TABLE FixtureProbes (
    FixtureCode VARCHAR(50),
    ProbeNo INT
);

CREATE TABLE LinearityMappingMaster (
    LinearityMapSrNo INT
);

-- Statistical tables

CREATE TABLE StatsConstants (
    SampleSize INT NOT NULL PRIMARY KEY,
    A2 DOUBLE,
    A3 DOUBLE,
    B3 DOUBLE,
    B4 DOUBLE,
    D2 DOUBLE,
    D3 DOUBLE,
    D4 DOUBLE,
    C4 DOUBLE,
    E2 DOUBLE,
    A2Median DOUBLE
);

-- Published control-chart constants for subgroups of 2 to 25 (the median chart's A2 is
-- published for 2 to 10). Size 1 holds the individuals chart's moving-range constants (those of
-- a subgroup of two).
INSERT INTO StatsConstants (SampleSize, A2, A3, B3, B4, D2, D3, D4, C4, E2, A2Median) VALUES
    (1, NULL, NULL, NULL, NULL, 1.128, 0, 3.267, NULL, 2.660, NULL),
    (2, 1.880, 2.659, 0, 3.267, 1.128, 0, 3.267, 0.7979, 2.660, 1.880),
    (3, 1.023, 1.954, 0, 2.568, 1.693, 0, 2.574, 0.8862, 1.772, 1.187),
    (4, 0.729, 1.628, 0, 2.266, 2.059, 0, 2.282, 0.9213, 1.457, 0.796),
    (5, 0.577, 1.427, 0, 2.089, 2.326, 0, 2.114, 0.9400, 1.290, 0.691),
    (6, 0.483, 1.287, 0.030, 1.970, 2.534, 0, 2.004, 0.9515, 1.184, 0.548),
    (7, 0.419, 1.182, 0.118, 1.882, 2.704, 0.076, 1.924, 0.9594, 1.109, 0.508),
    (8, 0.373, 1.099, 0.185, 1.815, 2.847, 0.136, 1.864, 0.9650, 1.054, 0.433),
    (9, 0.337, 1.032, 0.239, 1.761, 2.970, 0.184, 1.816, 0.9693, 1.010, 0.412),
    (10, 0.308, 0.975, 0.284, 1.716, 3.078, 0.223, 1.777, 0.9727, 0.975, 0.362),
    (11, 0.285, 0.927, 0.321, 1.679, 3.173, 0.256, 1.744, 0.9754, 0.945, NULL),
    (12, 0.266, 0.886, 0.354, 1.646, 3.258, 0.283, 1.717, 0.9776, 0.921, NULL),
    (13, 0.249, 0.850, 0.382, 1.618, 3.336, 0.307, 1.693, 0.9794, 0.899, NULL),
    (14, 0.235, 0.817, 0.406, 1.594, 3.407, 0.328, 1.672, 0.9810, 0.881, NULL),
    (15, 0.223, 0.789, 0.428, 1.572, 3.472, 0.347, 1.653, 0.9823, 0.864, NULL),
    (16, 0.212, 0.763, 0.448, 1.552, 3.532, 0.363, 1.637, 0.9835, 0.849, NULL),
    (17, 0.203, 0.739, 0.466, 1.534, 3.588, 0.378, 1.622, 0.9845, 0.836, NULL),
    (18, 0.194, 0.718, 0.482, 1.518, 3.640, 0.391, 1.608, 0.9854, 0.824, NULL),
    (19, 0.187, 0.698, 0.497, 1.503, 3.689, 0.403, 1.597, 0.9862, 0.813, NULL),
    (20, 0.180, 0.680, 0.510, 1.490, 3.735, 0.415, 1.585, 0.9869, 0.803, NULL),
    (21, 0.173, 0.663, 0.523, 1.477, 3.778, 0.425, 1.575, 0.9876, 0.794, NULL),
    (22, 0.167, 0.647, 0.534, 1.466, 3.819, 0.434, 1.566, 0.9882, 0.785, NULL),
    (23, 0.162, 0.633, 0.545, 1.455, 3.858, 0.443, 1.557, 0.9887, 0.778, NULL),
    (24, 0.157, 0.619, 0.555, 1.445, 3.895, 0.451, 1.548, 0.9892, 0.770, NULL),
    (25, 0.153, 0.606, 0.565, 1.435, 3.931, 0.459, 1.541, 0.9896, 0.763, NULL);

CREATE TABLE ZValue (
    Z DOUBLE,
    X DOUBLE,
    StdNormalProb DOUBLE
);

CREATE TABLE ChiSquare (
    DegreeOfFreedom INT,
    ConfidenceLevel DOUBLE,
    ChiSquareVal DOUBLE
);

-- Chart work tables, cleared per station by clsGeneral.FlushTemporaryTables

CREATE TABLE ChartIndex (StationNo VARCHAR(100), ChartType VARCHAR(20), PartParaDescription VARCHAR(255));
CREATE TABLE XBarRHeader (StationNo VARCHAR(100), ChartSerialNumber INT);
CREATE TABLE XBarRDetail (StationNo VARCHAR(100), ChartSerialNumber INT, XBar DOUBLE, SampleRange DOUBLE);
CREATE TABLE XBarSHeader LIKE XBarRHeader;
CREATE TABLE XBarSDetail LIKE XBarRDetail;
CREATE TABLE HistHeader LIKE XBarRHeader;
CREATE TABLE HistDetail LIKE XBarRHeader;
CREATE TABLE XMRHeader LIKE XBarRHeader;
CREATE TABLE XMRDetail LIKE XBarRHeader;
CREATE TABLE XHeader LIKE XBarRHeader;
CREATE TABLE XDetail LIKE XBarRHeader;
CREATE TABLE PCTHeader LIKE XBarRHeader;
CREATE TABLE PCTDetail LIKE XBarRHeader;
CREATE TABLE PHeader LIKE XBarRHeader;
CREATE TABLE PDetail LIKE XBarRHeader;
CREATE TABLE nPHeader LIKE XBarRHeader;
CREATE TABLE nPDetail LIKE XBarRHeader;
CREATE TABLE UHeader LIKE XBarRHeader;
CREATE TABLE UDetail LIKE XBarRHeader;
CREATE TABLE CHeader LIKE XBarRHeader;
CREATE TABLE CDetail LIKE XBarRHeader;
CREATE TABLE ParetoHeader LIKE XBarRHeader;
CREATE TABLE ParetoDetail LIKE XBarRHeader;
CREATE TABLE MedianHeader LIKE XBarRHeader;
CREATE TABLE MedianDetail LIKE XBarRHeader;
CREATE TABLE WearHeader LIKE XBarRHeader;
CREATE TABLE WearDetail LIKE XBarRHeader;

-- frmReadingData.SampleOrReading calls these through ODBC ({call name(?,?,?)}) when the back end
-- is SQL Server: job serial number, parameter code, and 1 for the history tables. Each returns one
-- row whose first column the caller reads.

DELIMITER //
CREATE PROCEDURE spSampleOrReadingCount(IN JobSrNo DOUBLE, IN ParaCode VARCHAR(50), IN History INT)
BEGIN
    IF History = 1 THEN
        SELECT COUNT(*) AS ReadingCount FROM HistoryJobReading JR
         WHERE JR.JobSerialNo = JobSrNo AND JR.PartParaCode = ParaCode;
    ELSE
        SELECT COUNT(*) AS ReadingCount FROM JobReading JR
         WHERE JR.JobSerialNo = JobSrNo AND JR.PartParaCode = ParaCode;
    END IF;
END //
CREATE PROCEDURE spSampleOrReadingMax(IN JobSrNo DOUBLE, IN ParaCode VARCHAR(50), IN History INT)
BEGIN
    IF History = 1 THEN
        SELECT MAX(JR.SampleNo) AS MaxSampleNo FROM HistoryJobReading JR
         WHERE JR.JobSerialNo = JobSrNo AND JR.PartParaCode = ParaCode;
    ELSE
        SELECT MAX(JR.SampleNo) AS MaxSampleNo FROM JobReading JR
         WHERE JR.JobSerialNo = JobSrNo AND JR.PartParaCode = ParaCode;
    END IF;
END //
DELIMITER ;
