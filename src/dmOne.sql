-- The tables that the import reads and writes, for SQLite (the stand-in in stubs/ opens .mdb files
-- as SQLite databases). YESNO columns read back as Boolean.
CREATE TABLE tblLawyers (
    LawyerID INTEGER PRIMARY KEY,
    Title TEXT,
    FirstName TEXT,
    LastName TEXT,
    Firm TEXT,
    AddressLine1 TEXT,
    AddressLine2 TEXT,
    City TEXT,
    Province TEXT,
    PostalCode TEXT,
    Phone TEXT,
    Fax TEXT,
    EmailAddress TEXT,
    SwearingCity TEXT,
    SwearingProvince TEXT,
    LSUCNumber TEXT,
    FirmLawyer YESNO
);

CREATE TABLE tblFiles (
    FileID INTEGER PRIMARY KEY,
    PPURegistered YESNO,
    RevisionNumber INTEGER,
    FileName TEXT,
    Archived YESNO,
    CourtID INTEGER,
    CourtAddress TEXT,
    RegistryName TEXT,
    CourtFileNumber TEXT,
    OurFileNumber TEXT,
    LastUsed DATETIME,
    OtherLawyer TEXT,
    InitialFilingDate DATETIME,
    DaysFromInitialFiling INTEGER,
    FinStatFromDate DATETIME,
    FinStatToDate DATETIME,
    DateOfMarriage TEXT,
    DateOfSeparation DATETIME,
    PlaceOfMarriage TEXT,
    DateStartedLivingTogether DATETIME,
    NeverLivedTogether YESNO,
    StillLivingTogether YESNO,
    Notes TEXT,
    SelectedChild INTEGER
);

CREATE TABLE tblChildren (
    ChildID INTEGER PRIMARY KEY,
    FileID INTEGER,
    LawyerID INTEGER,
    FullLegalName TEXT,
    DateOfBirth DATETIME,
    Sex TEXT,
    CityMunicipality TEXT,
    SchoolInfo TEXT,
    ResidesWith TEXT
);

CREATE TABLE tblParties (
    PartyID INTEGER PRIMARY KEY,
    FileID INTEGER,
    LawyerID INTEGER,
    IsApplicant YESNO,
    IsPrimary YESNO,
    PersonType TEXT,
    FullLegalName TEXT,
    AddressLine2 TEXT,
    AddressLine3 TEXT,
    AddressLine4 TEXT,
    AddressLine5 TEXT,
    AddressLine6 TEXT,
    AddressLine7 TEXT,
    AddressLine8 TEXT,
    CityMunicipality TEXT,
    Province TEXT,
    DateOfBirth DATETIME,
    SIN TEXT
);
