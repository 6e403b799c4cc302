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

-- The pictures and files put into a record's cells (the session's case_pic / case_link rows, tb):
-- sh 1-based sheet, r and c the cell, path the file under the site's chart folder, display its name.
CREATE TABLE caseFiles (rcId TEXT NOT NULL, tb TEXT NOT NULL, no TEXT, state INTEGER, name TEXT, type TEXT, path TEXT, rtfId TEXT,
  sh INTEGER, r INTEGER, c INTEGER, display TEXT, fileName TEXT);

-- A link: 报销人 opens (read-only) the first record of 费用报销单 of the same 报销人.
UPDATE xlFields SET linkType = 1, linkRtId = '1', linkPara = '报销人=1', linkEditMode = 0 WHERE id = 1;
