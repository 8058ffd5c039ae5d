-- Stand-in for the NEW library database (connection 2) that the program writes. It is another
-- product's data: only the tables and columns this code reads, writes or alters, spelled and
-- typed as the code treats them (AUTO_INCREMENT where the database assigns IDs, a plain key
-- where the code copies the source ID). No rows. Loaded by stubs/setup.sh into inlislite_new.

CREATE TABLE branchs (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE roles (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), IsActive TINYINT(1), Application_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE location_library (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE users (ID INT AUTO_INCREMENT PRIMARY KEY, UserName VARCHAR(50), Password VARCHAR(255), Fullname VARCHAR(255), EmailAddress VARCHAR(255),
  IsActive TINYINT(1), Branch_id INT, Role_id INT, IsCanResetUserPassword TINYINT(1), IsCanResetMemberPassword TINYINT(1),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE userloclibforcol (User_id INT, LocLib_id INT);
CREATE TABLE collectioncategorys (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));

CREATE TABLE master_jenis_identitas (ID INT AUTO_INCREMENT PRIMARY KEY, Nama VARCHAR(100));
CREATE TABLE master_pendidikan (ID INT AUTO_INCREMENT PRIMARY KEY, Nama VARCHAR(100));
CREATE TABLE agama (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100));
CREATE TABLE master_pekerjaan (ID INT AUTO_INCREMENT PRIMARY KEY, Pekerjaan VARCHAR(100));
CREATE TABLE jenis_permohonan (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100));
CREATE TABLE jenis_anggota (ID INT AUTO_INCREMENT PRIMARY KEY, JenisAnggota VARCHAR(100));
CREATE TABLE status_anggota (ID INT AUTO_INCREMENT PRIMARY KEY, Nama VARCHAR(100));
CREATE TABLE members (ID INT PRIMARY KEY, MemberNo VARCHAR(50), Fullname VARCHAR(255), PlaceOfBirth VARCHAR(255), DateOfBirth DATETIME,
  Address VARCHAR(255), AddressNow VARCHAR(255), Phone VARCHAR(50), InstitutionName VARCHAR(255), InstitutionAddress VARCHAR(255), InstitutionPhone VARCHAR(50),
  IdentityType_id INT, IdentityNo VARCHAR(100), EducationLevel_id INT, Agama_id INT, Sex_id INT, MaritalStatus_id INT, Job_id INT,
  RegisterDate DATETIME, EndDate DATETIME, MotherMaidenName VARCHAR(255), Email VARCHAR(255), JenisPermohonan_id INT, JenisAnggota_id INT,
  StatusAnggota_id INT, Branch_id INT, City VARCHAR(100), Province VARCHAR(100), CityNow VARCHAR(100), ProvinceNow VARCHAR(100), NoHp VARCHAR(50),
  NamaDarurat VARCHAR(255), TelpDarurat VARCHAR(50), AlamatDarurat VARCHAR(255), StatusHubunganDarurat VARCHAR(100), IsLunasBiayaPendaftaran TINYINT(1),
  TanggalBebasPustaka DATETIME,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE memberloanauthorizecategory (ID INT AUTO_INCREMENT PRIMARY KEY, Member_id INT, CategoryLoan_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100));
CREATE TABLE memberloanauthorizelocation (ID INT AUTO_INCREMENT PRIMARY KEY, Member_id INT, LocationLoan_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100));

CREATE TABLE worksheets (ID INT PRIMARY KEY, Code VARCHAR(10), Name VARCHAR(255), Format_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE fields (ID INT AUTO_INCREMENT PRIMARY KEY, Tag VARCHAR(3), Name VARCHAR(255), Fixed TINYINT(1), Enabled TINYINT(1), Length INT,
  Repeatable TINYINT(1), Mandatory TINYINT(1), IsCustomable TINYINT(1), Format_id INT, Group_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100));
CREATE TABLE fielddatas (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255));
CREATE TABLE fieldindicator1s (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255));
CREATE TABLE fieldindicator2s (ID INT AUTO_INCREMENT PRIMARY KEY, Field_id INT, Code VARCHAR(10), Name VARCHAR(255));
CREATE TABLE worksheetfields (ID INT AUTO_INCREMENT PRIMARY KEY, Worksheet_id INT, Field_id INT);
CREATE TABLE catalogs (ID INT AUTO_INCREMENT PRIMARY KEY, ControlNumber VARCHAR(50), BIBID VARCHAR(50), Title VARCHAR(1000), Author VARCHAR(700),
  Edition VARCHAR(255), Publisher VARCHAR(255), PublishLocation VARCHAR(255), PublishYear VARCHAR(255), Publikasi VARCHAR(700), Subject VARCHAR(700),
  PhysicalDescription VARCHAR(255), ISBN VARCHAR(700), CallNumber VARCHAR(700), Note VARCHAR(700), Languages VARCHAR(255), DeweyNo VARCHAR(255),
  ApproveDateOPAC DATETIME, IsOPAC TINYINT(1), IsBNI TINYINT(1), IsKIN TINYINT(1), CoverURL VARCHAR(255), MARC_LOC TEXT, Worksheet_id INT, Branch_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE quarantined_catalogs (ID INT AUTO_INCREMENT PRIMARY KEY, Publisher VARCHAR(255), PublishLocation VARCHAR(255), PublishYear VARCHAR(255),
  Publikasi VARCHAR(700));
CREATE TABLE catalog_ruas (ID INT AUTO_INCREMENT PRIMARY KEY, CatalogID INT, Tag VARCHAR(3), Indicator1 VARCHAR(1), Indicator2 VARCHAR(1),
  Value TEXT, Sequence INT);
CREATE TABLE catalog_subruas (ID INT AUTO_INCREMENT PRIMARY KEY, RuasID INT, SubRuas VARCHAR(1), Value TEXT, Sequence INT);
CREATE TABLE catalogfiles (ID INT PRIMARY KEY, Catalog_id INT, FileURL VARCHAR(255), FileFlash VARCHAR(255), IsPublish INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE historydata (ID INT PRIMARY KEY, Action VARCHAR(50), TableName VARCHAR(100), IDRef VARCHAR(50), Note TEXT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100));
CREATE TABLE modelhistory (ID INT, date DATETIME, `table` VARCHAR(100), field_name VARCHAR(100), field_id VARCHAR(50), old_value TEXT,
  new_value TEXT, type INT, user_id INT);

CREATE TABLE currency (Currency VARCHAR(10) PRIMARY KEY, Description VARCHAR(255));
CREATE TABLE partners (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255), Address VARCHAR(255), Phone VARCHAR(50), Fax VARCHAR(50),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE locations (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), Description VARCHAR(255), LocationLibrary_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionrules (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionmedias (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255), Worksheet_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionsources (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionstatus (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collections (ID INT PRIMARY KEY, NomorBarcode VARCHAR(50), NoInduk VARCHAR(50), RFID VARCHAR(50), Currency VARCHAR(10),
  Price DECIMAL(18,2), PriceType VARCHAR(50), TanggalPengadaan DATETIME, CallNumber VARCHAR(255), Catalog_id INT, Branch_id INT, Partner_id INT,
  Location_id INT, Rule_id INT, Category_id INT, Media_id INT, Source_id INT, Status_id INT, Location_Library_id INT,
  Keterangan_Sumber VARCHAR(255), IsVerified TINYINT(1),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionloans (ID BIGINT PRIMARY KEY, CollectionCount INT, LateCount INT, ExtendCount INT, LoanCount INT, ReturnCount INT,
  Member_id INT, Branch_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE collectionloanitems (ID INT AUTO_INCREMENT PRIMARY KEY, CollectionLoan_id BIGINT, LoanDate DATETIME, DueDate DATETIME,
  ActualReturn DATETIME, LateDays INT, LoanStatus VARCHAR(50), Collection_id INT, member_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));

CREATE TABLE membersonline (ID INT AUTO_INCREMENT PRIMARY KEY, NoAnggota VARCHAR(50), NickName VARCHAR(100), Email VARCHAR(255),
  Password VARCHAR(255), Activation_Code VARCHAR(255), Status VARCHAR(50), LocationLoanId INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE tujuan_kunjungan (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), TujuanKunjungan VARCHAR(255), Member INT, NonMember INT,
  Rombongan INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE memberguesses (ID INT PRIMARY KEY, NoAnggota VARCHAR(50), Nama VARCHAR(255), Profesi_id INT, PendidikanTerakhir_id INT,
  JenisKelamin_id INT, Alamat VARCHAR(255), Deskripsi VARCHAR(255), LocationLoans_Id INT, Location_id INT, TujuanKunjungan_id INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE groupguesses (ID INT PRIMARY KEY, NamaKetua VARCHAR(255), NomerTelponKetua VARCHAR(50), AsalInstansi VARCHAR(255),
  AlamatInstansi VARCHAR(255), CountPersonel INT, CountPNS INT, CountPSwasta INT, CountPeneliti INT, CountGuru INT, CountDosen INT,
  CountPensiunan INT, CountTNI INT, CountWiraswasta INT, CountPelajar INT, CountMahasiswa INT, CountLainnya INT, CountSD INT, CountSMP INT,
  CountSMA INT, CountD1 INT, CountD2 INT, CountD3 INT, CountS1 INT, CountS2 INT, CountS3 INT, CountLaki INT, CountPerempuan INT,
  TujuanKunjungan_ID INT, Location_ID INT, LocationLoans_ID INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE jenis_pelanggaran (ID INT AUTO_INCREMENT PRIMARY KEY, JenisPelanggaran VARCHAR(255), Keterangan VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE jenis_denda (ID INT AUTO_INCREMENT PRIMARY KEY, Code VARCHAR(50), Name VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE pelanggaran (ID INT PRIMARY KEY, CollectionLoan_id BIGINT, CollectionLoanItem_id INT, Collection_id INT, Member_id INT,
  JenisPelanggaran_id INT, JenisDenda_id INT, JumlahDenda DECIMAL(18,2), JumlahSuspend INT, Paid TINYINT(1),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE requestcatalog (ID INT PRIMARY KEY, Type VARCHAR(50), Title VARCHAR(1000), Subject VARCHAR(255), Author VARCHAR(255),
  PublishLocation VARCHAR(255), PublishYear VARCHAR(50), Publisher VARCHAR(255), Comments VARCHAR(1000), MemberID INT, CallNumber VARCHAR(255),
  ControlNumber VARCHAR(50), DateRequest DATETIME, Status VARCHAR(50), WorksheetID INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE stockopname (ID INT PRIMARY KEY, ProjectName VARCHAR(255), TglMulai DATETIME, Tahun VARCHAR(10), Koordinator VARCHAR(255),
  Keterangan VARCHAR(1000),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE stockopnamedetail (ID INT PRIMARY KEY, StockOpnameID INT, CollectionID INT, PrevLocationID INT, CurrentLocationID INT,
  PrevCollectionRuleID INT, CurrentCollectionRuleID INT, PrevStatusID INT, CurrentStatusID INT,
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
CREATE TABLE holidays (ID INT PRIMARY KEY, Dates DATETIME, Names VARCHAR(255),
  CreateBy INT, CreateDate DATETIME, CreateTerminal VARCHAR(100), UpdateBy INT, UpdateDate DATETIME, UpdateTerminal VARCHAR(100));
