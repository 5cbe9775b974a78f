-- The shop database tables and columns that ELRITOR reads. SQL Server and SQLite both accept it.
CREATE TABLE CompanyInfo (
    CompanyName NVARCHAR(100),
    PhoneNumb NVARCHAR(30)
);

CREATE TABLE GenLedger (
    GLCode NVARCHAR(10),
    GLRate FLOAT
);

CREATE TABLE Vehicle (
    WOID INT,
    PlateNumber NVARCHAR(20),
    VIN NVARCHAR(30),
    Year INT,
    Make NVARCHAR(50),
    Model NVARCHAR(50),
    PaintCode NVARCHAR(30)
);

CREATE TABLE WorkOrder (
    EntryNumber INT,
    WorkOrderNumber INT,
    Completed DATETIME,
    Closed DATETIME,
    Delivered DATETIME,
    Arrived DATETIME,
    Started DATETIME,
    ScheduledIn DATETIME,
    RefinishHours FLOAT,
    BodyHours FLOAT,
    ContactLastName NVARCHAR(50),
    ContactFirstName NVARCHAR(50),
    InsuranceDescriptionL1 NVARCHAR(100),
    ServiceRep NVARCHAR(50),
    PaintMaterial FLOAT,
    GrandTotal FLOAT
);
