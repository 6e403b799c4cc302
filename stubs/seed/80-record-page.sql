-- Seed of the server stand-in's store: what saving a record does to its work items.
-- wfTasks: the template's tasks in the order seq; who may do a task: the users of roles/depts
-- (comma lists); exceptCom 1 leaves out the user who saves; flag 0 (in sequence) allows no draft.
ALTER TABLE wfTasks ADD COLUMN rtId TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN seq INTEGER NOT NULL DEFAULT 0;
ALTER TABLE wfTasks ADD COLUMN roles TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN depts TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN exceptCom INTEGER NOT NULL DEFAULT 0;
INSERT INTO wfTasks (id, name, flag, canReturn, saveCaption, rtId, seq, roles, depts, exceptCom) VALUES
  (1, '填报', 0, 0, '', '1', 1, '', '', 0),
  (2, '部门审批', 0, 1, '', '1', 2, '2', '', 0),
  (3, '财务审核', 1, 1, '', '1', 3, '1', '2', 0);

-- Templates: promptNext (after saving a new record, offer the next one), popWinOnSave (always show
-- the save dialog).
ALTER TABLE tmps ADD COLUMN promptNext INTEGER NOT NULL DEFAULT 1;
ALTER TABLE tmps ADD COLUMN popWinOnSave INTEGER NOT NULL DEFAULT 0;

-- The values of the records that the work items are about.
INSERT INTO caseData (rcId, tId, rowNo, fldId, v) VALUES
  ('RC0001', 1, 1, 1, '李四'), ('RC0001', 1, 1, 2, '销售部'), ('RC0001', 1, 1, 3, '2026-12-10'), ('RC0001', 1, 1, 4, '上海出差'),
  ('RC0001', 2, 1, 5, '交通'), ('RC0001', 2, 1, 6, '往返机票'), ('RC0001', 2, 1, 7, '2'), ('RC0001', 2, 1, 8, '800'), ('RC0001', 2, 1, 9, '1600'),
  ('RC0001', 1, 1, 11, '1600'),
  ('RC0002', 1, 1, 1, '王五'), ('RC0002', 1, 1, 2, '销售部'), ('RC0002', 1, 1, 3, '2026-12-12'), ('RC0002', 1, 1, 4, '办公用品'),
  ('RC0002', 2, 1, 5, '办公'), ('RC0002', 2, 1, 6, '打印纸'), ('RC0002', 2, 1, 7, '10'), ('RC0002', 2, 1, 8, '25'), ('RC0002', 2, 1, 9, '250'),
  ('RC0002', 1, 1, 11, '250'),
  ('RC0003', 1, 1, 1, '张三'), ('RC0003', 1, 1, 2, '财务部'), ('RC0003', 1, 1, 3, '2026-12-13'), ('RC0003', 1, 1, 4, '财务培训'),
  ('RC0003', 2, 1, 5, '办公'), ('RC0003', 2, 1, 6, '培训费'), ('RC0003', 2, 1, 7, '1'), ('RC0003', 2, 1, 8, '1200'), ('RC0003', 2, 1, 9, '1200'),
  ('RC0003', 1, 1, 11, '1200');

-- A record waiting for lisi's approval that nothing else in the seed relies on.
INSERT INTO cases (rcId, rtId, lockedBy, creBy, creDate) VALUES ('RC0004', '1', NULL, 2, '2026-12-14 11:00:00');
INSERT INTO workItems (wiId, rcId, userId, state, tName, wiDesc, creDate, dlDate, comDate, isFirst) VALUES
  ('WI0010', 'RC0004', 2, 2, '填报', '会议费报销', '2026-12-14 11:00:00', NULL, '2026-12-14 11:00:00', 2),
  ('WI0011', 'RC0004', 3, 0, '部门审批', '张三的会议费报销，请审批', '2026-12-14 11:00:00', '2027-01-20 18:00:00', NULL, 0);
INSERT INTO caseData (rcId, tId, rowNo, fldId, v) VALUES
  ('RC0004', 1, 1, 1, '张三'), ('RC0004', 1, 1, 2, '财务部'), ('RC0004', 1, 1, 3, '2026-12-14'), ('RC0004', 1, 1, 4, '年会'),
  ('RC0004', 2, 1, 5, '餐饮'), ('RC0004', 2, 1, 6, '会议餐'), ('RC0004', 2, 1, 7, '20'), ('RC0004', 2, 1, 8, '50'), ('RC0004', 2, 1, 9, '1000'),
  ('RC0004', 1, 1, 11, '1000');
