-- LANDAVEL Apps: reference data for db/schema.sql (load after it).
-- Plain reference data, and one user: the territory's sales rep (tests create the other users
-- through the procedures).

SET NAMES utf8mb4;

DELETE FROM ConfigurationSettings;
DELETE FROM Countries;
DELETE FROM StateProvinces;
DELETE FROM OutsideSalesCompanies;
DELETE FROM SalesTerritories;
DELETE FROM CM;
DELETE FROM Materials;
DELETE FROM MaterialElasticModulus;
DELETE FROM MaterialMAWS;
DELETE FROM MaterialFlangeWorkingPressure;
DELETE FROM MaterialApplication;
DELETE FROM PipeSizes;

-- ------------------------------------------------------------ configuration settings
-- AppHelper.Encrypt/Decrypt (TripleDES) use the UTF-8 bytes of these strings as key and IV,
-- so the key is 24 ASCII characters (three different 8-byte
-- parts, so not a weak key) and the IV 8 ASCII characters.
-- ConfigurationSettings.IsMatch(key) compares Base64(SHA256(key & keySalt)) with keyHash;
-- the key that matches is 'landavel-example-key'.
INSERT INTO ConfigurationSettings (tripledeskey, tripledesiv, keyhash, keysalt) VALUES
('Landavel-3DES-Key-24char', 'LdvIV-08', 'AIt+4T/L5ce/4yVoXXcqUdiB6hgR9Tx22njQS93ce3o=', 'Landavel-Salt-01');

-- ------------------------------------------------------------ countries, states, provinces
INSERT INTO Countries (countrycode, countryname) VALUES
('US', 'United States'),
('CA', 'Canada'),
('MX', 'Mexico'),
('GB', 'United Kingdom'),
('DE', 'Germany'),
('FR', 'France'),
('JP', 'Japan'),
('PR', 'Puerto Rico');

INSERT INTO StateProvinces (countrycode, stateabbreviation, statename) VALUES
('US', 'CA', 'California'),
('US', 'IL', 'Illinois'),
('US', 'LA', 'Louisiana'),
('US', 'NY', 'New York'),
('US', 'OH', 'Ohio'),
('US', 'PA', 'Pennsylvania'),
('US', 'TX', 'Texas'),
('US', 'WI', 'Wisconsin'),
('US', 'PR', 'Puerto Rico'),
('CA', 'AB', 'Alberta'),
('CA', 'BC', 'British Columbia'),
('CA', 'ON', 'Ontario'),
('CA', 'QC', 'Quebec');

-- ------------------------------------------------------------ sales
INSERT INTO OutsideSalesCompanies (outsidesalescompany_id, companyname, contactinfo) VALUES
('OSC000000000001', 'Midwest Process Instruments', '1200 W Lake St, Chicago, IL 60607 - (312) 555-0142');

INSERT INTO SalesTerritories (territoryid, territoryname, territorydescription, outsidesalescompany_id,
                              countrycode, stateprovince, postalcode_start, postalcode_end,
                              outsidesalesrepuserids, insidesalesrepuserids) VALUES
('TER000000000001', 'Illinois', 'Illinois (ZIP 60001-62999)', 'OSC000000000001', 'US', 'IL', '60001', '62999', 'REP000000000001', NULL);

-- the territory's outside sales rep (a user, so GetSalesTerritories can fill the rep from its RepUser rows)
DELETE FROM UserInfo WHERE user_id = 'REP000000000001';
DELETE FROM Users WHERE user_id = 'REP000000000001';
INSERT INTO Users (user_id, username, userstatus, isoutsidesalesrep, createdwhen) VALUES
('REP000000000001', 'jsmith', 1, 1, UTC_TIMESTAMP());
INSERT INTO UserInfo (user_id, firstname, lastname, email, phone) VALUES
('REP000000000001', 'John', 'Smith', 'jsmith@example.com', '(312) 555-0100');

-- ------------------------------------------------------------ GRMS customers (table CM, read over ODBC)
INSERT INTO CM (NUMBER, CLASS, NAME, ADDRESS, CITY, STATE, ZIP, CREDIT) VALUES
('100015', 'S', 'Acme Refining Co', '100 Refinery Rd', 'Houston', 'TX', '77001', 'A'),
('100023', 'B', 'Baker Chemical Inc', '25 Industrial Pkwy', 'Baton Rouge', 'LA', '70801', 'B'),
('100031', 'S', 'Central Power & Light', '9 Plant St', 'Corpus Christi', 'TX', '78401', 'HB'),
('100049', 'S', 'Delta Foods LLC', '410 Mill Ave', 'Peoria', 'IL', '61602', 'A'),
('100057', 'X', 'Eastern Steel Works', '77 Furnace Ln', 'Pittsburgh', 'PA', '15201', 'A');
-- ------------------------------------------------------------ pipe sizes
-- Outside diameter and wall thickness (inches) by schedule, ASME B36.10M (5S/10S: B36.19M).
-- STD = schedule 40 and XH (extra strong, XS) = schedule 80 up to NPS 8; XXH = XXS.
-- p_getPipeSizes returns the inside diameter OD - 2 x wall as sch_<schedule>.
INSERT INTO PipeSizes (pipesize, nps, od, wt_5S, wt_10S, wt_10, wt_20, wt_30, wt_STD, wt_40, wt_60, wt_XH, wt_80, wt_100, wt_120, wt_140, wt_160, wt_XXH) VALUES
(0.5, '1/2', 0.84, 0.065, 0.083, 0.083, NULL, 0.095, 0.109, 0.109, NULL, 0.147, 0.147, NULL, NULL, NULL, 0.188, 0.294),
(0.75, '3/4', 1.05, 0.065, 0.083, 0.083, NULL, 0.095, 0.113, 0.113, NULL, 0.154, 0.154, NULL, NULL, NULL, 0.219, 0.308),
(1.0, '1', 1.315, 0.065, 0.109, 0.109, NULL, 0.114, 0.133, 0.133, NULL, 0.179, 0.179, NULL, NULL, NULL, 0.25, 0.358),
(1.25, '1-1/4', 1.66, 0.065, 0.109, 0.109, NULL, 0.117, 0.14, 0.14, NULL, 0.191, 0.191, NULL, NULL, NULL, 0.25, 0.382),
(1.5, '1-1/2', 1.9, 0.065, 0.109, 0.109, NULL, 0.125, 0.145, 0.145, NULL, 0.2, 0.2, NULL, NULL, NULL, 0.281, 0.4),
(2.0, '2', 2.375, 0.065, 0.109, 0.109, NULL, 0.125, 0.154, 0.154, NULL, 0.218, 0.218, NULL, NULL, NULL, 0.344, 0.436),
(2.5, '2-1/2', 2.875, 0.083, 0.12, 0.12, NULL, 0.188, 0.203, 0.203, NULL, 0.276, 0.276, NULL, NULL, NULL, 0.375, 0.552),
(3.0, '3', 3.5, 0.083, 0.12, 0.12, NULL, 0.188, 0.216, 0.216, NULL, 0.3, 0.3, NULL, NULL, NULL, 0.438, 0.6),
(4.0, '4', 4.5, 0.083, 0.12, 0.12, NULL, 0.188, 0.237, 0.237, NULL, 0.337, 0.337, NULL, 0.438, NULL, 0.531, 0.674),
(6.0, '6', 6.625, 0.109, 0.134, 0.134, NULL, NULL, 0.28, 0.28, NULL, 0.432, 0.432, NULL, 0.562, NULL, 0.719, 0.864),
(8.0, '8', 8.625, 0.109, 0.148, 0.148, 0.25, 0.277, 0.322, 0.322, 0.406, 0.5, 0.5, 0.594, 0.719, 0.812, 0.906, 0.875);

-- ------------------------------------------------------------ materials
-- density lb/in3; elasticmodulusreference and modulus table in psi (ASME B31.1 Table C-1 /
-- Section II Part D Table TM-1: austenitic stainless steels, carbon steels C <= 0.30 %);
-- MAWS in ksi (Section II Part D Table 1A maximum allowable stress: SA-182 F304, SA-182 F316,
-- SA-105); class = PTC 19.3 TW fatigue class (A ferritic, B austenitic);
-- flange working pressure psig by class and temperature, ASME B16.5 Tables 2-1.1 (A105),
-- 2-2.1 (304), 2-2.2 (316). 316 SS is id 4, the id the code asks EngineeringHelper.GetMaterial for.
INSERT INTO Materials (materialid, materialname, spec, density, landavelcatalogsymbol, class,
                       elasticmodulusreference, mintemp, maxtemp, requirespermissions) VALUES
(1, '304 SS', 'ASTM A182 F304 / A479 304', 0.289, '1', 'B', 28300000, -425, 1500, 0),
(4, '316 SS', 'ASTM A182 F316 / A479 316', 0.289, '2', 'B', 28300000, -425, 1500, 0),
(3, 'A105 Carbon Steel', 'ASTM A105', 0.284, '3', 'A', 29500000, -20, 1000, 0);
INSERT INTO MaterialElasticModulus (materialid, Modulus_M325, Modulus_M200, Modulus_M100, Modulus_70, Modulus_200, Modulus_300, Modulus_400, Modulus_500, Modulus_600, Modulus_700, Modulus_800, Modulus_900, Modulus_1000, Modulus_1100, Modulus_1200, Modulus_1300, Modulus_1400, Modulus_1500) VALUES
(1, 30300000, 29700000, 29000000, 28300000, 27600000, 27000000, 26500000, 25800000, 25300000, 24800000, 24100000, 23500000, 22800000, 22100000, 21200000, 20200000, 19200000, 18100000),
(4, 30300000, 29700000, 29000000, 28300000, 27600000, 27000000, 26500000, 25800000, 25300000, 24800000, 24100000, 23500000, 22800000, 22100000, 21200000, 20200000, 19200000, 18100000),
(3, 31400000, 30800000, 30200000, 29500000, 28800000, 28300000, 27700000, 27300000, 26700000, 25500000, 24200000, 22400000, 20400000, 18000000, 15400000, NULL, NULL, NULL);

INSERT INTO MaterialMAWS (materialid, Maws_M20, Maws_100, Maws_200, Maws_300, Maws_400, Maws_500, Maws_600, Maws_650, Maws_700, Maws_750, Maws_800, Maws_850, Maws_900, Maws_950, Maws_1000, Maws_1050, Maws_1100, Maws_1150, Maws_1200, Maws_1250, Maws_1300, Maws_1350, Maws_1400, Maws_1450, Maws_1500) VALUES
(1, 20.0, 20.0, 16.7, 15.0, 13.8, 12.9, 12.3, 12.0, 11.7, 11.5, 11.2, 11.0, 10.8, 10.6, 10.4, 10.1, 9.8, 7.7, 6.1, 4.7, 3.7, 2.9, 2.3, 1.8, 1.4),
(4, 20.0, 20.0, 17.3, 15.6, 14.3, 13.3, 12.6, 12.3, 12.1, 11.9, 11.8, 11.6, 11.5, 11.4, 11.3, 11.2, 11.0, 9.8, 7.4, 5.5, 4.1, 3.1, 2.3, 1.7, 1.3),
(3, 20.0, 20.0, 20.0, 20.0, 20.0, 19.6, 18.4, 17.8, 17.2, 14.8, 12.0, 9.3, 6.7, 4.0, 2.5, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);

INSERT INTO MaterialFlangeWorkingPressure (materialid, FWPTemp, FWP_150, FWP_300, FWP_400, FWP_600, FWP_900, FWP_1500, FWP_2500) VALUES
(1, -20, 275, 720, 960, 1440, 2160, 3600, 6000),
(1, 100, 275, 720, 960, 1440, 2160, 3600, 6000),
(1, 200, 230, 600, 800, 1200, 1800, 3000, 5000),
(1, 300, 205, 540, 720, 1080, 1620, 2700, 4500),
(1, 400, 190, 495, 660, 995, 1490, 2485, 4140),
(1, 500, 170, 465, 620, 930, 1395, 2330, 3880),
(1, 600, 140, 435, 580, 875, 1310, 2185, 3640),
(1, 650, 125, 430, 575, 860, 1290, 2150, 3580),
(1, 700, 110, 425, 565, 850, 1275, 2125, 3540),
(1, 750, 95, 415, 555, 830, 1245, 2075, 3460),
(1, 800, 80, 405, 540, 805, 1210, 2015, 3360),
(1, 850, 65, 395, 530, 790, 1190, 1980, 3300),
(1, 900, 50, 390, 520, 780, 1165, 1945, 3240),
(1, 950, 35, 380, 510, 765, 1145, 1910, 3180),
(1, 1000, 20, 355, 470, 710, 1065, 1770, 2950),
(1, 1050, 20, 325, 435, 650, 975, 1630, 2715),
(1, 1100, 20, 255, 345, 515, 770, 1285, 2145),
(1, 1150, 20, 205, 275, 410, 620, 1030, 1715),
(1, 1200, 20, 165, 220, 330, 495, 825, 1370),
(1, 1250, 20, 135, 175, 265, 400, 670, 1115),
(1, 1300, 20, 115, 150, 225, 340, 565, 945),
(1, 1350, 20, 95, 125, 185, 280, 465, 770),
(1, 1400, 20, 75, 100, 150, 225, 380, 630),
(1, 1450, 15, 60, 80, 115, 175, 290, 485),
(1, 1500, 10, 40, 55, 85, 125, 205, 345),
(4, -20, 275, 720, 960, 1440, 2160, 3600, 6000),
(4, 100, 275, 720, 960, 1440, 2160, 3600, 6000),
(4, 200, 235, 620, 825, 1240, 1860, 3095, 5160),
(4, 300, 215, 560, 745, 1120, 1680, 2795, 4660),
(4, 400, 195, 515, 685, 1025, 1540, 2570, 4280),
(4, 500, 170, 480, 635, 955, 1435, 2390, 3980),
(4, 600, 140, 450, 600, 900, 1355, 2255, 3760),
(4, 650, 125, 445, 590, 885, 1330, 2220, 3700),
(4, 700, 110, 440, 580, 870, 1305, 2170, 3620),
(4, 750, 95, 435, 580, 870, 1305, 2170, 3620),
(4, 800, 80, 425, 570, 855, 1280, 2135, 3560),
(4, 850, 65, 420, 565, 845, 1265, 2110, 3520),
(4, 900, 50, 420, 555, 835, 1255, 2090, 3480),
(4, 950, 35, 385, 515, 775, 1160, 1930, 3220),
(4, 1000, 20, 365, 485, 725, 1090, 1820, 3030),
(4, 1050, 20, 360, 480, 720, 1080, 1800, 3000),
(4, 1100, 20, 305, 405, 610, 915, 1525, 2545),
(4, 1150, 20, 235, 315, 475, 710, 1185, 1970),
(4, 1200, 20, 185, 245, 370, 555, 925, 1545),
(4, 1250, 20, 145, 195, 295, 440, 735, 1230),
(4, 1300, 20, 115, 155, 235, 350, 585, 970),
(4, 1350, 20, 95, 125, 190, 290, 480, 800),
(4, 1400, 20, 75, 100, 150, 225, 380, 630),
(4, 1450, 15, 60, 80, 115, 175, 290, 485),
(4, 1500, 10, 40, 55, 85, 125, 205, 345),
(3, -20, 285, 740, 990, 1480, 2220, 3705, 6170),
(3, 100, 285, 740, 990, 1480, 2220, 3705, 6170),
(3, 200, 260, 680, 905, 1360, 2035, 3395, 5655),
(3, 300, 230, 655, 870, 1310, 1965, 3270, 5450),
(3, 400, 200, 635, 845, 1265, 1900, 3170, 5280),
(3, 500, 170, 605, 805, 1205, 1810, 3015, 5025),
(3, 600, 140, 570, 760, 1135, 1705, 2840, 4730),
(3, 650, 125, 550, 730, 1100, 1650, 2745, 4575),
(3, 700, 110, 530, 705, 1060, 1590, 2655, 4425),
(3, 750, 95, 505, 670, 1015, 1520, 2535, 4230),
(3, 800, 80, 410, 550, 825, 1235, 2055, 3430),
(3, 850, 65, 270, 355, 535, 805, 1340, 2230),
(3, 900, 50, 170, 230, 345, 515, 860, 1430),
(3, 950, 35, 105, 140, 205, 310, 515, 860),
(3, 1000, 20, 50, 70, 105, 155, 260, 430);

INSERT INTO MaterialApplication (materialid, MaterialApplicationCode, MaterialApplicationName) VALUES
(1, 'TW', 'Thermowell'),
(1, 'FL', 'Flange'),
(1, 'SH', 'Sensor sheath'),
(1, 'PP', 'Process pipe'),
(4, 'TW', 'Thermowell'),
(4, 'FL', 'Flange'),
(4, 'SH', 'Sensor sheath'),
(4, 'PP', 'Process pipe'),
(3, 'TW', 'Thermowell'),
(3, 'FL', 'Flange'),
(3, 'PP', 'Process pipe');
