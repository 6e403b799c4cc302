-- Seed of the server stand-in's store: what the record list and the links between records read.
-- cases.lockState: 1 when an administrator has locked the record; tmps.webFillable: records of the
-- template may be filled in on the web (the list's Add button).
ALTER TABLE cases ADD COLUMN lockState INTEGER NOT NULL DEFAULT 0;
ALTER TABLE tmps ADD COLUMN webFillable INTEGER NOT NULL DEFAULT 1;

-- A field's link (linkType 1 a record, 2 a URL): linkRtId the template it opens, linkPara the values
-- it hands on (name=field id[:key:hand on], comma separated), linkEditMode (0 read-only, 1 edit, 2 and
-- above a new record that takes the values), linkUrl.
ALTER TABLE xlFields ADD COLUMN linkRtId TEXT NOT NULL DEFAULT '';
ALTER TABLE xlFields ADD COLUMN linkPara TEXT NOT NULL DEFAULT '';
ALTER TABLE xlFields ADD COLUMN linkEditMode INTEGER NOT NULL DEFAULT 0;
ALTER TABLE xlFields ADD COLUMN linkUrl TEXT NOT NULL DEFAULT '';

-- The values of the seed's records (those an earlier seed did not give).
INSERT INTO caseData (rcId, tId, rowNo, fldId, v) SELECT * FROM (VALUES
  ('RC0001', 1, 1, 1, '李四'), ('RC0001', 1, 1, 2, '销售部'), ('RC0001', 1, 1, 3, '2026-12-10'), ('RC0001', 1, 1, 4, '上海出差'),
  ('RC0001', 2, 1, 5, '交通'), ('RC0001', 2, 1, 6, '往返机票'), ('RC0001', 2, 1, 7, '2'), ('RC0001', 2, 1, 8, '800'), ('RC0001', 2, 1, 9, '1600'),
  ('RC0001', 1, 1, 11, '1600'),
  ('RC0002', 1, 1, 1, '王五'), ('RC0002', 1, 1, 2, '销售部'), ('RC0002', 1, 1, 3, '2026-12-12'), ('RC0002', 1, 1, 4, '办公用品'),
  ('RC0002', 2, 1, 5, '办公'), ('RC0002', 2, 1, 6, '打印纸'), ('RC0002', 2, 1, 7, '10'), ('RC0002', 2, 1, 8, '25'), ('RC0002', 2, 1, 9, '250'),
  ('RC0002', 1, 1, 11, '250'),
  ('RC0003', 1, 1, 1, '张三'), ('RC0003', 1, 1, 2, '财务部'), ('RC0003', 1, 1, 3, '2026-12-13'), ('RC0003', 1, 1, 4, '财务培训'),
  ('RC0003', 2, 1, 5, '办公'), ('RC0003', 2, 1, 6, '培训费'), ('RC0003', 2, 1, 7, '1'), ('RC0003', 2, 1, 8, '1200'), ('RC0003', 2, 1, 9, '1200'),
  ('RC0003', 1, 1, 11, '1200'))
AS x WHERE NOT EXISTS (SELECT 1 FROM caseData c WHERE c.rcId = x.column1 AND c.tId = x.column2 AND c.rowNo = x.column3
  AND c.fldId = x.column4);

-- The pictures and files put into a record's cells (the session's case_pic / case_link rows, tb):
-- sh 1-based sheet, r and c the cell, path the file under the site's chart folder, display its name.
CREATE TABLE caseFiles (rcId TEXT NOT NULL, tb TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT,
  sh INTEGER, r INTEGER, c INTEGER, display TEXT, fileName TEXT);

-- A link: 报销人 opens (read-only) the first record of 费用报销单 of the same 报销人.
UPDATE xlFields SET linkType = 1, linkRtId = '1', linkPara = '报销人=1', linkEditMode = 0 WHERE id = 1;
