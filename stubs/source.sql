-- Stand-in for the OLD library database (connection 1) that the program reads. It is another
-- product's data: only the tables and columns this code reads, writes or alters, spelled and
-- typed as the code treats them.
-- No rows. Loaded by stubs/setup.sh into inlislite_old.

CREATE TABLE branchs (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), IsDelete TINYINT(1),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE roles (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), IsActive TINYINT(1), Application_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE locationloan (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE users (ID INT AUTO_INCREMENT PRIMARY KEY, Username VARCHAR(50), Password VARCHAR(255), Fullname VARCHAR(255), EmailAddress VARCHAR(255),
  IsActive TINYINT(1), Branch_id INT, Role_id INT, LocationLoan_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectioncategorys (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE members (ID INT AUTO_INCREMENT PRIMARY KEY, MemberNo VARCHAR(50), Fullname VARCHAR(255), PlaceOfBirth VARCHAR(255), DateOfBirth DATETIME,
  Address VARCHAR(255), AddressNow VARCHAR(255), Phone VARCHAR(50), InstitutionName VARCHAR(255), InstitutionAddress VARCHAR(255), InstitutionPhone VARCHAR(50),
  IdentityType VARCHAR(100), IdentityNo VARCHAR(100), EducationLevel VARCHAR(100), Religion VARCHAR(100), Sex VARCHAR(50), MaritalStatus VARCHAR(100),
  JobName VARCHAR(100), RegisterDate DATETIME, EndDate DATETIME, MotherMaidenName VARCHAR(255), Email VARCHAR(255), JenisPermohonan VARCHAR(100),
  JenisAnggota VARCHAR(100), StatusAnggota VARCHAR(100), Handphone VARCHAR(50), NoHp VARCHAR(50), NamaDarurat VARCHAR(255), TelpDarurat VARCHAR(50),
  AlamatDarurat VARCHAR(255), StatusHubunganDarurat VARCHAR(100), City VARCHAR(100), Province VARCHAR(100), CityNow VARCHAR(100), ProvinceNow VARCHAR(100),
  Branch_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE memberloanauthorizecategory (Member_id INT, CategoryLoan_id INT, RegisterBy VARCHAR(50), RegisterDate DATETIME, RegisterTerminal VARCHAR(100));
CREATE TABLE memberloanauthorizelocation (Member_id INT, LocationLoan_id INT, RegisterBy VARCHAR(50), RegisterDate DATETIME, RegisterTerminal VARCHAR(100));

CREATE TABLE worksheets (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255), Format_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE worksheetfields (ID INT AUTO_INCREMENT PRIMARY KEY, Worksheet_id INT, Field_id INT);
CREATE TABLE fields (ID INT AUTO_INCREMENT PRIMARY KEY, Tag VARCHAR(3), Name VARCHAR(255), Fixed TINYINT(1), Enabled TINYINT(1), Length INT,
  Repeatable TINYINT(1), Mandatory TINYINT(1), IsCustomable TINYINT(1), Format_id INT, Group_id INT);
CREATE TABLE fielddatas (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255), Delimiter VARCHAR(10));
CREATE TABLE fieldindicator1s (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255));
CREATE TABLE fieldindicator2s (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255));
CREATE TABLE catalogs (ID INT AUTO_INCREMENT PRIMARY KEY, ControlNumber VARCHAR(50), BIBID VARCHAR(50), Title VARCHAR(1000), Edition VARCHAR(255),
  Publisher VARCHAR(255), PublishLocation VARCHAR(255), PublishYear VARCHAR(255), Description VARCHAR(255), Languages VARCHAR(255), DeweyNo VARCHAR(255),
  ApproveDateOPAC DATETIME, IsOPAC TINYINT(1), IsBNI TINYINT(1), IsKIN TINYINT(1), CoverURL VARCHAR(255), MARC TEXT, Worksheet_id INT, Branch_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE quarantined_catalogs (ID INT AUTO_INCREMENT PRIMARY KEY, Publisher VARCHAR(255), PublishLocation VARCHAR(255), PublishYear VARCHAR(255));
CREATE TABLE catalogfiles (ID INT AUTO_INCREMENT PRIMARY KEY, CATALOG_ID INT, FILEURL VARCHAR(255), FILEFLASH VARCHAR(255), ISPUBLISH INT,
  UPLOADBY VARCHAR(50), UPLOADDATE DATETIME, UPLOADTERMINAL VARCHAR(100));
CREATE TABLE historydata (ID INT AUTO_INCREMENT PRIMARY KEY, Action VARCHAR(50), TableName VARCHAR(100), IDRef VARCHAR(50), Note TEXT,
  ActionBy VARCHAR(50), ActionDate DATETIME, ActionTerminal VARCHAR(100));

CREATE TABLE partners (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255), Address VARCHAR(255), Phone VARCHAR(50), Fax VARCHAR(50),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE locations (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), Description VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionrules (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionmedias (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), Worksheet_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionsources (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionstatus (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255),
  CreatedBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collections (ID INT AUTO_INCREMENT PRIMARY KEY, NomorBarcode VARCHAR(50), NoInduk VARCHAR(50), Currency VARCHAR(10), Price DECIMAL(18,2),
  TanggalKirim DATETIME, CallNumber VARCHAR(255), Catalog_id INT, Branch_id INT, Partner_id INT, Location_id INT, Rule_id INT, Category_id INT,
  Media_id INT, Source_id INT, Status VARCHAR(100), Keterangan_Sumber VARCHAR(255), IsVerified TINYINT(1),
  TITLE VARCHAR(1000), AUTHOR VARCHAR(255), PUBLISHLOCATION VARCHAR(255), PUBLISHER VARCHAR(255), PUBLISHYEAR VARCHAR(50), EDITION VARCHAR(255),
  CLASS VARCHAR(255), PHYSICALDESCRIPTION VARCHAR(255), ISBN VARCHAR(255), NOTE VARCHAR(1000), WORKSHEET_ID INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionloans (ID BIGINT PRIMARY KEY, CollectionCount INT, LateCount INT, ExtendCount INT, LoanCount INT, ReturnCount INT,
  Member_id INT, Branch_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionloanitems (ID INT AUTO_INCREMENT PRIMARY KEY, CollectionLoan_id BIGINT, LoanDate DATETIME, DueDate DATETIME,
  ActualReturn DATETIME, LateDays INT, LoanStatus VARCHAR(50), Collection_id INT, member_id INT);

CREATE TABLE membersonline (ID INT AUTO_INCREMENT PRIMARY KEY, NoAnggota VARCHAR(50), NickName VARCHAR(100), Email VARCHAR(255), Password VARCHAR(255),
  Activation_Code VARCHAR(255), Status VARCHAR(50), LocationLoanid INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE tujuan_kunjungan (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), TujuanKunjungan VARCHAR(255), Member INT, NonMember INT, Rombongan INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE memberguesses (ID INT AUTO_INCREMENT PRIMARY KEY, NoAnggota VARCHAR(50), Nama VARCHAR(255), Profesi VARCHAR(100), PendidikanTerakhir VARCHAR(100),
  JenisKelamin VARCHAR(50), Alamat VARCHAR(255), Deskripsi VARCHAR(255), LocationLoans_id INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE groupguesses (ID INT AUTO_INCREMENT PRIMARY KEY, NamaKetua VARCHAR(255), NomerTelponKetua VARCHAR(50), AsalInstansi VARCHAR(255),
  AlamatInstansi VARCHAR(255), CountPersonel INT, CountPNS INT, CountPSwasta INT, CountPeneliti INT, CountGuru INT, CountDosen INT, CountPensiunan INT,
  CountTNI INT, CountWiraswasta INT, CountPelajar INT, CountMahasiswa INT, CountLainnya INT, CountSD INT, CountSMP INT, CountSMA INT, CountD1 INT,
  CountD2 INT, CountD3 INT, CountS1 INT, CountS2 INT, CountS3 INT, CountLaki INT, CountPerempuan INT, TujuanKunjungan_ID INT, Location_ID INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE JenisPelanggaran (ID INT AUTO_INCREMENT PRIMARY KEY, JenisPelanggaran VARCHAR(255), Keterangan VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE JenisDenda (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE Pelanggaran (ID INT AUTO_INCREMENT PRIMARY KEY, NoItem VARCHAR(50), NoPinjam VARCHAR(50), JenisPelanggaran INT, JenisDenda INT,
  JumlahDenda DECIMAL(18,2), JumlahSuspend INT, memberid INT, member_id INT, NomorBarcode VARCHAR(50),
  Create_By VARCHAR(50), Create_Date DATETIME, Create_Terminal VARCHAR(100), Update_By VARCHAR(50), Update_Date DATETIME, Update_Terminal VARCHAR(100));
CREATE TABLE requestcatalog (ID INT AUTO_INCREMENT PRIMARY KEY, Type VARCHAR(50), Title VARCHAR(1000), Subject VARCHAR(255), Author VARCHAR(255),
  PublishLocation VARCHAR(255), PublishYear VARCHAR(50), Publisher VARCHAR(255), Comments VARCHAR(1000), MemberID VARCHAR(50), CallNumber VARCHAR(255),
  ControlNumber VARCHAR(50), DateRequest DATETIME, Status VARCHAR(50), WorksheetID INT,
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE stockopname (ID INT AUTO_INCREMENT PRIMARY KEY, ProjectName VARCHAR(255), TglMulai DATETIME, Tahun VARCHAR(10), Koordinator VARCHAR(255),
  Keterangan VARCHAR(1000),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE stockopnamedetail (ID INT AUTO_INCREMENT PRIMARY KEY, StockOpnameID INT, CollectionID INT, PrevLocationID INT, CurrentLocationID INT,
  PrevCollectionRuleID INT, CurrentCollectionRuleID INT, PrevCollectionStatus VARCHAR(100), CurrentCollectionStatus VARCHAR(100),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE holidays (ID INT AUTO_INCREMENT PRIMARY KEY, Dates DATETIME, Names VARCHAR(255),
  CreateBy VARCHAR(50), CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy VARCHAR(50), UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
