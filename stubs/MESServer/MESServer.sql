-- Stand-in for the MES application server's database: the tables and a few rows that the
-- client library reads, for the example program's screens frmExampleQuery (a query screen on
-- frmBasisTemplat) and frmExampleDef (a definition screen on frmDefTemplat), user ADMIN.
-- Loaded into SQLite in memory when the server starts.

-- System functions; ControlPriv 1 puts the function's controls under ExeGroupControlPriv.
CREATE TABLE SysFunction (FunctionNo TEXT PRIMARY KEY, FormName TEXT, FunctionKey TEXT, ExecutionFile TEXT, ControlPriv INTEGER, ModuleNo TEXT);
INSERT INTO SysFunction VALUES ('EXP0001', 'frmExampleQuery', 'EXQ-01', 'MESSeries.exe', 1, 'SYS');
INSERT INTO SysFunction VALUES ('EXP0002', 'frmExampleDef', 'EXD-01', 'MESSeries.exe', 1, 'SYS');
INSERT INTO SysFunction VALUES ('EXP0003', 'frmExampleReport', 'EXR-01', 'ExampleReport.dll', 0, 'RPT');

-- The functions each user may run.
CREATE TABLE UserPriv (UserNo TEXT, FunctionNo TEXT);
INSERT INTO UserPriv VALUES ('ADMIN', 'EXP0001');
INSERT INTO UserPriv VALUES ('ADMIN', 'EXP0002');

-- Function controls: UpdateDBFlag 1 disables the control (ExeGroupControlPriv).
CREATE TABLE SysFunctionControl (FunctionNo TEXT, ControlName TEXT, UpdateDBFlag INTEGER);
INSERT INTO SysFunctionControl VALUES ('EXP0002', 'btnApply', 1);
INSERT INTO SysFunctionControl VALUES ('EXP0002', 'btnConfirm', 1);
INSERT INTO SysFunctionControl VALUES ('EXP0001', 'btnQuery', 0);

-- Controls a user may use even when the function control disables them.
CREATE TABLE UserUsableControl (UserNo TEXT, FunctionNo TEXT, ControlName TEXT);
INSERT INTO UserUsableControl VALUES ('ADMIN', 'EXP0002', 'btnConfirm');

-- Issue control per form (ExeIssueControl by form): only controls with EditFlag 1 stay editable.
CREATE TABLE IssueControl (FormName TEXT, ControlName TEXT, EditFlag INTEGER);
INSERT INTO IssueControl VALUES ('frmExampleQuery', 'btnQuery', 1);
INSERT INTO IssueControl VALUES ('frmExampleQuery', 'txtSearchFieldValue', 1);
INSERT INTO IssueControl VALUES ('frmExampleQuery', 'cboSearchFieldValue', 1);
INSERT INTO IssueControl VALUES ('frmExampleQuery', 'cboSearchFieldName', 0);

CREATE TABLE SysActiveModule (ModuleNo TEXT, Active INTEGER);
INSERT INTO SysActiveModule VALUES ('SYS', 1);
INSERT INTO SysActiveModule VALUES ('WIP', 1);
INSERT INTO SysActiveModule VALUES ('RPT', 0);

-- Online help: which table describes a form's fields, a grid's columns or a tab page's fields.
CREATE TABLE SystemTableMap (ModuleNo TEXT, FormName TEXT, ControlName TEXT, TableName TEXT);
INSERT INTO SystemTableMap VALUES ('SYS', 'FRMEXAMPLEQUERY', 'FRMEXAMPLEQUERY', '');
INSERT INTO SystemTableMap VALUES ('SYS', 'FRMEXAMPLEQUERY', 'IUGPARTS', 'PART');
INSERT INTO SystemTableMap VALUES ('SYS', 'FRMEXAMPLEQUERY', 'TBPPART', 'PART');
INSERT INTO SystemTableMap VALUES ('SYS', 'FRMEXAMPLEDEF', 'FRMEXAMPLEDEF', 'PART');

-- Online help: form descriptions; the form's own row (ControlName = form name) carries the
-- help file, a zip holding AttachFile.Rtf (AttachFile_EN of the query screen is made at start).
CREATE TABLE SystemFormDesc (ModuleNo TEXT, FormName TEXT, ControlName TEXT, ItemName TEXT,
  Description_EN TEXT, Description_CHT TEXT, Description_CHS TEXT,
  AttachFile_EN BLOB, AttachFile_CHT BLOB, AttachFile_CHS BLOB);
INSERT INTO SystemFormDesc VALUES ('SYS', 'FRMEXAMPLEQUERY', 'FRMEXAMPLEQUERY', 'N/A', 'Example query screen', '範例查詢畫面', '范例查询画面', NULL, NULL, NULL);
INSERT INTO SystemFormDesc VALUES ('SYS', 'FRMEXAMPLEQUERY', 'LIKE1', 'LIKE1', 'Matches values that contain the text', '包含此文字的值', '包含此文字的值', NULL, NULL, NULL);
INSERT INTO SystemFormDesc VALUES ('SYS', 'FRMEXAMPLEDEF', 'FRMEXAMPLEDEF', 'N/A', 'Example definition screen', '範例定義畫面', '范例定义画面', NULL, NULL, NULL);

-- Online help: column descriptions of tables.
CREATE TABLE TableDesc (TableName TEXT, ColumnName TEXT, Description_CHT TEXT, Description_EN TEXT, Description_CHS TEXT, DataType INTEGER);
INSERT INTO TableDesc VALUES ('PART', 'PART_NO', '料號', 'Part number', '料号', 2);
INSERT INTO TableDesc VALUES ('PART', 'STATUS', '狀態', 'Status: A active, H on hold', '状态', 2);
INSERT INTO TableDesc VALUES ('PART', 'CREATOR', '建立者', 'Created by', '建立者', 2);
INSERT INTO TableDesc VALUES ('PART', 'CREATEDATE', '建立日期', 'Created on', '建立日期', 2);
INSERT INTO TableDesc VALUES ('PART', 'REVISER', '修改者', 'Revised by', '修改者', 2);
INSERT INTO TableDesc VALUES ('PART', 'REVISEDATE', '修改日期', 'Revised on', '修改日期', 2);
