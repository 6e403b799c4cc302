-- Seed of the pickers, downloads and the left frame's group trees (issue 8 pages).

-- Templates the users may download as a workbook.
ALTER TABLE tmps ADD COLUMN canDownLoad INTEGER NOT NULL DEFAULT 1;
INSERT INTO tmpClasses VALUES (81, '行政报表', 0);
INSERT INTO tmps (rtId, name, classId, version, css) VALUES ('81', '差旅申请单', 81, 1,
  '<WebContent><bk><sh i="1" n="申请单" r1="1" c1="1" rn="3" cn="4"><cols><c i="1" w="80pt"/><c i="2" w="160pt"/></cols>
   <cells><c r="1" c="1" v="差旅申请单" cs="4"/><c r="2" c="1" v="申请人"/><c r="3" c="1" v="目的地"/></cells></sh></bk></WebContent>');

-- Fields: grp (the template's records are grouped by the fields with grp > 0, in that order),
-- multiSel (pick several rows of a list), treeSep (a tree fills from the picked cell only),
-- listFill (list field -> template field, ...), stdFilter (condition on the list's or tree's rows,
-- {F<field>} = that field of the record), stdFilterSpec (the query made of it).
ALTER TABLE xlFields ADD COLUMN grp INTEGER NOT NULL DEFAULT 0;
ALTER TABLE xlFields ADD COLUMN multiSel INTEGER NOT NULL DEFAULT 0;
ALTER TABLE xlFields ADD COLUMN treeSep INTEGER NOT NULL DEFAULT 0;
ALTER TABLE xlFields ADD COLUMN listFill TEXT NOT NULL DEFAULT '';
ALTER TABLE xlFields ADD COLUMN stdFilter TEXT NOT NULL DEFAULT '';
ALTER TABLE xlFields ADD COLUMN stdFilterSpec TEXT NOT NULL DEFAULT '';
UPDATE xlFields SET grp = 1 WHERE id = 2;
UPDATE xlFields SET tpara = '2', stdFilter = 'dept = {F2}', listFill = '12->1,14->2' WHERE id = 1;
-- 报销人 is picked from the standard list 人员列表 (std 5: a list; tree names the list).
UPDATE xlFields SET std = 5, tree = '人员列表' WHERE id = 1;
UPDATE xlFields SET tree = '部门人员', tpara = '2', stdFilter = 'dept = {F2}' WHERE id = 4;
UPDATE xlFields SET tree = '费用科目' WHERE id = 5;
INSERT INTO caseData (rcId, tId, rowNo, fldId, v) VALUES ('RC0001', 1, 1, 2, '销售部'), ('RC0002', 1, 1, 2, '销售部'),
  ('RC0003', 1, 1, 2, '财务部');

-- Views: grpCols, the columns the left frame groups a view by.
ALTER TABLE qrys ADD COLUMN grpCols TEXT NOT NULL DEFAULT '';
UPDATE qrys SET grpCols = '"部门"' WHERE id = 1;

-- Standard lists: spec (the list's query; empty: all of its data table), showByFilter (rows only
-- after a search); fields: returnText (picked by default), isGrp (grouped by).
ALTER TABLE stdLists ADD COLUMN spec TEXT NOT NULL DEFAULT '';
ALTER TABLE stdLists ADD COLUMN showByFilter INTEGER NOT NULL DEFAULT 0;
ALTER TABLE stdListFlds ADD COLUMN returnText INTEGER NOT NULL DEFAULT 0;
ALTER TABLE stdListFlds ADD COLUMN isGrp INTEGER NOT NULL DEFAULT 0;
UPDATE stdLists SET spec = 'select u.login, u.name, u.deptId, coalesce(d.name, '''') as dept from users u left join depts d on d.id = u.deptId' WHERE id = 1;
INSERT INTO stdListFlds (listId, seq, fldId, fldName, dispName, baseType, isGrp) VALUES (1, 4, 14, 'dept', '部门', 2, 1);
UPDATE stdListFlds SET returnText = 1 WHERE fldId IN (12, 22);

-- Standard trees: dsType 1 its values (stdTreeVals), 2 its query (spec); style 0 a column a level,
-- 1 codes of codeLen lengths, 2 columns fk, k, v; mia (may type a value not in the tree).
CREATE TABLE stdTrees (id INTEGER PRIMARY KEY, name TEXT NOT NULL UNIQUE, dsType INTEGER NOT NULL, style INTEGER NOT NULL DEFAULT 2,
  mia INTEGER NOT NULL DEFAULT 0, multiSelect INTEGER NOT NULL DEFAULT 0, leafOnly INTEGER NOT NULL DEFAULT 1,
  codeLen TEXT NOT NULL DEFAULT '', spec TEXT NOT NULL DEFAULT '');
INSERT INTO stdTrees (id, name, dsType, style, multiSelect, spec) VALUES
  (1, '费用科目', 1, 2, 0, ''),
  (2, '组织机构', 2, 2, 0, 'select case when parentId = 0 then '''' else cast(parentId as text) end, cast(id as text), name from depts order by id'),
  (3, '部门人员', 2, 0, 1, 'select d.name as dept, u.name as person from users u join depts d on d.id = u.deptId order by d.id, u.id');
CREATE TABLE stdTreeVals (treeId INTEGER NOT NULL, seq INTEGER NOT NULL, k TEXT NOT NULL, v TEXT NOT NULL, fk TEXT NOT NULL DEFAULT '');
INSERT INTO stdTreeVals VALUES (1, 1, '01', '差旅费', ''), (1, 2, '0101', '交通', '01'), (1, 3, '0102', '住宿', '01'),
  (1, 4, '02', '办公费', ''), (1, 5, '0201', '办公用品', '02');

-- A work item the administrator has taken out to fill away from the site (in progress).
INSERT INTO workItems (wiId, rcId, userId, state, tName, wiDesc, creDate, dlDate, comDate, isFirst) VALUES
  ('WI0009', 'RC0001', 1, 1, '财务审核', '差旅费报销归档', '2026-12-14 10:00:00', NULL, NULL, 0);
