-- Schema of the log database Datas/log2.mdb. The log database is kept in a SQLite file by the
-- Jet stand-in (stubs/JetSqlite), which runs this file when the database does not exist yet.
-- Dates are DATETIME columns holding the text 'yyyy-MM-dd HH:mm:ss'. Text compares without
-- regard to case, as in Jet.

-- Agencies. AppSettings.OrgID (3181) is the agency the program logs its checks under;
-- XMLFile checks the first 10 characters of a package's agency code against OrgCode.
CREATE TABLE Orgs (
  OrgID INTEGER PRIMARY KEY AUTOINCREMENT,
  OrgCode TEXT COLLATE NOCASE,
  OrgFullName TEXT COLLATE NOCASE
);
INSERT INTO Orgs (OrgID, OrgCode, OrgFullName) VALUES (3181, '0000000000', '測試機關');

-- Error categories read by AppSettings.XMLErrorCollection: the XMLFile驗證結果 values.
CREATE TABLE ErrorCategory (
  CategoryID INTEGER PRIMARY KEY,
  CategoryDescription TEXT COLLATE NOCASE
);
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (0, '無錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (1, '格式錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (2, '資料錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (4, '簽章錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (8, '時戳錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (16, '憑證錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (32, '文件型別未指定');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (64, '外部檔案雜湊值錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (128, '外部檔案遺失');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (256, '外部檔案不符規定');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (512, '其他錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (1024, '不合法的XML');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (2048, '不是封裝檔');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (4096, '尚未驗證');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (8192, '無法驗證');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (16384, '編碼錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (32768, '檔案路徑錯誤');
INSERT INTO ErrorCategory (CategoryID, CategoryDescription) VALUES (65536, '文書本文檔錯誤');

-- One row per checked file (writeLog, diFileErrorRecord); read by Query and the sampling.
CREATE TABLE Files (
  FileID INTEGER PRIMARY KEY AUTOINCREMENT,
  FileName TEXT COLLATE NOCASE,
  CheckDate DATETIME,
  OrgID INTEGER,
  ErrorMessage TEXT COLLATE NOCASE,
  PlanNo TEXT COLLATE NOCASE
);

-- The packages of an appraisal plan (F.9 insert, F.11 updates, F.17/F.18 reads).
CREATE TABLE DataMate (
  PlanNo TEXT COLLATE NOCASE,
  DocNo TEXT COLLATE NOCASE,
  FileNo TEXT COLLATE NOCASE,
  FilePath TEXT COLLATE NOCASE,
  CreateDate TEXT COLLATE NOCASE,
  EnveFileType TEXT COLLATE NOCASE,
  KeepYear TEXT COLLATE NOCASE,
  CreateYear TEXT COLLATE NOCASE,
  DestYear TEXT COLLATE NOCASE,
  RunDate DATETIME,
  EnveFormatType TEXT COLLATE NOCASE,
  EnveVer TEXT COLLATE NOCASE,
  EnvelomentLen TEXT COLLATE NOCASE,
  OrgSignLen TEXT COLLATE NOCASE,
  PerSignLen TEXT COLLATE NOCASE,
  TdesLen TEXT COLLATE NOCASE,
  EnvelomentAlg TEXT COLLATE NOCASE,
  OrgSignAlog TEXT COLLATE NOCASE,
  PerSignAlog TEXT COLLATE NOCASE,
  TdesAlog TEXT COLLATE NOCASE,
  HashAlog TEXT COLLATE NOCASE
);

-- Findings of an appraisal plan (F.13).
CREATE TABLE CheckResult (
  PlanNo TEXT COLLATE NOCASE,
  Num TEXT COLLATE NOCASE,
  DocNo TEXT COLLATE NOCASE,
  FileNo TEXT COLLATE NOCASE,
  CheckItem TEXT COLLATE NOCASE,
  ErrorDesc TEXT COLLATE NOCASE,
  FilePath TEXT COLLATE NOCASE
);

-- The sampled packages of a plan (F.10 insert, F.13 read).
CREATE TABLE SamplingData (
  PlanNo TEXT COLLATE NOCASE,
  DocNo TEXT COLLATE NOCASE,
  FileNo TEXT COLLATE NOCASE,
  FilePath TEXT COLLATE NOCASE,
  Title TEXT COLLATE NOCASE,
  EnveFileType TEXT COLLATE NOCASE,
  EnveVer TEXT COLLATE NOCASE,
  ErrorInfo TEXT COLLATE NOCASE,
  EnveFormatType TEXT COLLATE NOCASE
);

-- File versions found in a plan's packages (F.11 insert, F.13 read).
CREATE TABLE FileInfo (
  PlanNo TEXT COLLATE NOCASE,
  FileName TEXT COLLATE NOCASE,
  Type TEXT COLLATE NOCASE,
  Version TEXT COLLATE NOCASE,
  CreateYear TEXT COLLATE NOCASE,
  KeepYear TEXT COLLATE NOCASE,
  DocNo TEXT COLLATE NOCASE,
  FilePath TEXT COLLATE NOCASE,
  DocYear TEXT COLLATE NOCASE
);

-- The files of each document of a plan (F.11 insert, F.13 read).
CREATE TABLE FileInfoList (
  PlanNo TEXT COLLATE NOCASE,
  FileName TEXT COLLATE NOCASE,
  Type TEXT COLLATE NOCASE,
  DocNo TEXT COLLATE NOCASE,
  FilePath TEXT COLLATE NOCASE
);

-- History records of the appraisal (F.10 insert, F.18 read).
CREATE TABLE HistoryInfo (
  HistoryItem TEXT COLLATE NOCASE,
  HistoryPlanNo TEXT COLLATE NOCASE,
  HistoryRangeS TEXT COLLATE NOCASE,
  HistoryRangeE TEXT COLLATE NOCASE,
  HistoryDate TEXT COLLATE NOCASE,
  HistoryOnLineAmount TEXT COLLATE NOCASE,
  HistoryPaperAmount TEXT COLLATE NOCASE
);
