-- Replacement of the Access equations database the programs open (NSS_v6.mdb, NSSv6.mdb): the
-- tables and columns the library reads and writes, with sample content. The states, regions and
-- equations are made up to exercise the library; they are no real regression results.
-- The build turns this text into the SQLite file beside each program (NssDatabase.targets).
-- Numbers with fractions are declared DOUBLE: Mono.Data.Sqlite reads a REAL column as Single.

CREATE TABLE DBINFO (LastEdited TEXT);
CREATE TABLE UNITS (UnitID INTEGER PRIMARY KEY, EnglishLabel TEXT, MetricLabel TEXT, EnglishAbbrev TEXT, MetricAbbrev TEXT,
  Factor DOUBLE); -- Factor: metric value of one English unit
CREATE TABLE STATES (StateCode TEXT PRIMARY KEY, St TEXT, StateName TEXT, Metric INTEGER, ROIPeakFlows TEXT);
CREATE TABLE DATASOURCE (DataSourceID INTEGER PRIMARY KEY, Citation TEXT, CitationURL TEXT);
CREATE TABLE STATTYPE (StatisticTypeID INTEGER, StatisticTypeCode TEXT PRIMARY KEY, StatisticType TEXT);
CREATE TABLE STATLABEL (StatisticLabelID INTEGER PRIMARY KEY, StatLabel TEXT, StatisticLabel TEXT, StatisticTypeCode TEXT,
  UnitID INTEGER, Alias TEXT);
-- LowFlowRegnID: not 0 for low-flow equations, below 0 for probability equations. ROIRegnID: not 0
-- for region of influence. The national state "00" is no row of STATES; its first region is
-- "National Urban".
CREATE TABLE Regions (RegionID INTEGER PRIMARY KEY, StateCode TEXT, RegionName TEXT, Urban INTEGER, UrbanNeedsRural INTEGER,
  LowFlowRegnID INTEGER, ROIRegnID INTEGER, PredInt INTEGER, DataSourceID INTEGER);
-- Min and Max are in the units of the region's state; the first parameter of a region is its area.
CREATE TABLE Parameters (ParmID INTEGER PRIMARY KEY, RegionID INTEGER, StatisticLabelID INTEGER, Parameter TEXT, Min DOUBLE,
  Max DOUBLE, UnitID INTEGER);
-- XiVector: comma-separated terms of the covariance matrix, the first being the constant term.
CREATE TABLE DepVars (DepVarID INTEGER PRIMARY KEY, RegionID INTEGER, StatisticLabelID INTEGER, StdErr DOUBLE, EstErr DOUBLE,
  PreErr DOUBLE, EquivYears DOUBLE, Constant DOUBLE, BCF DOUBLE, t DOUBLE, Variance DOUBLE, ExpDA DOUBLE, Equation TEXT, XiVector TEXT,
  OrderIndex INTEGER, PercentCorrect DOUBLE);
CREATE TABLE Covariance (DepVarID INTEGER, Row INTEGER, Col INTEGER, Value DOUBLE);
CREATE TABLE ROIUserParms (RegionID INTEGER, StatisticLabelID INTEGER, PosNegCorrelation DOUBLE, SimVar INTEGER, RegVar INTEGER);
CREATE TABLE lfStatList (Stat TEXT);
CREATE TABLE ClimateFactor (x DOUBLE, y DOUBLE, C2 DOUBLE, C25 DOUBLE, C100 DOUBLE);
-- The first 17 columns of STATION stay in the order of ssStation.ColIndex: ssStation.Edit writes
-- them by position (StatebasinCode spelled as the library reads it). StationState links a station
-- to each state that lists it.
CREATE TABLE STATION (StaID TEXT PRIMARY KEY, Agency_cd TEXT, StationName TEXT, StationTypeCode TEXT, IsRegulated TEXT,
  PeriodOfRecord TEXT, Directions TEXT, StationRemarks TEXT, Latitude DOUBLE, Longitude DOUBLE, DistrictCode TEXT,
  StateCode TEXT, CountyCode TEXT, HUC TEXT, StatebasinCode TEXT, HCDN2009 TEXT, Station_md TEXT, MCDCode TEXT);
CREATE TABLE StationState (StaID TEXT, StateCode TEXT, ROI INTEGER, ROIRegionID INTEGER);
CREATE TABLE STATIONTYPE (StationTypeCode TEXT PRIMARY KEY, StationType TEXT);
CREATE TABLE STATEBASIN (StateBasinCode INTEGER, Statebasin TEXT, StateCode TEXT);
CREATE TABLE STATISTIC (StaID TEXT, StatisticLabelID INTEGER, DataSourceID INTEGER, IsPreferred TEXT, StatisticValue DOUBLE,
  YearsRec DOUBLE, StdError DOUBLE, Variance DOUBLE, LowerCI DOUBLE, UpperCI DOUBLE, StatStartDate TEXT, StatEndDate TEXT,
  StatisticRemarks TEXT, Statistic_md TEXT);

INSERT INTO DBINFO VALUES ('2025-01-15 (sample database)');
INSERT INTO UNITS VALUES
(0,'dimensionless','dimensionless','dim','dim',1),
(1,'square miles','square kilometers','mi2','km2',2.589988),
(2,'inches','millimeters','in','mm',25.4),
(3,'feet per mile','meters per kilometer','ft/mi','m/km',0.189394),
(4,'percent','percent','percent','percent',1),
(12,'fraction','fraction','fraction','fraction',1),
(13,'cubic feet per second','cubic meters per second','ft3/s','m3/s',0.028317);
INSERT INTO STATES VALUES ('01','EL','Eastland',0,NULL), ('02','WL','Westland',1,NULL);
INSERT INTO DATASOURCE VALUES
(1,'Sample peak-flow, low-flow and probability equations for Eastland, made up for this database',''),
(2,'Sample peak-flow equations for Westland, made up for this database',''),
(3,'Sample national urban equations, made up for this database','');
INSERT INTO STATTYPE VALUES (1,'PFS','Peak-Flow Statistics'), (2,'LFS','Low-Flow Statistics'),
(3,'FPS','Flow-Probability Statistics'), (4,'BCS','Basin Characteristics');
INSERT INTO STATLABEL VALUES
(1,'PK2','2 Year Peak Flood','PFS',13,'2'), (2,'PK5','5 Year Peak Flood','PFS',13,'5'),
(3,'PK10','10 Year Peak Flood','PFS',13,'10'), (4,'PK25','25 Year Peak Flood','PFS',13,'25'),
(5,'PK50','50 Year Peak Flood','PFS',13,'50'), (6,'PK100','100 Year Peak Flood','PFS',13,'100'),
(7,'PK200','200 Year Peak Flood','PFS',13,'200'), (8,'PK500','500 Year Peak Flood','PFS',13,'500'),
(20,'M7D2Y','7 Day 2 Year Low Flow','LFS',13,'7Q2'), (21,'M7D10Y','7 Day 10 Year Low Flow','LFS',13,'7Q10'),
(30,'P7D10Z','Probability 7 Day 10 Year Low Flow is zero','FPS',12,'P(7Q10=0)'),
(40,'DRNAREA','Drainage Area','BCS',1,'Area'), (41,'PRECIP','Mean Annual Precipitation','BCS',2,'Precip'),
(42,'CSL10_85','Stream Slope 10 and 85 Percent Points','BCS',3,'Slope'), (43,'RI2','2-Year 2-Hour Rainfall','BCS',2,'Rain 2-2'),
(44,'LC11IMP','Percent Impervious','BCS',4,'Impervious'), (45,'BDF','Basin Development Factor','BCS',0,'BDF');
INSERT INTO lfStatList VALUES ('M7D2Y'), ('M7D10Y');
INSERT INTO Regions VALUES
(1,'01','Piedmont',0,0,0,0,1,1), (2,'01','Coastal Plain',0,0,0,0,1,1), (3,'01','Eastland Low Flow',0,0,1,0,0,1),
(4,'01','Eastland Zero Flow',0,0,-1,0,0,1), (5,'01','Eastland Urban',1,1,0,0,0,1),
(6,'02','Highlands',0,0,0,0,0,2),
(100,'00','National Urban',1,1,0,0,0,3);
INSERT INTO Parameters VALUES
(1,1,40,'Drainage Area',0.5,500,1), (2,1,41,'Mean Annual Precipitation',35,60,2),
(3,2,40,'Drainage Area',1,1000,1),
(4,3,40,'Drainage Area',1,300,1), (5,3,41,'Mean Annual Precipitation',38,58,2),
(6,4,40,'Drainage Area',0.5,100,1), (7,4,41,'Mean Annual Precipitation',35,60,2),
(8,5,40,'Drainage Area',0.2,100,1), (9,5,44,'Percent Impervious',0,80,4),
(10,6,40,'Drainage Area',2,2000,1), (11,6,41,'Mean Annual Precipitation',600,2500,2),
(100,100,40,'Drainage Area',0.2,100,1), (101,100,42,'Stream Slope 10 and 85 Percent Points',3,70,3),
(102,100,43,'2-Year 2-Hour Rainfall',0.2,5.6,2), (103,100,41,'Mean Annual Precipitation',10,70,2),
(104,100,44,'Percent Impervious',3,50,4), (105,100,45,'Basin Development Factor',0,12,0);
INSERT INTO DepVars (DepVarID, RegionID, StatisticLabelID, StdErr, EstErr, PreErr, EquivYears, BCF, t, Variance, ExpDA,
  Equation, XiVector, OrderIndex, PercentCorrect) VALUES
(1,1,1,38,NULL,40,4.2,1,1.65,0.022,0.7,'0.28*DRNAREA^0.72*PRECIP^1.4','1,log(DRNAREA),log(PRECIP)',1,NULL),
(2,1,3,35,NULL,37,5.8,1,1.65,0.019,0.68,'0.95*DRNAREA^0.69*PRECIP^1.35','1,log(DRNAREA),log(PRECIP)',3,NULL),
(3,1,6,41,NULL,44,7.9,1,1.65,0.028,0.66,'3.1*DRNAREA^0.66*PRECIP^1.3','1,log(DRNAREA),log(PRECIP)',6,NULL),
(4,1,8,47,NULL,50,8.8,1,1.65,0.034,0.65,'5.2*DRNAREA^0.65*PRECIP^1.28','1,log(DRNAREA),log(PRECIP)',8,NULL),
(5,2,1,45,NULL,NULL,3,1,1.68,0.035,0.62,'45*DRNAREA^0.62','1,log(DRNAREA)',1,NULL),
(6,2,3,48,NULL,NULL,4.5,1,1.68,0.04,0.6,'120*DRNAREA^0.6','1,log(DRNAREA)',3,NULL),
(7,2,6,55,NULL,NULL,6,1,1.68,0.05,0.57,'310*DRNAREA^0.57','1,log(DRNAREA)',6,NULL),
(8,3,20,62,NULL,NULL,NULL,1,NULL,NULL,NULL,'0.0021*DRNAREA^1.1*PRECIP^1.6','',20,NULL),
(9,3,21,85,NULL,NULL,NULL,1,NULL,NULL,NULL,'0.00052*DRNAREA^1.18*PRECIP^1.7','',21,NULL),
(10,4,30,NULL,NULL,NULL,NULL,1,NULL,NULL,NULL,
 'exp(9.2-1.1*ln(DRNAREA)-2.1*ln(PRECIP))/(1+exp(9.2-1.1*ln(DRNAREA)-2.1*ln(PRECIP)))','',30,84),
(11,5,1,30,NULL,NULL,NULL,1,NULL,NULL,NULL,'RURAL_DIS*(DRNAREA/RURAL_DA)^0.7*(1+LC11IMP/100)^1.8','',1,NULL),
(12,5,3,32,NULL,NULL,NULL,1,NULL,NULL,NULL,'RURAL_DIS*(DRNAREA/RURAL_DA)^0.7*(1+LC11IMP/100)^1.5','',3,NULL),
(13,5,6,36,NULL,NULL,NULL,1,NULL,NULL,NULL,'RURAL_DIS*(DRNAREA/RURAL_DA)^0.7*(1+LC11IMP/100)^1.2','',6,NULL),
(14,6,1,40,NULL,NULL,3,1,NULL,NULL,0.8,'0.00042*DRNAREA^0.8*PRECIP^1.1','',1,NULL),
(15,6,2,41,NULL,NULL,4.5,1,NULL,NULL,0.8,'0.00068*DRNAREA^0.8*PRECIP^1.1','',2,NULL),
(16,6,3,43,NULL,NULL,5.6,1,NULL,NULL,0.8,'0.00089*DRNAREA^0.8*PRECIP^1.1','',3,NULL),
(17,6,4,46,NULL,NULL,6.8,1,NULL,NULL,0.8,'0.0012*DRNAREA^0.8*PRECIP^1.1','',4,NULL),
(18,6,5,49,NULL,NULL,7.5,1,NULL,NULL,0.8,'0.00145*DRNAREA^0.8*PRECIP^1.1','',5,NULL),
(19,6,6,52,NULL,NULL,8.1,1,NULL,NULL,0.8,'0.0017*DRNAREA^0.8*PRECIP^1.1','',6,NULL),
(20,6,7,55,NULL,NULL,8.6,1,NULL,NULL,0.8,'0.002*DRNAREA^0.8*PRECIP^1.1','',7,NULL),
(21,6,8,NULL,NULL,NULL,NULL,1,NULL,NULL,0.8,'','',8,NULL),
(22,100,1,38,NULL,NULL,NULL,1,NULL,NULL,NULL,
 '0.5*DRNAREA^0.21*CSL10_85^0.17*(RI2+3)^2.04*(13-BDF)^-0.32*(LC11IMP+8)^0.15*RURAL_DIS^0.47','',1,NULL),
(23,100,3,37,NULL,NULL,NULL,1,NULL,NULL,NULL,
 '0.9*DRNAREA^0.19*CSL10_85^0.16*(RI2+3)^1.7*(13-BDF)^-0.3*(LC11IMP+8)^0.12*RURAL_DIS^0.5','',3,NULL),
(24,100,6,42,NULL,NULL,NULL,1,NULL,NULL,NULL,
 '1.9*DRNAREA^0.15*CSL10_85^0.14*(RI2+3)^1.2*(13-BDF)^-0.3*(LC11IMP+8)^0.08*RURAL_DIS^0.55','',6,NULL),
(25,100,8,46,NULL,NULL,NULL,1,NULL,NULL,NULL,
 '2.6*DRNAREA^0.14*CSL10_85^0.13*(RI2+3)^1.1*(13-BDF)^-0.29*(LC11IMP+8)^0.07*RURAL_DIS^0.56','',8,NULL);
-- Covariance of the regression terms of the Piedmont (3 by 3) and Coastal Plain (2 by 2) equations.
INSERT INTO Covariance VALUES
(1,1,1,0.374435),
(1,1,2,-0.00151214),
(1,1,3,-0.225089),
(1,2,1,-0.00151214),
(1,2,2,0.000723503),
(1,2,3,0.00043399),
(1,3,1,-0.225089),
(1,3,2,0.00043399),
(1,3,3,0.135826),
(2,1,1,0.323375),
(2,1,2,-0.00130594),
(2,1,3,-0.194395),
(2,2,1,-0.00130594),
(2,2,2,0.000624844),
(2,2,3,0.00037481),
(2,3,1,-0.194395),
(2,3,2,0.00037481),
(2,3,3,0.117305),
(3,1,1,0.476553),
(3,1,2,-0.00192454),
(3,1,3,-0.286477),
(3,2,1,-0.00192454),
(3,2,2,0.000920822),
(3,2,3,0.000552351),
(3,3,1,-0.286477),
(3,3,2,0.000552351),
(3,3,3,0.17287),
(4,1,1,0.578672),
(4,1,2,-0.00233694),
(4,1,3,-0.347865),
(4,2,1,-0.00233694),
(4,2,2,0.00111814),
(4,2,3,0.000670712),
(4,3,1,-0.347865),
(4,3,2,0.000670712),
(4,3,3,0.209914),
(5,1,1,0.00379812),
(5,1,2,-0.00205906),
(5,2,1,-0.00205906),
(5,2,2,0.00161118),
(6,1,1,0.0043407),
(6,1,2,-0.00235322),
(6,2,1,-0.00235322),
(6,2,2,0.00184135),
(7,1,1,0.00542588),
(7,1,2,-0.00294152),
(7,2,1,-0.00294152),
(7,2,2,0.00230169);
-- Sample stations: three in Eastland (the third on the border, also listed by Westland) and one in
-- Westland, with their types, counties, hydrologic units, minor civil divisions and state basins,
-- and statistics from the sample sources 4 and 5 (one without a source).
INSERT INTO DATASOURCE VALUES
(4,'Sample peak-flow statistics of Eastland stations, made up for this database','eastland-peaks.html'),
(5,'Sample station statistics, second analysis, made up for this database','');
INSERT INTO STATIONTYPE VALUES ('ST','Stream'), ('CSG','Crest-stage gage');
INSERT INTO STATEBASIN VALUES (1,'North Basin','01'), (2,'South Basin','01'), (5,'Coastal Basin','01'), (1,'Highland Basin','02');
INSERT INTO STATION VALUES
('01010000','USGS','Alder Creek near Ashby','ST','N','1950-2020','From Ashby, 2 mi north on Route 1','Sample station',40.1,-75.2,
 '01','01','001','02040101','1','Y',NULL,'0101'),
('01020000','USGS','Birch Run at Bellton','CSG','N','1961-2015','At the Bellton road bridge',NULL,40.3,-75.6,
 '01','01','001','02040102','2','N',NULL,'0102'),
('01030000','USGS','Cedar River at Carter','ST','Y','1930-2020','Below Carter dam','Regulated by Carter dam',40.6,-76.1,
 '01','01','003','02040101','1','N',NULL,'0301'),
('02010000','USGS','Dry Fork near Dale','ST','N','1970-2020',NULL,NULL,41.2,-80.4,'02','02','005','05010001','1','N',NULL,'0501');
INSERT INTO StationState VALUES ('01010000','01',0,0), ('01020000','01',0,0), ('01030000','01',0,0), ('01030000','02',0,0),
('02010000','02',0,0);
INSERT INTO STATISTIC VALUES
('01010000',1,4,'Y',850,45,0.12,NULL,700,1030,'1950-10-01','2020-09-30',NULL,NULL),
('01010000',1,5,'N',830,40,NULL,NULL,NULL,NULL,NULL,NULL,'Older analysis',NULL),
('01010000',6,4,'Y',3900,45,0.2,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('01010000',40,4,'Y',12.5,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('01010000',21,5,'N',1.2,30,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('01020000',1,5,'N',410,25,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('01020000',1,NULL,'N',400,20,NULL,NULL,NULL,NULL,NULL,NULL,'Source unknown',NULL),
('01020000',3,5,'N',980,25,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('01030000',1,4,'Y',2100,70,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL),
('02010000',1,5,'N',640,50,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL);
