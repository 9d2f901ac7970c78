-- ALM site schema (PostgreSQL). Loaded by .ci/start.d/10-postgres.sh; safe to run again.

-- Users and the session values the login gives them (Pwd holds md5 of the password).
CREATE TABLE IF NOT EXISTS SYS_tUser (
    UsrId        varchar(20) PRIMARY KEY,
    Pwd          varchar(32) NOT NULL,
    UsrName      varchar(60),
    JobRole      varchar(20) NOT NULL,
    BrId         varchar(10),
    BrName       varchar(60),
    BusnsDt      varchar(20),
    BrCyId       varchar(5),
    BrDefLangId  varchar(5),
    UsrBrwLang   varchar(5),
    CmpName      varchar(60),
    BnkName      varchar(60),
    PrdDesc      varchar(60)
);

-- Menus and screens: MnuType M = a menu page, S = a screen.
CREATE TABLE IF NOT EXISTS SYS_tMenu (
    MnuId        varchar(20) PRIMARY KEY,
    ParentMnuId  varchar(20),
    MenuName     varchar(60),
    MenuPath     varchar(100),
    ScrId        varchar(20),
    ScrAcronym   varchar(10),
    ScrType      varchar(5),
    Link         varchar(100),
    MnuType      varchar(1),
    SeqNo        integer
);

-- The menus a job role may open.
CREATE TABLE IF NOT EXISTS SYS_tRoleMnu (
    JobRole      varchar(20),
    MnuId        varchar(20),
    AccessRights varchar(20),
    PRIMARY KEY (JobRole, MnuId)
);

-- Captions (ResType CAPTION) and messages (MSG) by language.
CREATE TABLE IF NOT EXISTS SYS_tResource (
    ResKey   varchar(60),
    LangId   varchar(5),
    ResType  varchar(10),
    ResValue text,
    PRIMARY KEY (ResKey, LangId, ResType)
);

-- Items of the lists that fill the combos.
CREATE TABLE IF NOT EXISTS SYS_tListItem (
    Purpose   varchar(20),
    SeqNo     integer,
    ItemText  varchar(60),
    ItemValue varchar(20),
    PRIMARY KEY (Purpose, ItemValue)
);

CREATE TABLE IF NOT EXISTS SYS_tAuditTrail (
    AudId     serial PRIMARY KEY,
    UnqId     varchar(100),
    AudType   varchar(20),
    UsrId     varchar(20),
    MnuId     varchar(20),
    AudDate   varchar(20),
    AudAction varchar(30),
    LoggedAt  timestamp DEFAULT now()
);

-- Time bucket entities (UL_TimeBucketEnt_Add/View).
CREATE TABLE IF NOT EXISTS ALM_tTimeBktEnt (
    TimeBktID      varchar(20) PRIMARY KEY,
    Purpose        varchar(20),
    LowerLmtYrs    double precision,
    UpperLmtYrs    double precision,
    LowerLmtMns    double precision,
    UpperLmtMns    double precision,
    LowerLmtDays   double precision,
    UpperLmtDays   double precision,
    Description    text,
    SeqNo          double precision,
    RecStatus      varchar(20),
    ModifiedStatus varchar(20),
    ModifiedBy     varchar(20),
    ModifiedDate   varchar(40)
);

-- Interest-rate time-bucket amounts (UL_IRTimeBucket_Add/View): one row per bucket of a
-- category, branch, product and day; the rows of one record share its status.
CREATE TABLE IF NOT EXISTS ALM_tTimeBktData (
    CataID         varchar(20),
    BrId           varchar(10),
    PrdId          varchar(20),
    AsOnDate       varchar(20),
    TimeBktID      varchar(20),
    CatgPurpId     varchar(20),
    Type           varchar(20),
    Amount         double precision,
    RecStatus      varchar(20),
    ModifiedStatus varchar(20),
    ModifiedBy     varchar(20),
    ModifiedDate   varchar(40),
    PRIMARY KEY (CataID, BrId, PrdId, AsOnDate, TimeBktID)
);

-- GL categories (UL_CatgryGLHeadLink_Add).
CREATE TABLE IF NOT EXISTS FAS_tGLCatgMst (
    CatgId         varchar(20) PRIMARY KEY,
    CatgName       varchar(60),
    CatgPurpId     varchar(20),
    PurpType       varchar(20),
    PrdId          varchar(20),
    Type           varchar(20),
    SeqNo          double precision,
    RecStatus      varchar(20),
    ModifiedStatus varchar(20),
    ModifiedBy     varchar(20),
    ModifiedDate   varchar(40)
);

-- The GL heads linked to a category.
CREATE TABLE IF NOT EXISTS FAS_tGLCatgHeadLnk (
    CatgId   varchar(20),
    GLHeadId varchar(20),
    PRIMARY KEY (CatgId, GLHeadId)
);
