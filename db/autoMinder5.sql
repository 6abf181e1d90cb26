-- autoMinder5: database schema read by autoMinder Agent (src/).
--
-- Plain T-SQL for SQL Server. It creates only the tables and columns the agent
-- reads or writes (SELECT lists, WHERE conditions, the password UPDATE), typed as
-- the code uses them, and the two employee procedures called by the unattended
-- run. It holds no data rows: those belong to the tests.
--
-- Dates are DATETIME, check boxes and flags BIT, ids, kilometres, hours and day
-- counts INT, text NVARCHAR. Ids are plain INT primary keys (no IDENTITY).

-- ---------------------------------------------------------------------------
-- Users (frmLogin, frmParola)
-- ---------------------------------------------------------------------------

CREATE TABLE Utilizatori (
    UtilizatorID INT NOT NULL PRIMARY KEY,
    Utilizator NVARCHAR(50) NULL,
    Parola NVARCHAR(250) NULL,
    TipUtilizator NVARCHAR(50) NULL,
    SchimbaParola BIT NULL
);
GO

-- ---------------------------------------------------------------------------
-- Vehicles (frmStatus.vb DoCheckUp_Autovehicule, e-mail lists)
-- ---------------------------------------------------------------------------

CREATE TABLE MainTable (
    MainID INT NOT NULL PRIMARY KEY,
    Status NVARCHAR(50) NULL,
    NumarInmatriculare NVARCHAR(50) NULL,
    Marca NVARCHAR(100) NULL,
    Model NVARCHAR(100) NULL,
    UltimaValoareOdometru INT NULL,
    KilometriInitiali INT NULL,
    IntervalRevizie INT NULL,
    ChkDataExpirareCertInmatriculare BIT NULL,
    DataExpirareCertificatInmatriculare DATETIME NULL,
    NotificareInAvansExpirareCertificatInmatriculare INT NULL,
    ChkCardCarburant BIT NULL,
    NumarCardCarburant NVARCHAR(50) NULL,
    DataExpirareCardCarburant DATETIME NULL,
    NotificareInAvans INT NULL,
    UtilizatorCurent NVARCHAR(100) NULL
);
GO

CREATE TABLE Operatiuni_Revizii (
    RevizieID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    RevizieKilometrajChk BIT NULL,
    ReviziePlanificataLa INT NULL,
    NotificareInAvansKm INT NULL,
    RevizieDataChk BIT NULL,
    ReviziePlanificataPe DATETIME NULL,
    NotificareInAvansZile INT NULL,
    RevizieEfectuata BIT NULL
);
GO

CREATE TABLE Operatiuni_AnvelopeEchipare (
    EchipareID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Serie NVARCHAR(50) NULL,
    AlertareDataInlocuireAnvelopa BIT NULL,
    DataInlocuireAnvelopa DATETIME NULL,
    NotificareInlocuireAnvelopa INT NULL
);
GO

CREATE TABLE Impozite (
    ImpozitID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Catre NVARCHAR(100) NULL,
    PlataPlanificataPe DATETIME NULL,
    NotificareInAvans INT NULL,
    Platit BIT NULL
);
GO

CREATE TABLE DDP (
    DDP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Furnizor NVARCHAR(100) NULL,
    DataControl DATETIME NULL,
    NotificareInAvans INT NULL,
    Tip NVARCHAR(50) NULL,
    Serie NVARCHAR(50) NULL
);
GO

CREATE TABLE MDP (
    MDP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Furnizor NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    TipCard NVARCHAR(50) NULL,
    NumarCard NVARCHAR(50) NULL,
    CardInactiv BIT NULL
);
GO

CREATE TABLE Asigurari_CASCO (
    CASCO_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    AsigurareInactiva BIT NULL
);
GO

CREATE TABLE Asigurari_CASCOValabilitatePlati (
    PlataCASCO_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDeLa DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NumarPolita NVARCHAR(50) NULL,
    AlertaInactiva BIT NULL
);
GO

-- Status in the insurance, rovinieta and classification tables is a flag read with
-- CBool (set = inactive, no alert), unlike MainTable.Status, which is text.
CREATE TABLE Asigurari_RCA (
    RCA_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Asigurari_CMR (
    CMR_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Asigurari_CMRValabilitatePlati (
    PlataCMR_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDeLa DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NumarPolita NVARCHAR(50) NULL,
    AlertaInactiva BIT NULL
);
GO

CREATE TABLE Asigurari_AccidentePersoane (
    AAP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Asigurari_BagajeSiCalatori (
    ABC_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Asigurari_AlteAsigurari (
    Asigurare_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Denumire NVARCHAR(100) NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Asigurari_AlteAsigurariValabilitatePlati (
    ValabilitatePlata_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDeLa DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NumarPolita NVARCHAR(50) NULL,
    AlertaInactiva BIT NULL
);
GO

CREATE TABLE Roviniete (
    RovinietaID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    Status BIT NULL
);
GO

CREATE TABLE Operatiuni_Alerte (
    AlertaID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Descriere NVARCHAR(250) NULL,
    NotificareInFunctieDeData BIT NULL,
    Data DATETIME NULL,
    NotificareInAvansZile INT NULL,
    NotificareInFunctieDeKm BIT NULL,
    Odometru INT NULL,
    NotificareInAvansKm INT NULL,
    AlertaExpirata BIT NULL
);
GO

CREATE TABLE Inspectii_ITP (
    ITP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    ITPExecutat BIT NULL,
    DataExecutie DATETIME NULL,
    Odometru INT NULL,
    UnitateITP NVARCHAR(100) NULL
);
GO

CREATE TABLE Inspectii_ITPI (
    ITPI_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    ITPIExecutat BIT NULL,
    DataExecutie DATETIME NULL,
    Odometru INT NULL,
    UnitateITPI NVARCHAR(100) NULL
);
GO

CREATE TABLE Inspectii_Poluare (
    IPP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    Executat BIT NULL,
    DataExecutie DATETIME NULL,
    Odometru INT NULL,
    Furnizor NVARCHAR(100) NULL
);
GO

CREATE TABLE Inspectii_ADR (
    ADR_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    Executat BIT NULL,
    DataExecutie DATETIME NULL,
    Odometru INT NULL,
    Furnizor NVARCHAR(100) NULL
);
GO

CREATE TABLE Inspectii_ATP (
    ATP_ID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    Executat BIT NULL,
    DataExecutie DATETIME NULL,
    Odometru INT NULL,
    Furnizor NVARCHAR(100) NULL
);
GO

CREATE TABLE Inspectii_ClasificariStele (
    CertificatID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    ValabilDeLa DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NrCertificat NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Inspectii_ClasificariCategorii (
    CertificatID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    DataEliberarii DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NrCertificat NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Operatiuni_Rate (
    RataID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    PlataPlanificataPe DATETIME NULL,
    NotificareInAvans INT NULL,
    RataPlatita BIT NULL,
    RataPlatitaPe DATETIME NULL
);
GO

CREATE TABLE Operatiuni_CopiiConforme (
    CopieConformaID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    ValabilaDeLa DATETIME NULL,
    TipCopieConforma NVARCHAR(100) NULL,
    ValabilaPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    CopieConformaNr NVARCHAR(50) NULL,
    CopieConformaSeria NVARCHAR(50) NULL,
    LicentaReinnoita BIT NULL
);
GO

CREATE TABLE Inspectii_VerificariMetrologice (
    VerificareMetrologicaID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    Echipament NVARCHAR(100) NULL,
    VerificarePlanificataPe DATETIME NULL,
    NotificareInAvans INT NULL,
    VerificareExecutata BIT NULL
);
GO

CREATE TABLE Istoric_Transferuri (
    TransferID INT NOT NULL PRIMARY KEY,
    MainID INT NULL,
    NrZileImobilizare INT NULL,
    DataTransfer DATETIME NULL
);
GO

-- ---------------------------------------------------------------------------
-- Machinery (frmStatus.CheckUpUtilaje.vb, frmStatus.MailUtilaje.vb, e-mail list)
-- ---------------------------------------------------------------------------

CREATE TABLE Utilaje (
    UtilajID INT NOT NULL PRIMARY KEY,
    Marca NVARCHAR(100) NULL,
    Model NVARCHAR(100) NULL,
    Seria NVARCHAR(50) NULL,
    IndexCurent INT NULL,
    IndexInitial INT NULL
);
GO

CREATE TABLE Utilaje_Revizii (
    RevizieUtilajID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    RevizieIndexChk BIT NULL,
    ReviziePlanificataLa INT NULL,
    NotificareInAvansOre INT NULL,
    RevizieDataChk BIT NULL,
    ReviziePlanificataPe DATETIME NULL,
    NotificareInAvansZile INT NULL,
    RevizieEfectuata BIT NULL
);
GO

CREATE TABLE Utilaje_ISCIR (
    ISCIR_ID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    DataPlanificare DATETIME NULL,
    Notificare INT NULL,
    Executat BIT NULL,
    DataExecutie DATETIME NULL,
    UnitateAutorizare NVARCHAR(100) NULL
);
GO

CREATE TABLE Utilaje_VerificariMetrologice (
    VerificareMetrologicaID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    Echipament NVARCHAR(100) NULL,
    VerificarePlanificataPe DATETIME NULL,
    NotificareInAvans INT NULL,
    VerificareExecutata BIT NULL
);
GO

CREATE TABLE Utilaje_Alerte (
    AlertaID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    Descriere NVARCHAR(250) NULL,
    NotificareInFunctieDeData BIT NULL,
    Data DATETIME NULL,
    NotificareInAvansZile INT NULL,
    NotificareInFunctieDeOreFunctionare BIT NULL,
    IndexUtilaj INT NULL,
    NotificareInAvansOreFunctionare INT NULL,
    AlertaExpirata BIT NULL
);
GO

CREATE TABLE Utilaje_Asigurari (
    Asigurare_ID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    Denumire NVARCHAR(100) NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDin DATETIME NULL,
    DataExpirarii DATETIME NULL,
    NotificareInAvans INT NULL,
    NrPolita NVARCHAR(50) NULL,
    Status BIT NULL
);
GO

CREATE TABLE Utilaje_AsigurariValabilitatePlati (
    ValabilitatePlata_ID INT NOT NULL PRIMARY KEY,
    UtilajID INT NULL,
    Asigurator NVARCHAR(100) NULL,
    ValabilDeLa DATETIME NULL,
    ValabilPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    NumarPolita NVARCHAR(50) NULL,
    AlertaInactiva BIT NULL
);
GO

-- ---------------------------------------------------------------------------
-- Employees (frmStatus.CheckUpAngajati.vb; NumePrenume/Email for e-mail)
-- ---------------------------------------------------------------------------

CREATE TABLE Angajati_ListaAngajati (
    AngajatID INT NOT NULL PRIMARY KEY,
    Status NVARCHAR(50) NULL,
    Locatia NVARCHAR(100) NULL,
    NumePrenume NVARCHAR(100) NULL,
    Functia NVARCHAR(100) NULL,
    NrMarca NVARCHAR(50) NULL,
    CIBI_Seria NVARCHAR(50) NULL,
    CIBI_Numarul NVARCHAR(50) NULL,
    CNP NVARCHAR(20) NULL,
    CIBI_DataEliberarii DATETIME NULL,
    CIBI_Check BIT NULL,
    CIBI_DataExpirarii DATETIME NULL,
    CIBI_NotificareInAvans INT NULL,
    PC_Check BIT NULL,
    PC_Seria NVARCHAR(50) NULL,
    PC_Categoria NVARCHAR(50) NULL,
    PC_DataEliberarii DATETIME NULL,
    PC_DataExpirarii DATETIME NULL,
    PC_NotificareInAvans INT NULL,
    Email NVARCHAR(100) NULL
);
GO

-- One detail row per employee: the code reads it by AngajatID and keys its alert
-- nodes by AngajatID alone, so AngajatID is also this table's primary key.
CREATE TABLE Angajati_ListaAngajatiDetalii (
    AngajatID INT NOT NULL PRIMARY KEY,
    AM_Check BIT NULL,
    AM_DataExpirarii DATETIME NULL,
    AM_DataEfectuarii DATETIME NULL,
    AM_NrCertMedical NVARCHAR(50) NULL,
    AM_UnitateaSanitara NVARCHAR(100) NULL,
    AM_Localitatea NVARCHAR(100) NULL,
    AM_NotificareaInAvans INT NULL,
    EP_Check BIT NULL,
    EP_DataExpirarii DATETIME NULL,
    EP_DataEfectuarii DATETIME NULL,
    EP_NrCertMedical NVARCHAR(50) NULL,
    EP_UnitateaSanitara NVARCHAR(100) NULL,
    EP_Localitatea NVARCHAR(100) NULL,
    EP_NotificareaInAvans INT NULL,
    ATA_Check BIT NULL,
    ATA_DataExpirarii DATETIME NULL,
    ATA_DataEmiterii DATETIME NULL,
    ATA_NrAtestat NVARCHAR(50) NULL,
    ATA_EliberatDe NVARCHAR(100) NULL,
    ATA_Localitatea NVARCHAR(100) NULL,
    ATA_NotificareaInAvans INT NULL,
    IP_Check BIT NULL,
    IP_DataViitoruluiInstructaj DATETIME NULL,
    IP_DataUltimuluiInstructaj DATETIME NULL,
    IP_NotificareInAvans INT NULL,
    CJ_Check BIT NULL,
    CJ_ValabilPanaLa DATETIME NULL,
    CJ_NotificareInAvans INT NULL,
    ADR_Check BIT NULL,
    ADR_DataExpirarii DATETIME NULL,
    ADR_DataEmiterii DATETIME NULL,
    ADR_NrCertificat NVARCHAR(50) NULL,
    ADR_EliberatDe NVARCHAR(100) NULL,
    ADR_Localitatea NVARCHAR(100) NULL,
    ADR_NotificareaInAvans INT NULL,
    AP_Check BIT NULL,
    AP_DataExpirarii DATETIME NULL,
    AP_DataEmiterii DATETIME NULL,
    AP_NrAtestat NVARCHAR(50) NULL,
    AP_EliberatDe NVARCHAR(100) NULL,
    AP_Localitatea NVARCHAR(100) NULL,
    AP_NotificareaInAvans INT NULL,
    ATP_Check BIT NULL,
    ATP_DataExpirarii DATETIME NULL,
    ATP_DataEmiterii DATETIME NULL,
    ATP_NrAtestat NVARCHAR(50) NULL,
    ATP_EliberatDe NVARCHAR(100) NULL,
    ATP_NotificareaInAvans INT NULL,
    CES_Check BIT NULL,
    CES_DataExpirarii DATETIME NULL,
    CES_DataEmiterii DATETIME NULL,
    CES_NrCard NVARCHAR(50) NULL,
    CES_EmisDe NVARCHAR(100) NULL,
    CES_NotificareaInAvans INT NULL
);
GO

-- ---------------------------------------------------------------------------
-- Licences, contracts, trailers (frmStatus.CheckUpLicenteContracteRemorci.vb)
-- ---------------------------------------------------------------------------

CREATE TABLE Administrare_Licente (
    LicentaID INT NOT NULL PRIMARY KEY,
    Denumire NVARCHAR(100) NULL,
    Posesor NVARCHAR(100) NULL,
    Serie NVARCHAR(50) NULL,
    Numar NVARCHAR(50) NULL,
    ValabilaDeLa DATETIME NULL,
    ValabilaPanaLa DATETIME NULL,
    NotificareInAvans INT NULL,
    Status BIT NULL
);
GO

CREATE TABLE Administrare_Contracte (
    ContracteID INT NOT NULL PRIMARY KEY,
    NrContract NVARCHAR(50) NULL,
    DataContract DATETIME NULL,
    Furnizor NVARCHAR(100) NULL,
    DataExpirarii DATETIME NULL,
    NotificareAvans INT NULL,
    ContractDerulat BIT NULL
);
GO

CREATE TABLE Remorci (
    RemorcaID INT NOT NULL PRIMARY KEY,
    NumarInmatriculare NVARCHAR(50) NULL
);
GO

-- One detail row per trailer: read by RemorcaID, alert nodes keyed by RemorcaID.
CREATE TABLE RemorciDetalii (
    RemorcaID INT NOT NULL PRIMARY KEY,
    CI_DataExpirariiChk BIT NULL,
    CL_Check BIT NULL,
    CI_DataInmatricularii DATETIME NULL,
    CI_DataExpirarii DATETIME NULL,
    CI_NotificareaInAvans INT NULL,
    CL_DataExpirarii DATETIME NULL,
    CL_DataContract DATETIME NULL,
    CL_NrContract NVARCHAR(50) NULL,
    CL_NotificareaInAvans INT NULL,
    CT_Executant NVARCHAR(100) NULL,
    CT_ValabilaDeLa DATETIME NULL,
    CT_ValabilaPanaLa DATETIME NULL,
    CT_NotificareaInAvans INT NULL,
    Asig_Asigurator NVARCHAR(100) NULL,
    Asig_NrPolita NVARCHAR(50) NULL,
    Asig_ValabilaDeLa DATETIME NULL,
    Asig_ValabilaPanaLa DATETIME NULL,
    Asig_NotificareaInAvans INT NULL
);
GO

-- ---------------------------------------------------------------------------
-- Employee procedures for users other than "Administrator" (frmStatus.CheckUpAngajati.vb).
-- @list is a comma-separated list of locations (Locatia); empty means all.
-- Same columns, same order, as the inline queries beside the calls.
-- ---------------------------------------------------------------------------

CREATE PROCEDURE CautaGetAngajatiByLocatie
    @list VARCHAR(1000)
AS
SELECT AngajatID, Status, Locatia, NumePrenume, Functia, NrMarca,
       CIBI_Seria, CIBI_Numarul, CNP, CIBI_DataEliberarii, CIBI_Check,
       CIBI_DataExpirarii, CIBI_NotificareInAvans,
       PC_Check, PC_Seria, PC_Categoria, PC_DataEliberarii, PC_DataExpirarii,
       PC_NotificareInAvans
FROM Angajati_ListaAngajati
WHERE (@list = '' OR CHARINDEX(CONCAT(',', Locatia, ','), CONCAT(',', @list, ',')) > 0);
GO

CREATE PROCEDURE CautaGetAngajatiActiviByLocatie
    @list VARCHAR(1000)
AS
SELECT AngajatID, Status, Locatia, NumePrenume, Functia, NrMarca,
       CIBI_Seria, CIBI_Numarul, CNP, CIBI_DataEliberarii, CIBI_Check,
       CIBI_DataExpirarii, CIBI_NotificareInAvans,
       PC_Check, PC_Seria, PC_Categoria, PC_DataEliberarii, PC_DataExpirarii,
       PC_NotificareInAvans
FROM Angajati_ListaAngajati
WHERE Status = 'Activ'
  AND (@list = '' OR CHARINDEX(CONCAT(',', Locatia, ','), CONCAT(',', @list, ',')) > 0);
GO
