-- Administration (part 004): departments' numbers and kinds, department administrators, designers,
-- role settings, template rights and fields, user-defined links, design rights, work to hand over.
-- The top department (number _root) stands for the whole company; outer units would hang under _out.
ALTER TABLE depts ADD COLUMN no TEXT NOT NULL DEFAULT '';
ALTER TABLE depts ADD COLUMN isOrg INTEGER NOT NULL DEFAULT 0;
ALTER TABLE depts ADD COLUMN isOuter INTEGER NOT NULL DEFAULT 0;
UPDATE depts SET no = '_root', isOrg = 1 WHERE id = 1;
UPDATE depts SET no = '0101' WHERE id = 2;
UPDATE depts SET no = '0102' WHERE id = 3;
CREATE TABLE deptAdmins (deptId INTEGER NOT NULL, userId INTEGER NOT NULL, PRIMARY KEY (deptId, userId));

ALTER TABLE users ADD COLUMN isDesigner INTEGER NOT NULL DEFAULT 0;
-- A second administrator (password admin) whose lists show two rows a page, a locked user and one more
-- (password 123456).
INSERT INTO users (id, login, name, pwd, deptId, isAdmin, locked) VALUES
  (60, 'sysadm', '赵六', '8c6976e5b5410415bde908bd4dee15dfb167a9c873fc4bb8a81f6f2ab448a918', 1, 1, 0),
  (61, 'zhouqi', '周七', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 1, 0, 1),
  (62, 'wuba', '吴八', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 1, 0, 0);
UPDATE users SET isDesigner = 1 WHERE id IN (1, 2, 3, 60, 61);
INSERT INTO gridStyles VALUES (60, 'CInRowNum', '2');

-- Roles: members of the built-in role "Dept Admin" may administer a department.
ALTER TABLE roles ADD COLUMN builtIn INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN canAssign INTEGER NOT NULL DEFAULT 1;
ALTER TABLE roles ADD COLUMN restrictDept INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN restrictDeptIds TEXT NOT NULL DEFAULT '';
ALTER TABLE roles ADD COLUMN restrictDeptNames TEXT NOT NULL DEFAULT '';
ALTER TABLE roles ADD COLUMN hasSuperRole INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN superRoleId INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN superRoleName TEXT NOT NULL DEFAULT '';
ALTER TABLE roles ADD COLUMN superDeptType INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN superDeptId INTEGER NOT NULL DEFAULT 0;
ALTER TABLE roles ADD COLUMN creUid INTEGER;
ALTER TABLE roles ADD COLUMN creUName TEXT;
ALTER TABLE roles ADD COLUMN updUid INTEGER;
ALTER TABLE roles ADD COLUMN updUName TEXT;
INSERT INTO roles (id, name, descr, builtIn, canAssign) VALUES (60, 'Dept Admin', '部门管理员', 1, 0), (61, '审计', '审计人员', 0, 1);
INSERT INTO userRoles VALUES (61, 60);

-- Template rights: authType 1 a user, 2 a role (within deptIds when deptScope is 1); c create, u update,
-- d delete, r read, prt print, export. 财务 (zhangsan) and the administrator may do all; 销售 (lisi,
-- wangwu) may read, write and print template 1 but neither start nor export its records.
CREATE TABLE tmpAcls (authId INTEGER PRIMARY KEY AUTOINCREMENT, rtId TEXT NOT NULL, authType INTEGER NOT NULL,
  roleId INTEGER NOT NULL DEFAULT 0, roleName TEXT NOT NULL DEFAULT '', userId INTEGER NOT NULL DEFAULT 0,
  userName TEXT NOT NULL DEFAULT '', deptIds TEXT NOT NULL DEFAULT '', deptNames TEXT NOT NULL DEFAULT '',
  deptScope INTEGER NOT NULL DEFAULT 0, c INTEGER NOT NULL DEFAULT 0, u INTEGER NOT NULL DEFAULT 0,
  d INTEGER NOT NULL DEFAULT 0, r INTEGER NOT NULL DEFAULT 0, prt INTEGER NOT NULL DEFAULT 0,
  saveLocal INTEGER NOT NULL DEFAULT 0, export INTEGER NOT NULL DEFAULT 0, readScope INTEGER NOT NULL DEFAULT 0,
  partInProc INTEGER NOT NULL DEFAULT 0, fillBySub INTEGER NOT NULL DEFAULT 0, fillBySuper INTEGER NOT NULL DEFAULT 0,
  selfUpd INTEGER NOT NULL DEFAULT 0, fldsEditable TEXT NOT NULL DEFAULT '', fldsHidden TEXT NOT NULL DEFAULT '',
  byFlds TEXT NOT NULL DEFAULT '', expSpec TEXT NOT NULL DEFAULT '', expDesc TEXT NOT NULL DEFAULT '');
INSERT INTO tmpAcls (rtId, authType, roleId, roleName, userId, userName, c, u, d, r, prt, export) VALUES
  ('1', 2, 1, '财务', 0, '', 1, 1, 1, 1, 1, 1), ('1', 2, 2, '销售', 0, '', 0, 1, 0, 1, 1, 0), ('1', 1, 0, '', 1, '系统管理员', 1, 1, 1, 1, 1, 1);

-- User-defined links and the roles (within departments) that may use them.
CREATE TABLE outerLinks (id INTEGER PRIMARY KEY, name TEXT NOT NULL, url TEXT NOT NULL DEFAULT '', descr TEXT NOT NULL DEFAULT '',
  classId INTEGER NOT NULL DEFAULT 0, className TEXT NOT NULL DEFAULT '', classFullName TEXT NOT NULL DEFAULT '',
  ifShow INTEGER NOT NULL DEFAULT 1, ifOpen INTEGER NOT NULL DEFAULT 0, paras TEXT NOT NULL DEFAULT '',
  creUid INTEGER, creUName TEXT, creTime TEXT);
CREATE TABLE outerLinkAcls (linkId INTEGER NOT NULL, roleId INTEGER NOT NULL, roleName TEXT NOT NULL DEFAULT '',
  deptIds TEXT NOT NULL DEFAULT '', deptNames TEXT NOT NULL DEFAULT '');
INSERT INTO outerLinks (id, name, url, descr, classId, className, classFullName, ifShow, ifOpen, paras, creUid, creUName, creTime)
  VALUES (1, '公司网站', 'example.com', '公司主页', 0, '', '常用链接', 1, 1, 'user|1', 1, '系统管理员', '2026-12-01 09:00:00');
INSERT INTO outerLinkAcls VALUES (1, 1, '财务', '', '');

-- Design rights: objType tmp, std, dd, dt or qry; a null flag is a right the object does not have.
CREATE TABLE designAcls (userId INTEGER NOT NULL, objType TEXT NOT NULL, name TEXT NOT NULL, cre INTEGER NOT NULL DEFAULT 0,
  dgn INTEGER, qry INTEGER, rewrite INTEGER, map INTEGER);
INSERT INTO designAcls VALUES (60, 'tmp', '费用报销单', 1, 1, NULL, NULL, NULL), (60, 'qry', '报销查询', 1, NULL, 1, NULL, NULL);

-- A record of template 1 whose work waits for zhouqi.
INSERT INTO cases (rcId, rtId, creBy, creDate) VALUES ('R60-1', '1', 61, '2026-12-02 10:00:00');
INSERT INTO workItems (wiId, rcId, userId, state) VALUES ('W60-1', 'R60-1', 61, 0);
