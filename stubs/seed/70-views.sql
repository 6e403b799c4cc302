-- Seed of the query views, logs, notices and messages (issue 8 pages).
-- Log lines name the template they were about (rtId, may be empty).
ALTER TABLE logs ADD COLUMN rtId TEXT NOT NULL DEFAULT '';
INSERT INTO logs (logTime, userId, funcName, descr, appNo, logType, rtId) VALUES
  ('2026-12-02 10:15:00', 1, '报表 - 保存', '保存费用报销单', 3, 2, '1'),
  ('2026-12-03 14:30:00', 2, '报表 - 保存', '保存费用报销单', 3, 2, '1'),
  ('2026-12-03 16:00:00', 2, '报表 - 删除', '删除一张费用报销单', 3, 2, '1');

INSERT INTO notices (id, title, content, db, creTime, validDays) VALUES
  (2, '系统维护通知', '本周六 20:00 起系统停机维护两小时。' || char(13, 10) || '维护期间请勿提交报表。', 'ESApp1', '2026-12-05 08:30:00', 3650),
  (3, '旧版模板停用', '旧版费用报销单已停用。', 'ESApp1', '2025-01-01 08:00:00', 30);

-- Messages the server sends to a user (new work items, notices ...).
CREATE TABLE messages (id INTEGER PRIMARY KEY AUTOINCREMENT, userId INTEGER NOT NULL, sendTime TEXT NOT NULL, content TEXT);
INSERT INTO messages (userId, sendTime, content) VALUES
  (2, '2026-12-03 14:31:00', '您有一张费用报销单待审批。');

-- Saved query views: sqlText is the view's query over the store.
CREATE TABLE qrys (id INTEGER PRIMARY KEY, name TEXT NOT NULL, sqlText TEXT NOT NULL, canExport INTEGER NOT NULL DEFAULT 1);
INSERT INTO qrys VALUES
  (1, '用户一览', 'select u.login as 登录名, u.name as 姓名, coalesce(d.name, '''') as 部门 from users u left join depts d on d.id = u.deptId', 1),
  (2, '操作日志', 'select l.logTime as 时间, coalesce(u.name, '''') as 操作人, l.descr as 内容 from logs l left join users u on u.id = l.userId', 0);

-- Standard (pop-up) lists: the data table each reads, and its fields (baseType 1 number, 2 text, 3 date, 4 date and time).
CREATE TABLE stdLists (id INTEGER PRIMARY KEY, name TEXT NOT NULL UNIQUE, dtId INTEGER NOT NULL, dtName TEXT NOT NULL);
INSERT INTO stdLists VALUES (1, '人员列表', 1, 'users'), (2, '部门列表', 2, 'depts');
CREATE TABLE stdListFlds (listId INTEGER NOT NULL, seq INTEGER NOT NULL, fldId INTEGER NOT NULL, fldName TEXT NOT NULL,
  dispName TEXT NOT NULL, baseType INTEGER NOT NULL DEFAULT 2);
INSERT INTO stdListFlds VALUES (1, 1, 11, 'login', '登录名', 2), (1, 2, 12, 'name', '姓名', 2), (1, 3, 13, 'deptId', '部门编号', 1),
  (2, 1, 21, 'id', '编号', 1), (2, 2, 22, 'name', '名称', 2);
