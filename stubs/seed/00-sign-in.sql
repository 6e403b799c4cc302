-- Seed of the server stand-in's store (see ESCommon/Store.vb), run once when the database file is made:
-- what signing in needs.
-- Passwords are kept as SHA-256 hex digests.
CREATE TABLE home (id INTEGER PRIMARY KEY, CompanyName TEXT, Address TEXT, Zip TEXT, Tel TEXT, Fax TEXT,
  Email TEXT, WebUrl TEXT, BankName TEXT, BankAccount TEXT, TaxNo TEXT, jPerson TEXT, acctDay INTEGER,
  acctTime INTEGER, AllowOuter INTEGER, AutoRegUser INTEGER, RegPrompt TEXT, useOTPAuth INTEGER);
INSERT INTO home VALUES (1, '示例公司', '示例路 1 号', '100000', '010-12345678', '010-12345679',
  'info@example.com', 'http://example.com', '示例银行', '6222000000000000', '91110000000000000X', '张总', 1,
  0, 0, 1, '请填写真实姓名，管理员审核后开通。', 0);

CREATE TABLE depts (id INTEGER PRIMARY KEY, name TEXT NOT NULL, parentId INTEGER NOT NULL DEFAULT 0);
INSERT INTO depts VALUES (1, '总公司', 0), (2, '财务部', 1), (3, '销售部', 1);

CREATE TABLE users (id INTEGER PRIMARY KEY, login TEXT NOT NULL UNIQUE COLLATE NOCASE, name TEXT NOT NULL,
  pwd TEXT NOT NULL, deptId INTEGER, isAdmin INTEGER NOT NULL DEFAULT 0, mustChgPwd INTEGER NOT NULL DEFAULT 0,
  locked INTEGER NOT NULL DEFAULT 0, pwdErrors INTEGER NOT NULL DEFAULT 0, useOtp INTEGER NOT NULL DEFAULT 0,
  email TEXT, builtIn INTEGER NOT NULL DEFAULT 0,
  showDoneWi INTEGER NOT NULL DEFAULT 0, wiDateUnit INTEGER NOT NULL DEFAULT 2, wiDateNum INTEGER NOT NULL DEFAULT 1,
  showFields TEXT NOT NULL DEFAULT '');
INSERT INTO users (id, login, name, pwd, deptId, isAdmin, mustChgPwd, builtIn) VALUES
  (1, 'admin', '系统管理员', '8c6976e5b5410415bde908bd4dee15dfb167a9c873fc4bb8a81f6f2ab448a918', 1, 1, 0, 1),
  (2, 'zhangsan', '张三', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 2, 0, 0, 0),
  (3, 'lisi', '李四', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 3, 0, 0, 0),
  (4, 'wangwu', '王五', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 3, 0, 1, 0);

CREATE TABLE roles (id INTEGER PRIMARY KEY, name TEXT NOT NULL, descr TEXT);
INSERT INTO roles VALUES (1, '财务', '财务人员'), (2, '销售', '销售人员');
CREATE TABLE userRoles (userId INTEGER NOT NULL, roleId INTEGER NOT NULL, PRIMARY KEY (userId, roleId));
INSERT INTO userRoles VALUES (2, 1), (3, 2), (4, 2);

CREATE TABLE sessions (sesId TEXT PRIMARY KEY, userId INTEGER NOT NULL, appNo INTEGER, clientIp TEXT,
  clientName TEXT, startTime TEXT NOT NULL);

CREATE TABLE logs (id INTEGER PRIMARY KEY AUTOINCREMENT, logTime TEXT NOT NULL, userId INTEGER, sesId TEXT,
  funcName TEXT, descr TEXT, appNo INTEGER, logType INTEGER);
INSERT INTO logs (logTime, userId, funcName, descr, appNo, logType) VALUES
  ('2026-12-01 09:00:00', 1, '系统 - 登录', '登录', 3, 2);

CREATE TABLE notices (id INTEGER PRIMARY KEY, title TEXT NOT NULL, content TEXT, rcId TEXT NOT NULL DEFAULT '',
  db TEXT NOT NULL DEFAULT '', creTime TEXT NOT NULL, validDays INTEGER NOT NULL DEFAULT 30,
  noticeType INTEGER NOT NULL DEFAULT 1);
INSERT INTO notices (id, title, content, db, creTime, validDays) VALUES
  (1, '年终结账通知', '请各部门于本月25日前提交报表。', 'ESApp1', '2026-12-01 09:00:00', 3650);

-- Deputies: clientId lets agentUserId work on its behalf.
CREATE TABLE agents (clientId INTEGER NOT NULL, agentUserId INTEGER NOT NULL, sphere INTEGER NOT NULL DEFAULT 0,
  tmpIds TEXT NOT NULL DEFAULT '', beginTime TEXT, dueTime TEXT, createTime TEXT, style INTEGER NOT NULL DEFAULT 0,
  state INTEGER NOT NULL DEFAULT 0);

-- Template classes, templates and their tables.
CREATE TABLE tmpClasses (id INTEGER PRIMARY KEY, name TEXT NOT NULL, parentId INTEGER NOT NULL DEFAULT 0);
INSERT INTO tmpClasses VALUES (1, '财务报表', 0);
CREATE TABLE tmps (rtId TEXT PRIMARY KEY, name TEXT NOT NULL, classId INTEGER NOT NULL, version INTEGER NOT NULL DEFAULT 1);
INSERT INTO tmps VALUES ('1', '费用报销单', 1, 1);
CREATE TABLE xlTables (id INTEGER PRIMARY KEY, rtId TEXT NOT NULL, name TEXT NOT NULL, alias TEXT NOT NULL DEFAULT '',
  style INTEGER NOT NULL DEFAULT 1);
INSERT INTO xlTables VALUES (1, '1', '报销单主表', '', 1), (2, '1', '报销明细', '', 2);

-- Records and work items; lockedBy is the user who has the record or item open for editing.
CREATE TABLE cases (rcId TEXT PRIMARY KEY, rtId TEXT NOT NULL, lockedBy INTEGER, creBy INTEGER, creDate TEXT);
CREATE TABLE workItems (wiId TEXT PRIMARY KEY, rcId TEXT NOT NULL, userId INTEGER NOT NULL, state INTEGER NOT NULL DEFAULT 0,
  lockedBy INTEGER);
-- Automatic numbers handed out to an open record and not yet saved.
CREATE TABLE autoIdOrders (id INTEGER PRIMARY KEY AUTOINCREMENT, sesId TEXT NOT NULL, rcId TEXT, wiId TEXT, val TEXT);

-- Grid styles of users (ESWCom10.DataGridStyle): one row a property.
CREATE TABLE gridStyles (userId INTEGER NOT NULL, prop TEXT NOT NULL, val TEXT, PRIMARY KEY (userId, prop));
