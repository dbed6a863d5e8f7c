-- Baseline database (copapp.saf): schema and the rows start-up, the forms and a first small fleet
-- need. Run by the build with the sqlite3 tool; the program reads it through the SQL CE stand-in.
-- Conventions: SQL CE type names; each primary key is the unique index PK_<table>, in key order;
-- bit is 0/1. All data are made up for this program; countries and continents are real names.
-- H_FUEL_BALANCE is not here: start-up creates it. C_PARAMS_EFFICIENCY and C_PARAMS_LUBE stay
-- empty: start-up fills them.

-- 0/1: table and column metadata --------------------------------------------------------------

CREATE TABLE [0_TABLES] ([TABLE_NAME] nvarchar(100) NOT NULL, [SHOW_BIFUELS] bit, [SHOW_TECHS] bit);
CREATE UNIQUE INDEX [PK_0_TABLES] ON [0_TABLES] ([TABLE_NAME]);
-- Bifuel secondary vehicles are shown (and kept apart) where values differ per fuel.
INSERT INTO [0_TABLES] VALUES
('C_INPUT_VEHICLES_BIFUELS',0,0), ('C_INPUT_VEHICLES_BLENDS',1,0), ('C_INPUT_VEHICLES_TECHS',0,1),
('C_PARAMS_HOT',1,1), ('C_PARAMS_COLD',1,0), ('C_PARAMS_BETA_COR',1,0), ('C_PARAMS_CH4_COLD',1,0),
('C_PARAMS_N2ONH3',1,0), ('C_PARAMS_MILDEG',1,0), ('C_PARAMS_EFFICIENCY',1,0), ('C_PARAMS_LUBE',1,0),
('C_PARAMS_NMVOC',1,0), ('C_PARAMS_SCR',1,0), ('F_CF_AC',1,0), ('F_CF_BETA_VEH',1,0), ('F_CF_FUEL_EFFECTS',1,0),
('F_CF_MIL_DEG',1,0), ('F_EF_COLD',1,0), ('F_EF_EVAP',1,0), ('F_EF_HOT_BASE',1,0), ('F_EF_HOT_FINAL',1,0), ('F_EF_LUBE',1,0);

CREATE TABLE [1_COLUMNS] ([COLUMN_NAME] nvarchar(100) NOT NULL, [BAND_CAPTION] nvarchar(100),
  [CAPTION] nvarchar(100), [CAPTION_SMALL] nvarchar(100), [UNIT] nvarchar(50),
  [IS_PERC] bit, [IMPORT] bit, [TYPE] nvarchar(20), [ORDERBY] int);
CREATE UNIQUE INDEX [PK_1_COLUMNS] ON [1_COLUMNS] ([COLUMN_NAME]);
-- Captions of yearly inputs double as sheet names in exports and imports (Stock, Mean Activity,
-- Urban Peak Share ... are the names the importer looks for).
INSERT INTO [1_COLUMNS] VALUES
('POPULATION',NULL,'Stock','Stock','n',0,1,'INPUT',10),
('MILEAGE',NULL,'Mean Activity','Mean Activity','km',0,1,'INPUT',20),
('FLEET_MILEAGE',NULL,'Lifetime Cumulative Activity','Cumulative Activity','km',0,1,'INPUT',30),
('ACTIVITY',NULL,'Annual Activity','Annual Activity','km',0,0,'INPUT',40),
('FUEL_TANK_SIZE','Evaporation','Fuel Tank Size','Tank Size','l',0,1,'INPUT',300),
('CANISTER_SIZE','Evaporation','Canister Size','Canister Size','l',0,1,'INPUT',310),
('FUEL_INJECTION','Evaporation','Fuel Injection Share','Fuel Injection',NULL,1,1,'INPUT',320),
('EVAP_CONTROL','Evaporation','Evaporation Control Share','Evap. Control',NULL,1,1,'INPUT',330),
('RATIO_NO2_NOX',NULL,'NO2 NOx Ratio','NO2/NOx',NULL,1,1,'INPUT',500),
('RATIO_EC_PM',NULL,'EC PM Ratio','EC/PM',NULL,1,1,'INPUT',510),
('RATIO_OM_EC',NULL,'OM EC Ratio','OM/EC',NULL,0,1,'INPUT',520),
('AC_VEHICLES','Air conditioning','AC Equipped Share','Equipped',NULL,1,1,'INPUT',530),
('AC_VEHICLES_USAGE','Air conditioning','AC Usage Share','Usage',NULL,1,1,'INPUT',540),
('AXLES_NO',NULL,'Number of Axles','Axles',NULL,0,1,'INPUT',550),
('MIN_TEMP','Temperature','Min Temperature','Min','°C',0,1,'INPUT',600),
('MAX_TEMP','Temperature','Max Temperature','Max','°C',0,1,'INPUT',610),
('HUMIDITY',NULL,'Humidity','Humidity',NULL,1,1,'INPUT',620),
('RVP',NULL,'Reid Vapour Pressure','RVP','kPa',0,1,'INPUT',630),
('L_TRIP',NULL,'Mean Trip Length','Trip Length','km',0,1,'INPUT',640),
('T_TRIP',NULL,'Mean Trip Duration','Trip Duration','h',0,1,'INPUT',650),
('1_TECH_PERC','Technology share','Technology 1 Share','Technology 1',NULL,1,1,'INPUT',700),
('2_TECH_PERC','Technology share','Technology 2 Share','Technology 2',NULL,1,1,'INPUT',710),
('3_TECH_PERC','Technology share','Technology 3 Share','Technology 3',NULL,1,1,'INPUT',720),
('1_BLEND_PERC','Blend share','Blend 1 Share','Blend 1',NULL,1,1,'INPUT',730),
('2_BLEND_PERC','Blend share','Blend 2 Share','Blend 2',NULL,1,1,'INPUT',740),
('1_FOSSILBIO_PERC','Bio share','Blend 1 Bio Share','Blend 1',NULL,1,1,'INPUT',750),
('2_FOSSILBIO_PERC','Bio share','Blend 2 Bio Share','Blend 2',NULL,1,1,'INPUT',760),
('1_BIFUEL_PERC','Fuel share','Primary Fuel Share','Primary',NULL,1,1,'INPUT',770),
('2_BIFUEL_PERC','Fuel share','Secondary Fuel Share','Secondary',NULL,1,1,'INPUT',780),
('MILEAGE_FB','Fuel Balance','Mean Activity','Mean Activity','km',0,0,'INPUT',800),
('FLEET_MILEAGE_FB','Fuel Balance','Lifetime Cumulative Activity','Cumulative Activity','km',0,0,'INPUT',810),
('ACTIVITY_FB','Fuel Balance','Annual Activity','Annual Activity','km',0,0,'INPUT',820),
('1_BLEND_PERC_FB','Fuel Balance','Blend 1 Share','Blend 1',NULL,1,0,'INPUT',830),
('2_BLEND_PERC_FB','Fuel Balance','Blend 2 Share','Blend 2',NULL,1,0,'INPUT',840),
('1_FOSSILBIO_PERC_FB','Fuel Balance','Blend 1 Bio Share','Bio 1',NULL,1,0,'INPUT',850),
('2_FOSSILBIO_PERC_FB','Fuel Balance','Blend 2 Bio Share','Bio 2',NULL,1,0,'INPUT',860),
('1_BIFUEL_PERC_FB','Fuel Balance','Primary Fuel Share','Primary',NULL,1,0,'INPUT',870),
('2_BIFUEL_PERC_FB','Fuel Balance','Secondary Fuel Share','Secondary',NULL,1,0,'INPUT',880),
('ETBE',NULL,'ETBE Share','ETBE',NULL,1,1,'INPUT',900),
('ETBE_VALUE_FOSSIL','ETBE CO2','ETBE Fossil CO2','Fossil','g/g',0,1,'INPUT',910),
('ETBE_VALUE_BIO','ETBE CO2','ETBE Bio CO2','Bio','g/g',0,1,'INPUT',920),
('EENERGY_CONTENT',NULL,'ETBE Energy Content','Energy Content','MJ/kg',0,1,'INPUT',930),
('FAME',NULL,'FAME Share','FAME',NULL,1,1,'INPUT',940),
('FAME_VALUE_FOSSIL','FAME CO2','FAME Fossil CO2','Fossil','g/g',0,1,'INPUT',950),
('FAME_VALUE_BIO','FAME CO2','FAME Bio CO2','Bio','g/g',0,1,'INPUT',960),
('FENERGY_CONTENT',NULL,'FAME Energy Content','Energy Content','MJ/kg',0,1,'INPUT',970),
('ENERGY_CONTENT','Properties','Energy Content','Energy','MJ/kg',0,1,'INPUT',1000),
('HC_RATIO','Properties','H C Ratio','H:C',NULL,0,1,'INPUT',1010),
('OC_RATIO','Properties','O C Ratio','O:C',NULL,0,1,'INPUT',1020),
('DENSITY','Properties','Density','Density','kg/m3',0,1,'INPUT',1030),
('SULPHUR_CONTENT','Contents','Sulphur Content','Sulphur','ppm wt',0,1,'INPUT',1040),
('LEAD_CONTENT','Contents','Lead Content','Lead','ppm wt',0,1,'INPUT',1050),
('CADMIUM_CONTENT','Contents','Cadmium Content','Cadmium','ppm wt',0,1,'INPUT',1060),
('COPPER_CONTENT','Contents','Copper Content','Copper','ppm wt',0,1,'INPUT',1070),
('CHROMIUM_CONTENT','Contents','Chromium Content','Chromium','ppm wt',0,1,'INPUT',1080),
('NICKEL_CONTENT','Contents','Nickel Content','Nickel','ppm wt',0,1,'INPUT',1090),
('SELENIUM_CONTENT','Contents','Selenium Content','Selenium','ppm wt',0,1,'INPUT',1100),
('ZINC_CONTENT','Contents','Zinc Content','Zinc','ppm wt',0,1,'INPUT',1110),
('MERCURY_CONTENT','Contents','Mercury Content','Mercury','ppm wt',0,1,'INPUT',1120),
('ARSENIC_CONTENT','Contents','Arsenic Content','Arsenic','ppm wt',0,1,'INPUT',1130),
('FUEL_CONSUMPTION',NULL,'Statistical Energy Consumption','Consumption','TJ',0,1,'INPUT',1140),
('SHARE_REG','CO2 correction','New Registrations Share','Registrations',NULL,1,1,NULL,NULL),
('CAPACITY','CO2 correction','Engine Capacity','Capacity','cm3',0,1,NULL,NULL),
('MASS','CO2 correction','Vehicle Mass','Mass','kg',0,1,NULL,NULL),
('CO2_TA','CO2 correction','Type-Approval CO2','CO2','g/km',0,1,NULL,NULL),
('TIME_EFFECT','CO2 correction','Time Effect','Time Effect',NULL,0,0,NULL,NULL),
('RESULT','CO2 correction','Corrected CO2','Corrected CO2','g/km',0,0,NULL,NULL),
('INCLUDE',NULL,'Include','Include',NULL,0,0,NULL,NULL),
('VEH_ID',NULL,'Vehicle','Vehicle',NULL,0,0,NULL,NULL),
('CATEGORY_ID','Vehicle','Category','Category',NULL,0,0,NULL,NULL),
('FUEL_LABEL_ID','Vehicle','Fuel','Fuel',NULL,0,0,NULL,NULL),
('SEGMENT_ID','Vehicle','Segment','Segment',NULL,0,0,NULL,NULL),
('EURO_ID','Vehicle','Euro Standard','Euro Standard',NULL,0,0,NULL,NULL),
('1_TECH_ID','Technology','Technology 1','Technology 1',NULL,0,0,NULL,NULL),
('2_TECH_ID','Technology','Technology 2','Technology 2',NULL,0,0,NULL,NULL),
('3_TECH_ID','Technology','Technology 3','Technology 3',NULL,0,0,NULL,NULL),
('1_FUEL_ID',NULL,'Primary Fuel','Primary Fuel',NULL,0,0,NULL,NULL),
('2_FUEL_ID',NULL,'Secondary Fuel','Secondary Fuel',NULL,0,0,NULL,NULL),
('FUEL_ID',NULL,'Fuel Type','Fuel Type',NULL,0,0,NULL,NULL),
('FUEL_PRIMARY_ID',NULL,'Fuel Component','Fuel Component',NULL,0,0,NULL,NULL),
('FUEL_FOSSILBIO_ID',NULL,'Fuel Part','Fuel Part',NULL,0,0,NULL,NULL),
('FOSSILBIO_ID',NULL,'Fossil or Bio','Fossil or Bio',NULL,0,0,NULL,NULL),
('TECH_ID',NULL,'Technology','Technology',NULL,0,0,NULL,NULL),
('POLLUTANT_ID',NULL,'Pollutant','Pollutant',NULL,0,0,NULL,NULL),
('EMISSION_ID',NULL,'Emission Type','Emission Type',NULL,0,0,NULL,NULL),
('NMVOC_ID',NULL,'NMVOC Species','Species',NULL,0,0,NULL,NULL),
('MONTH_ID',NULL,'Month','Month',NULL,0,0,NULL,NULL),
('MODE_ID',NULL,'Driving Mode','Mode',NULL,0,0,NULL,NULL),
('SLOPE_ID',NULL,'Road Slope','Slope',NULL,0,0,NULL,NULL),
('LOAD_ID',NULL,'Load','Load',NULL,0,0,NULL,NULL),
('RANGE_ID',NULL,'Range','Range',NULL,0,0,NULL,NULL),
('N2ONH3_ID',NULL,'Hot or Cold','Hot or Cold',NULL,0,0,NULL,NULL),
('EVAP_ID',NULL,'Evaporation Type','Evaporation Type',NULL,0,0,NULL,NULL),
('AC_ID',NULL,'Humidity Class','Humidity Class',NULL,0,0,NULL,NULL),
('LUBE_SPEC_ID',NULL,'Lubricant Type','Lubricant Type',NULL,0,0,NULL,NULL),
('YEAR_ID',NULL,'Year','Year',NULL,0,0,NULL,NULL),
('EQUATION_ID','Hot parameters','Equation','Equation',NULL,0,0,NULL,NULL),
('MIN_SPEED','Hot parameters','Min Speed','Min Speed','km/h',0,1,NULL,NULL),
('MAX_SPEED','Hot parameters','Max Speed','Max Speed','km/h',0,1,NULL,NULL),
('ALPHA','Coefficients','Alpha','Alpha',NULL,0,1,NULL,NULL),
('BETA','Coefficients','Beta','Beta',NULL,0,1,NULL,NULL),
('GAMMA','Coefficients','Gamma','Gamma',NULL,0,1,NULL,NULL),
('DELTA','Coefficients','Delta','Delta',NULL,0,1,NULL,NULL),
('EPSILON','Coefficients','Epsilon','Epsilon',NULL,0,1,NULL,NULL),
('ZITA','Coefficients','Zita','Zita',NULL,0,1,NULL,NULL),
('HTA','Coefficients','Hta','Hta',NULL,0,1,NULL,NULL),
('THITA','Coefficients','Thita','Thita',NULL,0,1,NULL,NULL),
('RF','Reduction','Reduction Factor','Reduction',NULL,1,1,NULL,NULL),
('RF_BIO','Reduction','Bio Reduction Factor','Bio Reduction',NULL,1,1,NULL,NULL),
('REDUC',NULL,'Reduction','Reduction',NULL,1,1,NULL,NULL),
('CH4_COLD',NULL,'CH4 Cold Emission Factor','CH4 Cold','g/km',0,1,NULL,NULL),
('SULPHUR_MIN','Sulphur','Min Sulphur','Min','ppm wt',0,1,NULL,NULL),
('SULPHUR_MAX','Sulphur','Max Sulphur','Max','ppm wt',0,1,NULL,NULL),
('BASE_EF',NULL,'Base Emission Factor','Base EF','mg/km',0,1,NULL,NULL),
('KM19_AM','Degradation at 19 km/h','Slope A at 19 km/h','A','1/km',0,1,NULL,NULL),
('KM19_BM','Degradation at 19 km/h','Offset B at 19 km/h','B',NULL,0,1,NULL,NULL),
('KM63_AM','Degradation at 63 km/h','Slope A at 63 km/h','A','1/km',0,1,NULL,NULL),
('KM63_BM','Degradation at 63 km/h','Offset B at 63 km/h','B',NULL,0,1,NULL,NULL),
('MAX_MIL',NULL,'Max Mileage','Max Mileage','km',0,1,NULL,NULL),
('EFF_IMPROV',NULL,'Efficiency Improvement','Efficiency',NULL,0,1,NULL,NULL),
('LUBE_OLD','Lubricant consumption','Old Vehicles','Old','g/km',0,1,NULL,NULL),
('LUBE_NEW','Lubricant consumption','New Vehicles','New','g/km',0,1,NULL,NULL),
('A_PARAM',NULL,'A','A',NULL,0,1,NULL,NULL),
('B_PARAM',NULL,'B','B',NULL,0,1,NULL,NULL),
('C_PARAM',NULL,'C','C',NULL,0,1,NULL,NULL),
('D_PARAM',NULL,'D','D',NULL,0,1,NULL,NULL),
('HOT_COLD',NULL,'Exhaust Share','Exhaust',NULL,1,1,NULL,NULL),
('EVAP_ETHANOL',NULL,'Evaporation Share with Ethanol','Evap. Ethanol',NULL,1,1,NULL,NULL),
('EVAP_ETHER',NULL,'Evaporation Share with Ether','Evap. Ether',NULL,1,1,NULL,NULL),
('SER_UC_PERC',NULL,'SCR Usage','SCR Usage',NULL,1,1,NULL,NULL),
('GAS_E100','Petrol','E100','E100','%',1,1,NULL,NULL),
('GAS_150','Petrol','E150','E150','%',1,1,NULL,NULL),
('GAS_AROMATICS','Petrol','Aromatics','Aromatics','%',1,1,NULL,NULL),
('GAS_OLEFINS','Petrol','Olefins','Olefins','%',1,1,NULL,NULL),
('DSL_PCA','Diesel','Polycyclic Aromatics','PCA','%',1,1,NULL,NULL),
('DSL_CN','Diesel','Cetane Number','Cetane',NULL,0,1,NULL,NULL),
('DSL_T95','Diesel','T95','T95','°C',0,1,NULL,NULL),
('COLD_FACTOR',NULL,'Cold Over Hot Ratio','Cold/Hot',NULL,0,0,NULL,NULL),
('BETA_FACTOR',NULL,'Cold Mileage Share','Cold Share',NULL,1,0,NULL,NULL),
('BETA_FACTOR_VEH',NULL,'Cold Mileage Share','Cold Share',NULL,1,0,NULL,NULL),
('FUEL_EFFECTS_FACTOR',NULL,'Fuel Effect Factor','Fuel Effect',NULL,0,0,NULL,NULL),
('CONT_FACTOR',NULL,'Controlled','Controlled','g',0,0,NULL,NULL),
('UNCONT_FACTOR',NULL,'Uncontrolled','Uncontrolled','g',0,0,NULL,NULL),
('TL_EMISSIONS','Emissions','Total','Total','t',0,0,NULL,NULL),
('TL_NMVOC','Emissions','Total','Total',NULL,0,0,NULL,NULL),
('ENERGY_CONSUMPTION','Energy consumption','Total Energy','Total','TJ',0,0,NULL,NULL),
('ENERGY_CONSUMPTION_FOSSIL','Energy consumption','Fossil Energy','Fossil','TJ',0,0,NULL,NULL),
('ENERGY_CONSUMPTION_BIO','Energy consumption','Bio Energy','Bio','TJ',0,0,NULL,NULL),
('ENERGY_CONSUMPTION_DIURNAL','Energy consumption','Diurnal Energy','Diurnal','TJ',0,0,NULL,NULL),
('ENERGY_CONSUMPTION_REST','Energy consumption','Other Evaporation Energy','Other Evap.','TJ',0,0,NULL,NULL),
('VOLUME_FOSSIL','Volume','Fossil Volume','Fossil','m3',0,0,NULL,NULL),
('VOLUME_BIO','Volume','Bio Volume','Bio','m3',0,0,NULL,NULL),
('WEIGHT_LOW_TOTAL','Blend energy','Low Blend Total','Low Total','TJ',0,0,NULL,NULL),
('WEIGHT_LOW_HIGH','Blend energy','High Blend Total','High Total','TJ',0,0,NULL,NULL),
('ENERGY_CORRECTION',NULL,'Energy Correction','Correction',NULL,0,0,NULL,NULL),
('MIN_MAX',NULL,'Speed Range','Speed Range','km/h',0,0,NULL,NULL);
-- Per driving mode columns: <mode prefix><suffix>, e.g. OP_SHARE = Urban Off Peak Share.
INSERT INTO [1_COLUMNS]
SELECT m.column1 || s.column1, s.column2, m.column2 || s.column3, m.column2, s.column4, s.column5,
       s.column6, s.column7, s.column8 + m.column3
FROM (VALUES ('OP_','Urban Off Peak',1), ('PK_','Urban Peak',2), ('R_','Rural',3), ('H_','Highway',4)) m,
     (VALUES ('SHARE','Share',' Share',NULL,1,1,'INPUT',100),
             ('SPEED','Speed',' Speed','km/h',0,1,'INPUT',200),
             ('SHARE_EVAP','Evaporation share',' Evap Share',NULL,1,1,'INPUT',340),
             ('LOAD','Load',' Load',NULL,1,1,'INPUT',400),
             ('SLOPE_ID','Slope',' Slope',NULL,0,1,'INPUT',410),
             ('HOT_FACTOR','Hot emission factor',' Hot EF','g/km',0,0,NULL,NULL),
             ('MIL_DEG_FACTOR','Mileage degradation',' Degradation',NULL,0,0,NULL,NULL),
             ('AC_FACTOR','A/C correction',' AC Correction',NULL,0,0,NULL,NULL),
             ('LUBE_FACTOR','Lubricant emission factor',' Lubricant EF','g/km',0,0,NULL,NULL),
             ('EMISSIONS','Emissions','','t',0,0,NULL,NULL)) s;

-- A: lookup tables (ID, NAME, ORDER + extras) ----------------------------------------------------

CREATE TABLE [A_AC] ([AC_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_AC] ON [A_AC] ([AC_ID]);
INSERT INTO [A_AC] VALUES (1,'Humidity 20%',1), (2,'Humidity 50%',2), (3,'Humidity 80%',3);

-- FOSSILBIO_PERC is the fossil share of the blend; a fuel with two or more blends has blends.
-- AutoRun makes E5 (2) and B7 (8) the first blends of petrol and diesel.
CREATE TABLE [A_BLEND] ([BLEND_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [FUEL_ID] smallint, [FOSSILBIO_PERC] float);
CREATE UNIQUE INDEX [PK_A_BLEND] ON [A_BLEND] ([BLEND_ID]);
INSERT INTO [A_BLEND] VALUES (1,'E0',1,2,1.0), (2,'E5',2,2,0.95), (3,'E10',3,2,0.9), (4,'B0',4,3,1.0), (8,'B7',5,3,0.93);

CREATE TABLE [A_CATEGORY] ([CATEGORY_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_CATEGORY] ON [A_CATEGORY] ([CATEGORY_ID]);
INSERT INTO [A_CATEGORY] VALUES (1,'Passenger Cars',1), (2,'Light Commercial Vehicles',2),
  (3,'Heavy Duty Trucks',3), (4,'Buses',4), (5,'L-Category',5);

CREATE TABLE [A_CONTINENT] ([CONTINENT_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_CONTINENT] ON [A_CONTINENT] ([CONTINENT_ID]);
INSERT INTO [A_CONTINENT] VALUES (1,'Africa',1), (2,'Asia',2), (3,'Europe',3), (4,'North America',4),
  (5,'Oceania',5), (6,'South America',6);

-- The create form preselects the 3rd continent and the 117th country (United Kingdom, Europe).
CREATE TABLE [A_COUNTRY] ([COUNTRY_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [CONTINENT_ID] smallint, [CODE] nvarchar(2));
CREATE UNIQUE INDEX [PK_A_COUNTRY] ON [A_COUNTRY] ([COUNTRY_ID]);
INSERT INTO [A_COUNTRY] VALUES
(1,'Albania',1,3,'AL'), (2,'Algeria',2,1,'DZ'), (3,'Andorra',3,3,'AD'), (4,'Angola',4,1,'AO'),
(5,'Argentina',5,6,'AR'), (6,'Armenia',6,2,'AM'), (7,'Australia',7,5,'AU'), (8,'Austria',8,3,'AT'),
(9,'Azerbaijan',9,2,'AZ'), (10,'Bahrain',10,2,'BH'), (11,'Bangladesh',11,2,'BD'), (12,'Belarus',12,3,'BY'),
(13,'Belgium',13,3,'BE'), (14,'Bolivia',14,6,'BO'), (15,'Bosnia and Herzegovina',15,3,'BA'), (16,'Botswana',16,1,'BW'),
(17,'Brazil',17,6,'BR'), (18,'Bulgaria',18,3,'BG'), (19,'Cambodia',19,2,'KH'), (20,'Cameroon',20,1,'CM'),
(21,'Canada',21,4,'CA'), (22,'Chile',22,6,'CL'), (23,'China',23,2,'CN'), (24,'Colombia',24,6,'CO'),
(25,'Costa Rica',25,4,'CR'), (26,'Croatia',26,3,'HR'), (27,'Cuba',27,4,'CU'), (28,'Cyprus',28,3,'CY'),
(29,'Czechia',29,3,'CZ'), (30,'Denmark',30,3,'DK'), (31,'Dominican Republic',31,4,'DO'), (32,'Ecuador',32,6,'EC'),
(33,'Egypt',33,1,'EG'), (34,'El Salvador',34,4,'SV'), (35,'Estonia',35,3,'EE'), (36,'Ethiopia',36,1,'ET'),
(37,'Finland',37,3,'FI'), (38,'France',38,3,'FR'), (39,'Georgia',39,2,'GE'), (40,'Germany',40,3,'DE'),
(41,'Ghana',41,1,'GH'), (42,'Greece',42,3,'GR'), (43,'Guatemala',43,4,'GT'), (44,'Honduras',44,4,'HN'),
(45,'Hungary',45,3,'HU'), (46,'Iceland',46,3,'IS'), (47,'India',47,2,'IN'), (48,'Indonesia',48,2,'ID'),
(49,'Iran',49,2,'IR'), (50,'Iraq',50,2,'IQ'), (51,'Ireland',51,3,'IE'), (52,'Israel',52,2,'IL'),
(53,'Italy',53,3,'IT'), (54,'Jamaica',54,4,'JM'), (55,'Japan',55,2,'JP'), (56,'Jordan',56,2,'JO'),
(57,'Kazakhstan',57,2,'KZ'), (58,'Kenya',58,1,'KE'), (59,'Kuwait',59,2,'KW'), (60,'Kyrgyzstan',60,2,'KG'),
(61,'Latvia',61,3,'LV'), (62,'Lebanon',62,2,'LB'), (63,'Liechtenstein',63,3,'LI'), (64,'Lithuania',64,3,'LT'),
(65,'Luxembourg',65,3,'LU'), (66,'Madagascar',66,1,'MG'), (67,'Malaysia',67,2,'MY'), (68,'Malta',68,3,'MT'),
(69,'Mexico',69,4,'MX'), (70,'Moldova',70,3,'MD'), (71,'Monaco',71,3,'MC'), (72,'Mongolia',72,2,'MN'),
(73,'Montenegro',73,3,'ME'), (74,'Morocco',74,1,'MA'), (75,'Mozambique',75,1,'MZ'), (76,'Namibia',76,1,'NA'),
(77,'Nepal',77,2,'NP'), (78,'Netherlands',78,3,'NL'), (79,'New Zealand',79,5,'NZ'), (80,'Nicaragua',80,4,'NI'),
(81,'Nigeria',81,1,'NG'), (82,'North Macedonia',82,3,'MK'), (83,'Norway',83,3,'NO'), (84,'Oman',84,2,'OM'),
(85,'Pakistan',85,2,'PK'), (86,'Panama',86,4,'PA'), (87,'Paraguay',87,6,'PY'), (88,'Peru',88,6,'PE'),
(89,'Philippines',89,2,'PH'), (90,'Poland',90,3,'PL'), (91,'Portugal',91,3,'PT'), (92,'Qatar',92,2,'QA'),
(93,'Romania',93,3,'RO'), (94,'Russia',94,3,'RU'), (95,'Rwanda',95,1,'RW'), (96,'San Marino',96,3,'SM'),
(97,'Saudi Arabia',97,2,'SA'), (98,'Senegal',98,1,'SN'), (99,'Serbia',99,3,'RS'), (100,'Singapore',100,2,'SG'),
(101,'Slovakia',101,3,'SK'), (102,'Slovenia',102,3,'SI'), (103,'South Africa',103,1,'ZA'), (104,'South Korea',104,2,'KR'),
(105,'Spain',105,3,'ES'), (106,'Sri Lanka',106,2,'LK'), (107,'Sweden',107,3,'SE'), (108,'Switzerland',108,3,'CH'),
(109,'Syria',109,2,'SY'), (110,'Tanzania',110,1,'TZ'), (111,'Thailand',111,2,'TH'), (112,'Tunisia',112,1,'TN'),
(113,'Turkey',113,2,'TR'), (114,'Uganda',114,1,'UG'), (115,'Ukraine',115,3,'UA'), (116,'United Arab Emirates',116,2,'AE'),
(117,'United Kingdom',117,3,'GB'), (118,'United States',118,4,'US'), (119,'Uruguay',119,6,'UY'), (120,'Uzbekistan',120,2,'UZ'),
(121,'Venezuela',121,6,'VE'), (122,'Vietnam',122,2,'VN'), (123,'Zambia',123,1,'ZM'), (124,'Zimbabwe',124,1,'ZW');

CREATE TABLE [A_CRF] ([CRF_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_CRF] ON [A_CRF] ([CRF_ID]);
-- CRF lists: 1 is written as summed (TJ), 2 to 4 divided by 1000; 5 to 8 write notation labels.
INSERT INTO [A_CRF] VALUES (1,'Fuel consumption',1), (2,'CO2',2), (3,'CH4',3), (4,'N2O',4), (5,'Net calorific value',5),
  (6,'CO2 method',6), (7,'CH4 method',7), (8,'N2O method',8);

CREATE TABLE [A_EMISSION] ([EMISSION_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_EMISSION] ON [A_EMISSION] ([EMISSION_ID]);
INSERT INTO [A_EMISSION] VALUES (1,'Hot',1), (2,'Cold',2), (3,'Evaporation',3), (5,'Air Conditioning',4),
  (13,'SCR',5), (14,'Lubricant',6), (15,'Tyre Wear',7), (16,'Brake Wear',8), (17,'Road Abrasion',9);

-- NAME is the formula, evaluated by NCalc after LOG, EXP, POW become Log, Exp, Pow (Log takes a base:
-- E is set to e). Hot: SPEED, E, ALPHA..THITA; cold (24, no POW): SPEED, TEMP, E, ALPHA..GAMMA.
CREATE TABLE [A_EQUATION] ([EQUATION_ID] smallint NOT NULL, [NAME] nvarchar(255), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_EQUATION] ON [A_EQUATION] ([EQUATION_ID]);
INSERT INTO [A_EQUATION] VALUES
(1,'ALPHA + BETA*SPEED',1),
(2,'ALPHA + BETA*SPEED + GAMMA*POW(SPEED,2)',2),
(3,'(ALPHA + GAMMA*SPEED + EPSILON*POW(SPEED,2)) / (1 + BETA*SPEED + DELTA*POW(SPEED,2))',3),
(4,'ALPHA*POW(SPEED,BETA)',4),
(5,'ALPHA + BETA*LOG(SPEED,E)',5),
(6,'ALPHA*EXP(BETA*SPEED)',6),
(24,'ALPHA*SPEED + BETA*TEMP + GAMMA',7);

CREATE TABLE [A_EURO] ([EURO_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [EURO_NO] smallint);
CREATE UNIQUE INDEX [PK_A_EURO] ON [A_EURO] ([EURO_ID]);
INSERT INTO [A_EURO] VALUES (8,'Conventional',1,0), (9,'Euro 1',2,1), (10,'Euro 2',3,2), (11,'Euro 3',4,3),
  (12,'Euro 4',5,4), (13,'Euro 5',6,5), (14,'Euro 6',7,6);

CREATE TABLE [A_EVAP] ([EVAP_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_EVAP] ON [A_EVAP] ([EVAP_ID]);
INSERT INTO [A_EVAP] VALUES (1,'Diurnal',1), (2,'Warm Soak Carburettor',2), (3,'Hot Soak Carburettor',3),
  (4,'Hot Soak Fuel Injection',4), (5,'Warm Running Losses Carburettor',5), (6,'Hot Running Losses Carburettor',6),
  (7,'Hot Running Losses Fuel Injection',7), (1007,'Two-Wheeler Diurnal',8),
  (1008,'Two-Wheeler Hot Running Carburettor',9), (1009,'Two-Wheeler Hot Running Fuel Injection',10),
  (1010,'Two-Wheeler Hot Soak Carburettor',11), (1011,'Two-Wheeler Hot Soak Fuel Injection',12);

-- 1_FUEL_FOSSILBIO_ID: fossil part; 2_FUEL_FOSSILBIO_ID: bio part (0 = none).
CREATE TABLE [A_FUEL] ([FUEL_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [1_FUEL_FOSSILBIO_ID] smallint, [2_FUEL_FOSSILBIO_ID] smallint);
CREATE UNIQUE INDEX [PK_A_FUEL] ON [A_FUEL] ([FUEL_ID]);
INSERT INTO [A_FUEL] VALUES (2,'Petrol',1,2,12), (3,'Diesel',2,3,11), (4,'LPG',3,4,0), (6,'CNG',4,6,0),
  (9,'Hydrogen',5,9,0), (10,'Electricity',6,10,0);

CREATE TABLE [A_FUEL_FOSSILBIO] ([FUEL_FOSSILBIO_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_FUEL_FOSSILBIO] ON [A_FUEL_FOSSILBIO] ([FUEL_FOSSILBIO_ID]);
INSERT INTO [A_FUEL_FOSSILBIO] VALUES (2,'Petrol',1), (3,'Diesel',2), (4,'LPG',3), (6,'CNG',4), (9,'Hydrogen',5),
  (10,'Electricity',6), (11,'Biodiesel',7), (12,'Bioethanol',8), (13,'ETBE',9), (14,'FAME',10),
  (15,'Lubricant',11), (16,'Urea',12);

CREATE TABLE [A_FOSSILBIO] ([FOSSILBIO_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_FOSSILBIO] ON [A_FOSSILBIO] ([FOSSILBIO_ID]);
INSERT INTO [A_FOSSILBIO] VALUES (1,'Fossil',1), (2,'Bio',2), (3,'Lubricant',3), (4,'SCR',4), (5,'Electricity',5);

CREATE TABLE [A_FUEL_LABEL] ([FUEL_LABEL_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_FUEL_LABEL] ON [A_FUEL_LABEL] ([FUEL_LABEL_ID]);
INSERT INTO [A_FUEL_LABEL] VALUES (1,'Petrol',1), (3,'Diesel',2), (8,'LPG Bifuel',3), (9,'CNG Bifuel',4), (11,'CNG',5);

-- ENERGY_NAME names the component in the statistical energy consumption form.
CREATE TABLE [A_FUEL_PRIMARY] ([FUEL_PRIMARY_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [FUEL_FOSSILBIO_ID] smallint, [FUEL_ID] smallint, [ENERGY_NAME] nvarchar(100));
CREATE UNIQUE INDEX [PK_A_FUEL_PRIMARY] ON [A_FUEL_PRIMARY] ([FUEL_PRIMARY_ID]);
INSERT INTO [A_FUEL_PRIMARY] VALUES (1,'Petrol',1,2,2,'Petrol Energy'), (2,'Diesel',2,3,3,'Diesel Energy'),
  (3,'LPG',3,4,4,'LPG Energy'), (4,'CNG',4,6,6,'CNG Energy'), (5,'Bioethanol',5,12,2,'Bioethanol Energy'),
  (6,'Biodiesel',6,11,3,'Biodiesel Energy');

CREATE TABLE [A_HOUR] ([HOUR_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_HOUR] ON [A_HOUR] ([HOUR_ID]);
INSERT INTO [A_HOUR] WITH RECURSIVE h(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM h WHERE i < 24)
  SELECT i, printf('%02d:00', i - 1), i FROM h;

CREATE TABLE [A_LOAD] ([LOAD_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_LOAD] ON [A_LOAD] ([LOAD_ID]);
INSERT INTO [A_LOAD] VALUES (-1,'None',0), (1,'0%',1), (2,'50%',2), (3,'100%',3);

-- Lubricant consumption of old and new vehicles (g/km, made up).
CREATE TABLE [A_LUBE_CAT] ([LUBE_CAT_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [OLD_VAL] float, [NEW_VAL] float);
CREATE UNIQUE INDEX [PK_A_LUBE_CAT] ON [A_LUBE_CAT] ([LUBE_CAT_ID]);
INSERT INTO [A_LUBE_CAT] VALUES (1,'Light Duty 4-Stroke',1,0.8,0.4), (2,'Heavy Duty',2,4.0,2.0), (3,'Two-Wheeler',3,1.5,0.8);

CREATE TABLE [A_LUBE_SPEC] ([LUBE_SPEC_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_LUBE_SPEC] ON [A_LUBE_SPEC] ([LUBE_SPEC_ID]);
INSERT INTO [A_LUBE_SPEC] VALUES (1,'Light Duty',1), (2,'Heavy Duty',2);

CREATE TABLE [A_MILDEG] ([MILDEG_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_MILDEG] ON [A_MILDEG] ([MILDEG_ID]);
INSERT INTO [A_MILDEG] VALUES (1,'No Effect',1), (2,'Without I/M',2), (3,'With I/M',3), (4,'User Values',4);

CREATE TABLE [A_MODE] ([MODE_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_MODE] ON [A_MODE] ([MODE_ID]);
INSERT INTO [A_MODE] VALUES (-1,'None',0), (1,'Urban Peak',2), (2,'Urban Off Peak',1), (3,'Rural',3), (4,'Highway',4);

CREATE TABLE [A_MONTH] ([MONTH_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_MONTH] ON [A_MONTH] ([MONTH_ID]);
INSERT INTO [A_MONTH] VALUES (1,'January',1), (2,'February',2), (3,'March',3), (4,'April',4), (5,'May',5),
  (6,'June',6), (7,'July',7), (8,'August',8), (9,'September',9), (10,'October',10), (11,'November',11),
  (12,'December',12);

CREATE TABLE [A_N2ONH3] ([N2ONH3_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_N2ONH3] ON [A_N2ONH3] ([N2ONH3_ID]);
INSERT INTO [A_N2ONH3] VALUES (1,'Hot',1), (2,'Cold',2);

-- NMVOC_CAT: 1 alkines (mass share of NMVOC), 2 PAH/POP, 3 furans.
CREATE TABLE [A_NMVOC] ([NMVOC_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint,
  [NMVOC_CAT] smallint);
CREATE UNIQUE INDEX [PK_A_NMVOC] ON [A_NMVOC] ([NMVOC_ID]);
INSERT INTO [A_NMVOC] VALUES (1,'Ethane',1,1), (2,'Propane',2,1), (3,'Benzene',3,1), (4,'Toluene',4,1),
  (5,'Naphthalene',5,2), (6,'Benzo(a)pyrene',6,2), (7,'PCDD/F',7,3);

-- 9 is left out: the program has no unit for it.
CREATE TABLE [A_POLLUTANT] ([POLLUTANT_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_POLLUTANT] ON [A_POLLUTANT] ([POLLUTANT_ID]);
INSERT INTO [A_POLLUTANT] VALUES (1,'CO',1), (2,'NOx',2), (3,'VOC',3), (4,'PM Exhaust',4), (5,'Energy Consumption',5),
  (6,'CH4',6), (7,'NH3',7), (8,'N2O',8), (10,'NMVOC',9), (11,'CO2',10), (12,'SO2',11), (13,'Pb',12), (14,'Cd',13),
  (15,'Cu',14), (16,'Cr',15), (17,'Ni',16), (18,'Se',17), (19,'Zn',18), (20,'NO',19), (21,'NO2',20),
  (22,'PM2.5',21), (23,'PM10',22), (24,'BC',23), (25,'OM',24), (26,'Hg',25), (27,'As',26),
  (28,'Lubricant Consumption',27), (29,'TSP',28);

CREATE TABLE [A_RANGE] ([RANGE_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_RANGE] ON [A_RANGE] ([RANGE_ID]);
INSERT INTO [A_RANGE] VALUES (-1,'None',0), (1,'Range 1',1), (2,'Range 2',2), (3,'Range 3',3);

CREATE TABLE [A_SEGMENT] ([SEGMENT_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_SEGMENT] ON [A_SEGMENT] ([SEGMENT_ID]);
INSERT INTO [A_SEGMENT] VALUES (1,'Mini',1), (2,'Small',2), (3,'Medium',3), (4,'Large-SUV-Executive',4),
  (41,'2-Stroke',5), (5,'N1-I',6), (6,'N1-II',7), (7,'N1-III',8), (10,'Rigid 14 - 20 t',9),
  (11,'Articulated 34 - 40 t',10), (20,'Urban Buses Standard',11), (21,'Coaches Standard',12),
  (33,'Mopeds 2-Stroke <50 cm3',13), (34,'Mopeds 4-Stroke <50 cm3',14), (35,'Motorcycles 2-Stroke >50 cm3',15),
  (36,'Motorcycles 4-Stroke <250 cm3',16), (37,'Motorcycles 4-Stroke 250 - 750 cm3',17),
  (38,'Motorcycles 4-Stroke >750 cm3',18), (39,'Quad and ATV',19), (40,'Micro-Car',20);

-- VALUE: road gradient in percent (used to read slopes from imported sheets).
CREATE TABLE [A_SLOPE] ([SLOPE_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint, [VALUE] float);
CREATE UNIQUE INDEX [PK_A_SLOPE] ON [A_SLOPE] ([SLOPE_ID]);
INSERT INTO [A_SLOPE] VALUES (-1,'None',0,NULL), (1,'-6%',1,-6), (2,'-4%',2,-4), (3,'-2%',3,-2), (4,'0%',4,0),
  (5,'2%',5,2), (6,'4%',6,4), (7,'6%',7,6);

CREATE TABLE [A_TECH] ([TECH_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint, [HAS_SCR] bit);
CREATE UNIQUE INDEX [PK_A_TECH] ON [A_TECH] ([TECH_ID]);
INSERT INTO [A_TECH] VALUES (1,'No Technology',1,0), (2,'GDI',2,0), (3,'PFI',3,0), (4,'GDI+GPF',4,0), (5,'PFI+TWC',5,0),
  (6,'GDI+LNT',6,0), (7,'DOC',7,0), (8,'Conventional',8,0), (9,'DPF',9,0), (10,'SCR',10,1), (11,'DPF+SCR',11,1),
  (12,'LNT+DPF',12,0), (13,'EGR',13,0), (14,'DPF with Software Update',14,0);

CREATE TABLE [A_YEAR] ([YEAR_ID] smallint NOT NULL, [NAME] nvarchar(100), [ORDER] smallint);
CREATE UNIQUE INDEX [PK_A_YEAR] ON [A_YEAR] ([YEAR_ID]);
INSERT INTO [A_YEAR] WITH RECURSIVE y(i) AS (SELECT 1970 UNION ALL SELECT i + 1 FROM y WHERE i < 2050)
  SELECT i, CAST(i AS TEXT), i - 1969 FROM y;

-- B: vehicles and fixed distributions ---------------------------------------------------------

-- A made-up first fleet. Bifuel pair: the secondary vehicle is VEH_ID + 20000 and both rows name
-- the pair in 1_VEH_ID/2_VEH_ID; the primary runs on 1_FUEL_ID, the secondary on 2_FUEL_ID.
CREATE TABLE [B_VEHICLES] ([VEH_ID] smallint NOT NULL, [CATEGORY_ID] smallint NOT NULL,
  [FUEL_LABEL_ID] smallint NOT NULL, [SEGMENT_ID] smallint NOT NULL, [EURO_ID] smallint NOT NULL,
  [1_TECH_ID] smallint, [2_TECH_ID] smallint, [3_TECH_ID] smallint,
  [1_FUEL_ID] smallint NOT NULL, [2_FUEL_ID] smallint, [1_VEH_ID] smallint, [2_VEH_ID] smallint,
  [LUBE_CAT_ID] smallint, [LUBE_SPEC_ID] smallint NOT NULL, [YEAR_IN] smallint,
  [CO2_START] smallint, [CO2_END] smallint, [IS_COPERT4] bit);
CREATE UNIQUE INDEX [PK_B_VEHICLES] ON [B_VEHICLES] ([VEH_ID]);
INSERT INTO [B_VEHICLES] VALUES
(1,1,1,2,11,NULL,NULL,NULL,2,NULL,NULL,NULL,1,1,2001,NULL,NULL,0),   -- petrol car, small, Euro 3
(2,1,1,3,14,2,3,NULL,2,NULL,NULL,NULL,1,1,2015,2015,2025,0),        -- petrol car, medium, Euro 6, GDI/PFI
(3,1,3,3,13,9,14,NULL,3,NULL,NULL,NULL,1,1,2010,NULL,NULL,0),       -- diesel car, medium, Euro 5, DPF
(4,1,3,4,14,11,NULL,NULL,3,NULL,NULL,NULL,1,1,2015,2015,2025,0),    -- diesel car, large, Euro 6, DPF+SCR
(5,2,3,7,12,NULL,NULL,NULL,3,NULL,NULL,NULL,1,1,2006,NULL,NULL,0),  -- diesel van N1-III, Euro 4
(6,3,3,10,13,13,10,NULL,3,NULL,NULL,NULL,2,2,2009,NULL,NULL,0),     -- rigid truck 14-20 t, Euro 5, EGR/SCR
(7,4,3,20,14,11,NULL,NULL,3,NULL,NULL,NULL,2,2,2013,NULL,NULL,0),   -- urban bus, Euro 6
(8,5,1,36,12,NULL,NULL,NULL,2,NULL,NULL,NULL,3,1,2016,NULL,NULL,0), -- motorcycle <250 cm3, Euro 4
(9,1,8,3,13,NULL,NULL,NULL,2,4,9,20009,1,1,2010,NULL,NULL,0),       -- LPG bifuel car on petrol
(20009,1,8,3,13,NULL,NULL,NULL,2,4,9,20009,1,1,2010,NULL,NULL,0);   -- the same car on LPG

-- Default blends per fuel and segment: BLEND_PERC is the share of 1_BLEND_ID, the rest is 2_BLEND_ID.
-- Segment 1 holds the main blend of the fuel (Vehicles > Blend Share > Set main fuels).
CREATE TABLE [B_PARAMS_DEFAULT_FUELBLENDS] ([FUEL_ID] smallint NOT NULL, [SEGMENT_ID] smallint NOT NULL,
  [1_BLEND_ID] smallint, [2_BLEND_ID] smallint, [BLEND_PERC] float);
CREATE UNIQUE INDEX [PK_B_PARAMS_DEFAULT_FUELBLENDS] ON [B_PARAMS_DEFAULT_FUELBLENDS] ([FUEL_ID], [SEGMENT_ID]);
INSERT INTO [B_PARAMS_DEFAULT_FUELBLENDS] VALUES (2,1,2,3,0.7), (3,1,4,8,0.2), (2,2,2,3,0.7), (2,3,2,3,0.7), (2,36,2,3,0.8),
  (3,3,4,8,0.2), (3,4,4,8,0.2), (3,7,4,8,0.2), (3,10,4,8,0.1), (3,20,4,8,0.1);

-- Parking: start hour, parking time (minutes) and share of parkings; trips: length (km) and share.
CREATE TABLE [B_PARAMS_EVAP_PARK] ([HOUR_ID] smallint NOT NULL, [DURATION] float, [PERC] float);
INSERT INTO [B_PARAMS_EVAP_PARK] VALUES (8,540,0.3), (13,60,0.2), (18,840,0.35), (21,120,0.15);
CREATE TABLE [B_PARAMS_EVAP_TRIP] ([TRIP_DISTR] float, [PERC] float);
INSERT INTO [B_PARAMS_EVAP_TRIP] VALUES (3,0.35), (10,0.4), (30,0.25);

CREATE TABLE [B_PARAMS_MILDEG_VALUES] ([MILDEG_ID] smallint NOT NULL, [VEH_ID] smallint NOT NULL,
  [POLLUTANT_ID] smallint NOT NULL, [KM19_AM] float, [KM19_BM] float, [KM63_AM] float,
  [KM63_BM] float, [MAX_MIL] float);

-- Yearly fuel-consumption correction (l/100 km) for the CO2 correction of new cars.
CREATE TABLE [B_CO2_CORRECTION_TE] ([FUEL_LABEL_ID] smallint NOT NULL, [YEAR_CORRECTION] smallint NOT NULL,
  [TIME_EFFECT] float);
INSERT INTO [B_CO2_CORRECTION_TE] VALUES (1,2015,0.3), (1,2016,0.35), (1,2017,0.4), (1,2018,0.45),
  (3,2015,0.25), (3,2016,0.3), (3,2017,0.35), (3,2018,0.4);

-- NFR sheet columns (1-based, E = 5) and the pollutants summed into them; 1032 to 1037 are the energy
-- of liquid, gaseous, biomass and other fuels and the activity that the NFR export works out itself.
CREATE TABLE [B_NFR_COLS] ([COL_NUM] smallint NOT NULL, [POLLUTANT_ID] smallint, [MULTIPLIER] float);
INSERT INTO [B_NFR_COLS] VALUES (5,2,0.001), (6,10,0.001), (7,12,0.001), (8,7,0.001), (9,22,0.001), (10,23,0.001),
  (11,29,0.001), (12,24,0.001), (13,1,0.001), (14,13,0.001), (15,14,0.001), (16,26,0.001), (17,27,0.001),
  (18,16,0.001), (19,15,0.001), (20,17,0.001), (21,18,0.001), (22,19,0.001),
  (32,1032,1), (34,1034,1), (35,1035,1), (36,1036,1), (37,1037,1);
-- Notation keys for the NFR cells the program has no number for (rows 27 to 33: the vehicle
-- categories, evaporation, tyre and brake wear, road abrasion).
CREATE TABLE [B_NFR_KEYS] ([ROW] smallint NOT NULL, [COL_NUM] smallint NOT NULL, [NFR_KEY] nvarchar(100));
CREATE UNIQUE INDEX [PK_B_NFR_KEYS] ON [B_NFR_KEYS] ([ROW], [COL_NUM]);
INSERT INTO [B_NFR_KEYS] SELECT r.column1, c.column1, c.column2
FROM (VALUES (27), (28), (29), (30), (31), (32), (33)) r,
     (VALUES (23,'NE'), (24,'NE'), (25,'NE'), (26,'NE'), (27,'NE'), (28,'NE'), (29,'NE'), (30,'NE'), (33,'NO')) c;
INSERT INTO [B_NFR_KEYS] VALUES (31,5,'NA'), (31,7,'NA'), (31,8,'NA'), (31,9,'NA'), (31,10,'NA'), (31,11,'NA'),
  (31,12,'NA'), (31,13,'NA');
-- CRF cells: list, template sheet, row, and the category, fossil/bio part and fuel part whose
-- grouped results are summed into it (year columns are found by the years in row 4).
CREATE TABLE [B_CRF_EXPORT] ([CRF_ID] smallint NOT NULL, [SHEET_NAME] nvarchar(100), [CELL_ROW] int,
  [CATEGORY_ID] smallint, [FOSSILBIO_ID] smallint, [FUEL_FOSSILBIO_ID] smallint, [POLLUTANT_ID] smallint);
INSERT INTO [B_CRF_EXPORT] SELECT l.column1, l.column2, r.column1, r.column2, r.column3, r.column4, l.column3
FROM (VALUES (1,'Fuel',5), (2,'CO2',11), (3,'CH4',6), (4,'N2O',8)) l,
     (VALUES (5,1,1,2), (5,1,1,13), (6,1,1,3), (6,1,1,14), (7,1,1,4), (8,1,2,11), (8,1,2,12), (8,1,2,13), (8,1,2,14),
             (9,2,1,3), (9,2,1,14), (10,2,2,11), (10,2,2,14), (11,3,1,3), (11,3,1,14), (11,4,1,3), (11,4,1,14),
             (12,3,2,11), (12,3,2,14), (12,4,2,11), (12,4,2,14), (13,5,1,2), (13,5,1,13), (14,5,2,12), (14,5,2,13)) r;
INSERT INTO [B_CRF_EXPORT] VALUES (5,'Fuel',16,NULL,NULL,NULL,NULL), (6,'CO2',16,NULL,NULL,NULL,NULL),
  (7,'CH4',16,NULL,NULL,NULL,NULL), (8,'N2O',16,NULL,NULL,NULL,NULL);

-- C: baseline inputs and parameters (E_ tables of a project override them) ---------------------

CREATE TABLE [C_INPUT_VEHICLES] ([VEH_ID] smallint NOT NULL,
  [POPULATION] float, [MILEAGE] float, [FLEET_MILEAGE] float, [ACTIVITY] float,
  [OP_SHARE] float, [PK_SHARE] float, [R_SHARE] float, [H_SHARE] float,
  [OP_SPEED] float, [PK_SPEED] float, [R_SPEED] float, [H_SPEED] float,
  [FUEL_TANK_SIZE] float, [CANISTER_SIZE] float, [FUEL_INJECTION] float, [EVAP_CONTROL] float,
  [OP_SHARE_EVAP] float, [PK_SHARE_EVAP] float, [R_SHARE_EVAP] float, [H_SHARE_EVAP] float,
  [OP_LOAD] float, [PK_LOAD] float, [R_LOAD] float, [H_LOAD] float,
  [OP_SLOPE_ID] smallint, [PK_SLOPE_ID] smallint, [R_SLOPE_ID] smallint, [H_SLOPE_ID] smallint,
  [RATIO_NO2_NOX] float, [RATIO_EC_PM] float, [RATIO_OM_EC] float,
  [AC_VEHICLES] float, [AC_VEHICLES_USAGE] float, [AXLES_NO] float);
CREATE UNIQUE INDEX [PK_C_INPUT_VEHICLES] ON [C_INPUT_VEHICLES] ([VEH_ID]);
INSERT INTO [C_INPUT_VEHICLES] ([VEH_ID], [POPULATION], [MILEAGE], [FLEET_MILEAGE],
  [OP_SHARE], [PK_SHARE], [R_SHARE], [H_SHARE], [OP_SPEED], [PK_SPEED], [R_SPEED], [H_SPEED],
  [RATIO_NO2_NOX], [RATIO_EC_PM], [RATIO_OM_EC]) VALUES
(1,250000,9000,120000,0.25,0.15,0.4,0.2,30,15,65,110,0.04,0.15,2.0),
(2,180000,11000,45000,0.25,0.15,0.4,0.2,30,15,65,110,0.05,0.2,1.5),
(3,150000,16000,110000,0.2,0.1,0.4,0.3,30,15,65,115,0.3,0.75,0.3),
(4,60000,18000,50000,0.2,0.1,0.4,0.3,30,15,65,115,0.2,0.4,0.8),
(5,40000,20000,180000,0.3,0.15,0.35,0.2,28,14,60,100,0.25,0.65,0.4),
(6,8000,45000,400000,0.1,0.05,0.35,0.5,25,15,60,85,0.15,0.6,0.5),
(7,2500,50000,300000,0.4,0.3,0.2,0.1,18,12,45,70,0.1,0.5,0.6),
(8,70000,3000,15000,0.35,0.2,0.35,0.1,30,20,55,80,0.05,0.1,3.0),
(9,20000,14000,90000,0.25,0.15,0.4,0.2,30,15,65,110,0.04,0.15,2.0),
(20009,20000,14000,90000,0.25,0.15,0.4,0.2,30,15,65,110,0.04,0.15,2.0);
-- Evaporation and air conditioning inputs for the petrol cars.
UPDATE [C_INPUT_VEHICLES] SET [FUEL_TANK_SIZE] = 50, [CANISTER_SIZE] = 1.2, [FUEL_INJECTION] = 1, [EVAP_CONTROL] = 1,
  [OP_SHARE_EVAP] = 0.25, [PK_SHARE_EVAP] = 0.15, [R_SHARE_EVAP] = 0.4, [H_SHARE_EVAP] = 0.2,
  [AC_VEHICLES] = 0.85, [AC_VEHICLES_USAGE] = 0.5 WHERE [VEH_ID] IN (1, 2, 9);
-- The motorcycle's tank has no canister.
UPDATE [C_INPUT_VEHICLES] SET [FUEL_TANK_SIZE] = 12, [CANISTER_SIZE] = 0, [FUEL_INJECTION] = 1, [EVAP_CONTROL] = 0,
  [OP_SHARE_EVAP] = 0.35, [PK_SHARE_EVAP] = 0.2, [R_SHARE_EVAP] = 0.35, [H_SHARE_EVAP] = 0.1 WHERE [VEH_ID] = 8;
-- Road slope, load and axles for the truck and the bus.
UPDATE [C_INPUT_VEHICLES] SET [OP_LOAD] = 0.5, [PK_LOAD] = 0.5, [R_LOAD] = 0.5, [H_LOAD] = 0.5,
  [OP_SLOPE_ID] = 4, [PK_SLOPE_ID] = 4, [R_SLOPE_ID] = 4, [H_SLOPE_ID] = 4, [AXLES_NO] = 2 WHERE [VEH_ID] IN (6, 7);

CREATE TABLE [C_INPUT_MONTHS] ([MONTH_ID] smallint NOT NULL, [MIN_TEMP] float, [MAX_TEMP] float,
  [HUMIDITY] float, [RVP] float);
CREATE UNIQUE INDEX [PK_C_INPUT_MONTHS] ON [C_INPUT_MONTHS] ([MONTH_ID]);
INSERT INTO [C_INPUT_MONTHS] VALUES (1,-2,5,0.8,90), (2,-1,7,0.75,90), (3,2,11,0.7,80), (4,5,15,0.65,70),
  (5,9,19,0.65,65), (6,13,23,0.6,60), (7,15,26,0.6,60), (8,15,25,0.62,60), (9,12,21,0.68,65), (10,8,15,0.75,70),
  (11,3,9,0.8,80), (12,0,6,0.82,90);

CREATE TABLE [C_INPUT_TRIP] ([L_TRIP] float, [T_TRIP] float);
INSERT INTO [C_INPUT_TRIP] VALUES (12, 0.4);

-- Start-up adds one empty row; the flags of a project year live in E_INPUT_YEARS.
CREATE TABLE [C_INPUT_YEARS] ([MIL_DEG_TYPE] smallint, [LUBE_EFFECT] bit, [AC_EFFECT] bit,
  [FUEL_BALANCE] bit, [FUEL_YEAR] smallint, [CO2_EFFECT] bit, [SCR_CO2_EFFECT] bit, [NO_EVAP] bit);

CREATE TABLE [C_INPUT_CO2_CORRECTION] ([VEH_ID] smallint NOT NULL, [YEAR_ID] smallint NOT NULL,
  [SHARE_REG] float, [CAPACITY] float, [MASS] float, [CO2_TA] float, [TIME_EFFECT] float);
CREATE UNIQUE INDEX [PK_C_INPUT_CO2_CORRECTION] ON [C_INPUT_CO2_CORRECTION] ([VEH_ID], [YEAR_ID]);

-- The three tables below are filled at start-up from B_VEHICLES.
CREATE TABLE [C_INPUT_VEHICLES_BIFUELS] ([VEH_ID] smallint NOT NULL, [1_FUEL_ID] smallint NOT NULL,
  [2_FUEL_ID] smallint NOT NULL, [1_BIFUEL_PERC] float, [2_BIFUEL_PERC] float);
CREATE UNIQUE INDEX [PK_C_INPUT_VEHICLES_BIFUELS] ON [C_INPUT_VEHICLES_BIFUELS] ([VEH_ID], [1_FUEL_ID], [2_FUEL_ID]);
CREATE TABLE [C_INPUT_VEHICLES_BLENDS] ([VEH_ID] smallint NOT NULL, [1_FOSSILBIO_PERC] float,
  [2_FOSSILBIO_PERC] float, [1_BLEND_PERC] float, [2_BLEND_PERC] float);
CREATE UNIQUE INDEX [PK_C_INPUT_VEHICLES_BLENDS] ON [C_INPUT_VEHICLES_BLENDS] ([VEH_ID]);
CREATE TABLE [C_INPUT_VEHICLES_TECHS] ([VEH_ID] smallint NOT NULL, [1_TECH_PERC] float,
  [2_TECH_PERC] float, [3_TECH_PERC] float);
CREATE UNIQUE INDEX [PK_C_INPUT_VEHICLES_TECHS] ON [C_INPUT_VEHICLES_TECHS] ([VEH_ID]);

-- Hot factors: TECH_ID -1 = vehicle without technologies; MODE_ID, SLOPE_ID, LOAD_ID -1 = any.
CREATE TABLE [C_PARAMS_HOT] ([VEH_ID] smallint NOT NULL, [TECH_ID] smallint NOT NULL,
  [POLLUTANT_ID] smallint NOT NULL,
  [MODE_ID] smallint NOT NULL, [SLOPE_ID] smallint NOT NULL, [LOAD_ID] smallint NOT NULL, [EQUATION_ID] smallint,
  [MIN_SPEED] float, [MAX_SPEED] float, [ALPHA] float, [BETA] float, [GAMMA] float,
  [DELTA] float, [EPSILON] float, [ZITA] float, [HTA] float, [THITA] float,
  [RF] float, [RF_BIO] float, [HAS_RF] bit, [HAS_MIL_DEG] bit, [BASE_EQUATION_VEH_ID] smallint);
CREATE UNIQUE INDEX [PK_C_PARAMS_HOT] ON [C_PARAMS_HOT] ([VEH_ID], [TECH_ID], [POLLUTANT_ID], [MODE_ID], [SLOPE_ID], [LOAD_ID]);
-- Rows are made from a curve per fuel kind (P petrol, D diesel, L LPG, H heavy diesel) and
-- pollutant, scaled per vehicle technology: SF scales the energy use (5, in MJ/km), SE the other
-- pollutants (g/km; CH4, NH3 and N2O in mg/km). Equations: 1 linear, 2 quadratic, 3 rational,
-- 4 power, 5 logarithmic, 6 exponential; ALPHA, GAMMA, EPSILON and, where it multiplies, BETA are scaled.
INSERT INTO [C_PARAMS_HOT] ([VEH_ID], [TECH_ID], [POLLUTANT_ID], [MODE_ID], [SLOPE_ID], [LOAD_ID], [EQUATION_ID],
  [MIN_SPEED], [MAX_SPEED], [ALPHA], [BETA], [GAMMA], [DELTA], [EPSILON], [HAS_RF], [HAS_MIL_DEG])
SELECT VEH, TECH, POL, -1, -1, -1, EQ, 10, MAXS, S * A, CASE WHEN EQ IN (1, 2, 5) THEN S * B ELSE B END,
  S * G, D, S * EPS, 0, 0
FROM (SELECT v.column1 AS VEH, v.column2 AS TECH, v.column6 AS MAXS, p.column2 AS POL, p.column3 AS EQ,
  CASE WHEN p.column2 = 5 THEN v.column4 ELSE v.column5 END AS S, p.column4 AS A, p.column5 AS B,
  p.column6 AS G, p.column7 AS D, p.column8 AS EPS
FROM (VALUES (1,-1,'P',1.0,1.0,130), (2,2,'P',1.15,0.3,130), (2,3,'P',1.2,0.25,130), (3,9,'D',1.0,1.0,130),
  (3,14,'D',1.0,1.0,130), (4,11,'D',1.3,0.3,130), (5,-1,'D',1.6,1.5,130), (6,13,'H',1.0,1.0,90),
  (6,10,'H',1.0,0.5,90), (7,11,'H',1.2,0.3,80), (8,-1,'P',0.4,3.0,110), (9,-1,'P',1.1,0.8,130),
  (20009,-1,'L',1.1,0.8,130)) v
JOIN (VALUES ('P',5,2,3.6,-0.048,0.00032,NULL,NULL), ('P',1,2,2.0,-0.03,0.0002,NULL,NULL),
  ('P',2,3,0.12,0.02,-0.0005,0.0001,0.000004), ('P',3,4,0.5,-0.6,NULL,NULL,NULL),
  ('P',4,5,0.004,-0.0006,NULL,NULL,NULL), ('P',6,6,60,-0.02,NULL,NULL,NULL),
  ('D',5,2,3.0,-0.042,0.00029,NULL,NULL), ('D',1,2,0.3,-0.004,0.00003,NULL,NULL),
  ('D',2,3,1.2,0.02,-0.005,0.0001,0.00004), ('D',3,4,0.2,-0.7,NULL,NULL,NULL),
  ('D',4,5,0.06,-0.01,NULL,NULL,NULL), ('D',6,6,5,-0.02,NULL,NULL,NULL),
  ('L',5,2,3.4,-0.045,0.0003,NULL,NULL), ('L',1,2,1.5,-0.02,0.00015,NULL,NULL),
  ('L',2,3,0.1,0.02,-0.0004,0.0001,0.000003), ('L',3,4,0.4,-0.6,NULL,NULL,NULL),
  ('L',4,5,0.002,-0.0003,NULL,NULL,NULL), ('L',6,6,80,-0.02,NULL,NULL,NULL),
  ('H',5,2,16,-0.24,0.0019,NULL,NULL), ('H',1,2,2.0,-0.03,0.0002,NULL,NULL), ('H',2,4,40,-0.5,NULL,NULL,NULL),
  ('H',3,4,2.0,-0.6,NULL,NULL,NULL), ('H',4,5,0.4,-0.07,NULL,NULL,NULL), ('H',6,6,80,-0.01,NULL,NULL,NULL),
  ('H',7,1,5,0,NULL,NULL,NULL), ('H',8,1,30,0,NULL,NULL,NULL)) p ON p.column1 = v.column3)
WHERE NOT (VEH = 5 AND POL = 2);
-- The van's NOx has a row per driving mode; heavy vehicles' energy and NOx have rows per road slope
-- (4 = 0%, 5 = +2%) and load (2 = 50%, 3 = 100%), found before the rows for any slope and load.
INSERT INTO [C_PARAMS_HOT] ([VEH_ID], [TECH_ID], [POLLUTANT_ID], [MODE_ID], [SLOPE_ID], [LOAD_ID], [EQUATION_ID],
  [MIN_SPEED], [MAX_SPEED], [ALPHA], [BETA], [HAS_RF], [HAS_MIL_DEG]) VALUES
(5,-1,2,1,-1,-1,1,10,130,1.1,-0.004,0,0), (5,-1,2,2,-1,-1,1,10,130,0.9,-0.003,0,0),
(5,-1,2,3,-1,-1,1,10,130,0.7,-0.002,0,0), (5,-1,2,4,-1,-1,1,10,130,0.8,-0.001,0,0);
INSERT INTO [C_PARAMS_HOT]
SELECT h.[VEH_ID], h.[TECH_ID], h.[POLLUTANT_ID], -1, l.column1, l.column2, h.[EQUATION_ID], h.[MIN_SPEED],
  h.[MAX_SPEED], l.column3 * h.[ALPHA], CASE WHEN h.[EQUATION_ID] = 2 THEN l.column3 * h.[BETA] ELSE h.[BETA] END,
  l.column3 * h.[GAMMA], NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, 0, NULL
FROM [C_PARAMS_HOT] h, (VALUES (4,2,1.1), (5,2,1.4), (4,3,1.25)) l
WHERE h.[VEH_ID] IN (6, 7) AND h.[POLLUTANT_ID] IN (2, 5) AND h.[SLOPE_ID] = -1;
-- A software update takes 40% off the NOx of the Euro 5 diesel car; biodiesel cuts PM by 20%; the small
-- petrol cars degrade with mileage; the Euro 6 petrol car's uncorrected factors follow the Euro 3 car.
UPDATE [C_PARAMS_HOT] SET [RF] = 0.4, [HAS_RF] = 1 WHERE [VEH_ID] = 3 AND [TECH_ID] = 14 AND [POLLUTANT_ID] = 2;
UPDATE [C_PARAMS_HOT] SET [RF_BIO] = 0.2 WHERE [VEH_ID] IN (3, 4, 5) AND [POLLUTANT_ID] = 4;
UPDATE [C_PARAMS_HOT] SET [HAS_MIL_DEG] = 1 WHERE [VEH_ID] IN (1, 9) AND [POLLUTANT_ID] IN (1, 2, 3);
UPDATE [C_PARAMS_HOT] SET [BASE_EQUATION_VEH_ID] = 1 WHERE [VEH_ID] = 2;
-- Coefficients a formula doesn't name, and no reduction, are 0 (a table import takes no empty cells).
UPDATE [C_PARAMS_HOT] SET [GAMMA] = IFNULL([GAMMA], 0), [DELTA] = IFNULL([DELTA], 0), [EPSILON] = IFNULL([EPSILON], 0),
  [ZITA] = IFNULL([ZITA], 0), [HTA] = IFNULL([HTA], 0), [THITA] = IFNULL([THITA], 0), [RF] = IFNULL([RF], 0), [RF_BIO] = IFNULL([RF_BIO], 0);

CREATE TABLE [C_PARAMS_COLD] ([VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL,
  [RANGE_ID] smallint NOT NULL, [MONTH_ID] smallint NOT NULL, [MIN_SPEED] float, [MAX_SPEED] float, [MIN_TEMP] float,
  [MAX_TEMP] float, [ALPHA] float, [BETA] float, [GAMMA] float, [REDUC] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_COLD] ON [C_PARAMS_COLD] ([VEH_ID], [POLLUTANT_ID], [RANGE_ID], [MONTH_ID]);
-- Cold over hot ratio (equation 24: ALPHA*SPEED + BETA*TEMP + GAMMA) for cars and vans, for every month,
-- in a cold range (-20..15 °C) and a warm one (15..40 °C), mean urban speeds 5..45 km/h.
INSERT INTO [C_PARAMS_COLD] SELECT v.[VEH_ID], p.column1, r.column1, m.[MONTH_ID], 5, 45, r.column2, r.column3,
  p.column2, p.column3, r.column4 * p.column4, 0
FROM [B_VEHICLES] v, [A_MONTH] m, (VALUES (1,0.05,-0.12,3.5), (2,0.01,-0.02,1.4), (3,0.08,-0.2,5.0),
  (4,0,-0.03,2.0), (5,0.002,-0.01,1.3)) p, (VALUES (1,-20,15,1.0), (2,15,40,0.8)) r
WHERE v.[CATEGORY_ID] IN (1, 2);
CREATE TABLE [C_PARAMS_BETA_COR] ([VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL, [REDUC] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_BETA_COR] ON [C_PARAMS_BETA_COR] ([VEH_ID], [POLLUTANT_ID]);
-- Share of the cold mileage left after the reduction of newer cars (Euro 5 and later: 0.8).
INSERT INTO [C_PARAMS_BETA_COR] SELECT v.[VEH_ID], p.column1, CASE WHEN v.[EURO_ID] >= 13 THEN 0.8 ELSE 1 END
FROM [B_VEHICLES] v, (VALUES (1), (2), (3), (4), (5)) p WHERE v.[CATEGORY_ID] IN (1, 2);
CREATE TABLE [C_PARAMS_CH4_COLD] ([VEH_ID] smallint NOT NULL, [CH4_COLD] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_CH4_COLD] ON [C_PARAMS_CH4_COLD] ([VEH_ID]);
INSERT INTO [C_PARAMS_CH4_COLD] SELECT [VEH_ID], CASE [1_FUEL_ID] WHEN 3 THEN 10 ELSE 100 END
FROM [B_VEHICLES] WHERE [CATEGORY_ID] IN (1, 2);
CREATE TABLE [C_PARAMS_N2ONH3] ([VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL,
  [MODE_ID] smallint NOT NULL,
  [RANGE_ID] smallint NOT NULL, [N2ONH3_ID] smallint NOT NULL, [SULPHUR_MIN] float, [SULPHUR_MAX] float,
  [BASE_EF] float, [ALPHA] float, [BETA] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_N2ONH3] ON [C_PARAMS_N2ONH3] ([VEH_ID], [POLLUTANT_ID], [MODE_ID], [RANGE_ID], [N2ONH3_ID]);
-- N2O and NH3 of cars and vans (mg/km), hot per mode and cold (peak row), in two fuel sulphur bands
-- (ppm): (ALPHA * cumulative km + BETA) * BASE_EF.
INSERT INTO [C_PARAMS_N2ONH3] SELECT v.[VEH_ID], p.column1, m.[MODE_ID], r.column1, n.[N2ONH3_ID], r.column2,
  r.column3, r.column4 * n.[N2ONH3_ID] * CASE v.[1_FUEL_ID] WHEN 3 THEN p.column3 ELSE p.column2 END, 0.000001, 1
FROM [B_VEHICLES] v, [A_MODE] m, [A_N2ONH3] n, (VALUES (7,20,1), (8,5,8)) p, (VALUES (1,0,30,1.0), (2,30,2000,1.5)) r
WHERE v.[CATEGORY_ID] IN (1, 2) AND m.[MODE_ID] > 0 AND (n.[N2ONH3_ID] = 1 OR m.[MODE_ID] = 1);
CREATE TABLE [C_PARAMS_MILDEG] ([VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL, [KM19_AM] float,
  [KM19_BM] float, [KM63_AM] float, [KM63_BM] float, [MAX_MIL] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_MILDEG] ON [C_PARAMS_MILDEG] ([VEH_ID], [POLLUTANT_ID]);
-- No degradation by default; B_PARAMS_MILDEG_VALUES holds the values without (2) and with (3)
-- inspection and maintenance that the year's choice copies into the project.
INSERT INTO [C_PARAMS_MILDEG] SELECT v.column1, p.column1, 0, 1, 0, 1, 160000
FROM (VALUES (1), (2), (9)) v, (VALUES (1), (2), (3)) p;
INSERT INTO [B_PARAMS_MILDEG_VALUES] SELECT d.column1, c.[VEH_ID], c.[POLLUTANT_ID], d.column2, 1, d.column2 / 2, 1,
  c.[MAX_MIL]
FROM [C_PARAMS_MILDEG] c, (VALUES (2,0.0000016), (3,0.0000008)) d;
CREATE TABLE [C_PARAMS_EFFICIENCY] ([VEH_ID] smallint NOT NULL, [POLLUTANT_ID] smallint NOT NULL, [EFF_IMPROV] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_EFFICIENCY] ON [C_PARAMS_EFFICIENCY] ([VEH_ID], [POLLUTANT_ID]);
CREATE TABLE [C_PARAMS_LUBE] ([VEH_ID] smallint NOT NULL, [LUBE_OLD] float, [LUBE_NEW] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_LUBE] ON [C_PARAMS_LUBE] ([VEH_ID]);
CREATE TABLE [C_PARAMS_SCR] ([VEH_ID] smallint NOT NULL, [SER_UC_PERC] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_SCR] ON [C_PARAMS_SCR] ([VEH_ID]);
-- Urea use as a share of the fuel volume.
INSERT INTO [C_PARAMS_SCR] VALUES (4,0.02), (6,0.05), (7,0.05);
CREATE TABLE [C_PARAMS_NMVOC] ([VEH_ID] smallint NOT NULL, [NMVOC_ID] smallint NOT NULL, [HOT_COLD] float,
  [EVAP_ETHANOL] float, [EVAP_ETHER] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_NMVOC] ON [C_PARAMS_NMVOC] ([VEH_ID], [NMVOC_ID]);
-- Species shares of exhaust and evaporative NMVOC (alkines), PAH in ug/km, PCDD/F in pg/km.
INSERT INTO [C_PARAMS_NMVOC] SELECT v.[VEH_ID], n.column1, CASE v.[1_FUEL_ID] WHEN 3 THEN n.column3 ELSE n.column2 END,
  n.column4, n.column5
FROM [B_VEHICLES] v, (VALUES (1,0.02,0.01,0.01,0.01), (2,0.01,0.005,0.02,0.02), (3,0.05,0.02,0.01,0.01),
  (4,0.1,0.01,0.05,0.04), (5,600,2000,0,0), (6,1,5,0,0), (7,50,80,0,0)) n;
CREATE TABLE [C_PARAMS_AC] ([FUEL_ID] smallint NOT NULL, [AC_ID] smallint NOT NULL, [MODE_ID] smallint NOT NULL,
  [A_PARAM] float, [B_PARAM] float, [C_PARAM] float, [D_PARAM] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_AC] ON [C_PARAMS_AC] ([FUEL_ID], [AC_ID], [MODE_ID]);
-- A/C energy (as g CO2/km): the larger of C_PARAM and A_PARAM * temperature + B_PARAM, at most D_PARAM.
INSERT INTO [C_PARAMS_AC] SELECT f.column1, a.[AC_ID], m.[MODE_ID], 0.5 + 0.25 * a.[AC_ID], -4, a.[AC_ID],
  CASE WHEN m.[MODE_ID] <= 2 THEN 40 ELSE 25 END
FROM (VALUES (2), (3), (4)) f, [A_AC] a, [A_MODE] m WHERE m.[MODE_ID] > 0;
CREATE TABLE [C_PARAMS_FUEL_EFFECT] ([YEAR_ID] smallint NOT NULL, [GAS_E100] float, [GAS_150] float,
  [GAS_AROMATICS] float, [GAS_OLEFINS] float, [DSL_PCA] float, [DSL_CN] float, [DSL_T95] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_FUEL_EFFECT] ON [C_PARAMS_FUEL_EFFECT] ([YEAR_ID]);
-- Market fuel of each fuel year: petrol evaporated at 100 and 150 °C, aromatics, olefins (shares);
-- diesel polycyclic aromatics (share), cetane number, T95 (°C).
INSERT INTO [C_PARAMS_FUEL_EFFECT] VALUES (1996,0.5,0.83,0.4,0.1,0.09,51,350), (2000,0.52,0.84,0.37,0.1,0.07,52,345),
  (2005,0.54,0.85,0.34,0.09,0.05,53,340), (2009,0.55,0.86,0.32,0.08,0.04,54,335);

-- Fuel properties per fuel component: MJ/kg, atomic H:C and O:C, kg/m3, contents in ppm by weight;
-- FUEL_CONSUMPTION is the statistical energy use (TJ).
CREATE TABLE [C_PARAMS_FUEL_SPECS] ([FUEL_PRIMARY_ID] smallint NOT NULL, [ENERGY_CONTENT] float,
  [HC_RATIO] float, [OC_RATIO] float, [DENSITY] float, [SULPHUR_CONTENT] float,
  [LEAD_CONTENT] float, [CADMIUM_CONTENT] float, [COPPER_CONTENT] float, [CHROMIUM_CONTENT] float,
  [NICKEL_CONTENT] float, [SELENIUM_CONTENT] float, [ZINC_CONTENT] float, [MERCURY_CONTENT] float,
  [ARSENIC_CONTENT] float, [FUEL_CONSUMPTION] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_FUEL_SPECS] ON [C_PARAMS_FUEL_SPECS] ([FUEL_PRIMARY_ID]);
INSERT INTO [C_PARAMS_FUEL_SPECS] VALUES
(1,43.5,1.85,0,745,8,0.002,0.0002,0.005,0.004,0.002,0.0002,0.03,0.0001,0.0003,12000),
(2,42.8,1.86,0,835,8,0.001,0.0002,0.006,0.005,0.003,0.0002,0.02,0.0001,0.0003,16000),
(3,46.0,2.5,0,540,5,0,0,0.001,0.001,0.001,0,0.005,0,0,300),
(4,48.0,3.9,0,175,3,0,0,0.001,0.001,0.001,0,0.005,0,0,100),
(5,26.8,3.0,0.5,794,1,0,0.0001,0.002,0.001,0.001,0.0001,0.01,0,0.0001,600),
(6,37.2,1.93,0.11,885,1,0,0.0001,0.002,0.001,0.001,0.0001,0.01,0,0.0001,900);

CREATE TABLE [C_PARAMS_LUBE_SPECS] ([LUBE_SPEC_ID] smallint NOT NULL, [HC_RATIO] float, [OC_RATIO] float,
  [SULPHUR_CONTENT] float, [LEAD_CONTENT] float, [CADMIUM_CONTENT] float, [COPPER_CONTENT] float,
  [CHROMIUM_CONTENT] float, [NICKEL_CONTENT] float, [SELENIUM_CONTENT] float, [ZINC_CONTENT] float,
  [MERCURY_CONTENT] float, [ARSENIC_CONTENT] float);
CREATE UNIQUE INDEX [PK_C_PARAMS_LUBE_SPECS] ON [C_PARAMS_LUBE_SPECS] ([LUBE_SPEC_ID]);
INSERT INTO [C_PARAMS_LUBE_SPECS] VALUES (1,2.05,0,2500,1.5,0.4,20,1,0.5,0.1,1100,0.1,0.2),
  (2,2.0,0,3500,1.5,0.4,25,1,0.5,0.1,1300,0.1,0.2);

-- ETBE (petrol) and FAME (diesel): share in the fuel, fossil and bio CO2 per gram, energy content MJ/kg.
CREATE TABLE [C_FUEL_ETBE] ([ETBE] float, [ETBE_VALUE_FOSSIL] float, [ETBE_VALUE_BIO] float,
  [EENERGY_CONTENT] float);
INSERT INTO [C_FUEL_ETBE] VALUES (0.03, 1.72, 0.86, 36.0);
CREATE TABLE [C_FUEL_FAME] ([FAME] float, [FAME_VALUE_FOSSIL] float, [FAME_VALUE_BIO] float,
  [FENERGY_CONTENT] float);
INSERT INTO [C_FUEL_FAME] VALUES (0.02, 0.15, 2.67, 37.2);
