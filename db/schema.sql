-- Every table and column that the Sales Quotation module's SQL names, the company and projects
-- tables it reads at start, and a few sample rows. Loading it again keeps what is there.
CREATE TABLE IF NOT EXISTS company (
  compcode INT PRIMARY KEY, compname VARCHAR(100), compaddr VARCHAR(200), comptelno VARCHAR(50),
  compemailid VARCHAR(100), compgstno VARCHAR(30), compntnno VARCHAR(30));
CREATE TABLE IF NOT EXISTS projects (projcode INT PRIMARY KEY, projdesc VARCHAR(100));
CREATE TABLE IF NOT EXISTS glaccts (acctcode VARCHAR(15) PRIMARY KEY, acctdesc VARCHAR(100));
CREATE TABLE IF NOT EXISTS oecustomers (
  acctcode VARCHAR(15) PRIMARY KEY, acctdesc VARCHAR(100), address VARCHAR(200), telno VARCHAR(100), emailid VARCHAR(100));
CREATE TABLE IF NOT EXISTS icloca (locacode VARCHAR(10) PRIMARY KEY, locadesc VARCHAR(100), iscancel INT, inactive INT);
CREATE TABLE IF NOT EXISTS icitems (
  itemcode VARCHAR(20) PRIMARY KEY, itemdesc VARCHAR(200), itemprntname VARCHAR(200), itemdetail VARCHAR(1000),
  modelno VARCHAR(50), packsize DECIMAL(18,4), pkngunit VARCHAR(10), iscancel INT, inactive INT);
CREATE TABLE IF NOT EXISTS glmast (
  brancode INT NOT NULL, vochtype VARCHAR(5) NOT NULL, vochno VARCHAR(20) NOT NULL, vochpref VARCHAR(10), vochsuff INT,
  vochdate DATE, corrcode VARCHAR(15), prtyname VARCHAR(100), custname VARCHAR(100), address VARCHAR(200),
  contpers VARCHAR(100), telno VARCHAR(100), emailid VARCHAR(100), itemctrlcode VARCHAR(10), spterms VARCHAR(1000),
  remarks VARCHAR(200), refno VARCHAR(25), refdate DATE, projcode INT, cartcode VARCHAR(15), cartamnt DECIMAL(18,2),
  footer2 VARCHAR(200), footer3 VARCHAR(200), footer4 VARCHAR(200), footer5 VARCHAR(200),
  iscancel INT, cancuser VARCHAR(20), cancdate DATETIME, entruser VARCHAR(20), entrdate DATETIME,
  updtuser VARCHAR(20), updtdate DATETIME,
  PRIMARY KEY (brancode, vochtype, vochno));
CREATE TABLE IF NOT EXISTS ictran (
  brancode INT NOT NULL, vochtype VARCHAR(5) NOT NULL, vochno VARCHAR(20) NOT NULL, tranno INT NOT NULL,
  vochdate DATE, locacode VARCHAR(10), itemcode VARCHAR(20), itemdesc VARCHAR(200), remarks VARCHAR(200),
  qty DECIMAL(18,4), pkngunit VARCHAR(10), rate DECIMAL(18,4), amount DECIMAL(18,2), discpct DECIMAL(18,4),
  discamnt DECIMAL(18,2), staxpct DECIMAL(18,4), staxamnt DECIMAL(18,2), netamnt DECIMAL(18,2),
  commpct DECIMAL(18,4), commamnt DECIMAL(18,2), vochtypeno INT, drcrtype CHAR(1), drcrsign INT,
  drqty DECIMAL(18,4), crqty DECIMAL(18,4), dramount DECIMAL(18,2), cramount DECIMAL(18,2), stcktran INT,
  calccost INT, costqty DECIMAL(18,4), costrate DECIMAL(18,4), costamnt DECIMAL(18,2), iscancel INT,
  PRIMARY KEY (brancode, vochtype, vochno, tranno));
CREATE TABLE IF NOT EXISTS gltran (brancode INT, vochtype VARCHAR(5), vochno VARCHAR(20), iscancel INT);

INSERT IGNORE INTO company VALUES (1, 'Sample Trading Co.', '12 Market Road', '021-555-0100', 'sales@example.com', 'GST-0001', 'NTN-0001');
INSERT IGNORE INTO projects VALUES (1, 'General Supply'), (2, 'Warehouse Fit-out');
INSERT IGNORE INTO glaccts VALUES ('S001', 'Salesman One');
INSERT IGNORE INTO oecustomers VALUES
  ('C001', 'Acme Builders', '1 First Street', '021-555-0101', 'buy@acme.example'),
  ('C002', 'Blue Harbour Ltd', '2 Second Avenue', '021-555-0102', 'orders@blueharbour.example');
INSERT IGNORE INTO icloca VALUES ('01', 'Main Store', 0, 0);
INSERT IGNORE INTO icitems VALUES
  ('I001', 'Steel Bracket', 'Steel Bracket', 'Galvanised', 'SB-10', 10, 'PCS', 0, 0),
  ('I002', 'Copper Cable 2.5mm', 'Copper Cable', '100 m roll', 'CC-25', 1, 'ROLL', 0, 0),
  ('I003', 'Old Valve', 'Old Valve', '', 'OV-1', 1, 'PCS', 0, 1);
