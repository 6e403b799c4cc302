-- Seed of the server stand-in's store: what saving a record does to its work items.
-- wfTasks: the template's tasks in the order seq; who may do a task: the users of roles/depts
-- (comma lists); exceptCom 1 leaves out the user who saves.
ALTER TABLE wfTasks ADD COLUMN rtId TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN seq INTEGER NOT NULL DEFAULT 0;
ALTER TABLE wfTasks ADD COLUMN roles TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN depts TEXT NOT NULL DEFAULT '';
ALTER TABLE wfTasks ADD COLUMN exceptCom INTEGER NOT NULL DEFAULT 0;
INSERT INTO wfTasks (id, name, flag, canReturn, saveCaption, rtId, seq, roles, depts, exceptCom) VALUES
  (1, '填报', 0, 0, '', '1', 1, '', '', 0),
  (2, '部门审批', 0, 1, '', '1', 2, '2', '', 0),
  (3, '财务审核', 0, 1, '', '1', 3, '1', '2', 0);

-- Templates: promptNext (after saving a new record, offer the next one), popWinOnSave (always show
-- the save dialog).
ALTER TABLE tmps ADD COLUMN promptNext INTEGER NOT NULL DEFAULT 1;
ALTER TABLE tmps ADD COLUMN popWinOnSave INTEGER NOT NULL DEFAULT 0;
