-- Seed of the server stand-in's store: what the main frame, its menus and the to-do list need.

-- Work items: state 0 waiting, 1 in progress, 2 done; state1 1 once the user has taken (opened) it;
-- isFirst 2 on a record's first step (deleting it deletes the record).
ALTER TABLE workItems ADD COLUMN tName TEXT NOT NULL DEFAULT '';
ALTER TABLE workItems ADD COLUMN wiDesc TEXT NOT NULL DEFAULT '';
ALTER TABLE workItems ADD COLUMN creDate TEXT;
ALTER TABLE workItems ADD COLUMN dlDate TEXT;
ALTER TABLE workItems ADD COLUMN comDate TEXT;
ALTER TABLE workItems ADD COLUMN state1 INTEGER NOT NULL DEFAULT 0;
ALTER TABLE workItems ADD COLUMN isFirst INTEGER NOT NULL DEFAULT 0;
ALTER TABLE workItems ADD COLUMN openTime TEXT;

INSERT INTO cases (rcId, rtId, lockedBy, creBy, creDate) VALUES ('RC0001', '1', NULL, 3, '2026-12-10 09:30:00'),
  ('RC0002', '1', NULL, 4, '2026-12-12 14:00:00'), ('RC0003', '1', NULL, 2, '2026-12-13 10:00:00');
INSERT INTO workItems (wiId, rcId, userId, state, tName, wiDesc, creDate, dlDate, comDate, isFirst) VALUES
  ('WI0001', 'RC0001', 3, 2, '填报', '差旅费报销', '2026-12-10 09:30:00', NULL, '2026-12-10 09:30:00', 2),
  ('WI0002', 'RC0001', 2, 0, '财务审核', '李四的差旅费报销，请审核', '2026-12-10 09:30:00', '2027-01-31 18:00:00', NULL, 0),
  ('WI0003', 'RC0002', 4, 2, '填报', '办公用品报销', '2026-12-12 14:00:00', NULL, '2026-12-12 14:00:00', 2),
  ('WI0004', 'RC0002', 2, 0, '财务审核', '王五的办公用品报销，请审核', '2026-12-12 14:00:00', '2026-12-14 18:00:00', NULL, 0),
  ('WI0005', 'RC0003', 2, 2, '填报', '培训费报销', '2026-12-13 10:00:00', NULL, '2026-12-13 10:00:00', 2),
  ('WI0006', 'RC0003', 3, 0, '部门审批', '张三的培训费报销，请审批', '2026-12-13 10:00:00', '2027-01-15 18:00:00', NULL, 0),
  ('WI0007', 'RC0002', 3, 0, '部门审批', '王五的办公用品报销，请审批', '2026-12-12 14:00:00', '2027-01-10 18:00:00', NULL, 0),
  ('WI0008', 'RC0002', 1, 0, '财务审核', '王五的办公用品报销，请复核', '2026-12-12 14:00:00', '2027-01-20 18:00:00', NULL, 0);

-- Users: noAgent (may name no deputies), mgrId (manager), the window opened at sign-in (dftWin 4:
-- a new record of template dftRtId).
ALTER TABLE users ADD COLUMN noAgent INTEGER NOT NULL DEFAULT 0;
ALTER TABLE users ADD COLUMN mgrId INTEGER;
ALTER TABLE users ADD COLUMN dftWin INTEGER NOT NULL DEFAULT 0;
ALTER TABLE users ADD COLUMN dftRtId TEXT NOT NULL DEFAULT '';
UPDATE users SET mgrId = 3 WHERE id = 4;

-- zhangsan has named lisi as deputy for all templates (sphere 1); a deputy's session works on behalf of the user in onBehalfOf.
INSERT INTO agents (clientId, agentUserId, sphere, tmpIds, beginTime, dueTime, createTime, style, state) VALUES
  (2, 3, 1, '', '2026-12-01 00:00:00', NULL, '2026-12-01 00:00:00', 0, 0);
ALTER TABLE sessions ADD COLUMN onBehalfOf INTEGER;

-- Requests to become a user (main/userreq.aspx), for the administrator to accept.
CREATE TABLE userReqs (id INTEGER PRIMARY KEY AUTOINCREMENT, isOuter INTEGER NOT NULL, name TEXT NOT NULL,
  login TEXT NOT NULL COLLATE NOCASE, pwd TEXT NOT NULL, company TEXT, address TEXT, zip TEXT, tel TEXT, dept TEXT,
  mobile TEXT, email TEXT, attribute TEXT, reqTime TEXT NOT NULL);
