-- Schema of the sales database BKSQL (PostgreSQL): the tables and columns the program's SQL reads.
-- Text columns default to '' and amounts to 0, as the SQL compares them so.

CREATE TABLE xxParam (
    ParamName  varchar(40) PRIMARY KEY,
    ParamValue varchar(200) NOT NULL DEFAULT ''
);

CREATE TABLE xxCode (
    CodeType varchar(20) NOT NULL,
    Code     varchar(20) NOT NULL,
    Dscp     varchar(100) NOT NULL DEFAULT '',
    ProgCode varchar(20) NOT NULL DEFAULT '',
    DscpE    varchar(100) NOT NULL DEFAULT '',
    Remark   varchar(100) NOT NULL DEFAULT '',
    PRIMARY KEY (CodeType, Code)
);

CREATE TABLE xxAPLog (
    RNo      serial PRIMARY KEY,
    ProgID   varchar(40) NOT NULL DEFAULT '',
    ActionID varchar(100) NOT NULL DEFAULT '',
    LogMsg   text NOT NULL DEFAULT '',
    FileDate timestamp NOT NULL DEFAULT now(),
    UserID   varchar(20) NOT NULL DEFAULT ''
);

CREATE TABLE MenuType (
    TypeNo    integer PRIMARY KEY,
    TypeName  varchar(50) NOT NULL DEFAULT '',
    Price1Cap varchar(20) NOT NULL DEFAULT '',
    Price2Cap varchar(20) NOT NULL DEFAULT '',
    Price3Cap varchar(20) NOT NULL DEFAULT '',
    Remark    varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE MenuItem (
    TypeNo    integer NOT NULL,
    ItemNo    integer NOT NULL,
    ItemName  varchar(60) NOT NULL DEFAULT '',
    ItemType  varchar(10) NOT NULL DEFAULT '',
    Price1    numeric NOT NULL DEFAULT 0,
    Price2    numeric NOT NULL DEFAULT 0,
    Price3    numeric NOT NULL DEFAULT 0,
    KPType    varchar(10) NOT NULL DEFAULT '',
    CtrlFlag  varchar(20) NOT NULL DEFAULT '',
    ItemCode  varchar(20) NOT NULL DEFAULT '',
    ImgFile   varchar(100) NOT NULL DEFAULT '',
    Remark    varchar(100) NOT NULL DEFAULT '',
    AvailTime varchar(40) NOT NULL DEFAULT '',
    OpenCode  varchar(10) NOT NULL DEFAULT '',
    PRIMARY KEY (TypeNo, ItemNo)
);

CREATE TABLE MenuNote (
    TypeNo   integer NOT NULL,
    ListNo   integer NOT NULL,
    ItemNote varchar(60) NOT NULL DEFAULT '',
    Remark   varchar(100) NOT NULL DEFAULT '',
    PRIMARY KEY (TypeNo, ListNo)
);

CREATE TABLE TblInfo (
    AreaNo  varchar(10) NOT NULL DEFAULT '',
    TblNo   varchar(10) NOT NULL,
    TblName varchar(40) NOT NULL DEFAULT '',
    TblType varchar(10) DEFAULT '',
    TblSeat integer NOT NULL DEFAULT 0,
    Remark  varchar(100) NOT NULL DEFAULT '',
    PRIMARY KEY (AreaNo, TblNo)
);

CREATE TABLE ItemExt (
    ItemCode    varchar(30) PRIMARY KEY,
    ItemDscp    varchar(200) NOT NULL DEFAULT '',
    NoMPO       integer NOT NULL DEFAULT 0,
    ItemNameENG varchar(100) NOT NULL DEFAULT '',
    ItemNameJP  varchar(100) NOT NULL DEFAULT '',
    ItemDscpENG varchar(200) NOT NULL DEFAULT '',
    ItemDscpJP  varchar(200) NOT NULL DEFAULT ''
);

CREATE TABLE OrderH (
    RNo        serial PRIMARY KEY,
    OPDate     date,
    CheckNo    varchar(20) NOT NULL DEFAULT '',
    OrderNo    varchar(20) NOT NULL DEFAULT '',
    OrderPID   varchar(20) NOT NULL DEFAULT '',
    OrderTime  varchar(20) NOT NULL DEFAULT '',
    BillTime   varchar(20) NOT NULL DEFAULT '',
    POSID      varchar(10) NOT NULL DEFAULT '',
    ShiftID    varchar(10) NOT NULL DEFAULT '',
    UserID     varchar(20) NOT NULL DEFAULT '',
    AreaNo     integer NOT NULL DEFAULT 0,
    TblNo      integer NOT NULL DEFAULT 0,
    TblName    varchar(40) NOT NULL DEFAULT '',
    TblType    varchar(10) NOT NULL DEFAULT '',
    OrderAmt   numeric NOT NULL DEFAULT 0,
    CustTotal  integer NOT NULL DEFAULT 0,
    DelMark    varchar(2) NOT NULL DEFAULT '',
    Remark     varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE OrderI (
    RNo        serial PRIMARY KEY,
    OPDate     date,
    OrderDate  date,
    FileDate   timestamp,
    ListNo     integer NOT NULL DEFAULT 0,
    OrderNo    varchar(20) NOT NULL DEFAULT '',
    OrderPID   varchar(20) NOT NULL DEFAULT '',
    OrderTime  varchar(20) NOT NULL DEFAULT '',
    CheckNo    varchar(20) NOT NULL DEFAULT '',
    TblName    varchar(40) NOT NULL DEFAULT '',
    POSID      varchar(10) NOT NULL DEFAULT '',
    ShiftID    varchar(10) NOT NULL DEFAULT '',
    UserID     varchar(20) NOT NULL DEFAULT '',
    TypeNo     integer NOT NULL DEFAULT 0,
    ItemNo     integer NOT NULL DEFAULT 0,
    ItemCode   varchar(20) NOT NULL DEFAULT '',
    ItemName   varchar(60) NOT NULL DEFAULT '',
    ItemType   varchar(10),
    KPType     varchar(10) NOT NULL DEFAULT '',
    Price      numeric NOT NULL DEFAULT 0,
    PriceType  varchar(10) NOT NULL DEFAULT '',
    PriceCap   varchar(20) NOT NULL DEFAULT '',
    Qty        numeric NOT NULL DEFAULT 0,
    Amt        numeric NOT NULL DEFAULT 0,
    RefCheckNo varchar(20) DEFAULT '',
    RefKPType  varchar(10) DEFAULT '',
    CardType   varchar(10) NOT NULL DEFAULT '',
    DelMark    varchar(2) NOT NULL DEFAULT '',
    Remark     varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE OCheck (
    RNo        serial PRIMARY KEY,
    OPDate     date,
    CheckNo    varchar(20) NOT NULL DEFAULT '',
    CheckDate  date,
    BillTime   varchar(20) NOT NULL DEFAULT '',
    POSID      varchar(10) NOT NULL DEFAULT '',
    ShiftID    varchar(10) NOT NULL DEFAULT '',
    ShiftName  varchar(20) NOT NULL DEFAULT '',
    UserID     varchar(20) NOT NULL DEFAULT '',
    AreaNo     varchar(10) NOT NULL DEFAULT '',
    TblNo      varchar(10) NOT NULL DEFAULT '',
    TblName    varchar(40) NOT NULL DEFAULT '',
    TblType    varchar(10) NOT NULL DEFAULT '',
    CustNo     varchar(20) NOT NULL DEFAULT '',
    VIPNo      varchar(20) NOT NULL DEFAULT '',
    CustTotal  integer NOT NULL DEFAULT 0,
    OrderAmt   numeric NOT NULL DEFAULT 0,
    Service    numeric NOT NULL DEFAULT 0,
    Discount   numeric NOT NULL DEFAULT 0,
    Tax        numeric NOT NULL DEFAULT 0,
    CheckAmt   numeric NOT NULL DEFAULT 0,
    CashAmt    numeric NOT NULL DEFAULT 0,
    DeductAmt  numeric NOT NULL DEFAULT 0,
    PrePayAmt  numeric NOT NULL DEFAULT 0,
    RoomAmt    numeric NOT NULL DEFAULT 0,
    MiscAmt    numeric NOT NULL DEFAULT 0,
    PayAmt1    numeric NOT NULL DEFAULT 0,
    PayAmt2    numeric NOT NULL DEFAULT 0,
    PayAmt3    numeric NOT NULL DEFAULT 0,
    PayAmt4    numeric NOT NULL DEFAULT 0,
    PayType    varchar(10) NOT NULL DEFAULT '',
    CardType   varchar(10) NOT NULL DEFAULT '',
    CardNo     varchar(30) NOT NULL DEFAULT '',
    DelMark    varchar(2) NOT NULL DEFAULT '',
    Remark     varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE M_Check (
    RNo      serial PRIMARY KEY,
    OPDate   date,
    OrderAmt numeric NOT NULL DEFAULT 0
);

CREATE TABLE Invoice (
    RNo        serial PRIMARY KEY,
    OPDate     date,
    InvDate    date,
    InvNo      varchar(20) NOT NULL DEFAULT '',
    InvAmt     numeric NOT NULL DEFAULT 0,
    Tax        numeric NOT NULL DEFAULT 0,
    CheckNo    varchar(20) NOT NULL DEFAULT '',
    POSID      varchar(10) NOT NULL DEFAULT '',
    BNo        varchar(20),
    CardType   varchar(10) NOT NULL DEFAULT '',
    DelMark    varchar(2) NOT NULL DEFAULT '',
    Remark     varchar(100) NOT NULL DEFAULT '',
    UpdDate    timestamp
);

CREATE TABLE ProdRpt (
    RNo       serial PRIMARY KEY,
    ProdDate  date,
    ItemName  varchar(60) NOT NULL DEFAULT '',
    Price     numeric NOT NULL DEFAULT 0,
    Qty       numeric NOT NULL DEFAULT 0,
    BBQty     numeric NOT NULL DEFAULT 0,
    InQty     numeric NOT NULL DEFAULT 0,
    OutQty    numeric NOT NULL DEFAULT 0,
    ODQty     numeric NOT NULL DEFAULT 0,
    GQty      numeric NOT NULL DEFAULT 0,
    TQty      numeric NOT NULL DEFAULT 0,
    PCQty     numeric NOT NULL DEFAULT 0,
    AdjustQty numeric NOT NULL DEFAULT 0,
    SaleQty   numeric NOT NULL DEFAULT 0
);

CREATE TABLE VCardLog (
    RNo        serial PRIMARY KEY,
    TxnDate    date,
    CardNo     varchar(30) NOT NULL DEFAULT '',
    TxnType    varchar(10) NOT NULL DEFAULT '',
    TxnAmt     numeric NOT NULL DEFAULT 0,
    TxnPoint   numeric NOT NULL DEFAULT 0,
    TxnDept    varchar(20) NOT NULL DEFAULT '',
    RefCheckNo varchar(20) NOT NULL DEFAULT ''
);

CREATE TABLE PO_H (
    RNo      serial PRIMARY KEY,
    OrderNo  varchar(20) NOT NULL DEFAULT '',
    OrderDate date,
    ShipDate date,
    PayType  varchar(10) NOT NULL DEFAULT '',
    Status   varchar(10) NOT NULL DEFAULT '',
    Amt      numeric NOT NULL DEFAULT 0,
    PayedAmt numeric NOT NULL DEFAULT 0,
    MiscAmt  numeric NOT NULL DEFAULT 0
);

CREATE TABLE RptTimeSet (
    ListNo      integer NOT NULL DEFAULT 0,
    RptTimeName varchar(20) NOT NULL DEFAULT '',
    TimeB       varchar(10) NOT NULL DEFAULT '',
    TimeE       varchar(10) NOT NULL DEFAULT '',
    Remark      varchar(100) NOT NULL DEFAULT ''
);

CREATE TABLE Shift (
    ShiftID   varchar(10) PRIMARY KEY,
    ShiftName varchar(20) NOT NULL DEFAULT ''
);

CREATE TABLE Cust (
    CustNo   varchar(20) PRIMARY KEY,
    CustName varchar(60) NOT NULL DEFAULT '',
    VIPNo    varchar(20) NOT NULL DEFAULT ''
);

-- The head-office host this machine's stand-in serves (stubs/AR01Host), never the code's own address.
INSERT INTO xxParam (ParamName, ParamValue) VALUES ('AR01HostIP', '127.0.0.1'), ('AR01Port', '3600');
