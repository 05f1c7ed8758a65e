-- Destination schema: the county records system's tables the conversion writes to and looks
-- up in, and the rows that system already holds. T-SQL; batches are separated by GO lines.

CREATE TABLE Options (
    OptionKey nvarchar(50) PRIMARY KEY,
    OptionValue nvarchar(255)
);
GO
CREATE TABLE Departments (
    DepartmentID INT IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(50)
);
GO
CREATE TABLE States (
    StateID INT IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(50),
    Code nvarchar(2)
);
GO
CREATE TABLE Instruments (
    InstrumentID INT IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(50),
    Code nvarchar(20)
);
GO
CREATE TABLE Subdivisions (
    SubdivisionID INT IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(100),
    Code nvarchar(20)
);
GO
CREATE TABLE Customers (
    CustomerID INT IDENTITY(1,1) PRIMARY KEY,
    CustName nvarchar(100),
    Address1 nvarchar(50),
    Address2 nvarchar(50),
    City nvarchar(50),
    State nvarchar(2),
    Zip nvarchar(10),
    Phone nvarchar(20),
    Fax nvarchar(20),
    EMail nvarchar(100),
    Contact nvarchar(50),
    ExternalID nvarchar(20),
    Credit bit,
    Debit bit
);
GO
CREATE TABLE Documents (
    DocID INT IDENTITY(1,1) PRIMARY KEY,
    DocNumber nvarchar(20),
    DocumentDate datetime,
    RecordDateTime datetime,
    DepartmentID int,
    CustomerID int,
    ReceiptID int,
    ReceivedFrom nvarchar(50),
    ReturnTo nvarchar(50),
    ReturnAdd1 nvarchar(50),
    ReturnAdd2 nvarchar(50),
    ReturnCity nvarchar(50),
    ReturnState nvarchar(2),
    ReturnZip nvarchar(10),
    DateReturned datetime,
    Pages int,
    Notes nvarchar(4000),
    Consideration money,
    UCCDesc nvarchar(40),
    ReleasedBy nvarchar(20),
    FileNumber nvarchar(20),
    TitleNumber nvarchar(10),
    CreateDate datetime,
    CreatorID int,
    LastModDateTime datetime,
    LastModID int
);
GO
CREATE TABLE DocumentInstruments (
    DocInstrumentID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    InstrumentID int,
    Book nvarchar(30),
    Page nvarchar(10),
    VolCert nvarchar(10)
);
GO
CREATE TABLE ConversionKeys (
    ConversionKeyID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    DocumentID nvarchar(50),
    Department nvarchar(50),
    AttachmentID nvarchar(100)
);
GO
CREATE TABLE ConversionLogs (
    ConversionLogID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    DocNumber nvarchar(50),
    OriginalValue nvarchar(4000),
    NewValue nvarchar(4000),
    Exception nvarchar(4000),
    InnerException nvarchar(4000),
    Comment nvarchar(255),
    ConversionSection nvarchar(50),
    Type nvarchar(50)
);
GO
CREATE TABLE EventLogs (
    EventLogID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    EventType int,
    UserID int,
    Description nvarchar(255),
    EventDate datetime
);
GO
CREATE TABLE Receipts (
    ReceiptID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptNumber nvarchar(20),
    ReceiptDateTime datetime,
    Amount money
);
GO
CREATE TABLE Fees (
    FeeID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptID int,
    DocID int,
    FeeType int,
    Amount money
);
GO
CREATE TABLE Legals (
    LegalID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    LegalSort int,
    Notes nvarchar(255),
    Lot nvarchar(50),
    Block nvarchar(50),
    Custom1 nvarchar(50),
    Custom2 nvarchar(50)
);
GO
CREATE TABLE BirthAndDeath (
    BirthAndDeathID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    Mother nvarchar(100),
    Father nvarchar(100),
    Gender nvarchar(10),
    SSN nvarchar(255),
    City nvarchar(100),
    County nvarchar(100),
    RecordType nvarchar(20),
    FirstName nvarchar(100),
    MiddleName nvarchar(100),
    LastName nvarchar(100),
    PlaceOfDeath nvarchar(150),
    Cemetery nvarchar(150),
    Plot nvarchar(50),
    Informant nvarchar(150),
    BirthDate datetime,
    DeathDate datetime
);
GO
CREATE TABLE MarriageLicenses (
    LicenseID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    RecordedDocID int,
    LicenseNumber nvarchar(20),
    IssuedBy nvarchar(50),
    IssuedByCounty nvarchar(50),
    ResidenceStreet nvarchar(150),
    ResidenceCity nvarchar(150),
    ResidenceState int,
    ResidenceZip nvarchar(50),
    ApplicationDate datetime,
    IssueDate datetime,
    RecordedDate datetime,
    MarriageDate datetime
);
GO
CREATE TABLE MarriageParties (
    MarriagePartyID INT IDENTITY(1,1) PRIMARY KEY,
    LicenseID int,
    Type int,
    FirstName nvarchar(250),
    MiddleName nvarchar(150),
    LastName nvarchar(250),
    MaidenName nvarchar(250),
    SSN nvarchar(255),
    Street nvarchar(150),
    City nvarchar(150),
    State int,
    Zip nvarchar(50),
    POB int,
    DOB datetime,
    MarriageCount int,
    DateEnded datetime,
    Education int,
    College int,
    EndReasonID int,
    RaceID int,
    ProofTypeID int,
    BirthPlace nvarchar(150),
    CourtType nvarchar(50),
    PreviousMarriageLocation nvarchar(150),
    ResidenceCounty nvarchar(100),
    ProofDescription nvarchar(250),
    BirthName nvarchar(50),
    AltFirstName nvarchar(250),
    AltMiddleName nvarchar(150),
    AltLastName nvarchar(150),
    AltStreet nvarchar(150),
    AltState int,
    AltInCityLimits bit,
    AltCounty nvarchar(100),
    AltCity nvarchar(150),
    AltZip nvarchar(50),
    BirthCity nvarchar(150),
    BirthCounty nvarchar(150),
    PrevFirstName nvarchar(250),
    PrevMiddleName nvarchar(150),
    PrevLastName nvarchar(250),
    InCityLimits bit,
    Telephone nvarchar(20),
    EmailAddress nvarchar(100),
    DivorcedLast30 bit,
    DelinquentSupport bit,
    RelatedToApplicant bit,
    ProofAge int,
    Gender int,
    Classification int,
    PreviousPartner nvarchar(250),
    IsFirstMarriage bit,
    EitherMarried bit,
    HasFelonyConviction bit,
    FelonyLocation nvarchar(250),
    ApproximateEndDate nvarchar(50),
    Suffix nvarchar(25)
);
GO
CREATE TABLE Parties (
    PartyID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    PartyType int,
    SortOrder int,
    PartyName nvarchar(70)
);
GO
CREATE TABLE PartyAddresses (
    PartyAddressID INT IDENTITY(1,1) PRIMARY KEY,
    PartyID int,
    Address1 nvarchar(50),
    Address2 nvarchar(50),
    City nvarchar(50),
    State nvarchar(2),
    Zip nvarchar(10)
);
GO
CREATE TABLE Images (
    ImageID INT IDENTITY(1,1) PRIMARY KEY,
    DocID int,
    PageNumber int,
    FileName nvarchar(50),
    RelativePath nvarchar(255)
);
GO
CREATE TABLE HistoricalIndexListings (
    HistoricalIndexListingID INT IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(100),
    ParentID int
);
GO
CREATE TABLE HistoricalIndexImages (
    HistoricalIndexImageID INT IDENTITY(1,1) PRIMARY KEY,
    HistoricalIndexListingID int,
    PageNumber int,
    RelativePath nvarchar(30),
    FileName nvarchar(30)
);
GO

-- The folder the program copies images under; replaced at setup with UPDATE.
INSERT INTO Options (OptionKey, OptionValue) VALUES ('resource_path', 'C:\Resources');
GO

INSERT INTO Departments (Name) VALUES ('Recorder');
GO
INSERT INTO Departments (Name) VALUES ('Birth');
GO
INSERT INTO Departments (Name) VALUES ('Death');
GO
INSERT INTO Departments (Name) VALUES ('Marriage');
GO
INSERT INTO Departments (Name) VALUES ('Assumed Names');
GO

INSERT INTO States (Name, Code) VALUES ('Alabama', 'AL');
GO
INSERT INTO States (Name, Code) VALUES ('Alaska', 'AK');
GO
INSERT INTO States (Name, Code) VALUES ('Arizona', 'AZ');
GO
INSERT INTO States (Name, Code) VALUES ('Arkansas', 'AR');
GO
INSERT INTO States (Name, Code) VALUES ('California', 'CA');
GO
INSERT INTO States (Name, Code) VALUES ('Colorado', 'CO');
GO
INSERT INTO States (Name, Code) VALUES ('Connecticut', 'CT');
GO
INSERT INTO States (Name, Code) VALUES ('Delaware', 'DE');
GO
INSERT INTO States (Name, Code) VALUES ('District of Columbia', 'DC');
GO
INSERT INTO States (Name, Code) VALUES ('Florida', 'FL');
GO
INSERT INTO States (Name, Code) VALUES ('Georgia', 'GA');
GO
INSERT INTO States (Name, Code) VALUES ('Hawaii', 'HI');
GO
INSERT INTO States (Name, Code) VALUES ('Idaho', 'ID');
GO
INSERT INTO States (Name, Code) VALUES ('Illinois', 'IL');
GO
INSERT INTO States (Name, Code) VALUES ('Indiana', 'IN');
GO
INSERT INTO States (Name, Code) VALUES ('Iowa', 'IA');
GO
INSERT INTO States (Name, Code) VALUES ('Kansas', 'KS');
GO
INSERT INTO States (Name, Code) VALUES ('Kentucky', 'KY');
GO
INSERT INTO States (Name, Code) VALUES ('Louisiana', 'LA');
GO
INSERT INTO States (Name, Code) VALUES ('Maine', 'ME');
GO
INSERT INTO States (Name, Code) VALUES ('Maryland', 'MD');
GO
INSERT INTO States (Name, Code) VALUES ('Massachusetts', 'MA');
GO
INSERT INTO States (Name, Code) VALUES ('Michigan', 'MI');
GO
INSERT INTO States (Name, Code) VALUES ('Minnesota', 'MN');
GO
INSERT INTO States (Name, Code) VALUES ('Mississippi', 'MS');
GO
INSERT INTO States (Name, Code) VALUES ('Missouri', 'MO');
GO
INSERT INTO States (Name, Code) VALUES ('Montana', 'MT');
GO
INSERT INTO States (Name, Code) VALUES ('Nebraska', 'NE');
GO
INSERT INTO States (Name, Code) VALUES ('Nevada', 'NV');
GO
INSERT INTO States (Name, Code) VALUES ('New Hampshire', 'NH');
GO
INSERT INTO States (Name, Code) VALUES ('New Jersey', 'NJ');
GO
INSERT INTO States (Name, Code) VALUES ('New Mexico', 'NM');
GO
INSERT INTO States (Name, Code) VALUES ('New York', 'NY');
GO
INSERT INTO States (Name, Code) VALUES ('North Carolina', 'NC');
GO
INSERT INTO States (Name, Code) VALUES ('North Dakota', 'ND');
GO
INSERT INTO States (Name, Code) VALUES ('Ohio', 'OH');
GO
INSERT INTO States (Name, Code) VALUES ('Oklahoma', 'OK');
GO
INSERT INTO States (Name, Code) VALUES ('Oregon', 'OR');
GO
INSERT INTO States (Name, Code) VALUES ('Pennsylvania', 'PA');
GO
INSERT INTO States (Name, Code) VALUES ('Rhode Island', 'RI');
GO
INSERT INTO States (Name, Code) VALUES ('South Carolina', 'SC');
GO
INSERT INTO States (Name, Code) VALUES ('South Dakota', 'SD');
GO
INSERT INTO States (Name, Code) VALUES ('Tennessee', 'TN');
GO
INSERT INTO States (Name, Code) VALUES ('Texas', 'TX');
GO
INSERT INTO States (Name, Code) VALUES ('Utah', 'UT');
GO
INSERT INTO States (Name, Code) VALUES ('Vermont', 'VT');
GO
INSERT INTO States (Name, Code) VALUES ('Virginia', 'VA');
GO
INSERT INTO States (Name, Code) VALUES ('Washington', 'WA');
GO
INSERT INTO States (Name, Code) VALUES ('West Virginia', 'WV');
GO
INSERT INTO States (Name, Code) VALUES ('Wisconsin', 'WI');
GO
INSERT INTO States (Name, Code) VALUES ('Wyoming', 'WY');
GO

INSERT INTO Instruments (Name, Code) VALUES ('Marriage License', '');
GO
INSERT INTO Instruments (Name, Code) VALUES ('Birth Certificate', '');
GO
INSERT INTO Instruments (Name, Code) VALUES ('Assumed Name', 'ASN');
GO

