-- Stand-in for the licence server: the licence database the vendor serves (ACIT2017.mdb),
-- built with SQLite from this schema by the start script. It has the tables and columns the
-- program reads and holds no client, so every sign-in against it is refused.
CREATE TABLE ClientInfo (
  GDMID TEXT, SN INTEGER, Ver TEXT, Company_ID_SEQ INTEGER, Company_Idx INTEGER,
  Purch_Co_Idx INTEGER, Inv_Name TEXT, Password BLOB, Rights TEXT, Add_Ins TEXT,
  MsgIdx INTEGER, MaintEnd INTEGER, SoloLicenseID INTEGER, EmailIdx INTEGER,
  CHME INTEGER, CEX INTEGER, CEXD INTEGER
);
CREATE TABLE CompInfo (ID INTEGER, Company BLOB);
CREATE TABLE CEDinfo (C INTEGER, ED INTEGER);
CREATE TABLE Flags (Flag1 TEXT, Flag2 INTEGER);
-- DBDS: the date stamp of this copy, as an OLE Automation date (46357 = 1 December 2026).
CREATE TABLE DBInfo (DBDS INTEGER);
INSERT INTO DBInfo (DBDS) VALUES (46357);
