-- LANDAVEL Apps: MariaDB stand-in for the SQL Server databases the code calls
-- (CommonDatabase, EngineeringDatabase, AssemblyDatabase, RealCommonDatabase,
-- AccountStorageDatabase, IntranetDatabase and the GRMS table CM reached over ODBC).
-- One database, `landavel`, serves every connection name.
--
-- Load with:  mariadb landavel < db/schema.sql   (then db/data.sql)
-- Reloading drops and re-creates every view, table and procedure in this file.
--
-- Conventions:
--  * procedure names as the code calls them; parameters named as the code binds them,
--    without the leading '@', in the order the code lists them (positional callers bind
--    by order);
--  * Error OUT INT is 0 on success, 1 when a statement failed;
--  * Common ids are CHAR(15), made in the procedure when the given id is NULL or empty;
--    Assembly ids are INT AUTO_INCREMENT; temp items and addresses use GUID text CHAR(36);
--  * id lists arrive joined with `delimiter` and are split with FIND_IN_SET;
--  * inside procedures every column is qualified with its table alias, because an
--    unqualified name that matches a parameter means the parameter in MariaDB;
--  * paging: maxRows <= 0 means all rows; ResultStats carries RecordCount (all rows in
--    scope) and VirtualCount (rows matching the filter).

SET NAMES utf8mb4;
SET FOREIGN_KEY_CHECKS = 0;

-- ===================================================================== tables
DROP VIEW IF EXISTS v_UserActivity;
DROP VIEW IF EXISTS v_TDQuoteRequest;
DROP VIEW IF EXISTS v_ThermowellDesignConfiguration;
DROP VIEW IF EXISTS v_TagNumberProfile;
DROP VIEW IF EXISTS v_MatchingSensorConfiguration;
DROP VIEW IF EXISTS v_ProcessConfiguration;
DROP VIEW IF EXISTS v_ThermowellDesignProject;
DROP VIEW IF EXISTS v_MemberProfile;
DROP VIEW IF EXISTS v_User;
DROP VIEW IF EXISTS v_Territory;
DROP VIEW IF EXISTS v_Assembly;
DROP VIEW IF EXISTS v_AssemblyItem;
DROP VIEW IF EXISTS v_QuoteRequest;
DROP TABLE IF EXISTS ConfigurationSettings;
DROP TABLE IF EXISTS Countries;
DROP TABLE IF EXISTS StateProvinces;
DROP TABLE IF EXISTS LoginLog;
DROP TABLE IF EXISTS MaintenanceLog;
DROP TABLE IF EXISTS OutsideSalesCompanies;
DROP TABLE IF EXISTS SalesTerritories;
DROP TABLE IF EXISTS Users;
DROP TABLE IF EXISTS UserInfo;
DROP TABLE IF EXISTS UserApplications;
DROP TABLE IF EXISTS UserScreenResolutions;
DROP TABLE IF EXISTS MemberProfiles;
DROP TABLE IF EXISTS MemberGroups;
DROP TABLE IF EXISTS MemberProfileAddresses;
DROP TABLE IF EXISTS MemberProfileAddressUses;
DROP TABLE IF EXISTS MemberActivity;
DROP TABLE IF EXISTS QuoteRequestCarts;
DROP TABLE IF EXISTS QuoteRequests;
DROP TABLE IF EXISTS ThermowellDesignProjects;
DROP TABLE IF EXISTS ProcessConfigurations;
DROP TABLE IF EXISTS ThermowellDesignConfigurations;
DROP TABLE IF EXISTS MatchingSensorConfigurations;
DROP TABLE IF EXISTS TagNumberProfiles;
DROP TABLE IF EXISTS TDQuoteRequests;
DROP TABLE IF EXISTS CM;
DROP TABLE IF EXISTS Materials;
DROP TABLE IF EXISTS MaterialElasticModulus;
DROP TABLE IF EXISTS MaterialMAWS;
DROP TABLE IF EXISTS MaterialFlangeWorkingPressure;
DROP TABLE IF EXISTS MaterialApplication;
DROP TABLE IF EXISTS PipeSizes;
DROP TABLE IF EXISTS StandardLotCalibrationPoints;
DROP TABLE IF EXISTS AssemblyGroups;
DROP TABLE IF EXISTS Assembly;
DROP TABLE IF EXISTS AssemblyItems;
DROP TABLE IF EXISTS Thermowells;
DROP TABLE IF EXISTS Sensors;
DROP TABLE IF EXISTS Files;
DROP TABLE IF EXISTS AssemblyDrawings;
DROP TABLE IF EXISTS AssemblyExports;
DROP TABLE IF EXISTS ErrorLog;
DROP TABLE IF EXISTS TempItems;
DROP TABLE IF EXISTS GRMSCache;

CREATE TABLE ConfigurationSettings (
  settingid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  tripledeskey VARCHAR(100) NULL,
  tripledesiv VARCHAR(100) NULL,
  keyhash VARCHAR(200) NULL,
  keysalt VARCHAR(100) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Countries (
  countrycode CHAR(2) NOT NULL PRIMARY KEY,
  countryname VARCHAR(100) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE StateProvinces (
  countrycode CHAR(2) NOT NULL,
  stateabbreviation VARCHAR(5) NOT NULL,
  statename VARCHAR(100) NOT NULL,
  PRIMARY KEY (countrycode, stateabbreviation)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE LoginLog (
  loginlogid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  user_id CHAR(15) NULL,
  loginsource VARCHAR(255) NULL,
  loggedwhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MaintenanceLog (
  maintenanceid BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  startdata LONGTEXT NULL,
  enddata LONGTEXT NULL,
  startedwhen DATETIME NULL,
  endedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OutsideSalesCompanies (
  outsidesalescompany_id CHAR(15) NOT NULL PRIMARY KEY,
  companyname VARCHAR(200) NOT NULL,
  contactinfo TEXT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE SalesTerritories (
  territoryid CHAR(15) NOT NULL PRIMARY KEY,
  territoryname VARCHAR(200) NOT NULL,
  territorydescription TEXT NULL,
  outsidesalescompany_id CHAR(15) NULL,
  countrycode CHAR(2) NULL,
  stateprovince VARCHAR(5) NULL,
  postalcode_start VARCHAR(20) NULL,
  postalcode_end VARCHAR(20) NULL,
  outsidesalesrepuserids TEXT NULL,
  insidesalesrepuserids TEXT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Users (
  user_id CHAR(15) NOT NULL PRIMARY KEY,
  username VARCHAR(150) NOT NULL,
  clearpwd VARCHAR(150) NULL,
  passwordhash VARCHAR(200) NULL,
  passwordsalt VARCHAR(200) NULL,
  userstatus INT NOT NULL DEFAULT 0,
  activationcode VARCHAR(25) NULL,
  userpermissions TEXT NULL,
  isinsidesalesrep TINYINT(1) NOT NULL DEFAULT 0,
  isoutsidesalesrep TINYINT(1) NOT NULL DEFAULT 0,
  islandavelemployee TINYINT(1) NOT NULL DEFAULT 0,
  lastlogin DATETIME NULL,
  usersince DATETIME NULL,
  lastactivationremindersentwhen DATETIME NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  UNIQUE KEY ux_users_username (username)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE UserInfo (
  user_id CHAR(15) NOT NULL PRIMARY KEY,
  firstname VARCHAR(200) NULL,
  lastname VARCHAR(200) NULL,
  middleinitial VARCHAR(10) NULL,
  email VARCHAR(200) NULL,
  phone VARCHAR(50) NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE UserApplications (
  user_id CHAR(15) NOT NULL,
  applicationid VARCHAR(50) NOT NULL,
  PRIMARY KEY (user_id, applicationid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE UserScreenResolutions (
  screenresolutionid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  user_id CHAR(15) NOT NULL,
  screenwidth BIGINT NULL,
  screenheight BIGINT NULL,
  useragent TEXT NULL,
  recordedwhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MemberProfiles (
  user_id CHAR(15) NOT NULL PRIMARY KEY,
  companyname VARCHAR(300) NULL,
  companycountrycode CHAR(2) NULL,
  companyaddress VARCHAR(300) NULL,
  companyaddress2 VARCHAR(300) NULL,
  companyaddress3 VARCHAR(300) NULL,
  companyaddress4 VARCHAR(300) NULL,
  companycity VARCHAR(200) NULL,
  companystateabbreviation VARCHAR(5) NULL,
  companypostalcode VARCHAR(50) NULL,
  territoryid CHAR(15) NULL,
  ishouseaccount TINYINT(1) NOT NULL DEFAULT 0,
  preferredoutsiderepuserid CHAR(15) NULL,
  companygrmscode VARCHAR(50) NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MemberGroups (
  groupid CHAR(15) NOT NULL PRIMARY KEY,
  user_id CHAR(15) NULL,
  groupname VARCHAR(300) NULL,
  groupdescription TEXT NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MemberProfileAddresses (
  memberprofileaddressid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  addressguid CHAR(36) NOT NULL,
  user_id CHAR(15) NOT NULL,
  addressname VARCHAR(300) NULL,
  country_cd CHAR(2) NULL,
  address VARCHAR(300) NULL,
  address2 VARCHAR(300) NULL,
  city VARCHAR(200) NULL,
  stateprovince VARCHAR(50) NULL,
  postalcode VARCHAR(50) NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  UNIQUE KEY ux_mpa_guid (addressguid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MemberProfileAddressUses (
  addressuseid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  memberprofileaddressid INT NOT NULL,
  usecontext VARCHAR(100) NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MemberActivity (
  activityid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  user_id CHAR(15) NOT NULL,
  activitycode VARCHAR(50) NULL,
  description TEXT NULL,
  referenceid VARCHAR(100) NULL,
  activitywhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE QuoteRequestCarts (
  quoterequestcartid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  user_id CHAR(15) NOT NULL,
  cartcontents LONGTEXT NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  UNIQUE KEY ux_qrc_user (user_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE QuoteRequests (
  quoterequestid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  user_id CHAR(15) NULL,
  requestcontents LONGTEXT NULL,
  associatedquoterequestinfo TEXT NULL,
  quotenumber VARCHAR(50) NULL,
  requeststatus VARCHAR(20) NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE ThermowellDesignProjects (
  projectid CHAR(15) NOT NULL PRIMARY KEY,
  user_id CHAR(15) NULL,
  projectname VARCHAR(300) NULL,
  projectdescription TEXT NULL,
  groupid CHAR(15) NULL,
  processunitstandard VARCHAR(20) NULL,
  displayunitstandard VARCHAR(20) NULL,
  isimported TINYINT(1) NOT NULL DEFAULT 0,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE ProcessConfigurations (
  processconfigurationid CHAR(15) NOT NULL PRIMARY KEY,
  user_id CHAR(15) NULL,
  projectid CHAR(15) NULL,
  processconfigurationname VARCHAR(300) NULL,
  processconfigurationdescription TEXT NULL,
  unitstandard VARCHAR(20) NULL,
  processfluid VARCHAR(50) NULL,
  processfluidother VARCHAR(300) NULL,
  processfluidenterasflow TINYINT(1) NULL,
  pipesize DOUBLE NULL,
  schedule VARCHAR(20) NULL,
  pipewallthickness DOUBLE NULL,
  pipeoutsidediameter DOUBLE NULL,
  flowrate DOUBLE NULL,
  fluidvelocity DOUBLE NULL,
  fluiddensity DOUBLE NULL,
  fluidviscosityunknown TINYINT(1) NULL,
  fluidviscosity DOUBLE NULL,
  maxtemp DOUBLE NULL,
  maxpressure DOUBLE NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE ThermowellDesignConfigurations (
  configurationid CHAR(15) NOT NULL PRIMARY KEY,
  New_Id INT NOT NULL AUTO_INCREMENT,
  user_id CHAR(15) NULL,
  groupid CHAR(15) NULL,
  projectid CHAR(15) NULL,
  processconfigurationid CHAR(15) NULL,
  configurationname VARCHAR(300) NULL,
  configurationdescription TEXT NULL,
  displayunitstandard VARCHAR(20) NULL,
  jmspartnumber VARCHAR(100) NULL,
  processconnectiontype VARCHAR(50) NULL,
  shankstyletype VARCHAR(50) NULL,
  thermowellmaterial VARCHAR(150) NULL,
  nosensor TINYINT(1) NULL,
  plugandchain TINYINT(1) NULL,
  internalconnectiontype VARCHAR(50) NULL,
  processconnectionsize DOUBLE NULL,
  boresize DOUBLE NULL,
  insertiondepth DOUBLE NULL,
  unsupportedlength DOUBLE NULL,
  shieldedlength DOUBLE NULL,
  lagextension DOUBLE NULL,
  sanitarypolish VARCHAR(50) NULL,
  sanitaryshankresponse VARCHAR(50) NULL,
  sanitarycapstyle VARCHAR(50) NULL,
  sanitarycapsize VARCHAR(50) NULL,
  threadtype VARCHAR(50) NULL,
  threadlength DOUBLE NULL,
  includethreadfitting TINYINT(1) NULL,
  threadfittingdiameter DOUBLE NULL,
  threadfittinglength DOUBLE NULL,
  threadfittingmaterial VARCHAR(150) NULL,
  flangesize VARCHAR(50) NULL,
  flangefacing VARCHAR(50) NULL,
  flangematerial VARCHAR(150) NULL,
  flangerating VARCHAR(20) NULL,
  flange_ldpexam TINYINT(1) NULL,
  flange_fullpenetrationweld TINYINT(1) NULL,
  rootdiameter DOUBLE NULL,
  rootfillet DOUBLE NULL,
  tipdiameter DOUBLE NULL,
  tipthickness DOUBLE NULL,
  steplength DOUBLE NULL,
  tagging VARCHAR(50) NULL,
  taggingother VARCHAR(300) NULL,
  sw_unitstandard VARCHAR(20) NULL,
  sw_pipesize DOUBLE NULL,
  sw_pipeschedule VARCHAR(20) NULL,
  sw_pipewallthickness DOUBLE NULL,
  sw_pipeoutsidediameter DOUBLE NULL,
  sw_pipematerial VARCHAR(150) NULL,
  sw_includenozzle TINYINT(1) NULL,
  sw_nozzleheight DOUBLE NULL,
  sw_connectiontype VARCHAR(50) NULL,
  sw_includeconnection TINYINT(1) NULL,
  sw_connectionrating VARCHAR(20) NULL,
  thermowellnote TEXT NULL,
  currentdrawingid INT NULL,
  currentdrawingrevisionfileid INT NULL,
  currentdrawingrevisionnumber INT NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  UNIQUE KEY ux_tdc_newid (New_Id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MatchingSensorConfigurations (
  msconfigurationid CHAR(15) NOT NULL PRIMARY KEY,
  thermowellconfigurationid CHAR(15) NULL,
  user_id CHAR(15) NULL,
  msname VARCHAR(300) NULL,
  msdescription TEXT NULL,
  jmspartnumber VARCHAR(100) NULL,
  jmssparepartnumber VARCHAR(100) NULL,
  coldendtermination VARCHAR(50) NULL,
  breakawaychain TINYINT(1) NULL,
  exunion TINYINT(1) NULL,
  transmitterpartnumber VARCHAR(50) NULL,
  sheathmaterial VARCHAR(150) NULL,
  sheathmaterialother VARCHAR(150) NULL,
  sensortype VARCHAR(50) NULL,
  attachingdevice VARCHAR(50) NULL,
  leadwire VARCHAR(50) NULL,
  elementtype VARCHAR(50) NULL,
  tctype VARCHAR(20) NULL,
  tclimitsoferror VARCHAR(50) NULL,
  tcmeasuringjunction VARCHAR(50) NULL,
  rtdtolerance VARCHAR(50) NULL,
  rtdelementconstruction VARCHAR(50) NULL,
  rtdwireconfiguration VARCHAR(50) NULL,
  customassemblydesign VARCHAR(50) NULL,
  customassemblylength DOUBLE NULL,
  customassemblymaterial VARCHAR(150) NULL,
  customassemblypressurerating VARCHAR(50) NULL,
  customassemblyspringattachingdevice VARCHAR(50) NULL,
  customassemblycompressionfitting VARCHAR(50) NULL,
  bimetal_brand VARCHAR(50) NULL,
  bimetal_dialstyle VARCHAR(50) NULL,
  bimetal_dialsize DOUBLE NULL,
  bimetal_connectionstyle VARCHAR(50) NULL,
  bimetal_stemlength DOUBLE NULL,
  bimetal_options VARCHAR(500) NULL,
  bimetal_measurementunit VARCHAR(50) NULL,
  bimetal_temprange VARCHAR(50) NULL,
  sheathdiameter DOUBLE NULL,
  sensorlength DOUBLE NULL,
  maxtempattipc DOUBLE NULL,
  sensornote TEXT NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  KEY ix_msc_tw (thermowellconfigurationid)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE TagNumberProfiles (
  assemblyid CHAR(15) NOT NULL PRIMARY KEY,
  TagNumber1 VARCHAR(255) NULL,
  ServiceDescription1 VARCHAR(500) NULL,
  PID1 VARCHAR(255) NULL,
  TagNumber2 VARCHAR(255) NULL,
  ServiceDescription2 VARCHAR(500) NULL,
  PID2 VARCHAR(255) NULL,
  TagNumber3 VARCHAR(255) NULL,
  ServiceDescription3 VARCHAR(500) NULL,
  PID3 VARCHAR(255) NULL,
  TagNumber4 VARCHAR(255) NULL,
  ServiceDescription4 VARCHAR(500) NULL,
  PID4 VARCHAR(255) NULL,
  TagNumber5 VARCHAR(255) NULL,
  ServiceDescription5 VARCHAR(500) NULL,
  PID5 VARCHAR(255) NULL,
  TagNumber6 VARCHAR(255) NULL,
  ServiceDescription6 VARCHAR(500) NULL,
  PID6 VARCHAR(255) NULL,
  TagNumber7 VARCHAR(255) NULL,
  ServiceDescription7 VARCHAR(500) NULL,
  PID7 VARCHAR(255) NULL,
  TagNumber8 VARCHAR(255) NULL,
  ServiceDescription8 VARCHAR(500) NULL,
  PID8 VARCHAR(255) NULL,
  TagNumber9 VARCHAR(255) NULL,
  ServiceDescription9 VARCHAR(500) NULL,
  PID9 VARCHAR(255) NULL,
  TagNumber10 VARCHAR(255) NULL,
  ServiceDescription10 VARCHAR(500) NULL,
  PID10 VARCHAR(255) NULL,
  TagNumber11 VARCHAR(255) NULL,
  ServiceDescription11 VARCHAR(500) NULL,
  PID11 VARCHAR(255) NULL,
  TagNumber12 VARCHAR(255) NULL,
  ServiceDescription12 VARCHAR(500) NULL,
  PID12 VARCHAR(255) NULL,
  TagNumber13 VARCHAR(255) NULL,
  ServiceDescription13 VARCHAR(500) NULL,
  PID13 VARCHAR(255) NULL,
  TagNumber14 VARCHAR(255) NULL,
  ServiceDescription14 VARCHAR(500) NULL,
  PID14 VARCHAR(255) NULL,
  TagNumber15 VARCHAR(255) NULL,
  ServiceDescription15 VARCHAR(500) NULL,
  PID15 VARCHAR(255) NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE TDQuoteRequests (
  quoterequestid CHAR(15) NOT NULL PRIMARY KEY,
  user_id CHAR(15) NULL,
  quoterequesttype VARCHAR(50) NULL,
  requeststatus VARCHAR(50) NULL,
  quantity INT NULL,
  referenceid CHAR(15) NULL,
  matchingsensorquantity INT NULL,
  sparesensorquantity INT NULL,
  deliverytimeframe VARCHAR(300) NULL,
  companyname VARCHAR(300) NULL,
  contactname VARCHAR(300) NULL,
  contactphone VARCHAR(100) NULL,
  contactemail VARCHAR(300) NULL,
  notes TEXT NULL,
  isdeleted TINYINT(1) NOT NULL DEFAULT 0,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE CM (
  NUMBER VARCHAR(20) NOT NULL PRIMARY KEY,
  CLASS VARCHAR(2) NOT NULL,
  NAME VARCHAR(100) NOT NULL,
  ADDRESS VARCHAR(200) NULL,
  CITY VARCHAR(100) NULL,
  STATE VARCHAR(10) NULL,
  ZIP VARCHAR(20) NULL,
  CREDIT VARCHAR(10) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Materials (
  materialid INT NOT NULL PRIMARY KEY,
  materialname VARCHAR(150) NOT NULL,
  spec VARCHAR(300) NULL,
  density DOUBLE NULL,
  landavelcatalogsymbol VARCHAR(10) NULL,
  class CHAR(1) NULL,
  elasticmodulusreference DOUBLE NULL,
  mintemp DOUBLE NULL,
  maxtemp DOUBLE NULL,
  requirespermissions TINYINT(1) NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MaterialElasticModulus (
  materialid INT NOT NULL PRIMARY KEY,
  Modulus_M325 DOUBLE NULL,
  Modulus_M200 DOUBLE NULL,
  Modulus_M100 DOUBLE NULL,
  Modulus_70 DOUBLE NULL,
  Modulus_200 DOUBLE NULL,
  Modulus_300 DOUBLE NULL,
  Modulus_400 DOUBLE NULL,
  Modulus_500 DOUBLE NULL,
  Modulus_600 DOUBLE NULL,
  Modulus_700 DOUBLE NULL,
  Modulus_800 DOUBLE NULL,
  Modulus_900 DOUBLE NULL,
  Modulus_1000 DOUBLE NULL,
  Modulus_1100 DOUBLE NULL,
  Modulus_1200 DOUBLE NULL,
  Modulus_1300 DOUBLE NULL,
  Modulus_1400 DOUBLE NULL,
  Modulus_1500 DOUBLE NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MaterialMAWS (
  materialid INT NOT NULL PRIMARY KEY,
  Maws_M20 DOUBLE NULL,
  Maws_100 DOUBLE NULL,
  Maws_200 DOUBLE NULL,
  Maws_300 DOUBLE NULL,
  Maws_400 DOUBLE NULL,
  Maws_500 DOUBLE NULL,
  Maws_600 DOUBLE NULL,
  Maws_650 DOUBLE NULL,
  Maws_700 DOUBLE NULL,
  Maws_750 DOUBLE NULL,
  Maws_800 DOUBLE NULL,
  Maws_850 DOUBLE NULL,
  Maws_900 DOUBLE NULL,
  Maws_950 DOUBLE NULL,
  Maws_1000 DOUBLE NULL,
  Maws_1050 DOUBLE NULL,
  Maws_1100 DOUBLE NULL,
  Maws_1150 DOUBLE NULL,
  Maws_1200 DOUBLE NULL,
  Maws_1250 DOUBLE NULL,
  Maws_1300 DOUBLE NULL,
  Maws_1350 DOUBLE NULL,
  Maws_1400 DOUBLE NULL,
  Maws_1450 DOUBLE NULL,
  Maws_1500 DOUBLE NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MaterialFlangeWorkingPressure (
  materialid INT NOT NULL,
  FWPTemp DOUBLE NOT NULL,
  FWP_150 DOUBLE NULL,
  FWP_300 DOUBLE NULL,
  FWP_400 DOUBLE NULL,
  FWP_600 DOUBLE NULL,
  FWP_900 DOUBLE NULL,
  FWP_1500 DOUBLE NULL,
  FWP_2500 DOUBLE NULL,
  PRIMARY KEY (materialid, FWPTemp)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE MaterialApplication (
  materialid INT NOT NULL,
  MaterialApplicationCode VARCHAR(20) NOT NULL,
  MaterialApplicationName VARCHAR(100) NOT NULL,
  PRIMARY KEY (materialid, MaterialApplicationCode)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE PipeSizes (
  pipesize DOUBLE NOT NULL PRIMARY KEY,
  nps VARCHAR(10) NOT NULL,
  od DOUBLE NOT NULL,
  wt_5S DOUBLE NULL,
  wt_10S DOUBLE NULL,
  wt_10 DOUBLE NULL,
  wt_20 DOUBLE NULL,
  wt_30 DOUBLE NULL,
  wt_STD DOUBLE NULL,
  wt_40 DOUBLE NULL,
  wt_60 DOUBLE NULL,
  wt_XH DOUBLE NULL,
  wt_80 DOUBLE NULL,
  wt_100 DOUBLE NULL,
  wt_120 DOUBLE NULL,
  wt_140 DOUBLE NULL,
  wt_160 DOUBLE NULL,
  wt_XXH DOUBLE NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE StandardLotCalibrationPoints (
  probetypecode VARCHAR(20) NOT NULL,
  temp DOUBLE NOT NULL,
  PRIMARY KEY (probetypecode, temp)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE AssemblyGroups (
  groupid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  groupname VARCHAR(300) NULL,
  category VARCHAR(100) NULL,
  user_id CHAR(15) NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Assembly (
  AssemblyId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(300) NULL,
  User_Id CHAR(15) NULL,
  AssemblyTypeCode VARCHAR(20) NULL,
  CurrentRevision INT NOT NULL DEFAULT 0,
  UnitStandard VARCHAR(20) NULL,
  Source VARCHAR(100) NULL,
  AssemblyContent LONGTEXT NULL,
  CompanyName VARCHAR(300) NULL,
  GroupId INT NULL,
  CatalogVersion VARCHAR(50) NULL,
  Tagging VARCHAR(50) NULL,
  TaggingOther VARCHAR(300) NULL,
  TagNumbers TEXT NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE AssemblyItems (
  AssemblyItemId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  AssemblyId INT NOT NULL,
  Revision INT NOT NULL DEFAULT 1,
  AssemblyItemContent LONGTEXT NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL,
  KEY ix_ai_assembly (AssemblyId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Thermowells (
  thermowellid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  assemblyid INT NULL,
  unitstandard VARCHAR(20) NULL,
  processconnectiontype VARCHAR(50) NULL,
  internalconnectiontype VARCHAR(50) NULL,
  shankstyletype VARCHAR(50) NULL,
  thermowellmaterial VARCHAR(150) NULL,
  processconnectionsize DOUBLE NULL,
  boresize DOUBLE NULL,
  insertiondepth DOUBLE NULL,
  lagextension DOUBLE NULL,
  rootdiameter DOUBLE NULL,
  rootfillet DOUBLE NULL,
  tipdiameter DOUBLE NULL,
  tipthickness DOUBLE NULL,
  steplength DOUBLE NULL,
  plugandchain TINYINT(1) NULL,
  threadtype VARCHAR(50) NULL,
  threadlength DOUBLE NULL,
  includethreadfitting TINYINT(1) NULL,
  threadfittingdiameter DOUBLE NULL,
  threadfittinglength DOUBLE NULL,
  threadfittingmaterial VARCHAR(150) NULL,
  sanitarypolish VARCHAR(50) NULL,
  sanitaryshankresponse VARCHAR(50) NULL,
  sanitarycapstyle VARCHAR(50) NULL,
  sanitarycapsize VARCHAR(50) NULL,
  flangesize VARCHAR(50) NULL,
  flangefacing VARCHAR(50) NULL,
  flangematerial VARCHAR(150) NULL,
  flangerating VARCHAR(20) NULL,
  flange_ldpexam TINYINT(1) NULL,
  flange_fullpenetrationweld TINYINT(1) NULL,
  landavelpartnumber VARCHAR(100) NULL,
  landavelpartnumber_internal VARCHAR(100) NULL,
  thermowellnote TEXT NULL,
  matchingsensorid INT NULL,
  revision INT NOT NULL DEFAULT 1,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Sensors (
  sensorid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  assemblyid INT NULL,
  unitstandard VARCHAR(20) NULL,
  sensorlength DOUBLE NULL,
  sheathdiameter DOUBLE NULL,
  coldendtermination VARCHAR(50) NULL,
  breakawaychain TINYINT(1) NULL,
  exunion TINYINT(1) NULL,
  transmitterpartnumber VARCHAR(50) NULL,
  sheathmaterial VARCHAR(150) NULL,
  sheathmaterialother VARCHAR(150) NULL,
  sensortype VARCHAR(50) NULL,
  attachingdevice VARCHAR(50) NULL,
  elementtype VARCHAR(50) NULL,
  customassemblydesign VARCHAR(50) NULL,
  customassemblylength DOUBLE NULL,
  customassemblymaterial VARCHAR(150) NULL,
  customassemblypressurerating VARCHAR(50) NULL,
  customassemblyspringattachingdevice VARCHAR(50) NULL,
  customassemblycompressionfitting VARCHAR(50) NULL,
  tctype VARCHAR(20) NULL,
  tclimitsoferror VARCHAR(50) NULL,
  tcmeasuringjunction VARCHAR(50) NULL,
  rtdtolerance VARCHAR(50) NULL,
  rtdelementconstruction VARCHAR(50) NULL,
  rtdwireconfiguration VARCHAR(50) NULL,
  maxtempattipc DOUBLE NULL,
  landavelpartnumber VARCHAR(100) NULL,
  landavelpartnumber_internal VARCHAR(100) NULL,
  landavelpartnumber_spare VARCHAR(100) NULL,
  sensornote TEXT NULL,
  revision INT NOT NULL DEFAULT 1,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Files (
  fileid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  filename VARCHAR(300) NULL,
  fileextension VARCHAR(20) NULL,
  filetypecode VARCHAR(20) NULL,
  filesize INT NULL,
  filepath VARCHAR(500) NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE AssemblyDrawings (
  assemblydrawingid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  assemblyid INT NULL,
  companyname VARCHAR(300) NULL,
  referencedata VARCHAR(300) NULL,
  projectname VARCHAR(300) NULL,
  showstandardpartnumber TINYINT(1) NULL,
  drawingdate DATE NULL,
  initials VARCHAR(20) NULL,
  fileid INT NULL,
  createdby VARCHAR(150) NULL,
  createdwhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE AssemblyExports (
  exportid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  assemblyid INT NULL,
  exportfilename VARCHAR(300) NULL,
  exportdata LONGTEXT NULL,
  exportstatuscode VARCHAR(25) NULL,
  createdwhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE ErrorLog (
  errorid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  username VARCHAR(150) NULL,
  domain VARCHAR(150) NULL,
  application VARCHAR(150) NULL,
  location VARCHAR(300) NULL,
  errorcode VARCHAR(50) NULL,
  message TEXT NULL,
  stacktrace LONGTEXT NULL,
  errordata LONGTEXT NULL,
  loggedwhen DATETIME NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE TempItems (
  tempitemguid CHAR(36) NOT NULL PRIMARY KEY,
  tempitemvalue LONGTEXT NULL,
  tempscope VARCHAR(100) NULL,
  tempuser VARCHAR(150) NULL,
  createdwhen DATETIME NOT NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE GRMSCache (
  objectname VARCHAR(200) NOT NULL PRIMARY KEY,
  objectvalue LONGTEXT NULL,
  deleteafterdays INT NULL,
  expireswhen DATETIME NULL,
  updatedby VARCHAR(150) NULL,
  updatedwhen DATETIME NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;


-- ====================================================================== views
-- Each view carries the columns one hydrator group reads, under the
-- names the hydrators use.

-- [User] + [UserInfo] + [MemberFlags]
CREATE VIEW v_User AS
SELECT u.user_id AS UserId,
       u.userstatus,
       u.lastlogin,
       u.usersince,
       u.createdwhen AS usercreatedwhen,
       u.lastactivationremindersentwhen,
       u.username,
       u.passwordhash,
       u.passwordsalt,
       u.activationcode,
       u.userpermissions AS UserPermissions,
       i.firstname,
       i.lastname,
       i.middleinitial,
       i.email,
       i.phone,
       u.isinsidesalesrep,
       u.isoutsidesalesrep,
       u.islandavelemployee AS IsLANDAVELEmployeeMember,
       COALESCE((SELECT IF(JSON_VALID(c.cartcontents), JSON_LENGTH(c.cartcontents, '$.Assemblies'), 0)
                 FROM QuoteRequestCarts c WHERE c.user_id = u.user_id), 0) AS QuoteCartCount
FROM Users u
LEFT JOIN UserInfo i ON i.user_id = u.user_id;

-- [Territory] + [OutsideSalesCompany]
CREATE VIEW v_Territory AS
SELECT t.territoryid AS TerritoryId,
       t.territoryname AS Territoryname,
       t.territorydescription AS Territorydescription,
       t.outsidesalescompany_id AS OutsideSalesCompany_Id,
       o.companyname AS OutsideSalesCompany_Name,
       o.contactinfo AS ContactInfo,
       t.countrycode,
       t.stateprovince,
       t.postalcode_start,
       t.postalcode_end,
       t.outsidesalesrepuserids AS OutsideSalesRepUserIds,
       t.insidesalesrepuserids AS InsideSalesRepUserIds
FROM SalesTerritories t
LEFT JOIN OutsideSalesCompanies o ON o.outsidesalescompany_id = t.outsidesalescompany_id;

-- [MemberProfile] (+ outside rep names and e-mails, read by [TDC])
CREATE VIEW v_MemberProfile AS
SELECT p.user_id AS UserId,
       p.user_id AS id,
       p.isdeleted,
       p.createdwhen,
       p.updatedwhen,
       p.companyname,
       p.companycountrycode,
       c.countryname AS companycountryname,
       p.companyaddress,
       p.companyaddress2,
       p.companyaddress3,
       p.companyaddress4,
       p.companycity,
       p.companystateabbreviation,
       p.companypostalcode,
       t.outsidesalescompany_id AS OutsideSalesCompany_Id,
       o.companyname AS OutsideSalesCompany_Name,
       o.contactinfo AS ContactInfo,
       p.ishouseaccount AS IsHouseAccount,
       p.preferredoutsiderepuserid AS PreferredOutsideRepUserId,
       (SELECT CONCAT_WS(' ', r.firstname, r.lastname) FROM UserInfo r
         WHERE r.user_id = p.preferredoutsiderepuserid) AS PreferredOutsideRepName,
       (SELECT GROUP_CONCAT(CONCAT_WS(' ', r.firstname, r.lastname) ORDER BY r.user_id SEPARATOR ', ') FROM UserInfo r WHERE FIND_IN_SET(r.user_id, REPLACE(t.insidesalesrepuserids, '|', ','))) AS InsideSalesRepNames,
       (SELECT GROUP_CONCAT(r.email ORDER BY r.user_id SEPARATOR '|') FROM UserInfo r WHERE FIND_IN_SET(r.user_id, REPLACE(t.insidesalesrepuserids, '|', ','))) AS InsideSalesRepEmails,
       (SELECT GROUP_CONCAT(CONCAT_WS(' ', r.firstname, r.lastname) ORDER BY r.user_id SEPARATOR ', ') FROM UserInfo r WHERE FIND_IN_SET(r.user_id, REPLACE(t.outsidesalesrepuserids, '|', ','))) AS OutsideSalesRepNames,
       (SELECT GROUP_CONCAT(r.email ORDER BY r.user_id SEPARATOR '|') FROM UserInfo r WHERE FIND_IN_SET(r.user_id, REPLACE(t.outsidesalesrepuserids, '|', ','))) AS OutsideSalesRepEmails,
       p.companygrmscode AS CompanyGRMSCode
FROM MemberProfiles p
LEFT JOIN Countries c ON c.countrycode = p.companycountrycode
LEFT JOIN SalesTerritories t ON t.territoryid = p.territoryid
LEFT JOIN OutsideSalesCompanies o ON o.outsidesalescompany_id = t.outsidesalescompany_id;

-- UserActivity row: UserId + [User] + activity columns + [MemberProfile] (without id)
CREATE VIEW v_UserActivity AS
SELECT u.*,
       a.activityid,
       a.activitywhen,
       a.activitycode,
       a.description,
       a.referenceid,
       p.isdeleted,
       p.createdwhen,
       p.updatedwhen,
       p.companyname,
       p.companycountrycode,
       p.companycountryname,
       p.companyaddress,
       p.companyaddress2,
       p.companyaddress3,
       p.companyaddress4,
       p.companycity,
       p.companystateabbreviation,
       p.companypostalcode,
       p.OutsideSalesCompany_Id,
       p.OutsideSalesCompany_Name,
       p.ContactInfo,
       p.IsHouseAccount,
       p.PreferredOutsideRepUserId,
       p.PreferredOutsideRepName,
       p.InsideSalesRepNames,
       p.InsideSalesRepEmails,
       p.CompanyGRMSCode
FROM MemberActivity a
JOIN v_User u ON u.UserId = a.user_id
LEFT JOIN v_MemberProfile p ON p.UserId = a.user_id;

-- [TDP]
CREATE VIEW v_ThermowellDesignProject AS
SELECT p.user_id AS UserId,
       p.projectid AS ThermowellDesignProjectId,
       p.projectname AS thermowelldesignprojectname,
       p.projectdescription AS thermowelldesignprojectdescription,
       p.isdeleted AS thermowelldesignprojectisdeleted,
       p.createdwhen AS thermowelldesignprojectcreatedwhen,
       p.updatedwhen AS thermowelldesignprojectupdatedwhen,
       p.groupid,
       p.processunitstandard,
       p.displayunitstandard,
       p.isimported,
       EXISTS (SELECT 1 FROM ThermowellDesignConfigurations c
               JOIN ProcessConfigurations pc ON pc.processconfigurationid = c.processconfigurationid
               WHERE c.projectid = p.projectid AND c.isdeleted = 0 AND pc.processfluid = 'Other') AS HasProcessFluid_Other,
       (SELECT COUNT(*) FROM ThermowellDesignConfigurations c
               JOIN ProcessConfigurations pc ON pc.processconfigurationid = c.processconfigurationid
               WHERE c.projectid = p.projectid AND c.isdeleted = 0 AND pc.processfluid <> 'Other') AS ProcessFluid_NonOther_Count
FROM ThermowellDesignProjects p;

-- UserId, ProcessConfigurationId + [ProcessConfiguration] (with its [TDP])
CREATE VIEW v_ProcessConfiguration AS
SELECT pc.user_id AS UserId,
       pc.processconfigurationid AS ProcessConfigurationId,
       pc.processconfigurationname,
       pc.processconfigurationdescription,
       pc.isdeleted AS processconfigurationisdeleted,
       pc.createdwhen AS processconfigurationcreatedwhen,
       pc.updatedwhen AS processconfigurationupdatedwhen,
       p.projectid AS thermowelldesignprojectid,
       p.projectname AS thermowelldesignprojectname,
       p.projectdescription AS thermowelldesignprojectdescription,
       p.isdeleted AS thermowelldesignprojectisdeleted,
       p.createdwhen AS thermowelldesignprojectcreatedwhen,
       p.updatedwhen AS thermowelldesignprojectupdatedwhen,
       p.groupid,
       p.processunitstandard,
       p.displayunitstandard,
       pc.unitstandard,
       pc.processfluid,
       pc.processfluidother,
       pc.processfluidenterasflow,
       pc.pipesize,
       pc.pipeoutsidediameter,
       pc.pipewallthickness,
       pc.schedule,
       pc.maxtemp,
       pc.maxpressure,
       pc.flowrate,
       pc.fluidviscosityunknown,
       pc.fluidvelocity,
       pc.fluiddensity,
       pc.fluidviscosity
FROM ProcessConfigurations pc
LEFT JOIN ThermowellDesignProjects p ON p.projectid = pc.projectid;

-- UserId, MatchingSensorConfigurationId + [MSC]
CREATE VIEW v_MatchingSensorConfiguration AS
SELECT ms.user_id AS UserId,
       ms.msconfigurationid AS MatchingSensorConfigurationId,
       ms.thermowellconfigurationid AS ThermowellConfigurationId,
       ms.msname AS matchingsensorconfigurationname,
       ms.msdescription AS matchingsensorconfigurationdescription,
       ms.isdeleted AS matchingsensorconfigurationisdeleted,
       ms.createdwhen AS matchingsensorconfigurationcreatedwhen,
       ms.updatedwhen AS matchingsensorconfigurationupdatedwhen,
       ms.jmspartnumber AS matchingsensorjmspartnumber,
       ms.jmssparepartnumber AS matchingsensorjmssparepartnumber,
       c.displayunitstandard AS DisplayUnitStandard,
       ms.coldendtermination,
       ms.breakawaychain,
       ms.exunion,
       ms.transmitterpartnumber,
       ms.sheathmaterial,
       ms.sheathmaterialother,
       ms.elementtype,
       ms.sensortype,
       ms.bimetal_brand AS Bimetal_Brand,
       ms.bimetal_dialstyle AS Bimetal_DialStyle,
       ms.bimetal_dialsize AS Bimetal_DialSize,
       ms.bimetal_connectionstyle AS Bimetal_ConnectionStyle,
       ms.bimetal_stemlength AS Bimetal_StemLength,
       ms.bimetal_options AS Bimetal_Options,
       ms.bimetal_measurementunit AS Bimetal_MeasurementUnit,
       ms.bimetal_temprange AS Bimetal_TempRange,
       ms.rtdtolerance,
       ms.rtdelementconstruction,
       ms.rtdwireconfiguration,
       ms.tctype,
       ms.tclimitsoferror,
       ms.tcmeasuringjunction,
       ms.attachingdevice,
       ms.customassemblydesign,
       ms.customassemblylength,
       ms.customassemblymaterial,
       ms.customassemblypressurerating,
       ms.customassemblyspringattachingdevice AS CustomAssemblySpringAttachingDevice,
       ms.customassemblycompressionfitting AS CustomAssemblyCompressionFitting,
       ms.leadwire,
       ms.sheathdiameter AS sheathDiameter,
       ms.sensorlength AS sensorLength,
       ms.maxtempattipc AS MaxTempAtTipC,
       ms.sensornote AS SensorNote
FROM MatchingSensorConfigurations ms
LEFT JOIN ThermowellDesignConfigurations c ON c.configurationid = ms.thermowellconfigurationid;

-- AssemblyId + [TagNumberProfile]
CREATE VIEW v_TagNumberProfile AS
SELECT t.assemblyid AS AssemblyId,
       t.assemblyid AS TagNumberid,
       t.isdeleted AS TagNumberisdeleted,
       t.createdwhen AS TagNumbercreatedwhen,
       t.updatedwhen AS TagNumberupdatedwhen,
       t.TagNumber1, t.ServiceDescription1, t.PID1,
       t.TagNumber2, t.ServiceDescription2, t.PID2,
       t.TagNumber3, t.ServiceDescription3, t.PID3,
       t.TagNumber4, t.ServiceDescription4, t.PID4,
       t.TagNumber5, t.ServiceDescription5, t.PID5,
       t.TagNumber6, t.ServiceDescription6, t.PID6,
       t.TagNumber7, t.ServiceDescription7, t.PID7,
       t.TagNumber8, t.ServiceDescription8, t.PID8,
       t.TagNumber9, t.ServiceDescription9, t.PID9,
       t.TagNumber10, t.ServiceDescription10, t.PID10,
       t.TagNumber11, t.ServiceDescription11, t.PID11,
       t.TagNumber12, t.ServiceDescription12, t.PID12,
       t.TagNumber13, t.ServiceDescription13, t.PID13,
       t.TagNumber14, t.ServiceDescription14, t.PID14,
       t.TagNumber15, t.ServiceDescription15, t.PID15
FROM TagNumberProfiles t;

-- UserId, ThermowellDesignConfigurationId + [TDC] (with [TDP], [ProcessConfiguration],
-- [MSC] and [TagNumberProfile] from the same row)
CREATE VIEW v_ThermowellDesignConfiguration AS
SELECT c.user_id AS UserId,
       c.configurationid AS ThermowellDesignConfigurationId,
       c.configurationname AS thermowelldesignconfigurationname,
       c.configurationdescription AS thermowelldesignconfigurationdescription,
       c.isdeleted AS thermowelldesignconfigurationisdeleted,
       c.createdwhen AS thermowelldesignconfigurationcreatedwhen,
       c.updatedwhen AS thermowelldesignconfigurationupdatedwhen,
       c.groupid,
       g.groupname,
       g.groupdescription,
       c.New_Id,
       c.displayunitstandard AS DisplayUnitStandard,
       p.projectid AS thermowelldesignprojectid,
       p.projectname AS thermowelldesignprojectname,
       p.projectdescription AS thermowelldesignprojectdescription,
       p.isdeleted AS thermowelldesignprojectisdeleted,
       p.createdwhen AS thermowelldesignprojectcreatedwhen,
       p.updatedwhen AS thermowelldesignprojectupdatedwhen,
       p.processunitstandard,
       c.jmspartnumber,
       c.processconnectiontype,
       c.shankstyletype,
       c.nosensor AS NoSensor,
       c.thermowellmaterial,
       c.plugandchain,
       c.internalconnectiontype,
       c.processconnectionsize,
       c.boresize,
       c.insertiondepth,
       c.unsupportedlength,
       c.shieldedlength,
       c.lagextension,
       c.threadtype,
       c.threadlength,
       c.includethreadfitting,
       c.threadfittingdiameter,
       c.threadfittinglength,
       c.threadfittingmaterial,
       c.flangesize,
       c.flangefacing,
       c.flangerating,
       c.flangematerial,
       c.flange_ldpexam,
       c.flange_fullpenetrationweld,
       c.sanitarypolish,
       c.sanitaryshankresponse,
       c.sanitarycapstyle,
       c.sanitarycapsize,
       c.sw_unitstandard AS SW_UnitStandard,
       c.sw_pipesize AS SW_PipeSize,
       c.sw_pipeoutsidediameter AS SW_PipeOutsideDiameter,
       c.sw_pipewallthickness AS SW_PipeWallThickness,
       c.sw_pipeschedule AS SW_PipeSchedule,
       c.sw_pipematerial AS SW_PipeMaterial,
       c.sw_includenozzle AS SW_IncludeNozzle,
       c.sw_nozzleheight AS SW_NozzleHeight,
       c.sw_connectiontype AS SW_ConnectionType,
       c.sw_includeconnection AS SW_IncludeConnection,
       c.sw_connectionrating AS SW_ConnectionRating,
       c.rootdiameter,
       c.rootfillet,
       c.tipdiameter,
       c.tipthickness,
       c.steplength,
       c.tagging,
       ((COALESCE(t.TagNumber1, '') <> '') +
       (COALESCE(t.TagNumber2, '') <> '') +
       (COALESCE(t.TagNumber3, '') <> '') +
       (COALESCE(t.TagNumber4, '') <> '') +
       (COALESCE(t.TagNumber5, '') <> '') +
       (COALESCE(t.TagNumber6, '') <> '') +
       (COALESCE(t.TagNumber7, '') <> '') +
       (COALESCE(t.TagNumber8, '') <> '') +
       (COALESCE(t.TagNumber9, '') <> '') +
       (COALESCE(t.TagNumber10, '') <> '') +
       (COALESCE(t.TagNumber11, '') <> '') +
       (COALESCE(t.TagNumber12, '') <> '') +
       (COALESCE(t.TagNumber13, '') <> '') +
       (COALESCE(t.TagNumber14, '') <> '') +
       (COALESCE(t.TagNumber15, '') <> '')) AS DetachedTagNumberCount,
       (COALESCE(t.TagNumber1, '') <> '') AS HasTagNumberSpecified,
       c.taggingother,
       pc.processconfigurationid,
       pc.processconfigurationname,
       pc.processconfigurationdescription,
       pc.isdeleted AS processconfigurationisdeleted,
       pc.createdwhen AS processconfigurationcreatedwhen,
       pc.updatedwhen AS processconfigurationupdatedwhen,
       pc.unitstandard,
       pc.processfluid,
       pc.processfluidother,
       pc.processfluidenterasflow,
       pc.pipesize,
       pc.pipeoutsidediameter,
       pc.pipewallthickness,
       pc.schedule,
       pc.maxtemp,
       pc.maxpressure,
       pc.flowrate,
       pc.fluidviscosityunknown,
       pc.fluidvelocity,
       pc.fluiddensity,
       pc.fluidviscosity,
       ms.msconfigurationid AS matchingsensorconfigurationid,
       ms.msname AS matchingsensorconfigurationname,
       ms.msdescription AS matchingsensorconfigurationdescription,
       ms.isdeleted AS matchingsensorconfigurationisdeleted,
       ms.createdwhen AS matchingsensorconfigurationcreatedwhen,
       ms.updatedwhen AS matchingsensorconfigurationupdatedwhen,
       ms.jmspartnumber AS matchingsensorjmspartnumber,
       ms.jmssparepartnumber AS matchingsensorjmssparepartnumber,
       ms.coldendtermination,
       ms.breakawaychain,
       ms.exunion,
       ms.transmitterpartnumber,
       ms.sheathmaterial,
       ms.sheathmaterialother,
       ms.elementtype,
       ms.sensortype,
       ms.bimetal_brand AS Bimetal_Brand,
       ms.bimetal_dialstyle AS Bimetal_DialStyle,
       ms.bimetal_dialsize AS Bimetal_DialSize,
       ms.bimetal_connectionstyle AS Bimetal_ConnectionStyle,
       ms.bimetal_stemlength AS Bimetal_StemLength,
       ms.bimetal_options AS Bimetal_Options,
       ms.bimetal_measurementunit AS Bimetal_MeasurementUnit,
       ms.bimetal_temprange AS Bimetal_TempRange,
       ms.rtdtolerance,
       ms.rtdelementconstruction,
       ms.rtdwireconfiguration,
       ms.tctype,
       ms.tclimitsoferror,
       ms.tcmeasuringjunction,
       ms.attachingdevice,
       ms.customassemblydesign,
       ms.customassemblylength,
       ms.customassemblymaterial,
       ms.customassemblypressurerating,
       ms.customassemblyspringattachingdevice AS CustomAssemblySpringAttachingDevice,
       ms.customassemblycompressionfitting AS CustomAssemblyCompressionFitting,
       ms.leadwire,
       ms.sheathdiameter AS sheathDiameter,
       ms.sensorlength AS sensorLength,
       ms.maxtempattipc AS MaxTempAtTipC,
       ms.sensornote AS SensorNote,
       c.configurationid AS assemblyid,
       t.assemblyid AS TagNumberid,
       t.isdeleted AS TagNumberisdeleted,
       t.createdwhen AS TagNumbercreatedwhen,
       t.updatedwhen AS TagNumberupdatedwhen,
       t.TagNumber1, t.ServiceDescription1, t.PID1,
       t.TagNumber2, t.ServiceDescription2, t.PID2,
       t.TagNumber3, t.ServiceDescription3, t.PID3,
       t.TagNumber4, t.ServiceDescription4, t.PID4,
       t.TagNumber5, t.ServiceDescription5, t.PID5,
       t.TagNumber6, t.ServiceDescription6, t.PID6,
       t.TagNumber7, t.ServiceDescription7, t.PID7,
       t.TagNumber8, t.ServiceDescription8, t.PID8,
       t.TagNumber9, t.ServiceDescription9, t.PID9,
       t.TagNumber10, t.ServiceDescription10, t.PID10,
       t.TagNumber11, t.ServiceDescription11, t.PID11,
       t.TagNumber12, t.ServiceDescription12, t.PID12,
       t.TagNumber13, t.ServiceDescription13, t.PID13,
       t.TagNumber14, t.ServiceDescription14, t.PID14,
       t.TagNumber15, t.ServiceDescription15, t.PID15,
       mp.InsideSalesRepNames,
       mp.InsideSalesRepEmails,
       mp.OutsideSalesRepNames,
       mp.OutsideSalesRepEmails,
       c.currentdrawingid AS CurrentDrawingId,
       c.currentdrawingrevisionfileid AS CurrentDrawingRevisionFileId,
       c.currentdrawingrevisionnumber AS CurrentDrawingRevisionNumber,
       c.thermowellnote AS ThermowellNote
FROM ThermowellDesignConfigurations c
LEFT JOIN MemberGroups g ON g.groupid = c.groupid
LEFT JOIN ThermowellDesignProjects p ON p.projectid = c.projectid
LEFT JOIN ProcessConfigurations pc ON pc.processconfigurationid = c.processconfigurationid
LEFT JOIN MatchingSensorConfigurations ms ON ms.thermowellconfigurationid = c.configurationid AND ms.isdeleted = 0
LEFT JOIN TagNumberProfiles t ON t.assemblyid = c.configurationid
LEFT JOIN v_MemberProfile mp ON mp.UserId = c.user_id;

-- [TDQR]: the request columns + [TDC] of the configuration it references
CREATE VIEW v_TDQuoteRequest AS
SELECT q.quoterequestid AS QuoteRequestId,
       q.user_id AS QuoteRequestUserId,
       q.isdeleted AS quoterequestisdeleted,
       q.createdwhen AS quoterequestcreatedwhen,
       q.updatedwhen AS quoterequestupdatedwhen,
       q.requeststatus AS quoterequeststatus,
       q.quoterequesttype,
       q.quantity,
       q.matchingsensorquantity,
       q.sparesensorquantity,
       q.deliverytimeframe,
       q.companyname,
       q.contactname,
       q.contactphone,
       q.contactemail,
       q.notes,
       v.*
FROM TDQuoteRequests q
LEFT JOIN v_ThermowellDesignConfiguration v ON v.ThermowellDesignConfigurationId = q.referenceid;

-- [QuoteRequest] (JSON model)
CREATE VIEW v_QuoteRequest AS
SELECT q.quoterequestid AS QuoteRequestId,
       q.user_id AS UserId,
       q.requestcontents AS RequestContents,
       q.associatedquoterequestinfo AS AssociatedQuoteRequestInfo,
       q.quotenumber AS QuoteNumber,
       q.requeststatus AS RequestStatus,
       q.createdby AS QuoteRequest_CreatedBy,
       cu.username AS QuoteRequest_CreatedByName,
       q.createdwhen AS QuoteRequest_CreatedWhen,
       q.updatedby AS QuoteRequest_UpdatedBy,
       uu.username AS QuoteRequest_UpdatedByName,
       q.updatedwhen AS QuoteRequest_UpdatedWhen
FROM QuoteRequests q
LEFT JOIN Users cu ON cu.user_id = q.createdby
LEFT JOIN Users uu ON uu.user_id = q.updatedby;

-- [Assembly]
CREATE VIEW v_Assembly AS
SELECT a.AssemblyId,
       a.Name AS AssemblyName,
       a.AssemblyTypeCode,
       a.CurrentRevision,
       a.UnitStandard,
       a.User_Id,
       a.CompanyName,
       a.GroupId,
       a.CatalogVersion,
       a.Tagging,
       a.TaggingOther,
       a.TagNumbers,
       a.Source,
       a.createdwhen AS Assembly_CreatedWhen,
       a.createdby AS Assembly_CreatedBy,
       cu.username AS Assembly_CreatedByUser,
       a.updatedwhen AS Assembly_UpdatedWhen,
       a.updatedby AS Assembly_UpdatedBy,
       uu.username AS Assembly_UpdatedByUser
FROM Assembly a
LEFT JOIN Users cu ON cu.user_id = a.createdby
LEFT JOIN Users uu ON uu.user_id = a.updatedby;

-- [AssemblyItem]
CREATE VIEW v_AssemblyItem AS
SELECT i.AssemblyItemId,
       i.AssemblyId,
       i.AssemblyItemContent,
       a.Name AS AssemblyName,
       i.Revision,
       i.createdwhen AS AssemblyItem_CreatedWhen,
       cu.username AS AssemblyItem_CreatedByUser,
       i.updatedwhen AS AssemblyItem_UpdatedWhen,
       uu.username AS AssemblyItem_UpdatedByUser
FROM AssemblyItems i
JOIN Assembly a ON a.AssemblyId = i.AssemblyId
LEFT JOIN Users cu ON cu.user_id = i.createdby
LEFT JOIN Users uu ON uu.user_id = i.updatedby;

-- ================================================================= procedures
DROP PROCEDURE IF EXISTS x_saveMatchingSensorConfiguration;
DROP PROCEDURE IF EXISTS x_selectSorted;
DROP PROCEDURE IF EXISTS p_getConfigurationSettings;
DROP PROCEDURE IF EXISTS p_insertLoginLog;
DROP PROCEDURE IF EXISTS p_updateMaintenanceLog;
DROP PROCEDURE IF EXISTS p_getStateProvinceCodes;
DROP PROCEDURE IF EXISTS p_getCountryCodes;
DROP PROCEDURE IF EXISTS p_lookupCountries;
DROP PROCEDURE IF EXISTS p_getSalesTerritories;
DROP PROCEDURE IF EXISTS p_getOutsideSalesCompany;
DROP PROCEDURE IF EXISTS p_getUser;
DROP PROCEDURE IF EXISTS p_getUserWithPassword;
DROP PROCEDURE IF EXISTS p_getUserName;
DROP PROCEDURE IF EXISTS p_getUsers;
DROP PROCEDURE IF EXISTS p_updateUserName;
DROP PROCEDURE IF EXISTS p_updateUserPassword;
DROP PROCEDURE IF EXISTS p_updateUserLogin;
DROP PROCEDURE IF EXISTS p_addUserScreenResolution;
DROP PROCEDURE IF EXISTS p_processUser;
DROP PROCEDURE IF EXISTS p_sendUserActivationReminder;
DROP PROCEDURE IF EXISTS p_activateUser;
DROP PROCEDURE IF EXISTS p_validateActivation;
DROP PROCEDURE IF EXISTS p_deleteUsers;
DROP PROCEDURE IF EXISTS p_getUserInfo;
DROP PROCEDURE IF EXISTS p_updateUserInfo;
DROP PROCEDURE IF EXISTS p_getMember;
DROP PROCEDURE IF EXISTS p_getMembers;
DROP PROCEDURE IF EXISTS p_updateMember;
DROP PROCEDURE IF EXISTS p_getMemberProfile;
DROP PROCEDURE IF EXISTS p_updateMemberProfile;
DROP PROCEDURE IF EXISTS p_getMemberGroups;
DROP PROCEDURE IF EXISTS p_updateMemberGroup;
DROP PROCEDURE IF EXISTS p_deleteMemberGroups;
DROP PROCEDURE IF EXISTS p_updateMemberProfileAddress;
DROP PROCEDURE IF EXISTS p_addMemberProfileAddressUse;
DROP PROCEDURE IF EXISTS p_deleteMemberProfileAddress;
DROP PROCEDURE IF EXISTS p_getMemberProfileAddresses;
DROP PROCEDURE IF EXISTS p_logMemberActivity;
DROP PROCEDURE IF EXISTS p_getMemberActivity;
DROP PROCEDURE IF EXISTS p_getMemberActivityForNotifications;
DROP PROCEDURE IF EXISTS p_getQuoteRequestCart;
DROP PROCEDURE IF EXISTS p_updateQuoteRequestCart;
DROP PROCEDURE IF EXISTS p_updateQuoteRequest;
DROP PROCEDURE IF EXISTS p_getQuoteRequestsBySearch;
DROP PROCEDURE IF EXISTS p_getQuoteRequest_New;
DROP PROCEDURE IF EXISTS p_getProcessConfiguration;
DROP PROCEDURE IF EXISTS p_getProcessConfigurations;
DROP PROCEDURE IF EXISTS p_getProcessConfigurationsByUser;
DROP PROCEDURE IF EXISTS p_getProcessConfigurationNamesByUser;
DROP PROCEDURE IF EXISTS p_updateProcessConfiguration;
DROP PROCEDURE IF EXISTS p_deleteProcessConfigurations;
DROP PROCEDURE IF EXISTS p_getAssemblyTagNumberProfile;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfiguration;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurations;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurationsByNewId;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurationsForDrawings;
DROP PROCEDURE IF EXISTS p_getAllThermowellDesignConfigurations;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurationsByUser;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurationNamesByUser;
DROP PROCEDURE IF EXISTS p_getThermowellDesignConfigurationsByProject;
DROP PROCEDURE IF EXISTS p_updateThermowellDesignConfiguration;
DROP PROCEDURE IF EXISTS p_updateThermowellDesignConfigurationLANDAVELPartNumber;
DROP PROCEDURE IF EXISTS p_deleteThermowellDesignConfigurations;
DROP PROCEDURE IF EXISTS p_getMatchingSensorConfiguration;
DROP PROCEDURE IF EXISTS p_updateMatchingSensorConfiguration;
DROP PROCEDURE IF EXISTS p_updateMatchingSensorConfigurations;
DROP PROCEDURE IF EXISTS p_updateMatchingSensorConfigurationsByNewId;
DROP PROCEDURE IF EXISTS p_getThermowellDesignProject;
DROP PROCEDURE IF EXISTS p_getThermowellDesignProjectForDrawings;
DROP PROCEDURE IF EXISTS p_getThermowellDesignProjects;
DROP PROCEDURE IF EXISTS p_getAllThermowellDesignProjects;
DROP PROCEDURE IF EXISTS p_getThermowellDesignProjectsByUser;
DROP PROCEDURE IF EXISTS p_getThermowellDesignProjectNamesByUser;
DROP PROCEDURE IF EXISTS p_updateThermowellDesignProject;
DROP PROCEDURE IF EXISTS p_deleteThermowellDesignProjects;
DROP PROCEDURE IF EXISTS p_updateThermowellDesignProjectConfiguration;
DROP PROCEDURE IF EXISTS p_updateThermowellDesignProjectConfigurationTagging;
DROP PROCEDURE IF EXISTS p_getQuoteRequest;
DROP PROCEDURE IF EXISTS p_getQuoteRequestsByUser;
DROP PROCEDURE IF EXISTS p_updateQuoteRequestForSwiftyCalc;
DROP PROCEDURE IF EXISTS p_deleteQuoteRequests;
DROP PROCEDURE IF EXISTS p_getStandardLotCalibrationPoints;
DROP PROCEDURE IF EXISTS p_getMaterials;
DROP PROCEDURE IF EXISTS p_getMaterialProperties;
DROP PROCEDURE IF EXISTS p_getPipeSizes;
DROP PROCEDURE IF EXISTS p_getGroups;
DROP PROCEDURE IF EXISTS p_updateGroup;
DROP PROCEDURE IF EXISTS p_deleteGroups;
DROP PROCEDURE IF EXISTS p_getAssemblyList;
DROP PROCEDURE IF EXISTS p_getAssembly;
DROP PROCEDURE IF EXISTS p_updateAssembly;
DROP PROCEDURE IF EXISTS p_updateAssemblyContent;
DROP PROCEDURE IF EXISTS p_updateAssemblyItem;
DROP PROCEDURE IF EXISTS p_getAssembliesForSwiftyDraw;
DROP PROCEDURE IF EXISTS p_getAssemblyForSwiftyDraw;
DROP PROCEDURE IF EXISTS p_updateAssemblyForSwiftyDraw;
DROP PROCEDURE IF EXISTS p_deleteAssemblies;
DROP PROCEDURE IF EXISTS p_exportAssembly;
DROP PROCEDURE IF EXISTS p_updateThermowell;
DROP PROCEDURE IF EXISTS p_updateSensor;
DROP PROCEDURE IF EXISTS p_updateAssemblyDrawing;
DROP PROCEDURE IF EXISTS p_logError;
DROP PROCEDURE IF EXISTS p_getTempItemValue;
DROP PROCEDURE IF EXISTS p_updateTempItemValue;
DROP PROCEDURE IF EXISTS p_deleteTempItemValue;
DROP PROCEDURE IF EXISTS p_getGRMSCache;
DROP PROCEDURE IF EXISTS p_updateGRMSCache;

DELIMITER $$

-- internal (not called by the code): one page of the rows of view viewName whose keyColumn the caller put in
-- temporary table t_sorted (column x_key), in the order of a grid sort expression: a column of that view,
-- optionally followed by " ASC" or " DESC". Any other expression keeps defaultOrder, which also breaks ties.
-- Drops t_sorted.
CREATE PROCEDURE x_selectSorted(
  IN viewName VARCHAR(64),
  IN keyColumn VARCHAR(64),
  IN sortExpression VARCHAR(255),
  IN defaultOrder VARCHAR(255),
  IN maxRows INT,
  IN startIndex INT)
BEGIN
  DECLARE l_expr VARCHAR(255) DEFAULT TRIM(COALESCE(sortExpression, ''));
  DECLARE l_desc TINYINT DEFAULT UPPER(l_expr) LIKE '% DESC';
  DECLARE l_column VARCHAR(64) DEFAULT NULL;
  IF l_desc THEN
    SET l_expr = TRIM(LEFT(l_expr, CHAR_LENGTH(l_expr) - 5));
  ELSEIF UPPER(l_expr) LIKE '% ASC' THEN
    SET l_expr = TRIM(LEFT(l_expr, CHAR_LENGTH(l_expr) - 4));
  END IF;
  SELECT c.COLUMN_NAME INTO l_column FROM information_schema.COLUMNS c
  WHERE c.TABLE_SCHEMA = DATABASE() AND c.TABLE_NAME = viewName AND c.COLUMN_NAME = l_expr LIMIT 1;
  SET @x_sorted_sql = CONCAT('SELECT v.* FROM `', viewName, '` v JOIN t_sorted s ON s.x_key = v.`', keyColumn, '` ORDER BY ',
    IF(l_column IS NULL, '', CONCAT('`', l_column, '`', IF(l_desc, ' DESC', ''), ', ')), defaultOrder, ' LIMIT ? OFFSET ?');
  SET @x_sorted_rows = IF(COALESCE(maxRows, 0) > 0, maxRows, 2147483647);
  SET @x_sorted_offset = GREATEST(COALESCE(startIndex, 0), 0);
  PREPARE x_sorted FROM @x_sorted_sql;
  EXECUTE x_sorted USING @x_sorted_rows, @x_sorted_offset;
  DEALLOCATE PREPARE x_sorted;
  DROP TEMPORARY TABLE t_sorted;
END$$

-- internal (not called by the code): insert or update one matching sensor configuration; with no id, the one already attached to the thermowell configuration is reused
CREATE PROCEDURE x_saveMatchingSensorConfiguration(
  INOUT a_id CHAR(15),
  IN a_twid CHAR(15),
  IN a_userId CHAR(15),
  IN a_landavelPartNumber VARCHAR(100),
  IN a_landavelSparePartNumber VARCHAR(100),
  IN a_coldEndTermination VARCHAR(50),
  IN a_breakawayChain TINYINT,
  IN a_exUnion TINYINT,
  IN a_transmitterPartNumber VARCHAR(50),
  IN a_sheathMaterial VARCHAR(150),
  IN a_sheathMaterialOther VARCHAR(150),
  IN a_sensorType VARCHAR(50),
  IN a_attachingDevice VARCHAR(50),
  IN a_leadwire VARCHAR(50),
  IN a_elementType VARCHAR(50),
  IN a_tcType VARCHAR(20),
  IN a_tcLimitsOfError VARCHAR(50),
  IN a_tcMeasuringJunction VARCHAR(50),
  IN a_rtdTolerance VARCHAR(50),
  IN a_rtdElementConstruction VARCHAR(50),
  IN a_rtdWireConfiguration VARCHAR(50),
  IN a_customAssemblyDesign VARCHAR(50),
  IN a_customAssemblyLength DOUBLE,
  IN a_customAssemblyMaterial VARCHAR(150),
  IN a_customAssemblyPressureRating VARCHAR(50),
  IN a_customAssemblySpringAttachingDevice VARCHAR(50),
  IN a_customAssemblyCompressionFitting VARCHAR(50),
  IN a_bimetalBrand VARCHAR(50),
  IN a_bimetalDialStyle VARCHAR(50),
  IN a_bimetalDialSize DOUBLE,
  IN a_bimetalConnectionStyle VARCHAR(50),
  IN a_bimetalStemLength DOUBLE,
  IN a_bimetalOptions VARCHAR(500),
  IN a_bimetalMeasurementUnit VARCHAR(50),
  IN a_bimetalTempRange VARCHAR(50),
  IN a_actionBy VARCHAR(150))
BEGIN
  IF COALESCE(a_id, '') = '' THEN
    SET a_id = (SELECT ms.msconfigurationid FROM MatchingSensorConfigurations ms
                WHERE ms.thermowellconfigurationid = a_twid AND ms.isdeleted = 0
                ORDER BY ms.createdwhen LIMIT 1);
  END IF;
  IF COALESCE(a_id, '') = '' THEN
    SET a_id = LEFT(REPLACE(UUID(), '-', ''), 15);
  END IF;
  IF NOT EXISTS (SELECT 1 FROM MatchingSensorConfigurations ms WHERE ms.msconfigurationid = a_id) THEN
    INSERT INTO MatchingSensorConfigurations (msconfigurationid, createdby, createdwhen)
    VALUES (a_id, a_actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE MatchingSensorConfigurations ms
  SET ms.thermowellconfigurationid = COALESCE(a_twid, ms.thermowellconfigurationid),
      ms.user_id = COALESCE(a_userId, ms.user_id),
      ms.jmspartnumber = a_landavelPartNumber,
      ms.jmssparepartnumber = a_landavelSparePartNumber,
      ms.coldendtermination = a_coldEndTermination,
      ms.breakawaychain = a_breakawayChain,
      ms.exunion = a_exUnion,
      ms.transmitterpartnumber = a_transmitterPartNumber,
      ms.sheathmaterial = a_sheathMaterial,
      ms.sheathmaterialother = a_sheathMaterialOther,
      ms.sensortype = a_sensorType,
      ms.attachingdevice = a_attachingDevice,
      ms.leadwire = a_leadwire,
      ms.elementtype = a_elementType,
      ms.tctype = a_tcType,
      ms.tclimitsoferror = a_tcLimitsOfError,
      ms.tcmeasuringjunction = a_tcMeasuringJunction,
      ms.rtdtolerance = a_rtdTolerance,
      ms.rtdelementconstruction = a_rtdElementConstruction,
      ms.rtdwireconfiguration = a_rtdWireConfiguration,
      ms.customassemblydesign = a_customAssemblyDesign,
      ms.customassemblylength = a_customAssemblyLength,
      ms.customassemblymaterial = a_customAssemblyMaterial,
      ms.customassemblypressurerating = a_customAssemblyPressureRating,
      ms.customassemblyspringattachingdevice = a_customAssemblySpringAttachingDevice,
      ms.customassemblycompressionfitting = a_customAssemblyCompressionFitting,
      ms.bimetal_brand = a_bimetalBrand,
      ms.bimetal_dialstyle = a_bimetalDialStyle,
      ms.bimetal_dialsize = a_bimetalDialSize,
      ms.bimetal_connectionstyle = a_bimetalConnectionStyle,
      ms.bimetal_stemlength = a_bimetalStemLength,
      ms.bimetal_options = a_bimetalOptions,
      ms.bimetal_measurementunit = a_bimetalMeasurementUnit,
      ms.bimetal_temprange = a_bimetalTempRange,
      ms.isdeleted = 0,
      ms.updatedby = a_actionBy, ms.updatedwhen = UTC_TIMESTAMP()
  WHERE ms.msconfigurationid = a_id;
END$$

-- ConfigurationSettings: every row is read, the last one wins
CREATE PROCEDURE p_getConfigurationSettings()
BEGIN
  SELECT s.tripledeskey, s.tripledesiv, s.keyhash AS keyHash, s.keysalt AS keySalt
  FROM ConfigurationSettings s
  ORDER BY s.settingid;
END$$

CREATE PROCEDURE p_insertLoginLog(
  IN userId CHAR(15),
  IN source VARCHAR(255))
BEGIN
  INSERT INTO LoginLog (user_id, loginsource, loggedwhen) VALUES (userId, source, UTC_TIMESTAMP());
END$$

-- a new entry when maintenanceId is 0; isEnd closes the entry
CREATE PROCEDURE p_updateMaintenanceLog(
  INOUT maintenanceId BIGINT,
  IN isEnd TINYINT,
  IN data LONGTEXT)
BEGIN
  IF COALESCE(maintenanceId, 0) <= 0 THEN
    INSERT INTO MaintenanceLog (startdata, startedwhen) VALUES (data, UTC_TIMESTAMP());
    SET maintenanceId = LAST_INSERT_ID();
  END IF;
  IF COALESCE(isEnd, 0) <> 0 THEN
    UPDATE MaintenanceLog m SET m.enddata = data, m.endedwhen = UTC_TIMESTAMP()
    WHERE m.maintenanceid = maintenanceId;
  END IF;
END$$

-- countrycode as the StateProvince.Countries member name the hydrator parses (UnitedStates, Canada)
CREATE PROCEDURE p_getStateProvinceCodes()
BEGIN
  SELECT s.stateabbreviation, s.statename,
         CASE s.countrycode WHEN 'US' THEN 'UnitedStates' WHEN 'CA' THEN 'Canada' ELSE s.countrycode END AS countrycode
  FROM StateProvinces s
  ORDER BY s.countrycode DESC, s.statename;
END$$

CREATE PROCEDURE p_getCountryCodes()
BEGIN
  SELECT c.countrycode, c.countryname
  FROM Countries c
  ORDER BY c.countryname;
END$$

-- lookup for the example site (GetLookupData): search text, user id
CREATE PROCEDURE p_lookupCountries(
  IN searchText VARCHAR(255),
  IN userId VARCHAR(50))
BEGIN
  SELECT c.countrycode AS Value, c.countryname AS `Text`
  FROM Countries c
  WHERE COALESCE(searchText, '') = ''
     OR c.countryname LIKE CONCAT('%', searchText, '%')
     OR c.countrycode = searchText
  ORDER BY c.countryname;
END$$

-- ResultStats, Territory, RepUser (the sales reps: flagged users and users named by a territory)
CREATE PROCEDURE p_getSalesTerritories(
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255))
BEGIN
  SELECT (SELECT COUNT(*) FROM v_Territory t) AS RecordCount,
         (SELECT COUNT(*) FROM v_Territory t WHERE (COALESCE(filterString, '') = '' OR t.Territoryname LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT t.TerritoryId AS x_key FROM v_Territory t
  WHERE (COALESCE(filterString, '') = '' OR t.Territoryname LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_Territory', 'TerritoryId', sortExpression, 'Territoryname, TerritoryId', maxRows, startIndex);
  SELECT u.user_id AS UserId, u.username, i.firstname, i.lastname, i.email, i.phone
  FROM Users u LEFT JOIN UserInfo i ON i.user_id = u.user_id
  WHERE u.isinsidesalesrep <> 0 OR u.isoutsidesalesrep <> 0
     OR EXISTS (SELECT 1 FROM SalesTerritories t
                WHERE FIND_IN_SET(u.user_id, REPLACE(t.insidesalesrepuserids, '|', ',')) > 0
                   OR FIND_IN_SET(u.user_id, REPLACE(t.outsidesalesrepuserids, '|', ',')) > 0);
END$$

-- OutsideSalesCompany: by id, or by the territory whose postal-code range holds postalCode
CREATE PROCEDURE p_getOutsideSalesCompany(
  IN outsideSalesRepCompanyId CHAR(15),
  IN postalCode VARCHAR(50))
BEGIN
  SELECT o.outsidesalescompany_id AS OutsideSalesCompany_Id,
         o.companyname AS OutsideSalesCompany_Name,
         o.contactinfo AS ContactInfo
  FROM OutsideSalesCompanies o
  WHERE o.outsidesalescompany_id = outsideSalesRepCompanyId
     OR o.outsidesalescompany_id IN (SELECT t.outsidesalescompany_id FROM SalesTerritories t
                                     WHERE postalCode BETWEEN t.postalcode_start AND t.postalcode_end);
END$$

-- User, UserApplications: by id, else by user name, else by e-mail
CREATE PROCEDURE p_getUser(
  IN userId CHAR(15),
  IN userName VARCHAR(150),
  IN email VARCHAR(200))
BEGIN
  DECLARE l_userid CHAR(15);
  IF COALESCE(userId, '') <> '' THEN
    SET l_userid = userId;
  ELSEIF COALESCE(userName, '') <> '' THEN
    SET l_userid = (SELECT u.user_id FROM Users u WHERE u.username = userName LIMIT 1);
  ELSE
    SET l_userid = (SELECT i.user_id FROM UserInfo i WHERE i.email = email LIMIT 1);
  END IF;
  SELECT v.* FROM v_User v WHERE v.UserId = l_userid;
  SELECT a.user_id AS UserId, a.applicationid AS ApplicationId
  FROM UserApplications a WHERE a.user_id = l_userid;
END$$

-- User, with clearpwd
CREATE PROCEDURE p_getUserWithPassword(
  IN userId CHAR(15))
BEGIN
  SELECT v.*, u.clearpwd
  FROM v_User v JOIN Users u ON u.user_id = v.UserId
  WHERE v.UserId = userId;
END$$

CREATE PROCEDURE p_getUserName(
  IN userId CHAR(15))
BEGIN
  SELECT u.username FROM Users u WHERE u.user_id = userId;
END$$

-- User, UserApplications: users of one application (all users when NULL)
CREATE PROCEDURE p_getUsers(
  IN applicationId VARCHAR(50))
BEGIN
  SELECT v.* FROM v_User v
  WHERE applicationId IS NULL
     OR v.UserId IN (SELECT a.user_id FROM UserApplications a WHERE a.applicationid = applicationId)
  ORDER BY v.username;
  SELECT a.user_id AS UserId, a.applicationid AS ApplicationId
  FROM UserApplications a
  WHERE applicationId IS NULL
     OR a.user_id IN (SELECT b.user_id FROM UserApplications b WHERE b.applicationid = applicationId);
END$$

CREATE PROCEDURE p_updateUserName(
  IN userId CHAR(15),
  IN userName VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE Users u SET u.username = userName, u.updatedby = userId, u.updatedwhen = UTC_TIMESTAMP()
  WHERE u.user_id = userId;
  SET Error = 0;
END$$

CREATE PROCEDURE p_updateUserPassword(
  IN userId CHAR(15),
  IN pwdHash VARCHAR(200),
  IN pwdSalt VARCHAR(200),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE Users u SET u.passwordhash = pwdHash, u.passwordsalt = pwdSalt,
                     u.updatedby = userId, u.updatedwhen = UTC_TIMESTAMP()
  WHERE u.user_id = userId;
  SET Error = 0;
END$$

-- lastLogin arrives in UTC
CREATE PROCEDURE p_updateUserLogin(
  IN userId CHAR(15),
  IN lastLogin DATETIME,
  IN screenWidth BIGINT,
  IN screenHeight BIGINT,
  IN userAgent TEXT,
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE Users u SET u.lastlogin = lastLogin WHERE u.user_id = userId;
  INSERT INTO UserScreenResolutions (user_id, screenwidth, screenheight, useragent, recordedwhen)
  VALUES (userId, screenWidth, screenHeight, userAgent, UTC_TIMESTAMP());
  SET Error = 0;
END$$

CREATE PROCEDURE p_addUserScreenResolution(
  IN userId CHAR(15),
  IN screenWidth BIGINT,
  IN screenHeight BIGINT,
  IN userAgent TEXT,
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  INSERT INTO UserScreenResolutions (user_id, screenwidth, screenheight, useragent, recordedwhen)
  VALUES (userId, screenWidth, screenHeight, userAgent, UTC_TIMESTAMP());
  SET Error = 0;
END$$

-- accept: status Pending (5) with a new activation code; decline: Declined (4) (MemberStatus)
CREATE PROCEDURE p_processUser(
  IN userId CHAR(15),
  IN accept TINYINT,
  IN companyGRMSCode VARCHAR(50),
  OUT Error INT,
  OUT activationCode CHAR(25))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF COALESCE(accept, 0) <> 0 THEN
    SET activationCode = LEFT(REPLACE(UUID(), '-', ''), 25);
    UPDATE Users u SET u.userstatus = 5, u.activationcode = activationCode, u.updatedwhen = UTC_TIMESTAMP()
    WHERE u.user_id = userId;
    UPDATE MemberProfiles p SET p.companygrmscode = companyGRMSCode, p.updatedwhen = UTC_TIMESTAMP()
    WHERE p.user_id = userId;
  ELSE
    SET activationCode = NULL;
    UPDATE Users u SET u.userstatus = 4, u.updatedwhen = UTC_TIMESTAMP() WHERE u.user_id = userId;
  END IF;
  SET Error = 0;
END$$

CREATE PROCEDURE p_sendUserActivationReminder(
  IN userId CHAR(15),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE Users u SET u.lastactivationremindersentwhen = UTC_TIMESTAMP() WHERE u.user_id = userId;
  SET Error = 0;
END$$

-- status Active (1)
CREATE PROCEDURE p_activateUser(
  IN userId CHAR(15),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE Users u SET u.userstatus = 1, u.usersince = COALESCE(u.usersince, UTC_TIMESTAMP()),
                     u.updatedwhen = UTC_TIMESTAMP()
  WHERE u.user_id = userId;
  SET Error = 0;
END$$

-- a row when the code matches
CREATE PROCEDURE p_validateActivation(
  IN userName VARCHAR(150),
  IN activationCode VARCHAR(25))
BEGIN
  SELECT u.user_id AS UserId FROM Users u
  WHERE u.username = userName AND u.activationcode = activationCode;
END$$

CREATE PROCEDURE p_deleteUsers(
  IN userIds TEXT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  DELETE FROM UserApplications WHERE FIND_IN_SET(UserApplications.user_id, REPLACE(userIds, delimiter, ',')) > 0;
  DELETE FROM UserInfo WHERE FIND_IN_SET(UserInfo.user_id, REPLACE(userIds, delimiter, ',')) > 0;
  DELETE FROM MemberProfiles WHERE FIND_IN_SET(MemberProfiles.user_id, REPLACE(userIds, delimiter, ',')) > 0;
  DELETE FROM Users WHERE FIND_IN_SET(Users.user_id, REPLACE(userIds, delimiter, ',')) > 0;
  SET Error = 0;
END$$

-- UserInfo
CREATE PROCEDURE p_getUserInfo(
  IN userId CHAR(15))
BEGIN
  SELECT i.user_id AS UserId, i.firstname, i.lastname, i.middleinitial, i.email, i.phone
  FROM UserInfo i WHERE i.user_id = userId;
END$$

CREATE PROCEDURE p_updateUserInfo(
  IN userId CHAR(15),
  IN firstName VARCHAR(200),
  IN lastName VARCHAR(200),
  IN middleInitial VARCHAR(10),
  IN email VARCHAR(200),
  IN phone VARCHAR(50),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF NOT EXISTS (SELECT 1 FROM UserInfo i WHERE i.user_id = userId) THEN
    INSERT INTO UserInfo (user_id) VALUES (userId);
  END IF;
  UPDATE UserInfo i SET i.firstname = firstName, i.lastname = lastName, i.middleinitial = middleInitial,
                        i.email = email, i.phone = phone, i.updatedby = actionBy, i.updatedwhen = UTC_TIMESTAMP()
  WHERE i.user_id = userId;
  SET Error = 0;
END$$

-- User, UserApplications, MemberProfile, MemberGroup
CREATE PROCEDURE p_getMember(
  IN userId CHAR(15),
  IN userName VARCHAR(150))
BEGIN
  DECLARE l_userid CHAR(15);
  IF COALESCE(userId, '') <> '' THEN
    SET l_userid = userId;
  ELSE
    SET l_userid = (SELECT u.user_id FROM Users u WHERE u.username = userName LIMIT 1);
  END IF;
  SELECT v.* FROM v_User v WHERE v.UserId = l_userid;
  SELECT a.user_id AS UserId, a.applicationid AS ApplicationId
  FROM UserApplications a WHERE a.user_id = l_userid;
  SELECT p.* FROM v_MemberProfile p WHERE p.UserId = l_userid;
  SELECT g.user_id AS UserId, g.groupid AS GroupId, g.groupname, g.groupdescription
  FROM MemberGroups g WHERE g.user_id = l_userid AND g.isdeleted = 0
  ORDER BY g.groupname;
END$$

-- ResultStats, User, MemberProfile; status 0 = every status
CREATE PROCEDURE p_getMembers(
  IN status INT,
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255))
BEGIN
  SELECT (SELECT COUNT(*) FROM v_User v JOIN Users u ON u.user_id = v.UserId
          WHERE u.isdeleted = 0 AND (COALESCE(status, 0) = 0 OR v.userstatus = status)) AS RecordCount,
         (SELECT COUNT(*) FROM v_User v JOIN Users u ON u.user_id = v.UserId
          WHERE u.isdeleted = 0 AND (COALESCE(status, 0) = 0 OR v.userstatus = status)
            AND (COALESCE(filterString, '') = '' OR v.username LIKE CONCAT('%', filterString, '%')
                 OR v.email LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT v.UserId AS x_key FROM v_User v JOIN Users u ON u.user_id = v.UserId
  WHERE u.isdeleted = 0 AND (COALESCE(status, 0) = 0 OR v.userstatus = status)
    AND (COALESCE(filterString, '') = '' OR v.username LIKE CONCAT('%', filterString, '%')
         OR v.email LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_User', 'UserId', sortExpression, 'username', maxRows, startIndex);
  SELECT p.* FROM v_MemberProfile p JOIN Users u ON u.user_id = p.UserId
  WHERE u.isdeleted = 0 AND (COALESCE(status, 0) = 0 OR u.userstatus = status);
END$$

-- Users + UserInfo + MemberProfiles; new user when userId is empty. NULL password fields keep the stored ones
CREATE PROCEDURE p_updateMember(
  IN userId CHAR(15),
  IN status BIGINT,
  IN userName VARCHAR(150),
  IN pwd VARCHAR(150),
  IN pwdHash VARCHAR(200),
  IN pwdSalt VARCHAR(200),
  IN firstName VARCHAR(200),
  IN lastName VARCHAR(200),
  IN middleInitial VARCHAR(10),
  IN email VARCHAR(200),
  IN phone VARCHAR(50),
  IN companyName VARCHAR(300),
  IN companyCountryCode CHAR(2),
  IN companyAddress VARCHAR(300),
  IN companyAddress2 VARCHAR(300),
  IN companyCity VARCHAR(200),
  IN companyState VARCHAR(5),
  IN companyPostalCode VARCHAR(50),
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(userId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), userId);
  IF NOT EXISTS (SELECT 1 FROM Users u WHERE u.user_id = newId) THEN
    INSERT INTO Users (user_id, username, usersince, createdby, createdwhen)
    VALUES (newId, userName, UTC_TIMESTAMP(), COALESCE(actionBy, newId), UTC_TIMESTAMP());
  END IF;
  UPDATE Users u SET u.userstatus = COALESCE(status, u.userstatus),
                     u.username = COALESCE(userName, u.username),
                     u.clearpwd = COALESCE(pwd, u.clearpwd),
                     u.passwordhash = COALESCE(pwdHash, u.passwordhash),
                     u.passwordsalt = COALESCE(pwdSalt, u.passwordsalt),
                     u.updatedby = actionBy, u.updatedwhen = UTC_TIMESTAMP()
  WHERE u.user_id = newId;
  IF NOT EXISTS (SELECT 1 FROM UserInfo i WHERE i.user_id = newId) THEN
    INSERT INTO UserInfo (user_id) VALUES (newId);
  END IF;
  UPDATE UserInfo i SET i.firstname = firstName, i.lastname = lastName, i.middleinitial = middleInitial,
                        i.email = email, i.phone = phone, i.updatedby = actionBy, i.updatedwhen = UTC_TIMESTAMP()
  WHERE i.user_id = newId;
  CALL p_updateMemberProfile(newId, companyName, companyCountryCode, companyAddress, companyAddress2,
                             companyCity, companyState, companyPostalCode, actionBy, Error);
  IF Error <> 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'member profile not saved';
  END IF;
  SET Error = 0;
END$$

-- MemberProfile
CREATE PROCEDURE p_getMemberProfile(
  IN userId CHAR(15))
BEGIN
  SELECT p.* FROM v_MemberProfile p WHERE p.UserId = userId;
END$$

-- also assigns the sales territory that covers the company address
CREATE PROCEDURE p_updateMemberProfile(
  IN userId CHAR(15),
  IN companyName VARCHAR(300),
  IN companyCountryCode CHAR(2),
  IN companyAddress VARCHAR(300),
  IN companyAddress2 VARCHAR(300),
  IN companyCity VARCHAR(200),
  IN companyState VARCHAR(5),
  IN companyPostalCode VARCHAR(50),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF NOT EXISTS (SELECT 1 FROM MemberProfiles p WHERE p.user_id = userId) THEN
    INSERT INTO MemberProfiles (user_id, createdby, createdwhen) VALUES (userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE MemberProfiles p
  SET p.companyname = companyName, p.companycountrycode = companyCountryCode,
      p.companyaddress = companyAddress, p.companyaddress2 = companyAddress2,
      p.companycity = companyCity, p.companystateabbreviation = companyState,
      p.companypostalcode = companyPostalCode,
      p.territoryid = (SELECT t.territoryid FROM SalesTerritories t
                       WHERE t.countrycode = companyCountryCode
                         AND (t.stateprovince IS NULL OR t.stateprovince = companyState)
                         AND (t.postalcode_start IS NULL OR companyPostalCode BETWEEN t.postalcode_start AND t.postalcode_end)
                       ORDER BY t.territoryid LIMIT 1),
      p.updatedby = actionBy, p.updatedwhen = UTC_TIMESTAMP()
  WHERE p.user_id = userId;
  SET Error = 0;
END$$

-- MemberGroup
CREATE PROCEDURE p_getMemberGroups(
  IN userId CHAR(15))
BEGIN
  SELECT g.user_id AS UserId, g.groupid AS GroupId, g.groupname, g.groupdescription
  FROM MemberGroups g WHERE g.user_id = userId AND g.isdeleted = 0
  ORDER BY g.groupname;
END$$

CREATE PROCEDURE p_updateMemberGroup(
  IN groupId CHAR(15),
  IN userId CHAR(15),
  IN groupName VARCHAR(300),
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(groupId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), groupId);
  IF NOT EXISTS (SELECT 1 FROM MemberGroups g WHERE g.groupid = newId) THEN
    INSERT INTO MemberGroups (groupid, user_id, createdby, createdwhen) VALUES (newId, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE MemberGroups g SET g.groupname = groupName, g.updatedby = actionBy, g.updatedwhen = UTC_TIMESTAMP()
  WHERE g.groupid = newId;
  SET Error = 0;
END$$

CREATE PROCEDURE p_deleteMemberGroups(
  IN groupIds TEXT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  DELETE FROM MemberGroups WHERE FIND_IN_SET(MemberGroups.groupid, REPLACE(groupIds, delimiter, ',')) > 0;
  SET Error = 0;
END$$

-- new address (new GUID) when addressGUID is NULL
CREATE PROCEDURE p_updateMemberProfileAddress(
  INOUT addressGUID CHAR(36),
  IN userId CHAR(15),
  IN name VARCHAR(300),
  IN countryCode CHAR(2),
  IN address VARCHAR(300),
  IN address2 VARCHAR(300),
  IN city VARCHAR(200),
  IN stateProvince VARCHAR(50),
  IN postalCode VARCHAR(50),
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(addressGUID, '') = '' THEN
    SET addressGUID = UUID();
  END IF;
  IF NOT EXISTS (SELECT 1 FROM MemberProfileAddresses a WHERE a.addressguid = addressGUID) THEN
    INSERT INTO MemberProfileAddresses (addressguid, user_id, createdby, createdwhen)
    VALUES (addressGUID, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE MemberProfileAddresses a
  SET a.addressname = name, a.country_cd = countryCode, a.address = address, a.address2 = address2,
      a.city = city, a.stateprovince = stateProvince, a.postalcode = postalCode,
      a.updatedby = actionBy, a.updatedwhen = UTC_TIMESTAMP()
  WHERE a.addressguid = addressGUID;
END$$

-- by id, or by GUID when the id is 0
CREATE PROCEDURE p_addMemberProfileAddressUse(
  IN memberProfileAddressId INT,
  IN addressGUID CHAR(36),
  IN useContext VARCHAR(100),
  IN actionBy VARCHAR(150))
BEGIN
  INSERT INTO MemberProfileAddressUses (memberprofileaddressid, usecontext, createdby, createdwhen)
  SELECT a.memberprofileaddressid, useContext, actionBy, UTC_TIMESTAMP()
  FROM MemberProfileAddresses a
  WHERE a.memberprofileaddressid = memberProfileAddressId OR a.addressguid = addressGUID
  LIMIT 1;
END$$

CREATE PROCEDURE p_deleteMemberProfileAddress(
  IN memberProfileAddressId INT,
  IN addressGUID CHAR(36),
  IN actionBy VARCHAR(150))
BEGIN
  DELETE FROM MemberProfileAddressUses
  WHERE MemberProfileAddressUses.memberprofileaddressid IN
        (SELECT a.memberprofileaddressid FROM MemberProfileAddresses a
         WHERE a.memberprofileaddressid = memberProfileAddressId OR a.addressguid = addressGUID);
  DELETE FROM MemberProfileAddresses
  WHERE MemberProfileAddresses.memberprofileaddressid = memberProfileAddressId
     OR MemberProfileAddresses.addressguid = addressGUID;
END$$

-- MemberProfileAddress, Uses
CREATE PROCEDURE p_getMemberProfileAddresses(
  IN userId CHAR(15))
BEGIN
  SELECT a.memberprofileaddressid AS MemberProfileAddressId, a.addressguid AS AddressGUID, a.addressname AS Name,
         a.country_cd AS Country_CD, a.address AS Address, a.address2 AS Address2, a.city AS City,
         a.stateprovince AS StateProvince, a.postalcode AS PostalCode
  FROM MemberProfileAddresses a WHERE a.user_id = userId
  ORDER BY a.memberprofileaddressid;
  SELECT s.usecontext AS UseContext, s.createdwhen AS CreatedWhen, s.memberprofileaddressid AS MemberProfileAddressId
  FROM MemberProfileAddressUses s
  JOIN MemberProfileAddresses a ON a.memberprofileaddressid = s.memberprofileaddressid
  WHERE a.user_id = userId
  ORDER BY s.createdwhen DESC, s.addressuseid DESC;
END$$

CREATE PROCEDURE p_logMemberActivity(
  IN userId CHAR(15),
  IN activityCode VARCHAR(50),
  IN description TEXT,
  IN referenceId VARCHAR(100),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  INSERT INTO MemberActivity (user_id, activitycode, description, referenceid, activitywhen)
  VALUES (userId, activityCode, description, referenceId, UTC_TIMESTAMP());
  SET Error = 0;
END$$

-- UserActivity
CREATE PROCEDURE p_getMemberActivity(
  IN userId CHAR(15),
  IN activityCode VARCHAR(50),
  IN startDate DATETIME,
  IN endDate DATETIME,
  IN filterString VARCHAR(255),
  IN sortExpr VARCHAR(255))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT v.activityid AS x_key FROM v_UserActivity v
  WHERE (COALESCE(userId, '') = '' OR v.UserId = userId)
    AND (activityCode IS NULL OR v.activitycode = activityCode)
    AND (startDate IS NULL OR v.activitywhen >= startDate)
    AND (endDate IS NULL OR v.activitywhen <= endDate)
    AND (COALESCE(filterString, '') = '' OR v.description LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_UserActivity', 'activityid', sortExpr, 'activitywhen DESC, activityid DESC', 0, 0);
END$$

-- UserActivity, Territory, RepUser; activity since asOfDate (all when NULL)
CREATE PROCEDURE p_getMemberActivityForNotifications(
  IN asOfDate DATETIME)
BEGIN
  SELECT v.* FROM v_UserActivity v
  WHERE asOfDate IS NULL OR v.activitywhen >= asOfDate
  ORDER BY v.activitywhen, v.activityid;
  SELECT t.* FROM v_Territory t ORDER BY t.Territoryname;
  SELECT u.user_id AS UserId, u.username, i.firstname, i.lastname, i.email, i.phone
  FROM Users u LEFT JOIN UserInfo i ON i.user_id = u.user_id
  WHERE u.isinsidesalesrep <> 0 OR u.isoutsidesalesrep <> 0
     OR EXISTS (SELECT 1 FROM SalesTerritories t
                WHERE FIND_IN_SET(u.user_id, REPLACE(t.insidesalesrepuserids, '|', ',')) > 0
                   OR FIND_IN_SET(u.user_id, REPLACE(t.outsidesalesrepuserids, '|', ',')) > 0);
END$$

-- QuoteRequestCart[, AssemblyItem (items of the user's assemblies)]
CREATE PROCEDURE p_getQuoteRequestCart(
  IN userId CHAR(15),
  IN withAssemblyItems INT)
BEGIN
  SELECT c.quoterequestcartid AS QuoteRequestCartId, c.cartcontents AS CartContents, c.user_id AS UserId,
         c.createdby AS QuoteRequestCart_CreatedBy, c.createdwhen AS QuoteRequestCart_CreatedWhen,
         c.updatedby AS QuoteRequestCart_UpdatedBy, c.updatedwhen AS QuoteRequestCart_UpdatedWhen
  FROM QuoteRequestCarts c WHERE c.user_id = userId;
  IF COALESCE(withAssemblyItems, 0) <> 0 THEN
    SELECT i.* FROM v_AssemblyItem i
    JOIN Assembly a ON a.AssemblyId = i.AssemblyId
    WHERE a.User_Id = userId
    ORDER BY i.AssemblyId, i.AssemblyItemId;
  END IF;
END$$

-- one cart per user
CREATE PROCEDURE p_updateQuoteRequestCart(
  IN userId CHAR(15),
  IN cartContents LONGTEXT,
  IN actionBy VARCHAR(150),
  OUT quoteRequestCartId INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM QuoteRequestCarts c WHERE c.user_id = userId) THEN
    INSERT INTO QuoteRequestCarts (user_id, createdby, createdwhen) VALUES (userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE QuoteRequestCarts c SET c.cartcontents = cartContents, c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
  WHERE c.user_id = userId;
  SET quoteRequestCartId = (SELECT c.quoterequestcartid FROM QuoteRequestCarts c WHERE c.user_id = userId);
END$$

-- new request when quoteRequestId is 0
CREATE PROCEDURE p_updateQuoteRequest(
  INOUT quoteRequestId INT,
  IN userId CHAR(15),
  IN requestStatus VARCHAR(20),
  IN requestContents LONGTEXT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(quoteRequestId, 0) <= 0 THEN
    INSERT INTO QuoteRequests (user_id, createdby, createdwhen) VALUES (userId, actionBy, UTC_TIMESTAMP());
    SET quoteRequestId = LAST_INSERT_ID();
  END IF;
  UPDATE QuoteRequests q SET q.user_id = COALESCE(userId, q.user_id), q.requeststatus = requestStatus,
                             q.requestcontents = requestContents, q.updatedby = actionBy, q.updatedwhen = UTC_TIMESTAMP()
  WHERE q.quoterequestid = quoteRequestId;
END$$

-- QuoteRequest (one page) + the count of matching requests; ordered by sortBy (by id when it names no column), descending with sortDesc
CREATE PROCEDURE p_getQuoteRequestsBySearch(
  IN userId CHAR(15),
  IN quoteRequestIdFilter VARCHAR(50),
  IN quoteNumberFilter VARCHAR(50),
  IN requestStatus VARCHAR(20),
  IN startIndex INT,
  IN maxRows INT,
  IN sortBy VARCHAR(50),
  IN sortDesc TINYINT,
  OUT virtualResultCount INT)
BEGIN
  SET virtualResultCount = (SELECT COUNT(*) FROM v_QuoteRequest v
    WHERE (COALESCE(userId, '') = '' OR v.UserId = userId)
      AND (COALESCE(quoteRequestIdFilter, '') = '' OR CAST(v.QuoteRequestId AS CHAR) LIKE CONCAT('%', quoteRequestIdFilter, '%'))
      AND (COALESCE(quoteNumberFilter, '') = '' OR v.QuoteNumber LIKE CONCAT('%', quoteNumberFilter, '%'))
      AND (COALESCE(requestStatus, '') = '' OR v.RequestStatus = requestStatus));
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT v.QuoteRequestId AS x_key FROM v_QuoteRequest v
  WHERE (COALESCE(userId, '') = '' OR v.UserId = userId)
    AND (COALESCE(quoteRequestIdFilter, '') = '' OR CAST(v.QuoteRequestId AS CHAR) LIKE CONCAT('%', quoteRequestIdFilter, '%'))
    AND (COALESCE(quoteNumberFilter, '') = '' OR v.QuoteNumber LIKE CONCAT('%', quoteNumberFilter, '%'))
    AND (COALESCE(requestStatus, '') = '' OR v.RequestStatus = requestStatus);
  CALL x_selectSorted('v_QuoteRequest', 'QuoteRequestId', CONCAT(COALESCE(sortBy, ''), IF(COALESCE(sortDesc, 0) <> 0, ' DESC', '')),
    IF(COALESCE(sortDesc, 0) <> 0, 'QuoteRequestId DESC', 'QuoteRequestId'), maxRows, startIndex);
END$$

-- QuoteRequest of that user; accessError when the request belongs to someone else
CREATE PROCEDURE p_getQuoteRequest_New(
  IN quoteRequestId INT,
  IN userId CHAR(15),
  OUT accessError TINYINT)
BEGIN
  SET accessError = EXISTS (SELECT 1 FROM QuoteRequests q WHERE q.quoterequestid = quoteRequestId AND q.user_id <> userId);
  SELECT v.* FROM v_QuoteRequest v WHERE v.QuoteRequestId = quoteRequestId AND v.UserId = userId;
END$$

-- ProcessConfiguration
CREATE PROCEDURE p_getProcessConfiguration(
  IN configurationId CHAR(15))
BEGIN
  SELECT v.* FROM v_ProcessConfiguration v WHERE v.ProcessConfigurationId = configurationId;
END$$

-- ProcessConfiguration
CREATE PROCEDURE p_getProcessConfigurations()
BEGIN
  SELECT v.* FROM v_ProcessConfiguration v WHERE v.processconfigurationisdeleted = 0 ORDER BY v.processconfigurationname;
END$$

-- ResultStats, ProcessConfiguration
CREATE PROCEDURE p_getProcessConfigurationsByUser(
  IN userId CHAR(15),
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255))
BEGIN
  SELECT (SELECT COUNT(*) FROM v_ProcessConfiguration v WHERE v.UserId = userId AND v.processconfigurationisdeleted = 0) AS RecordCount,
         (SELECT COUNT(*) FROM v_ProcessConfiguration v WHERE v.UserId = userId AND v.processconfigurationisdeleted = 0
            AND (COALESCE(filterString, '') = '' OR v.processconfigurationname LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT v.ProcessConfigurationId AS x_key FROM v_ProcessConfiguration v
  WHERE v.UserId = userId AND v.processconfigurationisdeleted = 0 AND (COALESCE(filterString, '') = '' OR v.processconfigurationname LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_ProcessConfiguration', 'ProcessConfigurationId', sortExpression, 'processconfigurationname, ProcessConfigurationId', maxRows, startIndex);
END$$

-- ProcessConfiguration (ids and names)
CREATE PROCEDURE p_getProcessConfigurationNamesByUser(
  IN userId CHAR(15))
BEGIN
  SELECT v.UserId, v.ProcessConfigurationId, v.processconfigurationname, v.processconfigurationisdeleted,
         v.processconfigurationcreatedwhen, v.processconfigurationupdatedwhen
  FROM v_ProcessConfiguration v WHERE v.UserId = userId AND v.processconfigurationisdeleted = 0
  ORDER BY v.processconfigurationname;
END$$

CREATE PROCEDURE p_updateProcessConfiguration(
  IN configurationId CHAR(15),
  IN userId CHAR(15),
  IN projectId CHAR(15),
  IN configurationName VARCHAR(300),
  IN unitStandard VARCHAR(20),
  IN processFluid VARCHAR(50),
  IN processFluidOther VARCHAR(300),
  IN maxTemp DOUBLE,
  IN maxPressure DOUBLE,
  IN ps_EnterAsFlow TINYINT,
  IN ps_PipeSize DOUBLE,
  IN ps_Schedule VARCHAR(20),
  IN ps_PipeWallThickness DOUBLE,
  IN ps_PipeOutsideDiameter DOUBLE,
  IN ps_FlowRate DOUBLE,
  IN po_Velocity DOUBLE,
  IN po_Density DOUBLE,
  IN po_ViscosityUnknown TINYINT,
  IN po_Viscosity DOUBLE,
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(configurationId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), configurationId);
  IF NOT EXISTS (SELECT 1 FROM ProcessConfigurations pc WHERE pc.processconfigurationid = newId) THEN
    INSERT INTO ProcessConfigurations (processconfigurationid, user_id, createdby, createdwhen)
    VALUES (newId, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE ProcessConfigurations pc
  SET pc.user_id = COALESCE(userId, pc.user_id),
      pc.projectid = projectId,
      pc.processconfigurationname = configurationName,
      pc.unitstandard = unitStandard,
      pc.processfluid = processFluid,
      pc.processfluidother = processFluidOther,
      pc.maxtemp = maxTemp,
      pc.maxpressure = maxPressure,
      pc.processfluidenterasflow = ps_EnterAsFlow,
      pc.pipesize = ps_PipeSize,
      pc.schedule = ps_Schedule,
      pc.pipewallthickness = ps_PipeWallThickness,
      pc.pipeoutsidediameter = ps_PipeOutsideDiameter,
      pc.flowrate = ps_FlowRate,
      pc.fluidvelocity = po_Velocity,
      pc.fluiddensity = po_Density,
      pc.fluidviscosityunknown = po_ViscosityUnknown,
      pc.fluidviscosity = po_Viscosity,
      pc.updatedby = actionBy, pc.updatedwhen = UTC_TIMESTAMP()
  WHERE pc.processconfigurationid = newId;
  SET Error = 0;
END$$

-- permanently: DELETE; else marked deleted
CREATE PROCEDURE p_deleteProcessConfigurations(
  IN configurationIds TEXT,
  IN permanently TINYINT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF COALESCE(permanently, 0) <> 0 THEN
    DELETE FROM ProcessConfigurations WHERE FIND_IN_SET(ProcessConfigurations.processconfigurationid, REPLACE(configurationIds, delimiter, ',')) > 0;
  ELSE
    UPDATE ProcessConfigurations pc SET pc.isdeleted = 1, pc.updatedby = actionBy, pc.updatedwhen = UTC_TIMESTAMP()
    WHERE FIND_IN_SET(pc.processconfigurationid, REPLACE(configurationIds, delimiter, ',')) > 0;
  END IF;
  SET Error = 0;
END$$

-- TagNumberProfile
CREATE PROCEDURE p_getAssemblyTagNumberProfile(
  IN assemblyId CHAR(15))
BEGIN
  SELECT t.* FROM v_TagNumberProfile t WHERE t.AssemblyId = assemblyId;
END$$

-- ThermowellDesignConfiguration, TagNumberProfile
CREATE PROCEDURE p_getThermowellDesignConfiguration(
  IN configurationId CHAR(15))
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v WHERE v.ThermowellDesignConfigurationId = configurationId;
  SELECT t.* FROM v_TagNumberProfile t WHERE t.AssemblyId = configurationId;
END$$

-- ThermowellDesignConfiguration[, TagNumberProfile]; empty ids = all
CREATE PROCEDURE p_getThermowellDesignConfigurations(
  IN ids TEXT,
  IN withTagNumberProfile INT,
  IN delimiter VARCHAR(5))
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE (COALESCE(ids, '') = '' AND v.thermowelldesignconfigurationisdeleted = 0) OR FIND_IN_SET(v.ThermowellDesignConfigurationId, REPLACE(ids, delimiter, ',')) > 0
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
  IF COALESCE(withTagNumberProfile, 0) <> 0 THEN
    SELECT t.* FROM v_TagNumberProfile t
    WHERE COALESCE(ids, '') = '' OR FIND_IN_SET(t.AssemblyId, REPLACE(ids, delimiter, ',')) > 0;
  END IF;
END$$

-- ThermowellDesignConfiguration[, TagNumberProfile] by New_Id; empty ids = all
CREATE PROCEDURE p_getThermowellDesignConfigurationsByNewId(
  IN newIds TEXT,
  IN withTagNumberProfile INT,
  IN delimiter VARCHAR(5))
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE (COALESCE(newIds, '') = '' AND v.thermowelldesignconfigurationisdeleted = 0) OR FIND_IN_SET(v.New_Id, REPLACE(newIds, delimiter, ',')) > 0
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
  IF COALESCE(withTagNumberProfile, 0) <> 0 THEN
    SELECT t.* FROM v_TagNumberProfile t
    WHERE COALESCE(newIds, '') = '' OR t.AssemblyId IN (SELECT c.configurationid FROM ThermowellDesignConfigurations c WHERE FIND_IN_SET(c.New_Id, REPLACE(newIds, delimiter, ',')) > 0);
  END IF;
END$$

-- ThermowellDesignConfiguration[, TagNumberProfile]; empty ids = all
CREATE PROCEDURE p_getThermowellDesignConfigurationsForDrawings(
  IN ids TEXT,
  IN withTagNumberProfile INT,
  IN delimiter VARCHAR(5))
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE (COALESCE(ids, '') = '' AND v.thermowelldesignconfigurationisdeleted = 0) OR FIND_IN_SET(v.ThermowellDesignConfigurationId, REPLACE(ids, delimiter, ',')) > 0
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
  IF COALESCE(withTagNumberProfile, 0) <> 0 THEN
    SELECT t.* FROM v_TagNumberProfile t
    WHERE COALESCE(ids, '') = '' OR FIND_IN_SET(t.AssemblyId, REPLACE(ids, delimiter, ',')) > 0;
  END IF;
END$$

-- ThermowellDesignConfiguration
CREATE PROCEDURE p_getAllThermowellDesignConfigurations()
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v WHERE v.thermowelldesignconfigurationisdeleted = 0 ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
END$$

-- ResultStats, ThermowellDesignConfiguration; viewProjects 0 = only configurations outside projects
CREATE PROCEDURE p_getThermowellDesignConfigurationsByUser(
  IN userId CHAR(15),
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255),
  IN viewProjects INT)
BEGIN
  SELECT (SELECT COUNT(*) FROM v_ThermowellDesignConfiguration v WHERE v.UserId = userId AND v.thermowelldesignconfigurationisdeleted = 0 AND (COALESCE(viewProjects, 0) <> 0 OR v.thermowelldesignprojectid IS NULL)) AS RecordCount,
         (SELECT COUNT(*) FROM v_ThermowellDesignConfiguration v WHERE v.UserId = userId AND v.thermowelldesignconfigurationisdeleted = 0 AND (COALESCE(viewProjects, 0) <> 0 OR v.thermowelldesignprojectid IS NULL) AND (COALESCE(filterString, '') = '' OR v.thermowelldesignconfigurationname LIKE CONCAT('%', filterString, '%') OR v.jmspartnumber LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT v.ThermowellDesignConfigurationId AS x_key FROM v_ThermowellDesignConfiguration v
  WHERE v.UserId = userId AND v.thermowelldesignconfigurationisdeleted = 0 AND (COALESCE(viewProjects, 0) <> 0 OR v.thermowelldesignprojectid IS NULL) AND (COALESCE(filterString, '') = '' OR v.thermowelldesignconfigurationname LIKE CONCAT('%', filterString, '%') OR v.jmspartnumber LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_ThermowellDesignConfiguration', 'ThermowellDesignConfigurationId', sortExpression, 'thermowelldesignconfigurationname, ThermowellDesignConfigurationId', maxRows, startIndex);
END$$

-- ThermowellDesignConfiguration (ids and names)
CREATE PROCEDURE p_getThermowellDesignConfigurationNamesByUser(
  IN userId CHAR(15))
BEGIN
  SELECT v.UserId, v.ThermowellDesignConfigurationId, v.thermowelldesignconfigurationname,
         v.thermowelldesignconfigurationisdeleted, v.thermowelldesignconfigurationcreatedwhen,
         v.thermowelldesignconfigurationupdatedwhen, v.groupid, v.groupname
  FROM v_ThermowellDesignConfiguration v WHERE v.UserId = userId AND v.thermowelldesignconfigurationisdeleted = 0
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
END$$

-- ThermowellDesignConfiguration; processConnectionType NULL = every type
CREATE PROCEDURE p_getThermowellDesignConfigurationsByProject(
  IN projectId CHAR(15),
  IN processConnectionType VARCHAR(50),
  IN fullInfo INT)
BEGIN
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE v.thermowelldesignprojectid = projectId AND v.thermowelldesignconfigurationisdeleted = 0
    AND (COALESCE(processConnectionType, '') = '' OR v.processconnectiontype = processConnectionType)
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
END$$

-- [P-TDC-Save]: the configuration, its 15 tags, its SwiftWell pipe and (withMatchingSensor) its matching sensor
CREATE PROCEDURE p_updateThermowellDesignConfiguration(
  IN configurationId CHAR(15),
  IN userId CHAR(15),
  IN groupId CHAR(15),
  IN projectId CHAR(15),
  IN displayUnitStandard VARCHAR(20),
  IN configurationName VARCHAR(300),
  IN landavelPartNumber VARCHAR(100),
  IN processConnectionType VARCHAR(50),
  IN shankStyleType VARCHAR(50),
  IN thermowellMaterial VARCHAR(150),
  IN noSensor TINYINT,
  IN plugAndChain TINYINT,
  IN internalConnectionType VARCHAR(50),
  IN processConnectionSize DOUBLE,
  IN boreSize DOUBLE,
  IN insertionDepth DOUBLE,
  IN unsupportedLength DOUBLE,
  IN shieldedLength DOUBLE,
  IN lagExtension DOUBLE,
  IN sanitaryPolish VARCHAR(50),
  IN sanitaryShankResponse VARCHAR(50),
  IN sanitaryCapStyle VARCHAR(50),
  IN sanitaryCapSize VARCHAR(50),
  IN threadType VARCHAR(50),
  IN threadLength DOUBLE,
  IN includeThreadFitting TINYINT,
  IN threadFittingDiameter DOUBLE,
  IN threadFittingLength DOUBLE,
  IN threadFittingMaterial VARCHAR(150),
  IN flangeSize VARCHAR(50),
  IN flangeFacing VARCHAR(50),
  IN flangeMaterial VARCHAR(150),
  IN flangeRating VARCHAR(20),
  IN flange_LDPExam TINYINT,
  IN flange_FullPenetrationWeld TINYINT,
  IN rootDiameter DOUBLE,
  IN rootFillet DOUBLE,
  IN tipDiameter DOUBLE,
  IN tipThickness DOUBLE,
  IN stepLength DOUBLE,
  IN tagging VARCHAR(50),
  IN taggingOther VARCHAR(300),
  IN processConfigurationId CHAR(15),
  IN withMatchingSensor TINYINT,
  IN ms_configurationId CHAR(15),
  IN ms_landavelPartNumber VARCHAR(100),
  IN ms_landavelSparePartNumber VARCHAR(100),
  IN ms_coldEndTermination VARCHAR(50),
  IN ms_breakawayChain TINYINT,
  IN ms_exUnion TINYINT,
  IN ms_transmitterpartnumber VARCHAR(50),
  IN ms_sheathMaterial VARCHAR(150),
  IN ms_sheathMaterialOther VARCHAR(150),
  IN ms_sensorType VARCHAR(50),
  IN ms_attachingDevice VARCHAR(50),
  IN ms_leadWire VARCHAR(50),
  IN ms_elementType VARCHAR(50),
  IN ms_tcType VARCHAR(20),
  IN ms_tcLimitsOfError VARCHAR(50),
  IN ms_tcMeasuringJunction VARCHAR(50),
  IN ms_rtdTolerance VARCHAR(50),
  IN ms_rtdElementConstruction VARCHAR(50),
  IN ms_rtdWireConfiguration VARCHAR(50),
  IN ms_customAssemblyDesign VARCHAR(50),
  IN ms_customAssemblyLength DOUBLE,
  IN ms_customAssemblyMaterial VARCHAR(150),
  IN ms_customAssemblyPressureRating VARCHAR(50),
  IN ms_customAssemblySpringAttachingDevice VARCHAR(50),
  IN ms_customAssemblyCompressionFitting VARCHAR(50),
  IN ms_bimetalBrand VARCHAR(50),
  IN ms_bimetalDialStyle VARCHAR(50),
  IN ms_bimetalDialSize DOUBLE,
  IN ms_bimetalConnectionStyle VARCHAR(50),
  IN ms_bimetalStemLength DOUBLE,
  IN ms_bimetalOptions VARCHAR(500),
  IN ms_bimetalMeasurementUnit VARCHAR(50),
  IN ms_bimetalTempRange VARCHAR(50),
  IN tnp_TagNumber1 VARCHAR(255),
  IN tnp_ServiceDescription1 VARCHAR(500),
  IN tnp_PID1 VARCHAR(255),
  IN tnp_TagNumber2 VARCHAR(255),
  IN tnp_ServiceDescription2 VARCHAR(500),
  IN tnp_PID2 VARCHAR(255),
  IN tnp_TagNumber3 VARCHAR(255),
  IN tnp_ServiceDescription3 VARCHAR(500),
  IN tnp_PID3 VARCHAR(255),
  IN tnp_TagNumber4 VARCHAR(255),
  IN tnp_ServiceDescription4 VARCHAR(500),
  IN tnp_PID4 VARCHAR(255),
  IN tnp_TagNumber5 VARCHAR(255),
  IN tnp_ServiceDescription5 VARCHAR(500),
  IN tnp_PID5 VARCHAR(255),
  IN tnp_TagNumber6 VARCHAR(255),
  IN tnp_ServiceDescription6 VARCHAR(500),
  IN tnp_PID6 VARCHAR(255),
  IN tnp_TagNumber7 VARCHAR(255),
  IN tnp_ServiceDescription7 VARCHAR(500),
  IN tnp_PID7 VARCHAR(255),
  IN tnp_TagNumber8 VARCHAR(255),
  IN tnp_ServiceDescription8 VARCHAR(500),
  IN tnp_PID8 VARCHAR(255),
  IN tnp_TagNumber9 VARCHAR(255),
  IN tnp_ServiceDescription9 VARCHAR(500),
  IN tnp_PID9 VARCHAR(255),
  IN tnp_TagNumber10 VARCHAR(255),
  IN tnp_ServiceDescription10 VARCHAR(500),
  IN tnp_PID10 VARCHAR(255),
  IN tnp_TagNumber11 VARCHAR(255),
  IN tnp_ServiceDescription11 VARCHAR(500),
  IN tnp_PID11 VARCHAR(255),
  IN tnp_TagNumber12 VARCHAR(255),
  IN tnp_ServiceDescription12 VARCHAR(500),
  IN tnp_PID12 VARCHAR(255),
  IN tnp_TagNumber13 VARCHAR(255),
  IN tnp_ServiceDescription13 VARCHAR(500),
  IN tnp_PID13 VARCHAR(255),
  IN tnp_TagNumber14 VARCHAR(255),
  IN tnp_ServiceDescription14 VARCHAR(500),
  IN tnp_PID14 VARCHAR(255),
  IN tnp_TagNumber15 VARCHAR(255),
  IN tnp_ServiceDescription15 VARCHAR(500),
  IN tnp_PID15 VARCHAR(255),
  IN sw_PipeSize DOUBLE,
  IN sw_PipeSchedule VARCHAR(20),
  IN sw_PipeWallThickness DOUBLE,
  IN sw_PipeOutsideDiameter DOUBLE,
  IN sw_PipeMaterial VARCHAR(150),
  IN sw_IncludeNozzle TINYINT,
  IN sw_NozzleHeight DOUBLE,
  IN sw_ConnectionType VARCHAR(50),
  IN sw_IncludeConnection TINYINT,
  IN sw_ConnectionRating VARCHAR(20),
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15),
  OUT newMSConfigurationId CHAR(15))
BEGIN
  DECLARE l_msid CHAR(15);
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(configurationId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), configurationId);
  IF NOT EXISTS (SELECT 1 FROM ThermowellDesignConfigurations c WHERE c.configurationid = newId) THEN
    INSERT INTO ThermowellDesignConfigurations (configurationid, user_id, createdby, createdwhen)
    VALUES (newId, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE ThermowellDesignConfigurations c
  SET c.user_id = COALESCE(userId, c.user_id),
      c.groupid = groupId,
      c.projectid = projectId,
      c.processconfigurationid = processConfigurationId,
      c.displayunitstandard = displayUnitStandard,
      c.configurationname = configurationName,
      c.jmspartnumber = landavelPartNumber,
      c.processconnectiontype = processConnectionType,
      c.shankstyletype = shankStyleType,
      c.thermowellmaterial = thermowellMaterial,
      c.nosensor = noSensor,
      c.plugandchain = plugAndChain,
      c.internalconnectiontype = internalConnectionType,
      c.processconnectionsize = processConnectionSize,
      c.boresize = boreSize,
      c.insertiondepth = insertionDepth,
      c.unsupportedlength = unsupportedLength,
      c.shieldedlength = shieldedLength,
      c.lagextension = lagExtension,
      c.sanitarypolish = sanitaryPolish,
      c.sanitaryshankresponse = sanitaryShankResponse,
      c.sanitarycapstyle = sanitaryCapStyle,
      c.sanitarycapsize = sanitaryCapSize,
      c.threadtype = threadType,
      c.threadlength = threadLength,
      c.includethreadfitting = includeThreadFitting,
      c.threadfittingdiameter = threadFittingDiameter,
      c.threadfittinglength = threadFittingLength,
      c.threadfittingmaterial = threadFittingMaterial,
      c.flangesize = flangeSize,
      c.flangefacing = flangeFacing,
      c.flangematerial = flangeMaterial,
      c.flangerating = flangeRating,
      c.flange_ldpexam = flange_LDPExam,
      c.flange_fullpenetrationweld = flange_FullPenetrationWeld,
      c.rootdiameter = rootDiameter,
      c.rootfillet = rootFillet,
      c.tipdiameter = tipDiameter,
      c.tipthickness = tipThickness,
      c.steplength = stepLength,
      c.tagging = tagging,
      c.taggingother = taggingOther,
      c.sw_unitstandard = displayUnitStandard,
      c.sw_pipesize = sw_PipeSize,
      c.sw_pipeschedule = sw_PipeSchedule,
      c.sw_pipewallthickness = sw_PipeWallThickness,
      c.sw_pipeoutsidediameter = sw_PipeOutsideDiameter,
      c.sw_pipematerial = sw_PipeMaterial,
      c.sw_includenozzle = sw_IncludeNozzle,
      c.sw_nozzleheight = sw_NozzleHeight,
      c.sw_connectiontype = sw_ConnectionType,
      c.sw_includeconnection = sw_IncludeConnection,
      c.sw_connectionrating = sw_ConnectionRating,
      c.isdeleted = 0,
      c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
  WHERE c.configurationid = newId;
  IF NOT EXISTS (SELECT 1 FROM TagNumberProfiles t WHERE t.assemblyid = newId) THEN
    INSERT INTO TagNumberProfiles (assemblyid, createdby, createdwhen) VALUES (newId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE TagNumberProfiles t
  SET t.TagNumber1 = tnp_TagNumber1,
      t.ServiceDescription1 = tnp_ServiceDescription1,
      t.PID1 = tnp_PID1,
      t.TagNumber2 = tnp_TagNumber2,
      t.ServiceDescription2 = tnp_ServiceDescription2,
      t.PID2 = tnp_PID2,
      t.TagNumber3 = tnp_TagNumber3,
      t.ServiceDescription3 = tnp_ServiceDescription3,
      t.PID3 = tnp_PID3,
      t.TagNumber4 = tnp_TagNumber4,
      t.ServiceDescription4 = tnp_ServiceDescription4,
      t.PID4 = tnp_PID4,
      t.TagNumber5 = tnp_TagNumber5,
      t.ServiceDescription5 = tnp_ServiceDescription5,
      t.PID5 = tnp_PID5,
      t.TagNumber6 = tnp_TagNumber6,
      t.ServiceDescription6 = tnp_ServiceDescription6,
      t.PID6 = tnp_PID6,
      t.TagNumber7 = tnp_TagNumber7,
      t.ServiceDescription7 = tnp_ServiceDescription7,
      t.PID7 = tnp_PID7,
      t.TagNumber8 = tnp_TagNumber8,
      t.ServiceDescription8 = tnp_ServiceDescription8,
      t.PID8 = tnp_PID8,
      t.TagNumber9 = tnp_TagNumber9,
      t.ServiceDescription9 = tnp_ServiceDescription9,
      t.PID9 = tnp_PID9,
      t.TagNumber10 = tnp_TagNumber10,
      t.ServiceDescription10 = tnp_ServiceDescription10,
      t.PID10 = tnp_PID10,
      t.TagNumber11 = tnp_TagNumber11,
      t.ServiceDescription11 = tnp_ServiceDescription11,
      t.PID11 = tnp_PID11,
      t.TagNumber12 = tnp_TagNumber12,
      t.ServiceDescription12 = tnp_ServiceDescription12,
      t.PID12 = tnp_PID12,
      t.TagNumber13 = tnp_TagNumber13,
      t.ServiceDescription13 = tnp_ServiceDescription13,
      t.PID13 = tnp_PID13,
      t.TagNumber14 = tnp_TagNumber14,
      t.ServiceDescription14 = tnp_ServiceDescription14,
      t.PID14 = tnp_PID14,
      t.TagNumber15 = tnp_TagNumber15,
      t.ServiceDescription15 = tnp_ServiceDescription15,
      t.PID15 = tnp_PID15,
      t.updatedby = actionBy, t.updatedwhen = UTC_TIMESTAMP()
  WHERE t.assemblyid = newId;
  SET l_msid = ms_configurationId;
  IF COALESCE(withMatchingSensor, 0) <> 0 THEN
    CALL x_saveMatchingSensorConfiguration(l_msid, newId, userId, ms_landavelPartNumber, ms_landavelSparePartNumber, ms_coldEndTermination, ms_breakawayChain, ms_exUnion, ms_transmitterPartNumber, ms_sheathMaterial, ms_sheathMaterialOther, ms_sensorType, ms_attachingDevice, ms_leadwire, ms_elementType, ms_tcType, ms_tcLimitsOfError, ms_tcMeasuringJunction, ms_rtdTolerance, ms_rtdElementConstruction, ms_rtdWireConfiguration, ms_customAssemblyDesign, ms_customAssemblyLength, ms_customAssemblyMaterial, ms_customAssemblyPressureRating, ms_customAssemblySpringAttachingDevice, ms_customAssemblyCompressionFitting, ms_bimetalBrand, ms_bimetalDialStyle, ms_bimetalDialSize, ms_bimetalConnectionStyle, ms_bimetalStemLength, ms_bimetalOptions, ms_bimetalMeasurementUnit, ms_bimetalTempRange, actionBy);
  END IF;
  SET newMSConfigurationId = l_msid;
  SET Error = 0;
END$$

CREATE PROCEDURE p_updateThermowellDesignConfigurationLANDAVELPartNumber(
  IN configurationId CHAR(15),
  IN landavelPartNumber VARCHAR(100),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE ThermowellDesignConfigurations c SET c.jmspartnumber = landavelPartNumber, c.updatedwhen = UTC_TIMESTAMP()
  WHERE c.configurationid = configurationId;
  SET Error = 0;
END$$

-- permanently: DELETE (with tags and matching sensor); else marked deleted
CREATE PROCEDURE p_deleteThermowellDesignConfigurations(
  IN configurationIds TEXT,
  IN permanently TINYINT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF COALESCE(permanently, 0) <> 0 THEN
    DELETE FROM TagNumberProfiles WHERE FIND_IN_SET(TagNumberProfiles.assemblyid, REPLACE(configurationIds, delimiter, ',')) > 0;
    DELETE FROM MatchingSensorConfigurations WHERE FIND_IN_SET(MatchingSensorConfigurations.thermowellconfigurationid, REPLACE(configurationIds, delimiter, ',')) > 0;
    DELETE FROM ThermowellDesignConfigurations WHERE FIND_IN_SET(ThermowellDesignConfigurations.configurationid, REPLACE(configurationIds, delimiter, ',')) > 0;
  ELSE
    UPDATE ThermowellDesignConfigurations c SET c.isdeleted = 1, c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
    WHERE FIND_IN_SET(c.configurationid, REPLACE(configurationIds, delimiter, ',')) > 0;
  END IF;
  SET Error = 0;
END$$

-- MatchingSensorConfiguration: by id, or the one attached to the thermowell configuration
CREATE PROCEDURE p_getMatchingSensorConfiguration(
  IN configurationId CHAR(15),
  IN thermowellConfigurationId CHAR(15))
BEGIN
  SELECT v.* FROM v_MatchingSensorConfiguration v
  WHERE (COALESCE(configurationId, '') <> '' AND v.MatchingSensorConfigurationId = configurationId)
     OR (COALESCE(configurationId, '') = '' AND v.ThermowellConfigurationId = thermowellConfigurationId
         AND v.matchingsensorconfigurationisdeleted = 0);
END$$

CREATE PROCEDURE p_updateMatchingSensorConfiguration(
  IN configurationId CHAR(15),
  IN thermowellConfigurationId CHAR(15),
  IN userId CHAR(15),
  IN landavelPartNumber VARCHAR(100),
  IN landavelSparePartNumber VARCHAR(100),
  IN coldEndTermination VARCHAR(50),
  IN breakawayChain TINYINT,
  IN exUnion TINYINT,
  IN transmitterPartNumber VARCHAR(50),
  IN sheathMaterial VARCHAR(150),
  IN sheathMaterialOther VARCHAR(150),
  IN sensorType VARCHAR(50),
  IN attachingDevice VARCHAR(50),
  IN leadwire VARCHAR(50),
  IN elementType VARCHAR(50),
  IN tcType VARCHAR(20),
  IN tcLimitsOfError VARCHAR(50),
  IN tcMeasuringJunction VARCHAR(50),
  IN rtdTolerance VARCHAR(50),
  IN rtdElementConstruction VARCHAR(50),
  IN rtdWireConfiguration VARCHAR(50),
  IN customAssemblyDesign VARCHAR(50),
  IN customAssemblyLength DOUBLE,
  IN customAssemblyMaterial VARCHAR(150),
  IN customAssemblyPressureRating VARCHAR(50),
  IN customAssemblySpringAttachingDevice VARCHAR(50),
  IN customAssemblyCompressionFitting VARCHAR(50),
  IN bimetalBrand VARCHAR(50),
  IN bimetalDialStyle VARCHAR(50),
  IN bimetalDialSize DOUBLE,
  IN bimetalConnectionStyle VARCHAR(50),
  IN bimetalStemLength DOUBLE,
  IN bimetalOptions VARCHAR(500),
  IN bimetalMeasurementUnit VARCHAR(50),
  IN bimetalTempRange VARCHAR(50),
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = configurationId;
  CALL x_saveMatchingSensorConfiguration(newId, thermowellConfigurationId, userId, landavelPartNumber, landavelSparePartNumber, coldEndTermination, breakawayChain, exUnion, transmitterPartNumber, sheathMaterial, sheathMaterialOther, sensorType, attachingDevice, leadwire, elementType, tcType, tcLimitsOfError, tcMeasuringJunction, rtdTolerance, rtdElementConstruction, rtdWireConfiguration, customAssemblyDesign, customAssemblyLength, customAssemblyMaterial, customAssemblyPressureRating, customAssemblySpringAttachingDevice, customAssemblyCompressionFitting, bimetalBrand, bimetalDialStyle, bimetalDialSize, bimetalConnectionStyle, bimetalStemLength, bimetalOptions, bimetalMeasurementUnit, bimetalTempRange, actionBy);
  SET Error = 0;
END$$

-- one matching sensor per listed thermowell configuration; newIds = the sensor ids joined with '|'
CREATE PROCEDURE p_updateMatchingSensorConfigurations(
  IN thermowellConfigurationIds TEXT,
  IN userId CHAR(15),
  IN landavelPartNumber VARCHAR(100),
  IN landavelSparePartNumber VARCHAR(100),
  IN coldEndTermination VARCHAR(50),
  IN breakawayChain TINYINT,
  IN exUnion TINYINT,
  IN transmitterPartNumber VARCHAR(50),
  IN sheathMaterial VARCHAR(150),
  IN sheathMaterialOther VARCHAR(150),
  IN sensorType VARCHAR(50),
  IN attachingDevice VARCHAR(50),
  IN leadwire VARCHAR(50),
  IN elementType VARCHAR(50),
  IN tcType VARCHAR(20),
  IN tcLimitsOfError VARCHAR(50),
  IN tcMeasuringJunction VARCHAR(50),
  IN rtdTolerance VARCHAR(50),
  IN rtdElementConstruction VARCHAR(50),
  IN rtdWireConfiguration VARCHAR(50),
  IN customAssemblyDesign VARCHAR(50),
  IN customAssemblyLength DOUBLE,
  IN customAssemblyMaterial VARCHAR(150),
  IN customAssemblyPressureRating VARCHAR(50),
  IN customAssemblySpringAttachingDevice VARCHAR(50),
  IN customAssemblyCompressionFitting VARCHAR(50),
  IN bimetalBrand VARCHAR(50),
  IN bimetalDialStyle VARCHAR(50),
  IN bimetalDialSize DOUBLE,
  IN bimetalConnectionStyle VARCHAR(50),
  IN bimetalStemLength DOUBLE,
  IN bimetalOptions VARCHAR(500),
  IN bimetalMeasurementUnit VARCHAR(50),
  IN bimetalTempRange VARCHAR(50),
  IN actionBy VARCHAR(150),
  IN delimiter VARCHAR(5),
  OUT Error INT,
  OUT newIds TEXT)
BEGIN
  DECLARE l_done INT DEFAULT 0;
  DECLARE l_twid CHAR(15);
  DECLARE l_msid CHAR(15);
  DECLARE l_cur CURSOR FOR
    SELECT c.configurationid FROM ThermowellDesignConfigurations c
    WHERE FIND_IN_SET(c.configurationid, REPLACE(thermowellConfigurationIds, delimiter, ',')) > 0 ORDER BY c.New_Id;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET l_done = 1;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newIds = NULL;
  OPEN l_cur;
  l_loop: LOOP
    FETCH l_cur INTO l_twid;
    IF l_done = 1 THEN
      LEAVE l_loop;
    END IF;
    SET l_msid = NULL;
    CALL x_saveMatchingSensorConfiguration(l_msid, l_twid, userId, landavelPartNumber, landavelSparePartNumber, coldEndTermination, breakawayChain, exUnion, transmitterPartNumber, sheathMaterial, sheathMaterialOther, sensorType, attachingDevice, leadwire, elementType, tcType, tcLimitsOfError, tcMeasuringJunction, rtdTolerance, rtdElementConstruction, rtdWireConfiguration, customAssemblyDesign, customAssemblyLength, customAssemblyMaterial, customAssemblyPressureRating, customAssemblySpringAttachingDevice, customAssemblyCompressionFitting, bimetalBrand, bimetalDialStyle, bimetalDialSize, bimetalConnectionStyle, bimetalStemLength, bimetalOptions, bimetalMeasurementUnit, bimetalTempRange, actionBy);
    SET newIds = CONCAT_WS('|', newIds, l_msid);
  END LOOP;
  CLOSE l_cur;
  SET Error = 0;
END$$

-- p_updateMatchingSensorConfigurations for the thermowell configurations listed by New_Id
CREATE PROCEDURE p_updateMatchingSensorConfigurationsByNewId(
  IN newConfigIds TEXT,
  IN userId CHAR(15),
  IN landavelPartNumber VARCHAR(100),
  IN landavelSparePartNumber VARCHAR(100),
  IN coldEndTermination VARCHAR(50),
  IN breakawayChain TINYINT,
  IN exUnion TINYINT,
  IN transmitterPartNumber VARCHAR(50),
  IN sheathMaterial VARCHAR(150),
  IN sheathMaterialOther VARCHAR(150),
  IN sensorType VARCHAR(50),
  IN attachingDevice VARCHAR(50),
  IN leadwire VARCHAR(50),
  IN elementType VARCHAR(50),
  IN tcType VARCHAR(20),
  IN tcLimitsOfError VARCHAR(50),
  IN tcMeasuringJunction VARCHAR(50),
  IN rtdTolerance VARCHAR(50),
  IN rtdElementConstruction VARCHAR(50),
  IN rtdWireConfiguration VARCHAR(50),
  IN customAssemblyDesign VARCHAR(50),
  IN customAssemblyLength DOUBLE,
  IN customAssemblyMaterial VARCHAR(150),
  IN customAssemblyPressureRating VARCHAR(50),
  IN customAssemblySpringAttachingDevice VARCHAR(50),
  IN customAssemblyCompressionFitting VARCHAR(50),
  IN bimetalBrand VARCHAR(50),
  IN bimetalDialStyle VARCHAR(50),
  IN bimetalDialSize DOUBLE,
  IN bimetalConnectionStyle VARCHAR(50),
  IN bimetalStemLength DOUBLE,
  IN bimetalOptions VARCHAR(500),
  IN bimetalMeasurementUnit VARCHAR(50),
  IN bimetalTempRange VARCHAR(50),
  IN actionBy VARCHAR(150),
  IN delimiter VARCHAR(5),
  OUT Error INT,
  OUT newIds TEXT)
BEGIN
  DECLARE l_ids TEXT;
  SELECT GROUP_CONCAT(c.configurationid ORDER BY c.New_Id) INTO l_ids FROM ThermowellDesignConfigurations c
  WHERE FIND_IN_SET(c.New_Id, REPLACE(newConfigIds, delimiter, ',')) > 0;
  CALL p_updateMatchingSensorConfigurations(l_ids, userId, landavelPartNumber, landavelSparePartNumber, coldEndTermination, breakawayChain, exUnion, transmitterPartNumber, sheathMaterial, sheathMaterialOther, sensorType, attachingDevice, leadwire, elementType, tcType, tcLimitsOfError, tcMeasuringJunction, rtdTolerance, rtdElementConstruction, rtdWireConfiguration, customAssemblyDesign, customAssemblyLength, customAssemblyMaterial, customAssemblyPressureRating, customAssemblySpringAttachingDevice, customAssemblyCompressionFitting, bimetalBrand, bimetalDialStyle, bimetalDialSize, bimetalConnectionStyle, bimetalStemLength, bimetalOptions, bimetalMeasurementUnit, bimetalTempRange, actionBy, ',', Error, newIds);
END$$

-- ThermowellDesignProject[, ThermowellDesignConfiguration]
CREATE PROCEDURE p_getThermowellDesignProject(
  IN projectId CHAR(15),
  IN withConfigurations INT,
  IN fullInfo INT)
BEGIN
  SELECT p.* FROM v_ThermowellDesignProject p WHERE p.ThermowellDesignProjectId = projectId;
  IF COALESCE(withConfigurations, 0) <> 0 THEN
    SELECT v.* FROM v_ThermowellDesignConfiguration v
    WHERE v.thermowelldesignprojectid = projectId AND v.thermowelldesignconfigurationisdeleted = 0
    ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
  END IF;
END$$

-- ThermowellDesignProject, ThermowellDesignConfiguration, DrawingTagNumber; thermowellIds '|'-joined (empty = all)
CREATE PROCEDURE p_getThermowellDesignProjectForDrawings(
  IN projectId CHAR(15),
  IN thermowellIds TEXT,
  IN pctType VARCHAR(50))
BEGIN
  SELECT p.* FROM v_ThermowellDesignProject p WHERE p.ThermowellDesignProjectId = projectId;
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE v.thermowelldesignprojectid = projectId AND v.thermowelldesignconfigurationisdeleted = 0
    AND (COALESCE(thermowellIds, '') = '' OR FIND_IN_SET(v.ThermowellDesignConfigurationId, REPLACE(thermowellIds, '|', ',')) > 0) AND (COALESCE(pctType, '') = '' OR v.processconnectiontype = pctType)
  ORDER BY v.thermowelldesignconfigurationname, v.ThermowellDesignConfigurationId;
  SELECT x.cid AS sampleThermowellDesignConfigurationId, x.tag AS TagNumber
  FROM (SELECT t.assemblyid AS cid, 1 AS n, t.TagNumber1 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 2 AS n, t.TagNumber2 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 3 AS n, t.TagNumber3 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 4 AS n, t.TagNumber4 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 5 AS n, t.TagNumber5 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 6 AS n, t.TagNumber6 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 7 AS n, t.TagNumber7 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 8 AS n, t.TagNumber8 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 9 AS n, t.TagNumber9 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 10 AS n, t.TagNumber10 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 11 AS n, t.TagNumber11 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 12 AS n, t.TagNumber12 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 13 AS n, t.TagNumber13 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 14 AS n, t.TagNumber14 AS tag FROM TagNumberProfiles t
      UNION ALL SELECT t.assemblyid AS cid, 15 AS n, t.TagNumber15 AS tag FROM TagNumberProfiles t) x
  JOIN ThermowellDesignConfigurations c ON c.configurationid = x.cid
  WHERE c.projectid = projectId AND c.isdeleted = 0 AND COALESCE(x.tag, '') <> ''
    AND (COALESCE(thermowellIds, '') = '' OR FIND_IN_SET(c.configurationid, REPLACE(thermowellIds, '|', ',')) > 0) AND (COALESCE(pctType, '') = '' OR c.processconnectiontype = pctType)
  ORDER BY x.cid, x.n;
END$$

-- ThermowellDesignProject (the code passes two empty strings)
CREATE PROCEDURE p_getThermowellDesignProjects(
  IN filterString VARCHAR(255),
  IN sortExpression VARCHAR(255))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT p.ThermowellDesignProjectId AS x_key FROM v_ThermowellDesignProject p
  WHERE p.thermowelldesignprojectisdeleted = 0 AND (COALESCE(filterString, '') = '' OR p.thermowelldesignprojectname LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_ThermowellDesignProject', 'ThermowellDesignProjectId', sortExpression, 'thermowelldesignprojectname, ThermowellDesignProjectId', 0, 0);
END$$

-- ThermowellDesignProject
CREATE PROCEDURE p_getAllThermowellDesignProjects()
BEGIN
  SELECT p.* FROM v_ThermowellDesignProject p WHERE p.thermowelldesignprojectisdeleted = 0 ORDER BY p.thermowelldesignprojectname, p.ThermowellDesignProjectId;
END$$

-- ResultStats, ThermowellDesignProject
CREATE PROCEDURE p_getThermowellDesignProjectsByUser(
  IN userId CHAR(15),
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255))
BEGIN
  SELECT (SELECT COUNT(*) FROM v_ThermowellDesignProject p WHERE p.UserId = userId AND p.thermowelldesignprojectisdeleted = 0) AS RecordCount,
         (SELECT COUNT(*) FROM v_ThermowellDesignProject p WHERE p.UserId = userId AND p.thermowelldesignprojectisdeleted = 0 AND (COALESCE(filterString, '') = '' OR p.thermowelldesignprojectname LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT p.ThermowellDesignProjectId AS x_key FROM v_ThermowellDesignProject p
  WHERE p.UserId = userId AND p.thermowelldesignprojectisdeleted = 0 AND (COALESCE(filterString, '') = '' OR p.thermowelldesignprojectname LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_ThermowellDesignProject', 'ThermowellDesignProjectId', sortExpression, 'thermowelldesignprojectname, ThermowellDesignProjectId', maxRows, startIndex);
END$$

-- ThermowellDesignProject (ids and names)
CREATE PROCEDURE p_getThermowellDesignProjectNamesByUser(
  IN userId CHAR(15))
BEGIN
  SELECT p.UserId, p.ThermowellDesignProjectId, p.thermowelldesignprojectname, p.thermowelldesignprojectisdeleted,
         p.thermowelldesignprojectcreatedwhen, p.thermowelldesignprojectupdatedwhen, p.groupid
  FROM v_ThermowellDesignProject p WHERE p.UserId = userId AND p.thermowelldesignprojectisdeleted = 0
  ORDER BY p.thermowelldesignprojectname, p.ThermowellDesignProjectId;
END$$

-- a new project also gets its member group (newGroupId), named after the project
CREATE PROCEDURE p_updateThermowellDesignProject(
  IN projectId CHAR(15),
  IN userId CHAR(15),
  IN projectName VARCHAR(300),
  IN processUnitStandard VARCHAR(20),
  IN displayUnitStandard VARCHAR(20),
  IN isImported TINYINT,
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15),
  OUT newGroupId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(projectId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), projectId);
  IF NOT EXISTS (SELECT 1 FROM ThermowellDesignProjects p WHERE p.projectid = newId) THEN
    SET newGroupId = LEFT(REPLACE(UUID(), '-', ''), 15);
    INSERT INTO MemberGroups (groupid, user_id, createdby, createdwhen) VALUES (newGroupId, userId, actionBy, UTC_TIMESTAMP());
    INSERT INTO ThermowellDesignProjects (projectid, user_id, groupid, createdby, createdwhen)
    VALUES (newId, userId, newGroupId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE ThermowellDesignProjects p
  SET p.user_id = COALESCE(userId, p.user_id), p.projectname = projectName,
      p.processunitstandard = processUnitStandard, p.displayunitstandard = displayUnitStandard,
      p.isimported = COALESCE(isImported, 0), p.updatedby = actionBy, p.updatedwhen = UTC_TIMESTAMP()
  WHERE p.projectid = newId;
  SET newGroupId = (SELECT p.groupid FROM ThermowellDesignProjects p WHERE p.projectid = newId);
  UPDATE MemberGroups g SET g.groupname = projectName, g.updatedby = actionBy, g.updatedwhen = UTC_TIMESTAMP()
  WHERE g.groupid = newGroupId;
  SET Error = 0;
END$$

-- with their configurations; permanently: DELETE, else marked deleted
CREATE PROCEDURE p_deleteThermowellDesignProjects(
  IN projectIds TEXT,
  IN permanently TINYINT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF COALESCE(permanently, 0) <> 0 THEN
    DELETE FROM TagNumberProfiles WHERE TagNumberProfiles.assemblyid IN (SELECT c.configurationid FROM ThermowellDesignConfigurations c WHERE FIND_IN_SET(c.projectid, REPLACE(projectIds, delimiter, ',')) > 0);
    DELETE FROM MatchingSensorConfigurations WHERE MatchingSensorConfigurations.thermowellconfigurationid IN (SELECT c.configurationid FROM ThermowellDesignConfigurations c WHERE FIND_IN_SET(c.projectid, REPLACE(projectIds, delimiter, ',')) > 0);
    DELETE FROM ThermowellDesignConfigurations WHERE FIND_IN_SET(ThermowellDesignConfigurations.projectid, REPLACE(projectIds, delimiter, ',')) > 0;
    DELETE FROM ProcessConfigurations WHERE FIND_IN_SET(ProcessConfigurations.projectid, REPLACE(projectIds, delimiter, ',')) > 0;
    DELETE FROM ThermowellDesignProjects WHERE FIND_IN_SET(ThermowellDesignProjects.projectid, REPLACE(projectIds, delimiter, ',')) > 0;
  ELSE
    UPDATE ThermowellDesignConfigurations c SET c.isdeleted = 1, c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
    WHERE FIND_IN_SET(c.projectid, REPLACE(projectIds, delimiter, ',')) > 0;
    UPDATE ThermowellDesignProjects p SET p.isdeleted = 1, p.updatedby = actionBy, p.updatedwhen = UTC_TIMESTAMP()
    WHERE FIND_IN_SET(p.projectid, REPLACE(projectIds, delimiter, ',')) > 0;
  END IF;
  SET Error = 0;
END$$

-- [P-TDPC]: the configuration in its project, with its process configuration and matching sensor
CREATE PROCEDURE p_updateThermowellDesignProjectConfiguration(
  IN projectId CHAR(15),
  IN configurationId CHAR(15),
  IN userId CHAR(15),
  IN groupId CHAR(15),
  IN displayUnitStandard VARCHAR(20),
  IN configurationName VARCHAR(300),
  IN landavelPartNumber VARCHAR(100),
  IN processConnectionType VARCHAR(50),
  IN shankStyleType VARCHAR(50),
  IN thermowellMaterial VARCHAR(150),
  IN noSensor TINYINT,
  IN plugAndChain TINYINT,
  IN internalConnectionType VARCHAR(50),
  IN processConnectionSize DOUBLE,
  IN boreSize DOUBLE,
  IN insertionDepth DOUBLE,
  IN unsupportedLength DOUBLE,
  IN shieldedLength DOUBLE,
  IN lagExtension DOUBLE,
  IN sanitaryPolish VARCHAR(50),
  IN sanitaryShankResponse VARCHAR(50),
  IN sanitaryCapStyle VARCHAR(50),
  IN sanitaryCapSize VARCHAR(50),
  IN threadType VARCHAR(50),
  IN threadLength DOUBLE,
  IN includeThreadFitting TINYINT,
  IN threadFittingDiameter DOUBLE,
  IN threadFittingLength DOUBLE,
  IN threadFittingMaterial VARCHAR(150),
  IN flangeSize VARCHAR(50),
  IN flangeFacing VARCHAR(50),
  IN flangeMaterial VARCHAR(150),
  IN flangeRating VARCHAR(20),
  IN flange_LDPExam TINYINT,
  IN flange_FullPenetrationWeld TINYINT,
  IN rootDiameter DOUBLE,
  IN rootFillet DOUBLE,
  IN tipDiameter DOUBLE,
  IN tipThickness DOUBLE,
  IN stepLength DOUBLE,
  IN tagging VARCHAR(50),
  IN taggingOther VARCHAR(300),
  IN processConfigurationId CHAR(15),
  IN processConfigurationName VARCHAR(300),
  IN unitStandard VARCHAR(20),
  IN processFluid VARCHAR(50),
  IN processFluidOther VARCHAR(300),
  IN maxTemp DOUBLE,
  IN maxPressure DOUBLE,
  IN ps_EnterAsFlow TINYINT,
  IN ps_PipeSize DOUBLE,
  IN ps_Schedule VARCHAR(20),
  IN ps_PipeWallThickness DOUBLE,
  IN ps_PipeOutsideDiameter DOUBLE,
  IN ps_FlowRate DOUBLE,
  IN po_Velocity DOUBLE,
  IN po_Density DOUBLE,
  IN po_ViscosityUnknown TINYINT,
  IN po_Viscosity DOUBLE,
  IN ms_configurationId CHAR(15),
  IN ms_landavelPartNumber VARCHAR(100),
  IN ms_landavelSparePartNumber VARCHAR(100),
  IN ms_coldEndTermination VARCHAR(50),
  IN ms_breakawayChain TINYINT,
  IN ms_exUnion TINYINT,
  IN ms_transmitterpartnumber VARCHAR(50),
  IN ms_sheathMaterial VARCHAR(150),
  IN ms_sheathMaterialOther VARCHAR(150),
  IN ms_sensorType VARCHAR(50),
  IN ms_attachingDevice VARCHAR(50),
  IN ms_leadwire VARCHAR(50),
  IN ms_elementType VARCHAR(50),
  IN ms_tcType VARCHAR(20),
  IN ms_tcLimitsOfError VARCHAR(50),
  IN ms_tcMeasuringJunction VARCHAR(50),
  IN ms_rtdTolerance VARCHAR(50),
  IN ms_rtdElementConstruction VARCHAR(50),
  IN ms_rtdWireConfiguration VARCHAR(50),
  IN ms_customAssemblyDesign VARCHAR(50),
  IN ms_customAssemblyLength DOUBLE,
  IN ms_customAssemblyMaterial VARCHAR(150),
  IN ms_customAssemblyPressureRating VARCHAR(50),
  IN ms_customAssemblySpringAttachingDevice VARCHAR(50),
  IN ms_customAssemblyCompressionFitting VARCHAR(50),
  IN ms_bimetalBrand VARCHAR(50),
  IN ms_bimetalDialStyle VARCHAR(50),
  IN ms_bimetalDialSize DOUBLE,
  IN ms_bimetalConnectionStyle VARCHAR(50),
  IN ms_bimetalStemLength DOUBLE,
  IN ms_bimetalOptions VARCHAR(500),
  IN ms_bimetalMeasurementUnit VARCHAR(50),
  IN ms_bimetalTempRange VARCHAR(50),
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15),
  OUT newProcessConfigurationId CHAR(15),
  OUT newMSConfigurationId CHAR(15))
BEGIN
  DECLARE l_msid CHAR(15);
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newProcessConfigurationId = processConfigurationId;
  CALL p_updateProcessConfiguration(newProcessConfigurationId, userId, projectId, processConfigurationName, unitStandard, processFluid, processFluidOther, maxTemp, maxPressure, ps_EnterAsFlow, ps_PipeSize, ps_Schedule, ps_PipeWallThickness, ps_PipeOutsideDiameter, ps_FlowRate, po_Velocity, po_Density, po_ViscosityUnknown, po_Viscosity,
                                    actionBy, Error, newProcessConfigurationId);
  IF Error <> 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'process configuration not saved';
  END IF;
  SET newId = IF(COALESCE(configurationId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), configurationId);
  IF NOT EXISTS (SELECT 1 FROM ThermowellDesignConfigurations c WHERE c.configurationid = newId) THEN
    INSERT INTO ThermowellDesignConfigurations (configurationid, user_id, createdby, createdwhen)
    VALUES (newId, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE ThermowellDesignConfigurations c
  SET c.user_id = COALESCE(userId, c.user_id),
      c.groupid = groupId,
      c.projectid = projectId,
      c.processconfigurationid = newProcessConfigurationId,
      c.displayunitstandard = displayUnitStandard,
      c.configurationname = configurationName,
      c.jmspartnumber = landavelPartNumber,
      c.processconnectiontype = processConnectionType,
      c.shankstyletype = shankStyleType,
      c.thermowellmaterial = thermowellMaterial,
      c.nosensor = noSensor,
      c.plugandchain = plugAndChain,
      c.internalconnectiontype = internalConnectionType,
      c.processconnectionsize = processConnectionSize,
      c.boresize = boreSize,
      c.insertiondepth = insertionDepth,
      c.unsupportedlength = unsupportedLength,
      c.shieldedlength = shieldedLength,
      c.lagextension = lagExtension,
      c.sanitarypolish = sanitaryPolish,
      c.sanitaryshankresponse = sanitaryShankResponse,
      c.sanitarycapstyle = sanitaryCapStyle,
      c.sanitarycapsize = sanitaryCapSize,
      c.threadtype = threadType,
      c.threadlength = threadLength,
      c.includethreadfitting = includeThreadFitting,
      c.threadfittingdiameter = threadFittingDiameter,
      c.threadfittinglength = threadFittingLength,
      c.threadfittingmaterial = threadFittingMaterial,
      c.flangesize = flangeSize,
      c.flangefacing = flangeFacing,
      c.flangematerial = flangeMaterial,
      c.flangerating = flangeRating,
      c.flange_ldpexam = flange_LDPExam,
      c.flange_fullpenetrationweld = flange_FullPenetrationWeld,
      c.rootdiameter = rootDiameter,
      c.rootfillet = rootFillet,
      c.tipdiameter = tipDiameter,
      c.tipthickness = tipThickness,
      c.steplength = stepLength,
      c.tagging = tagging,
      c.taggingother = taggingOther,
      c.isdeleted = 0,
      c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
  WHERE c.configurationid = newId;
  SET l_msid = ms_configurationId;
  CALL x_saveMatchingSensorConfiguration(l_msid, newId, userId, ms_landavelPartNumber, ms_landavelSparePartNumber, ms_coldEndTermination, ms_breakawayChain, ms_exUnion, ms_transmitterPartNumber, ms_sheathMaterial, ms_sheathMaterialOther, ms_sensorType, ms_attachingDevice, ms_leadwire, ms_elementType, ms_tcType, ms_tcLimitsOfError, ms_tcMeasuringJunction, ms_rtdTolerance, ms_rtdElementConstruction, ms_rtdWireConfiguration, ms_customAssemblyDesign, ms_customAssemblyLength, ms_customAssemblyMaterial, ms_customAssemblyPressureRating, ms_customAssemblySpringAttachingDevice, ms_customAssemblyCompressionFitting, ms_bimetalBrand, ms_bimetalDialStyle, ms_bimetalDialSize, ms_bimetalConnectionStyle, ms_bimetalStemLength, ms_bimetalOptions, ms_bimetalMeasurementUnit, ms_bimetalTempRange, actionBy);
  SET newMSConfigurationId = l_msid;
  SET Error = 0;
END$$

-- tagging, part number and the first tag
CREATE PROCEDURE p_updateThermowellDesignProjectConfigurationTagging(
  IN configurationId CHAR(15),
  IN tagging VARCHAR(50),
  IN taggingOther VARCHAR(300),
  IN landavelPartNumber VARCHAR(100),
  IN tagNumber VARCHAR(255),
  IN serviceDescription VARCHAR(500),
  IN pid VARCHAR(255),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  UPDATE ThermowellDesignConfigurations c
  SET c.tagging = tagging, c.taggingother = taggingOther, c.jmspartnumber = landavelPartNumber,
      c.updatedby = actionBy, c.updatedwhen = UTC_TIMESTAMP()
  WHERE c.configurationid = configurationId;
  IF NOT EXISTS (SELECT 1 FROM TagNumberProfiles t WHERE t.assemblyid = configurationId) THEN
    INSERT INTO TagNumberProfiles (assemblyid, createdby, createdwhen) VALUES (configurationId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE TagNumberProfiles t
  SET t.TagNumber1 = tagNumber, t.ServiceDescription1 = serviceDescription, t.PID1 = pid,
      t.updatedby = actionBy, t.updatedwhen = UTC_TIMESTAMP()
  WHERE t.assemblyid = configurationId;
  SET Error = 0;
END$$

-- QuoteRequest ([TDQR] with the [TDC] of the referenced configuration in the same row), ThermowellDesignConfiguration
CREATE PROCEDURE p_getQuoteRequest(
  IN quoteRequestId CHAR(15))
BEGIN
  SELECT q.* FROM v_TDQuoteRequest q WHERE q.QuoteRequestId = quoteRequestId;
  SELECT v.* FROM v_ThermowellDesignConfiguration v
  WHERE v.ThermowellDesignConfigurationId = (SELECT r.referenceid FROM TDQuoteRequests r WHERE r.quoterequestid = quoteRequestId);
END$$

-- ResultStats, QuoteRequest
CREATE PROCEDURE p_getQuoteRequestsByUser(
  IN userId CHAR(15),
  IN startIndex INT,
  IN maxRows INT,
  IN sortExpression VARCHAR(255),
  IN filterString VARCHAR(255))
BEGIN
  SELECT (SELECT COUNT(*) FROM v_TDQuoteRequest q WHERE q.QuoteRequestUserId = userId AND q.quoterequestisdeleted = 0) AS RecordCount,
         (SELECT COUNT(*) FROM v_TDQuoteRequest q WHERE q.QuoteRequestUserId = userId AND q.quoterequestisdeleted = 0
            AND (COALESCE(filterString, '') = '' OR q.companyname LIKE CONCAT('%', filterString, '%') OR q.contactname LIKE CONCAT('%', filterString, '%'))) AS VirtualCount;
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT q.QuoteRequestId AS x_key FROM v_TDQuoteRequest q
  WHERE q.QuoteRequestUserId = userId AND q.quoterequestisdeleted = 0 AND (COALESCE(filterString, '') = '' OR q.companyname LIKE CONCAT('%', filterString, '%') OR q.contactname LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_TDQuoteRequest', 'QuoteRequestId', sortExpression, 'quoterequestcreatedwhen DESC, QuoteRequestId', maxRows, startIndex);
END$$

CREATE PROCEDURE p_updateQuoteRequestForSwiftyCalc(
  IN quoteRequestId CHAR(15),
  IN userId CHAR(15),
  IN requestType VARCHAR(50),
  IN status VARCHAR(50),
  IN quantity INT,
  IN referenceId CHAR(15),
  IN matchingSensorQuantity INT,
  IN spareSensorQuantity INT,
  IN deliveryTimeframe VARCHAR(300),
  IN companyName VARCHAR(300),
  IN contactName VARCHAR(300),
  IN contactPhone VARCHAR(100),
  IN contactEmail VARCHAR(300),
  IN notes TEXT,
  IN actionBy VARCHAR(150),
  OUT Error INT,
  OUT newId CHAR(15))
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  SET newId = IF(COALESCE(quoteRequestId, '') = '', LEFT(REPLACE(UUID(), '-', ''), 15), quoteRequestId);
  IF NOT EXISTS (SELECT 1 FROM TDQuoteRequests q WHERE q.quoterequestid = newId) THEN
    INSERT INTO TDQuoteRequests (quoterequestid, user_id, createdby, createdwhen) VALUES (newId, userId, actionBy, UTC_TIMESTAMP());
  END IF;
  UPDATE TDQuoteRequests q
  SET q.user_id = COALESCE(userId, q.user_id),
      q.quoterequesttype = requestType,
      q.requeststatus = status,
      q.quantity = quantity,
      q.referenceid = referenceId,
      q.matchingsensorquantity = matchingSensorQuantity,
      q.sparesensorquantity = spareSensorQuantity,
      q.deliverytimeframe = deliveryTimeframe,
      q.companyname = companyName,
      q.contactname = contactName,
      q.contactphone = contactPhone,
      q.contactemail = contactEmail,
      q.notes = notes,
      q.updatedby = actionBy, q.updatedwhen = UTC_TIMESTAMP()
  WHERE q.quoterequestid = newId;
  SET Error = 0;
END$$

-- permanently: DELETE; else marked deleted
CREATE PROCEDURE p_deleteQuoteRequests(
  IN quoteRequestIds TEXT,
  IN permanently TINYINT,
  IN delimiter VARCHAR(5),
  IN actionBy VARCHAR(150),
  OUT Error INT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET Error = 1;
  IF COALESCE(permanently, 0) <> 0 THEN
    DELETE FROM TDQuoteRequests WHERE FIND_IN_SET(TDQuoteRequests.quoterequestid, REPLACE(quoteRequestIds, delimiter, ',')) > 0;
  ELSE
    UPDATE TDQuoteRequests q SET q.isdeleted = 1, q.updatedby = actionBy, q.updatedwhen = UTC_TIMESTAMP()
    WHERE FIND_IN_SET(q.quoterequestid, REPLACE(quoteRequestIds, delimiter, ',')) > 0;
  END IF;
  SET Error = 0;
END$$

-- StandardLotCalibrationPoint
CREATE PROCEDURE p_getStandardLotCalibrationPoints(
  IN probeTypeCode VARCHAR(20),
  IN minTempF DOUBLE,
  IN maxTempF DOUBLE)
BEGIN
  SELECT s.temp FROM StandardLotCalibrationPoints s
  WHERE s.probetypecode = probeTypeCode
    AND (minTempF IS NULL OR s.temp >= minTempF)
    AND (maxTempF IS NULL OR s.temp <= maxTempF)
  ORDER BY s.temp;
END$$

-- Material
CREATE PROCEDURE p_getMaterials()
BEGIN
  SELECT m.materialid, m.materialname, m.spec, m.density, m.landavelcatalogsymbol AS LANDAVELCatalogSymbol,
         m.class, m.elasticmodulusreference, m.mintemp, m.maxtemp, m.requirespermissions AS RequiresPermissions
  FROM Materials m
  ORDER BY m.materialname;
END$$

-- Material, MaterialElasticModulus (psi), MaterialMAWS (ksi), MaterialFlangeWorkingPressure (psig), MaterialApplication
CREATE PROCEDURE p_getMaterialProperties()
BEGIN
  SELECT m.materialid, m.materialname, m.spec, m.density, m.landavelcatalogsymbol AS LANDAVELCatalogSymbol,
         m.class, m.elasticmodulusreference, m.mintemp, m.maxtemp, m.requirespermissions AS RequiresPermissions
  FROM Materials m
  ORDER BY m.materialname;
  SELECT e.* FROM MaterialElasticModulus e ORDER BY e.materialid;
  SELECT w.* FROM MaterialMAWS w ORDER BY w.materialid;
  SELECT f.* FROM MaterialFlangeWorkingPressure f ORDER BY f.materialid, f.FWPTemp;
  SELECT a.* FROM MaterialApplication a ORDER BY a.materialid, a.MaterialApplicationCode;
END$$

-- PipeSize: sch_<schedule> = inside diameter (in) = OD - 2 x wall (NULL where the schedule does not exist)
CREATE PROCEDURE p_getPipeSizes()
BEGIN
  SELECT p.pipesize, p.od,
         ROUND(p.od - 2 * p.wt_5S, 3) AS sch_5S,
         ROUND(p.od - 2 * p.wt_10S, 3) AS sch_10S,
         ROUND(p.od - 2 * p.wt_10, 3) AS sch_10,
         ROUND(p.od - 2 * p.wt_20, 3) AS sch_20,
         ROUND(p.od - 2 * p.wt_30, 3) AS sch_30,
         ROUND(p.od - 2 * p.wt_STD, 3) AS sch_STD,
         ROUND(p.od - 2 * p.wt_40, 3) AS sch_40,
         ROUND(p.od - 2 * p.wt_60, 3) AS sch_60,
         ROUND(p.od - 2 * p.wt_XH, 3) AS sch_XH,
         ROUND(p.od - 2 * p.wt_80, 3) AS sch_80,
         ROUND(p.od - 2 * p.wt_100, 3) AS sch_100,
         ROUND(p.od - 2 * p.wt_120, 3) AS sch_120,
         ROUND(p.od - 2 * p.wt_140, 3) AS sch_140,
         ROUND(p.od - 2 * p.wt_160, 3) AS sch_160,
         ROUND(p.od - 2 * p.wt_XXH, 3) AS sch_XXH
  FROM PipeSizes p
  ORDER BY p.pipesize;
END$$

CREATE PROCEDURE p_getGroups(
  IN userId CHAR(15))
BEGIN
  SELECT g.groupid AS GroupId, g.groupname AS GroupName, g.category AS Category, g.user_id AS UserId,
         g.createdwhen AS CreatedWhen, g.updatedwhen AS UpdatedWhen
  FROM AssemblyGroups g WHERE g.user_id = userId
  ORDER BY g.groupname;
END$$

-- new group when groupId is 0
CREATE PROCEDURE p_updateGroup(
  INOUT groupId INT,
  IN groupName VARCHAR(300),
  IN category VARCHAR(100),
  IN userId CHAR(15),
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(groupId, 0) <= 0 THEN
    INSERT INTO AssemblyGroups (user_id, createdby, createdwhen) VALUES (userId, actionBy, UTC_TIMESTAMP());
    SET groupId = LAST_INSERT_ID();
  END IF;
  UPDATE AssemblyGroups g SET g.groupname = groupName, g.category = category, g.user_id = COALESCE(userId, g.user_id),
                              g.updatedby = actionBy, g.updatedwhen = UTC_TIMESTAMP()
  WHERE g.groupid = groupId;
END$$

CREATE PROCEDURE p_deleteGroups(
  IN groupIds TEXT,
  IN delimiter VARCHAR(5),
  IN userId CHAR(15))
BEGIN
  UPDATE Assembly a SET a.GroupId = NULL WHERE FIND_IN_SET(a.GroupId, REPLACE(groupIds, delimiter, ',')) > 0;
  DELETE FROM AssemblyGroups WHERE FIND_IN_SET(AssemblyGroups.groupid, REPLACE(groupIds, delimiter, ',')) > 0;
END$$

-- Assembly
CREATE PROCEDURE p_getAssemblyList(
  IN userId CHAR(15),
  IN searchFilter VARCHAR(255))
BEGIN
  SELECT a.* FROM v_Assembly a
  WHERE a.User_Id = userId AND (COALESCE(searchFilter, '') = '' OR a.AssemblyName LIKE CONCAT('%', searchFilter, '%'))
  ORDER BY a.AssemblyName, a.AssemblyId;
END$$

-- Assembly[, AssemblyItem]; revision 0 = current
CREATE PROCEDURE p_getAssembly(
  IN assemblyId INT,
  IN revision INT,
  IN withItems INT)
BEGIN
  SELECT a.* FROM v_Assembly a WHERE a.AssemblyId = assemblyId;
  IF COALESCE(withItems, 0) <> 0 THEN
    SELECT i.* FROM v_AssemblyItem i
    WHERE i.AssemblyId = assemblyId AND (COALESCE(revision, 0) <= 0 OR i.Revision <= revision)
    ORDER BY i.AssemblyItemId;
  END IF;
END$$

-- new assembly when assemblyId is 0; revUp adds one to CurrentRevision
CREATE PROCEDURE p_updateAssembly(
  INOUT assemblyId INT,
  IN assemblyName VARCHAR(300),
  IN source VARCHAR(100),
  IN userId CHAR(15),
  IN assemblyTypeCode VARCHAR(20),
  IN unitStandard VARCHAR(20),
  IN revUp TINYINT,
  IN assemblyContent LONGTEXT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(assemblyId, 0) <= 0 THEN
    INSERT INTO Assembly (User_Id, CurrentRevision, createdby, createdwhen) VALUES (userId, 0, actionBy, UTC_TIMESTAMP());
    SET assemblyId = LAST_INSERT_ID();
  END IF;
  UPDATE Assembly a
  SET a.Name = assemblyName, a.Source = source, a.User_Id = COALESCE(userId, a.User_Id),
      a.AssemblyTypeCode = assemblyTypeCode, a.UnitStandard = unitStandard,
      a.CurrentRevision = a.CurrentRevision + IF(COALESCE(revUp, 0) <> 0, 1, 0),
      a.AssemblyContent = assemblyContent, a.updatedby = actionBy, a.updatedwhen = UTC_TIMESTAMP()
  WHERE a.AssemblyId = assemblyId;
END$$

CREATE PROCEDURE p_updateAssemblyContent(
  IN assemblyId INT,
  IN assemblyContent LONGTEXT,
  IN actionBy VARCHAR(150))
BEGIN
  UPDATE Assembly a SET a.AssemblyContent = assemblyContent, a.updatedby = actionBy, a.updatedwhen = UTC_TIMESTAMP()
  WHERE a.AssemblyId = assemblyId;
END$$

-- new item when assemblyItemId is 0; revUp adds one to its Revision
CREATE PROCEDURE p_updateAssemblyItem(
  INOUT assemblyItemId INT,
  IN assemblyId INT,
  IN itemContent LONGTEXT,
  IN revUp TINYINT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(assemblyItemId, 0) <= 0 THEN
    INSERT INTO AssemblyItems (AssemblyId, Revision, createdby, createdwhen) VALUES (assemblyId, 1, actionBy, UTC_TIMESTAMP());
    SET assemblyItemId = LAST_INSERT_ID();
  ELSEIF COALESCE(revUp, 0) <> 0 THEN
    UPDATE AssemblyItems i SET i.Revision = i.Revision + 1 WHERE i.AssemblyItemId = assemblyItemId;
  END IF;
  UPDATE AssemblyItems i SET i.AssemblyId = COALESCE(NULLIF(assemblyId, 0), i.AssemblyId), i.AssemblyItemContent = itemContent,
                             i.updatedby = actionBy, i.updatedwhen = UTC_TIMESTAMP()
  WHERE i.AssemblyItemId = assemblyItemId;
END$$

CREATE PROCEDURE p_getAssembliesForSwiftyDraw(
  IN ownerUserId CHAR(15),
  IN filterString VARCHAR(255),
  IN sortExpression VARCHAR(255))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS t_sorted;
  CREATE TEMPORARY TABLE t_sorted AS SELECT a.AssemblyId AS x_key FROM v_Assembly a
  WHERE a.User_Id = ownerUserId AND (COALESCE(filterString, '') = '' OR a.AssemblyName LIKE CONCAT('%', filterString, '%'));
  CALL x_selectSorted('v_Assembly', 'AssemblyId', sortExpression, 'Assembly_UpdatedWhen DESC, AssemblyId DESC', 0, 0);
END$$

-- Assembly, AssemblyDrawing, then Thermowell (WELL), Thermowell + Sensor (WELL_SENSOR) or Sensor (SENSOR)
CREATE PROCEDURE p_getAssemblyForSwiftyDraw(
  IN assemblyId INT)
BEGIN
  DECLARE l_type VARCHAR(20);
  SET l_type = (SELECT a.AssemblyTypeCode FROM Assembly a WHERE a.AssemblyId = assemblyId);
  SELECT a.* FROM v_Assembly a WHERE a.AssemblyId = assemblyId;
  SELECT d.*, f.filename, f.fileextension, f.filetypecode, f.filesize, f.filepath
  FROM AssemblyDrawings d LEFT JOIN Files f ON f.fileid = d.fileid
  WHERE d.assemblyid = assemblyId
  ORDER BY d.assemblydrawingid DESC;
  IF l_type IN ('WELL', 'WELL_SENSOR') THEN
    SELECT t.* FROM Thermowells t WHERE t.assemblyid = assemblyId ORDER BY t.thermowellid;
  END IF;
  IF l_type IN ('SENSOR', 'WELL_SENSOR') THEN
    SELECT s.* FROM Sensors s WHERE s.assemblyid = assemblyId ORDER BY s.sensorid;
  END IF;
END$$

-- new assembly when assemblyId is 0
CREATE PROCEDURE p_updateAssemblyForSwiftyDraw(
  INOUT assemblyId INT,
  IN ownerUserId CHAR(15),
  IN assemblyTypeCode VARCHAR(20),
  IN companyName VARCHAR(300),
  IN assemblyName VARCHAR(300),
  IN groupId INT,
  IN unitStandard VARCHAR(20),
  IN catalogVersion VARCHAR(50),
  IN revUp TINYINT,
  IN tagging VARCHAR(50),
  IN taggingOther VARCHAR(300),
  IN tagNumbers TEXT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(assemblyId, 0) <= 0 THEN
    INSERT INTO Assembly (User_Id, CurrentRevision, createdby, createdwhen) VALUES (ownerUserId, 0, actionBy, UTC_TIMESTAMP());
    SET assemblyId = LAST_INSERT_ID();
  END IF;
  UPDATE Assembly a
  SET a.User_Id = COALESCE(ownerUserId, a.User_Id), a.AssemblyTypeCode = assemblyTypeCode, a.CompanyName = companyName,
      a.Name = assemblyName, a.GroupId = NULLIF(groupId, 0), a.UnitStandard = unitStandard,
      a.CatalogVersion = catalogVersion, a.CurrentRevision = a.CurrentRevision + IF(COALESCE(revUp, 0) <> 0, 1, 0),
      a.Tagging = tagging, a.TaggingOther = taggingOther, a.TagNumbers = tagNumbers,
      a.updatedby = actionBy, a.updatedwhen = UTC_TIMESTAMP()
  WHERE a.AssemblyId = assemblyId;
END$$

-- the assemblies with their items, drawings, thermowells and sensors
CREATE PROCEDURE p_deleteAssemblies(
  IN assemblyIds TEXT,
  IN delimiter VARCHAR(5),
  IN userId CHAR(15))
BEGIN
  DELETE FROM AssemblyItems WHERE FIND_IN_SET(AssemblyItems.AssemblyId, REPLACE(assemblyIds, delimiter, ',')) > 0;
  DELETE FROM AssemblyDrawings WHERE FIND_IN_SET(AssemblyDrawings.assemblyid, REPLACE(assemblyIds, delimiter, ',')) > 0;
  DELETE FROM Thermowells WHERE FIND_IN_SET(Thermowells.assemblyid, REPLACE(assemblyIds, delimiter, ',')) > 0;
  DELETE FROM Sensors WHERE FIND_IN_SET(Sensors.assemblyid, REPLACE(assemblyIds, delimiter, ',')) > 0;
  DELETE FROM Assembly WHERE FIND_IN_SET(Assembly.AssemblyId, REPLACE(assemblyIds, delimiter, ',')) > 0;
END$$

-- records the export; status 'Exported'
CREATE PROCEDURE p_exportAssembly(
  OUT exportId INT,
  IN assemblyId INT,
  IN exportFileName VARCHAR(300),
  IN exportData LONGTEXT,
  OUT exportStatusCode VARCHAR(25))
BEGIN
  SET exportStatusCode = 'Exported';
  INSERT INTO AssemblyExports (assemblyid, exportfilename, exportdata, exportstatuscode, createdwhen)
  VALUES (assemblyId, exportFileName, exportData, exportStatusCode, UTC_TIMESTAMP());
  SET exportId = LAST_INSERT_ID();
END$$

-- new thermowell when thermowellId is 0
CREATE PROCEDURE p_updateThermowell(
  INOUT thermowellId INT,
  IN assemblyId INT,
  IN unitStandard VARCHAR(20),
  IN processConnectionType VARCHAR(50),
  IN internalConnectionType VARCHAR(50),
  IN shankStyleType VARCHAR(50),
  IN thermowellMaterial VARCHAR(150),
  IN processConnectionSize DOUBLE,
  IN boreSize DOUBLE,
  IN insertionDepth DOUBLE,
  IN lagExtension DOUBLE,
  IN rootDiameter DOUBLE,
  IN rootFillet DOUBLE,
  IN tipDiameter DOUBLE,
  IN tipThickness DOUBLE,
  IN stepLength DOUBLE,
  IN plugAndChain TINYINT,
  IN threadType VARCHAR(50),
  IN threadLength DOUBLE,
  IN includeThreadFitting TINYINT,
  IN threadFittingDiameter DOUBLE,
  IN threadFittingLength DOUBLE,
  IN threadFittingMaterial VARCHAR(150),
  IN sanitaryPolish VARCHAR(50),
  IN sanitaryShankResponse VARCHAR(50),
  IN sanitaryCapStyle VARCHAR(50),
  IN sanitaryCapSize VARCHAR(50),
  IN flangeSize VARCHAR(50),
  IN flangeFacing VARCHAR(50),
  IN flangeMaterial VARCHAR(150),
  IN flangeRating VARCHAR(20),
  IN flange_LDPExam TINYINT,
  IN flange_FullPenetrationWeld TINYINT,
  IN landavelPartNumber VARCHAR(100),
  IN landavelPartNumber_Internal VARCHAR(100),
  IN thermowellNote TEXT,
  IN matchingSensorId INT,
  IN revUp TINYINT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(thermowellId, 0) <= 0 THEN
    INSERT INTO Thermowells (assemblyid, createdby, createdwhen) VALUES (assemblyId, actionBy, UTC_TIMESTAMP());
    SET thermowellId = LAST_INSERT_ID();
  ELSEIF COALESCE(revUp, 0) <> 0 THEN
    UPDATE Thermowells t SET t.revision = t.revision + 1 WHERE t.thermowellid = thermowellId;
  END IF;
  UPDATE Thermowells t
  SET t.assemblyid = COALESCE(NULLIF(assemblyId, 0), t.assemblyid),
      t.unitstandard = unitStandard,
      t.processconnectiontype = processConnectionType,
      t.internalconnectiontype = internalConnectionType,
      t.shankstyletype = shankStyleType,
      t.thermowellmaterial = thermowellMaterial,
      t.processconnectionsize = processConnectionSize,
      t.boresize = boreSize,
      t.insertiondepth = insertionDepth,
      t.lagextension = lagExtension,
      t.rootdiameter = rootDiameter,
      t.rootfillet = rootFillet,
      t.tipdiameter = tipDiameter,
      t.tipthickness = tipThickness,
      t.steplength = stepLength,
      t.plugandchain = plugAndChain,
      t.threadtype = threadType,
      t.threadlength = threadLength,
      t.includethreadfitting = includeThreadFitting,
      t.threadfittingdiameter = threadFittingDiameter,
      t.threadfittinglength = threadFittingLength,
      t.threadfittingmaterial = threadFittingMaterial,
      t.sanitarypolish = sanitaryPolish,
      t.sanitaryshankresponse = sanitaryShankResponse,
      t.sanitarycapstyle = sanitaryCapStyle,
      t.sanitarycapsize = sanitaryCapSize,
      t.flangesize = flangeSize,
      t.flangefacing = flangeFacing,
      t.flangematerial = flangeMaterial,
      t.flangerating = flangeRating,
      t.flange_ldpexam = flange_LDPExam,
      t.flange_fullpenetrationweld = flange_FullPenetrationWeld,
      t.landavelpartnumber = landavelPartNumber,
      t.landavelpartnumber_internal = landavelPartNumber_Internal,
      t.thermowellnote = thermowellNote,
      t.matchingsensorid = matchingSensorId,
      t.updatedby = actionBy, t.updatedwhen = UTC_TIMESTAMP()
  WHERE t.thermowellid = thermowellId;
END$$

-- new sensor when sensorId is 0
CREATE PROCEDURE p_updateSensor(
  INOUT sensorId INT,
  IN assemblyId INT,
  IN unitStandard VARCHAR(20),
  IN sensorLength DOUBLE,
  IN sheathDiameter DOUBLE,
  IN coldEndTermination VARCHAR(50),
  IN breakawayChain TINYINT,
  IN exUnion TINYINT,
  IN transmitterPartNumber VARCHAR(50),
  IN sheathMaterial VARCHAR(150),
  IN sheathMaterialOther VARCHAR(150),
  IN sensorType VARCHAR(50),
  IN attachingDevice VARCHAR(50),
  IN elementType VARCHAR(50),
  IN customAssemblyDesign VARCHAR(50),
  IN customAssemblyLength DOUBLE,
  IN customAssemblyMaterial VARCHAR(150),
  IN customAssemblyPressureRating VARCHAR(50),
  IN customAssemblySpringAttachingDevice VARCHAR(50),
  IN customAssemblyCompressionFitting VARCHAR(50),
  IN tcType VARCHAR(20),
  IN tcLimitsOfError VARCHAR(50),
  IN tcMeasuringJunction VARCHAR(50),
  IN rtdTolerance VARCHAR(50),
  IN rtdElementConstruction VARCHAR(50),
  IN rtdWireConfiguration VARCHAR(50),
  IN maxTempAtTipC DOUBLE,
  IN landavelPartNumber VARCHAR(100),
  IN landavelPartNumber_Internal VARCHAR(100),
  IN landavelPartNumber_Spare VARCHAR(100),
  IN sensorNote TEXT,
  IN revUp TINYINT,
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(sensorId, 0) <= 0 THEN
    INSERT INTO Sensors (assemblyid, createdby, createdwhen) VALUES (assemblyId, actionBy, UTC_TIMESTAMP());
    SET sensorId = LAST_INSERT_ID();
  ELSEIF COALESCE(revUp, 0) <> 0 THEN
    UPDATE Sensors s SET s.revision = s.revision + 1 WHERE s.sensorid = sensorId;
  END IF;
  UPDATE Sensors s
  SET s.assemblyid = COALESCE(NULLIF(assemblyId, 0), s.assemblyid),
      s.unitstandard = unitStandard,
      s.sensorlength = sensorLength,
      s.sheathdiameter = sheathDiameter,
      s.coldendtermination = coldEndTermination,
      s.breakawaychain = breakawayChain,
      s.exunion = exUnion,
      s.transmitterpartnumber = transmitterPartNumber,
      s.sheathmaterial = sheathMaterial,
      s.sheathmaterialother = sheathMaterialOther,
      s.sensortype = sensorType,
      s.attachingdevice = attachingDevice,
      s.elementtype = elementType,
      s.customassemblydesign = customAssemblyDesign,
      s.customassemblylength = customAssemblyLength,
      s.customassemblymaterial = customAssemblyMaterial,
      s.customassemblypressurerating = customAssemblyPressureRating,
      s.customassemblyspringattachingdevice = customAssemblySpringAttachingDevice,
      s.customassemblycompressionfitting = customAssemblyCompressionFitting,
      s.tctype = tcType,
      s.tclimitsoferror = tcLimitsOfError,
      s.tcmeasuringjunction = tcMeasuringJunction,
      s.rtdtolerance = rtdTolerance,
      s.rtdelementconstruction = rtdElementConstruction,
      s.rtdwireconfiguration = rtdWireConfiguration,
      s.maxtempattipc = maxTempAtTipC,
      s.landavelpartnumber = landavelPartNumber,
      s.landavelpartnumber_internal = landavelPartNumber_Internal,
      s.landavelpartnumber_spare = landavelPartNumber_Spare,
      s.sensornote = sensorNote,
      s.updatedby = actionBy, s.updatedwhen = UTC_TIMESTAMP()
  WHERE s.sensorid = sensorId;
END$$

-- the drawing and its file; new rows when the ids are 0
CREATE PROCEDURE p_updateAssemblyDrawing(
  INOUT assemblyDrawingId INT,
  IN assemblyId INT,
  IN companyName VARCHAR(300),
  IN referenceData VARCHAR(300),
  IN projectName VARCHAR(300),
  IN showStandardPartNumber TINYINT,
  IN drawingDate DATE,
  IN initials VARCHAR(20),
  INOUT fileId INT,
  IN fileName VARCHAR(300),
  IN fileExtension VARCHAR(20),
  IN fileTypeCode VARCHAR(20),
  IN fileSize INT,
  IN filePath VARCHAR(500),
  IN actionBy VARCHAR(150))
BEGIN
  IF COALESCE(fileId, 0) <= 0 THEN
    INSERT INTO Files (createdby, createdwhen) VALUES (actionBy, UTC_TIMESTAMP());
    SET fileId = LAST_INSERT_ID();
  END IF;
  UPDATE Files f SET f.filename = fileName, f.fileextension = fileExtension, f.filetypecode = fileTypeCode,
                     f.filesize = fileSize, f.filepath = filePath, f.updatedby = actionBy, f.updatedwhen = UTC_TIMESTAMP()
  WHERE f.fileid = fileId;
  IF COALESCE(assemblyDrawingId, 0) <= 0 THEN
    INSERT INTO AssemblyDrawings (assemblyid, createdby, createdwhen) VALUES (assemblyId, actionBy, UTC_TIMESTAMP());
    SET assemblyDrawingId = LAST_INSERT_ID();
  END IF;
  UPDATE AssemblyDrawings d
  SET d.assemblyid = assemblyId, d.companyname = companyName, d.referencedata = referenceData, d.projectname = projectName,
      d.showstandardpartnumber = showStandardPartNumber, d.drawingdate = drawingDate, d.initials = initials,
      d.fileid = fileId, d.updatedby = actionBy, d.updatedwhen = UTC_TIMESTAMP()
  WHERE d.assemblydrawingid = assemblyDrawingId;
END$$

CREATE PROCEDURE p_logError(
  IN userName VARCHAR(150),
  IN domain VARCHAR(150),
  IN application VARCHAR(150),
  IN location VARCHAR(300),
  IN code VARCHAR(50),
  IN message TEXT,
  IN stackTrace LONGTEXT,
  IN data LONGTEXT,
  INOUT errorId INT)
BEGIN
  INSERT INTO ErrorLog (username, domain, application, location, errorcode, message, stacktrace, errordata, loggedwhen)
  VALUES (userName, domain, application, location, code, message, stackTrace, data, UTC_TIMESTAMP());
  SET errorId = LAST_INSERT_ID();
END$$

-- scalar: the stored value
CREATE PROCEDURE p_getTempItemValue(
  IN tempItemGuid CHAR(36))
BEGIN
  SELECT t.tempitemvalue FROM TempItems t WHERE t.tempitemguid = tempItemGuid;
END$$

-- new GUID when the given one is NULL or empty
CREATE PROCEDURE p_updateTempItemValue(
  INOUT tempItemGuid CHAR(36),
  IN tempItemValue LONGTEXT,
  IN scope VARCHAR(100),
  IN user VARCHAR(150))
BEGIN
  IF COALESCE(tempItemGuid, '') IN ('', '00000000-0000-0000-0000-000000000000') THEN
    SET tempItemGuid = UUID();
  END IF;
  IF NOT EXISTS (SELECT 1 FROM TempItems t WHERE t.tempitemguid = tempItemGuid) THEN
    INSERT INTO TempItems (tempitemguid, createdwhen) VALUES (tempItemGuid, UTC_TIMESTAMP());
  END IF;
  UPDATE TempItems t SET t.tempitemvalue = tempItemValue, t.tempscope = scope, t.tempuser = user, t.updatedwhen = UTC_TIMESTAMP()
  WHERE t.tempitemguid = tempItemGuid;
END$$

CREATE PROCEDURE p_deleteTempItemValue(
  IN tempItemGuid CHAR(36))
BEGIN
  DELETE FROM TempItems WHERE TempItems.tempitemguid = tempItemGuid;
END$$

-- CachedObject
CREATE PROCEDURE p_getGRMSCache(
  IN objectName VARCHAR(200))
BEGIN
  SELECT g.objectvalue AS `Object` FROM GRMSCache g
  WHERE g.objectname = objectName AND (g.expireswhen IS NULL OR g.expireswhen > UTC_TIMESTAMP());
END$$

-- kept deleteAfterDays days (forever when 0)
CREATE PROCEDURE p_updateGRMSCache(
  IN objectName VARCHAR(200),
  IN object LONGTEXT,
  IN deleteAfterDays INT,
  IN actionBy VARCHAR(150),
  OUT hasError TINYINT)
BEGIN
  DECLARE EXIT HANDLER FOR SQLEXCEPTION SET hasError = 1;
  IF NOT EXISTS (SELECT 1 FROM GRMSCache g WHERE g.objectname = objectName) THEN
    INSERT INTO GRMSCache (objectname) VALUES (objectName);
  END IF;
  UPDATE GRMSCache g
  SET g.objectvalue = object, g.deleteafterdays = deleteAfterDays,
      g.expireswhen = IF(COALESCE(deleteAfterDays, 0) > 0, UTC_TIMESTAMP() + INTERVAL deleteAfterDays DAY, NULL),
      g.updatedby = actionBy, g.updatedwhen = UTC_TIMESTAMP()
  WHERE g.objectname = objectName;
  SET hasError = 0;
END$$

DELIMITER ;

SET FOREIGN_KEY_CHECKS = 1;
