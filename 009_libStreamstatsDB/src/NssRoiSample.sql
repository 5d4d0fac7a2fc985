-- Sample of a state whose region uses region of influence, fed to sqlite3 after NssDatabase.sql.
-- Riverland (RL, code 30, English units) lists the ROI statistics PK2, PK10 and PK100; its region
-- "Riverland ROI" (ROI region 1) has no equations: its estimates come from its twelve stations (ten
-- of ROI region 1, two of ROI region 2), whose basin characteristics and flows are kept as STATISTIC
-- rows in the state's units. The numbers are made up. The record-length and correlation matrices of
-- the stations, in StationState.ROI order, are RL.rec.txt and RL.rho.txt, which the build writes as
-- RL.rec.bin and RL.rho.bin (NssDatabase.targets).

-- Region-of-influence settings of a state, by the code nssROI knows them by (the state code for
-- peak flows, "100" and the code for low flows): the number of stations an estimate takes, whether
-- they are chosen by distance from the site rather than by their simulation variables, whether the
-- climate factor is a regression variable, whether the flows are fitted on the regression variables
-- (else on a constant alone), and whether the stations must be of the region's ROI region.
CREATE TABLE ROISettings (StateCode TEXT, SimStations INTEGER, Distance INTEGER, ClimateFactor INTEGER, Regress INTEGER,
  UseRegions INTEGER);

INSERT INTO STATES (StateCode, St, StateName, Metric, ROIPeakFlows) VALUES ('30','RL','Riverland',0,'PK2,PK10,PK100');
INSERT INTO ROISettings (StateCode, SimStations, Distance, ClimateFactor, Regress, UseRegions) VALUES ('30',7,0,1,1,1);
-- The site's location, in decimal degrees
INSERT INTO STATLABEL (StatisticLabelID, StatLabel, StatisticLabel, StatisticTypeCode, UnitID, Alias) VALUES
(300,'LATITUDE','Latitude of the site','BCS',0,'Latitude'), (301,'LONGITUDE','Longitude of the site','BCS',0,'Longitude');
INSERT INTO Regions (RegionID, StateCode, RegionName, Urban, UrbanNeedsRural, LowFlowRegnID, ROIRegnID, PredInt, DataSourceID)
VALUES (300,'30','Riverland ROI',0,0,0,1,0,NULL);
INSERT INTO Parameters (ParmID, RegionID, StatisticLabelID, Parameter, Min, Max, UnitID) VALUES
(30,300,40,'Drainage Area',1,500,1), (31,300,41,'Mean Annual Precipitation',20,40,2),
(32,300,300,'Latitude',43,47,0), (33,300,301,'Longitude',-100,-96,0);
-- The statistics the region gives, without equations
INSERT INTO DepVars (DepVarID, RegionID, StatisticLabelID, OrderIndex) VALUES (300,300,1,1), (301,300,3,3), (302,300,6,6);
-- Area and precipitation choose the stations and are the regression variables, both expected to
-- raise the flows
INSERT INTO ROIUserParms (RegionID, StatisticLabelID, PosNegCorrelation, SimVar, RegVar) VALUES (300,40,1,1,1), (300,41,1,1,1);
INSERT INTO ClimateFactor (x, y, C2, C25, C100) VALUES
(-99.25,44.25,2.1,3.0,3.6),
(-98.25,44.25,2.16,3.13,3.73),
(-97.25,44.25,2.22,3.2,3.86),
(-96.25,44.25,2.28,3.33,3.99),
(-99.25,45.25,2.05,2.95,3.5),
(-98.25,45.25,2.11,3.02,3.59),
(-97.25,45.25,2.17,3.15,3.68),
(-96.25,45.25,2.23,3.22,3.89),
(-99.25,46.25,2.0,2.84,3.4),
(-98.25,46.25,2.06,2.97,3.45),
(-97.25,46.25,2.12,3.04,3.62),
(-96.25,46.25,2.18,3.17,3.79);
INSERT INTO STATION (StaID, Agency_cd, StationName, Latitude, Longitude, StateCode) VALUES
('30010001','USGS','Sample river 1',44.6,-98.9,'30'),
('30010002','USGS','Sample river 2',45.3,-98.0,'30'),
('30010003','USGS','Sample river 3',45.0,-97.4,'30'),
('30010004','USGS','Sample river 4',44.2,-99.3,'30'),
('30010005','USGS','Sample river 5',45.8,-97.9,'30'),
('30010006','USGS','Sample river 6',45.2,-98.3,'30'),
('30010007','USGS','Sample river 7',44.9,-98.6,'30'),
('30010008','USGS','Sample river 8',45.5,-98.7,'30'),
('30010009','USGS','Sample river 9',44.4,-97.6,'30'),
('30010010','USGS','Sample river 10',46.2,-96.8,'30'),
('30020011','USGS','Sample river 11',45.1,-98.1,'30'),
('30020012','USGS','Sample river 12',44.8,-98.2,'30');
INSERT INTO StationState (StaID, StateCode, ROI, ROIRegionID) VALUES
('30010001','30',1,1), ('30010002','30',2,1), ('30010003','30',3,1), ('30010004','30',4,1),
('30010005','30',5,1), ('30010006','30',6,1), ('30010007','30',7,1), ('30010008','30',8,1),
('30010009','30',9,1), ('30010010','30',10,1), ('30020011','30',11,2), ('30020012','30',12,2);
-- Drainage area (40), precipitation (41) and the flows PK2 (1), PK10 (3), PK100 (6) of each station;
-- station 6 has no precipitation, station 8 no PK100, station 2 an older PK2 that is not preferred.
-- The sample names no data source, and its IDs leave the last IDs of NssDatabase.sql's tables last.
INSERT INTO STATISTIC (StaID, StatisticLabelID, DataSourceID, IsPreferred, StatisticValue, YearsRec) VALUES
('30010001',40,NULL,'Y',12,NULL), ('30010001',41,NULL,'Y',27,NULL), ('30010001',1,NULL,'Y',133,22), ('30010001',3,NULL,'Y',310,22), ('30010001',6,NULL,'Y',917,22),
('30010002',40,NULL,'Y',40,NULL), ('30010002',41,NULL,'Y',31,NULL), ('30010002',1,NULL,'Y',311,35), ('30010002',1,NULL,'N',999,10), ('30010002',3,NULL,'Y',654,35), ('30010002',6,NULL,'Y',1460,35),
('30010003',40,NULL,'Y',18,NULL), ('30010003',41,NULL,'Y',33,NULL), ('30010003',1,NULL,'Y',232,18), ('30010003',3,NULL,'Y',519,18), ('30010003',6,NULL,'Y',1130,18),
('30010004',40,NULL,'Y',150,NULL), ('30010004',41,NULL,'Y',24,NULL), ('30010004',1,NULL,'Y',718,48), ('30010004',3,NULL,'Y',1560,48), ('30010004',6,NULL,'Y',4890,48),
('30010005',40,NULL,'Y',8,NULL), ('30010005',41,NULL,'Y',35,NULL), ('30010005',1,NULL,'Y',117,15), ('30010005',3,NULL,'Y',259,15), ('30010005',6,NULL,'Y',519,15),
('30010006',40,NULL,'Y',30,NULL), ('30010006',1,NULL,'Y',281,30), ('30010006',3,NULL,'Y',616,30), ('30010006',6,NULL,'Y',1500,30),
('30010007',40,NULL,'Y',55,NULL), ('30010007',41,NULL,'Y',29,NULL), ('30010007',1,NULL,'Y',386,41), ('30010007',3,NULL,'Y',822,41), ('30010007',6,NULL,'Y',2010,41),
('30010008',40,NULL,'Y',22,NULL), ('30010008',41,NULL,'Y',26,NULL), ('30010008',1,NULL,'Y',206,27), ('30010008',3,NULL,'Y',478,27),
('30010009',40,NULL,'Y',300,NULL), ('30010009',41,NULL,'Y',34,NULL), ('30010009',1,NULL,'Y',1610,60), ('30010009',3,NULL,'Y',3120,60), ('30010009',6,NULL,'Y',5870,60),
('30010010',40,NULL,'Y',5,NULL), ('30010010',41,NULL,'Y',38,NULL), ('30010010',1,NULL,'Y',108,12), ('30010010',3,NULL,'Y',245,12), ('30010010',6,NULL,'Y',476,12),
('30020011',40,NULL,'Y',26,NULL), ('30020011',41,NULL,'Y',30,NULL), ('30020011',1,NULL,'Y',247,33), ('30020011',3,NULL,'Y',543,33), ('30020011',6,NULL,'Y',1320,33),
('30020012',40,NULL,'Y',20,NULL), ('30020012',41,NULL,'Y',29,NULL), ('30020012',1,NULL,'Y',201,25), ('30020012',3,NULL,'Y',451,25), ('30020012',6,NULL,'Y',1170,25);
