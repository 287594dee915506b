-- Stand-in for the wider product's SQL Server database: the plainest SQLite tables that the
-- statements of src/SmartIMSService.daSchema and SmartIMSService.CompressDataToRecord need.
-- Make it with: sqlite3 SmartIBank.db < stubs/SmartIBank.sql
CREATE TABLE AcUser (AcUserID TEXT PRIMARY KEY, PwdLogin TEXT NOT NULL, PwdStatus TEXT NOT NULL DEFAULT 'ACTIVE', FailCount INTEGER NOT NULL DEFAULT 0, FailLimit INTEGER NOT NULL DEFAULT 3);
CREATE TABLE AcUserBarred (AcUserBarredID TEXT PRIMARY KEY, AcUserID TEXT, BarredDate TEXT, BarredReason TEXT, CreateBy TEXT, CreateDate TEXT, EditBy TEXT, EditDate TEXT, Stamp TEXT);
CREATE TABLE AcCusApproval (AcCusApprovalID TEXT PRIMARY KEY, RequestorID TEXT, ApproverID TEXT);
CREATE TABLE AcFileCompressed (AcFileCompressedID TEXT PRIMARY KEY, FileName TEXT, FileSource TEXT, FileCompressed BLOB, CreateDate TEXT);
