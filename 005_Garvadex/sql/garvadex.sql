-- Garvadex website database (SQL Server): the tables that 005_Garvadex's SqlClient code reads and
-- writes, and the procedure ps_cleartables that the console command "c" calls.
-- Statements are separated by lines holding GO.

-- Registrations (CInscription, CInscConvert). SQL_SELECT lists the columns in this order.
CREATE TABLE insc (
    [index] int IDENTITY(1,1) PRIMARY KEY,
    prenom nvarchar(50),
    nom nvarchar(50),
    age int,
    email nvarchar(100),
    comm nvarchar(255),
    pays nvarchar(50),
    ville nvarchar(50),
    sexe nvarchar(20),
    compte nvarchar(50),
    pass nvarchar(50),
    [new] int,
    isblocked bit,
    datesend datetime,
    perso nvarchar(50),
    race int,
    gmid int,
    bGarvadexAware bit,
    cbackground ntext,
    questions nvarchar(255)
)
GO

-- Staff members (CGM, CGmDisplay). SQL_SELECT lists the columns in this order.
CREATE TABLE tblTeamMember (
    PK_TeamMember int IDENTITY(1,1) PRIMARY KEY,
    Nom nvarchar(50),
    Prenom nvarchar(50),
    NickName nvarchar(50),
    DateEngager datetime DEFAULT GETDATE(),
    PrivateEmail nvarchar(100),
    PublicEmail nvarchar(100),
    Sexe nvarchar(10),
    Login nvarchar(50),
    Password nvarchar(50),
    FK_TeamType int,
    IsDisabled bit,
    Mission nvarchar(255),
    Pays nvarchar(50)
)
GO

-- Staff groups (CGMGroup reads r(0) to r(5) in this order).
CREATE TABLE tblTeamType (
    PK_TeamType int IDENTITY(1,1) PRIMARY KEY,
    TeamType_NomM nvarchar(50),
    TeamType_NomF nvarchar(50),
    TeamType_InGameAccess int,
    TeamType_IsShow bit,
    nHueID int
)
GO

CREATE TABLE tblTeamTypeDesc (
    PK_TeamTypeDesc int IDENTITY(1,1) PRIMARY KEY,
    FK_TeamType int,
    [Desc] ntext
)
GO

-- Bug reports and their notes (CBugBase).
CREATE TABLE Bugs (
    ID int IDENTITY(1,1) PRIMARY KEY,
    PostedDate datetime DEFAULT GETDATE(),
    Description ntext,
    CompteID int,
    CompteIDGM bit,
    Status int,
    KeyWords nvarchar(255),
    FileName nvarchar(255)
)
GO

CREATE TABLE BugInfo (
    ID int IDENTITY(1,1) PRIMARY KEY,
    BugID int,
    PostedDate datetime DEFAULT GETDATE(),
    Description ntext,
    CompteID int,
    CompteIDGM bit
)
GO

-- Registration questionnaire (CQuestion, CAnswer).
CREATE TABLE qtQuestion (
    nquestionid int IDENTITY(1,1) PRIMARY KEY,
    cquestion nvarchar(1000),
    nanswer int,
    cchoix1 nvarchar(255),
    cchoix2 nvarchar(255),
    cchoix3 nvarchar(255),
    cchoix4 nvarchar(255),
    cchoix5 nvarchar(255),
    cchoix6 nvarchar(255),
    bisactive bit,
    bistextqt bit
)
GO

CREATE TABLE qtAnswer (
    nanswerno int IDENTITY(1,1) PRIMARY KEY,
    nanswer int,
    canswer ntext,
    ninscid int,
    nquestionid int
)
GO

-- Player file: warnings and notes (CDossier).
CREATE TABLE tblAvertissement (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Player int,
    GM nvarchar(50),
    Message ntext,
    [Date] datetime DEFAULT GETDATE()
)
GO

CREATE TABLE Dossier (
    ID int IDENTITY(1,1) PRIMARY KEY,
    [Index] int,
    Note ntext,
    [Date] datetime DEFAULT GETDATE(),
    GMNom nvarchar(50)
)
GO

-- Staff application forms, their ratings and acceptance tokens (Cformulaire, CFormulaireToken).
CREATE TABLE Formulaires (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Compte nvarchar(50),
    Interet ntext,
    Temps nvarchar(50),
    Implication ntext,
    Rang int,
    AutresServeurs ntext,
    Experience ntext,
    DateSend datetime DEFAULT GETDATE(),
    IsDisabled bit DEFAULT 0
)
GO

CREATE TABLE FormulaireNote (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Note ntext,
    Cote real,
    GMID int,
    FormulaireID int
)
GO

CREATE TABLE FormulaireToken (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Token nvarchar(16),
    InscID int,
    TeamTypeID int
)
GO

-- Screenshots and their comments (CScreen, CImagePost). [desc] is grouped on in GetLastScreen,
-- so it is not ntext.
CREATE TABLE Images (
    id int IDENTITY(1,1) PRIMARY KEY,
    [desc] nvarchar(1000),
    accept bit DEFAULT 0,
    DatePosted datetime DEFAULT GETDATE(),
    poster nvarchar(50),
    total_post int DEFAULT 0
)
GO

CREATE TABLE ImagePost (
    imagepost_id int IDENTITY(1,1) PRIMARY KEY,
    image_id int,
    nickname nvarchar(50),
    posted_date datetime DEFAULT GETDATE(),
    post_text ntext
)
GO

CREATE TABLE tblWebLink (
    PK_WebLink int IDENTITY(1,1) PRIMARY KEY,
    URL_Link nvarchar(500),
    URL_Name nvarchar(255)
)
GO

-- Race vocabularies and relations (CRaceLang, CRaceRelation); race ids are compared after rtrim.
CREATE TABLE RacesLang (
    cdefid int IDENTITY(1,1) PRIMARY KEY,
    craceid char(20),
    cmot nvarchar(100),
    cdef ntext
)
GO

CREATE TABLE RacesRelations (
    craceid1 char(20),
    craceid2 char(20),
    nvalue int,
    trelation ntext
)
GO

-- Account changes waiting for the Sphere account service (CSphereAccount).
CREATE TABLE AccountsUpdate (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Login nvarchar(50),
    Password nvarchar(50),
    IsBlocked bit,
    IsJailed bit,
    Plevel int
)
GO

-- Staff log (CLog). GetLogs sorts by any column position 1 to 7, so no column is ntext.
CREATE TABLE tblLoginLog (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Compte nvarchar(50),
    IP nvarchar(50),
    Temps datetime DEFAULT GETDATE(),
    Action int,
    Description nvarchar(1000),
    IsPlayer bit
)
GO

-- Home page messages (SiteWeb.CMainMessage).
CREATE TABLE MainMessage (
    cmsgid int IDENTITY(1,1) PRIMARY KEY,
    csubject nvarchar(255),
    ddateposted datetime,
    ddateupdated datetime,
    cnickname_posted nvarchar(50),
    cnickname_updated nvarchar(50),
    ctext ntext,
    bdisabled bit
)
GO

-- GM events and their entries (CAnim, CAnimData).
CREATE TABLE Anims (
    ID int IDENTITY(1,1) PRIMARY KEY,
    Intro ntext,
    Titre nvarchar(255),
    IsFinish bit,
    GM nvarchar(50),
    Temps datetime DEFAULT GETDATE()
)
GO

CREATE TABLE AnimData (
    ID int IDENTITY(1,1) PRIMARY KEY,
    AnimID int,
    Texte ntext,
    GM nvarchar(50),
    GMOnly bit,
    Temps datetime DEFAULT GETDATE()
)
GO

-- World report written by the console command "c" (CServer.CharactersReport) and read by
-- SiteWeb.CWorldChar. UID is the character's serial.
CREATE TABLE WorldChar (
    ID int IDENTITY(1,1) PRIMARY KEY,
    UID bigint,
    Account nvarchar(50),
    Color nvarchar(50),
    P nvarchar(50),
    Title nvarchar(255),
    OStr int,
    OInt int,
    ODex int,
    Str int,
    [Int] int,
    Dex int,
    Name nvarchar(255),
    Race nvarchar(50)
)
GO

CREATE TABLE WorldCharSkill (
    UID bigint,
    SkillID int,
    SkillValue int
)
GO

CREATE TABLE WorldTag (
    UID bigint,
    TagName nvarchar(255),
    TagValue nvarchar(1000)
)
GO

-- ID is the skill's number, written by the report.
CREATE TABLE WorldSkill (
    ID int PRIMARY KEY,
    [Key] nvarchar(50),
    Title nvarchar(100)
)
GO

CREATE PROCEDURE ps_cleartables AS
DELETE FROM WorldChar;
DELETE FROM WorldCharSkill;
DELETE FROM WorldTag;
DELETE FROM WorldSkill;
GO
