-- Schema of the Purchase Returns screen (MariaDB): every table and column that it reads or writes.
-- Dates and times that the code writes as text (expdate, the *dttm audit stamps) are text columns.

DROP TABLE IF EXISTS adbranch, glperiod, glaccts, glmast, gltran, icloca, icitems, ictran, ictrancns, ictraninw;

CREATE TABLE adbranch (
  brancode INT NOT NULL PRIMARY KEY,
  brandesc VARCHAR(100) NOT NULL DEFAULT ''
);

-- Accounting periods; a date may be posted while its period is not closed.
CREATE TABLE glperiod (
  perdfrom DATE NOT NULL,
  perdto   DATE NOT NULL,
  isclosed INT NOT NULL DEFAULT 0,
  PRIMARY KEY (perdfrom)
);

CREATE TABLE glaccts (
  brancode INT NOT NULL,
  acctcode VARCHAR(20) NOT NULL,
  acctdesc VARCHAR(100),
  address  VARCHAR(200),
  telno    VARCHAR(50),
  PRIMARY KEY (brancode, acctcode)
);

-- Voucher headers.
CREATE TABLE glmast (
  brancode  INT NOT NULL,
  vochtype  VARCHAR(5) NOT NULL,
  vochno    VARCHAR(20) NOT NULL,
  vochdate  DATE,
  vochseqno INT,
  refno     VARCHAR(50),
  squoteno  VARCHAR(50),
  corrcode  VARCHAR(20),
  corrdesc  VARCHAR(100),
  prtyname  VARCHAR(100),
  address   VARCHAR(200),
  telno     VARCHAR(50),
  cartcode  VARCHAR(20),
  cartamnt  DECIMAL(18,2),
  invdisca  DECIMAL(18,2),
  invdiscp  DECIMAL(18,4),
  remarks   VARCHAR(255),
  salesamnt DECIMAL(18,2),
  iscancel  INT,
  cancuser  VARCHAR(20),
  cancdttm  VARCHAR(20),
  entruser  VARCHAR(20),
  entrdttm  VARCHAR(20),
  updtuser  VARCHAR(20),
  updtdttm  VARCHAR(20),
  PRIMARY KEY (brancode, vochtype, vochno)
);

-- Ledger rows of the vouchers.
CREATE TABLE gltran (
  brancode INT NOT NULL,
  vochtype VARCHAR(5) NOT NULL,
  vochno   VARCHAR(20) NOT NULL,
  vochdate DATE,
  tranno   INT NOT NULL,
  acctcode VARCHAR(20),
  drcrtype CHAR(1),
  dramount DECIMAL(18,2),
  cramount DECIMAL(18,2),
  iscancel INT,
  PRIMARY KEY (brancode, vochtype, vochno, tranno)
);

-- Stores.
CREATE TABLE icloca (
  brancode INT NOT NULL,
  locacode INT NOT NULL,
  locadesc VARCHAR(100),
  iscancel INT,
  inactive INT,
  PRIMARY KEY (brancode, locacode)
);

CREATE TABLE icitems (
  itemcode   INT NOT NULL PRIMARY KEY,
  itemdesc   VARCHAR(200),
  pkngunit   VARCHAR(20),
  itemexpiry VARCHAR(10),
  staxpct    DECIMAL(9,4),
  iscancel   INT,
  inactive   INT
);

-- Document lines (one row a line of a voucher). A save writes the new lines beside the old ones,
-- flagged cancelled, before it removes those: the line numbers are not unique.
CREATE TABLE ictran (
  brancode INT NOT NULL,
  vochtype VARCHAR(5) NOT NULL,
  vochno   VARCHAR(20) NOT NULL,
  tranno   INT NOT NULL,
  vochdate DATE,
  locacode INT,
  itemcode INT,
  itemdesc VARCHAR(200),
  pkngunit VARCHAR(20),
  itemexpiry VARCHAR(10),
  itembatchno VARCHAR(50),
  mrprate  DECIMAL(18,4),
  expdate  VARCHAR(10),
  batchid  VARCHAR(60),
  sysbatchid VARCHAR(60),
  qty      DECIMAL(18,4),
  rate     DECIMAL(18,4),
  amount   DECIMAL(18,2),
  discpct  DECIMAL(9,4),
  discamnt DECIMAL(18,2),
  staxpct  DECIMAL(9,4),
  staxamnt DECIMAL(18,2),
  netamnt  DECIMAL(18,2),
  othramnt DECIMAL(18,2),
  itemconsprice DECIMAL(18,2),
  calccost INT,
  costqty  DECIMAL(18,4),
  costrate DECIMAL(18,4),
  costamnt DECIMAL(18,2),
  stcktran INT,
  drcrtype CHAR(1),
  drcrsign INT,
  drqty    DECIMAL(18,4),
  dramount DECIMAL(18,2),
  crqty    DECIMAL(18,4),
  cramount DECIMAL(18,2),
  iscancel INT,
  KEY (brancode, vochtype, vochno, tranno)
);

-- Stock drawn from the inward batches (rows of the returns and other issues).
CREATE TABLE ictrancns (
  brancode INT NOT NULL,
  vochtype VARCHAR(5) NOT NULL,
  vochno   VARCHAR(20) NOT NULL,
  vochdate DATE,
  itemcode INT,
  itembatchno VARCHAR(50),
  mrprate  DECIMAL(18,4),
  expdate  VARCHAR(10),
  batchid  VARCHAR(60),
  sysbatchid VARCHAR(60),
  qty      DECIMAL(18,4),
  costqty  DECIMAL(18,4),
  stcktran INT,
  drcrsign INT,
  drcrtype CHAR(1),
  iscancel INT,
  KEY (brancode, vochtype, vochno),
  KEY (sysbatchid)
);

-- Inward batches, written by the purchase screen.
CREATE TABLE ictraninw (
  brancode INT NOT NULL,
  vochtype VARCHAR(5) NOT NULL,
  vochno   VARCHAR(20) NOT NULL,
  vochdate DATE,
  itemcode INT,
  itembatchno VARCHAR(50),
  mrprate  DECIMAL(18,4),
  expdate  VARCHAR(10),
  batchid  VARCHAR(60),
  sysbatchid VARCHAR(60),
  costqty  DECIMAL(18,4),
  costrate DECIMAL(18,4),
  iscancel INT,
  KEY (sysbatchid)
);
