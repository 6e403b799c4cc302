-- Seed of the server stand-in's store: the template '1' 费用报销单 as the workbook core reads it.
--
-- tmps.css is the template's sheet XML that ESTmp.GetCss returns; WebBook puts it into the
-- template root as <tp popprint=".."><WebContent/><ts/></tp> (ts = ESxlTables.GenerateXML from
-- xlTables/xlFields). Sheets, rows and columns are 1-based in the XML; ArrV (BaseBook) is 0-based
-- in the sheet and keeps row 0 / column 0 for the column widths / row heights.
--   WebContent/bk/sh      i, n, r1, c1, rn, cn, gl (grid lines), hd (headers), hide;
--                         att/standard@fontname; cols/c@i,w; rows/r@i,h;
--                         cells/c@r,c,v (fixed text), xl (css class), rs/cs (merged rows/columns)
--   WebContent/css        fonts/font, borders/border, xl@id (class) with @flds = fields that use it
--   WebContent/sts/st     number formats (ESFormat): t 1 number (nfl, d, c, m), 2 percent (d),
--                         3 date (s rule, nfl); @flds
--   WebContent/fs/fm      formulas (ESCalculator): txt1, pas/pa (placeholder, sheet of the range),
--                         rcs/rc (cells that hold it, deep, step), rc/pc@i (range of each pa;
--                         r1_n/r2_n = that range for the last row of the block)
--   WebContent/fcsall/fcs conditional formats: rng (cells, xl = plain class), fc@type,op,xl, fm@i,txt1
--   WebContent/dvsall/dvs validations: rng, dv@t,op,it,im,as,et,em,ib,si,se,ime with fm@i,txt1
--   WebContent/charts     chart@sheet (0-based), left, top, width, height; chartType;
--                         datasource/series (caption, catagory/item, values/item@sheet (1-based), r1..c2)
-- A record's values are in caseData (one row a field of a table row); printing settings in printProp.
ALTER TABLE tmps ADD COLUMN css TEXT NOT NULL DEFAULT '';
ALTER TABLE tmps ADD COLUMN makeWeb INTEGER NOT NULL DEFAULT 1;
ALTER TABLE tmps ADD COLUMN lockFormula INTEGER NOT NULL DEFAULT 1;
ALTER TABLE tmps ADD COLUMN promptPrint INTEGER NOT NULL DEFAULT 0;
ALTER TABLE tmps ADD COLUMN noSaveNoPrint INTEGER NOT NULL DEFAULT 0;
ALTER TABLE tmps ADD COLUMN qryOnly INTEGER NOT NULL DEFAULT 0;
ALTER TABLE tmps ADD COLUMN printProp TEXT NOT NULL DEFAULT '';

-- The area of each table (xlTables.style: 1 one row, 2 grows by rows, 3 by columns, 4 both).
ALTER TABLE xlTables ADD COLUMN sh INTEGER NOT NULL DEFAULT 1;
ALTER TABLE xlTables ADD COLUMN r1 INTEGER NOT NULL DEFAULT 1;
ALTER TABLE xlTables ADD COLUMN c1 INTEGER NOT NULL DEFAULT 1;
ALTER TABLE xlTables ADD COLUMN r2 INTEGER NOT NULL DEFAULT 1;
ALTER TABLE xlTables ADD COLUMN c2 INTEGER NOT NULL DEFAULT 1;
UPDATE xlTables SET sh = 1, r1 = 2, c1 = 1, r2 = 10, c2 = 6 WHERE id = 1;
UPDATE xlTables SET sh = 1, r1 = 5, c1 = 1, r2 = 7, c2 = 6 WHERE id = 2;

-- Fields: bt base type (1 number, 2 text, 3 date), std display type (1 text, 2 number, 3 drop-down,
-- 4 tree, 8 date), hm (0 plain, 1 row / 2 column of a cross table), required, fillProp (filled when a
-- record is made: user, date), ops (drop-down items), rules (rule ids run when the field changes).
CREATE TABLE xlFields (id INTEGER PRIMARY KEY, tId INTEGER NOT NULL, name TEXT NOT NULL, sh INTEGER NOT NULL,
  r1 INTEGER NOT NULL, c1 INTEGER NOT NULL, r2 INTEGER NOT NULL, c2 INTEGER NOT NULL, bt INTEGER NOT NULL DEFAULT 2,
  std INTEGER NOT NULL DEFAULT 1, hm INTEGER NOT NULL DEFAULT 0, required INTEGER NOT NULL DEFAULT 0,
  fillProp TEXT NOT NULL DEFAULT '', ops TEXT NOT NULL DEFAULT '', rules TEXT NOT NULL DEFAULT '',
  linkType INTEGER NOT NULL DEFAULT 0, tree TEXT NOT NULL DEFAULT '', tpara TEXT NOT NULL DEFAULT '');
INSERT INTO xlFields (id, tId, name, sh, r1, c1, r2, c2, bt, std, required, fillProp, ops) VALUES
  (1, 1, '报销人', 1, 2, 2, 2, 2, 2, 1, 1, 'user', ''),
  (2, 1, '部门', 1, 2, 4, 2, 4, 2, 3, 0, '', '财务部,销售部,总公司'),
  (3, 1, '日期', 1, 2, 6, 2, 6, 3, 8, 1, 'date', ''),
  (4, 1, '事由', 1, 3, 2, 3, 2, 2, 1, 0, '', ''),
  (5, 2, '费用类别', 1, 5, 1, 7, 1, 2, 3, 0, '', '交通,住宿,餐饮,办公'),
  (6, 2, '摘要', 1, 5, 2, 7, 2, 2, 1, 0, '', ''),
  (7, 2, '数量', 1, 5, 3, 7, 3, 1, 2, 0, '', ''),
  (8, 2, '单价', 1, 5, 4, 7, 4, 1, 2, 0, '', ''),
  (9, 2, '金额', 1, 5, 5, 7, 5, 1, 2, 0, '', ''),
  (10, 2, '发票日期', 1, 5, 6, 7, 6, 3, 8, 0, '', ''),
  (11, 1, '合计', 1, 8, 5, 8, 5, 1, 2, 0, '', ''),
  (12, 1, '预算', 1, 9, 2, 9, 2, 1, 2, 0, '', ''),
  (13, 1, '占预算', 1, 9, 4, 9, 4, 1, 2, 0, '', ''),
  (14, 1, '备注', 1, 10, 2, 10, 2, 2, 1, 0, '', '');

-- Records: the next record number, and each record's values (rowNo 1-based within its table).
ALTER TABLE cases ADD COLUMN updBy INTEGER;
ALTER TABLE cases ADD COLUMN updDate TEXT;
CREATE TABLE caseData (rcId TEXT NOT NULL, tId INTEGER NOT NULL, rowNo INTEGER NOT NULL, fldId INTEGER NOT NULL, v TEXT);
CREATE TABLE IF NOT EXISTS counters (name TEXT PRIMARY KEY, val INTEGER NOT NULL);
INSERT OR IGNORE INTO counters VALUES ('rcId', 0);

-- Rules: ruleType 0 manual, 1 calculate before save, 2 filter on save by the spreadsheet client;
-- op the operations it runs on (0 manual, 1 new, 2 edit, 3/4 save new/edit by the client);
-- inputVars "name[bt,..."; spec the fields it sets: <sets><set i="field">formula, {input} for an input</set></sets>.
CREATE TABLE rules (ruleId INTEGER PRIMARY KEY, rtId TEXT NOT NULL, name TEXT NOT NULL, ruleType INTEGER NOT NULL DEFAULT 0,
  op TEXT NOT NULL DEFAULT '0', appMenu INTEGER NOT NULL DEFAULT 0, inputVars TEXT NOT NULL DEFAULT '',
  wftId INTEGER NOT NULL DEFAULT 0, spec TEXT NOT NULL DEFAULT '');
INSERT INTO rules VALUES (1, '1', '设置预算', 0, '0', 1, '预算[1', 0, '<sets><set i="12">{预算}</set></sets>');

-- Workflow tasks.
CREATE TABLE
 IF NOT EXISTS wfTasks (id INTEGER PRIMARY KEY, name TEXT NOT NULL, flag INTEGER NOT NULL DEFAULT 0,
  canReturn INTEGER NOT NULL DEFAULT 0, saveCaption TEXT NOT NULL DEFAULT '');

UPDATE tmps SET printProp = '<props><sheets><sh sh="1"><Prop PropName="WebPageHeader" PropValue1="费用报销单"/><Prop PropName="Orientation" PropValue1="1"/><Prop PropName="Margin" PropValue1="54|72|54|72"/></sh></sheets></props>',
css = '<WebContent>
<bk><sh i="1" n="报销单" r1="1" c1="1" rn="10" cn="6" gl="1" hd="1"><att><standard fontname="宋体"/></att>
 <cols><c i="1" w="70pt"/><c i="2" w="120pt"/><c i="3" w="50pt"/><c i="4" w="60pt"/><c i="5" w="70pt"/><c i="6" w="80pt"/></cols>
 <rows><r i="1" h="30pt"/></rows>
 <cells><c r="1" c="1" v="费用报销单" xl="x1" cs="6"/>
  <c r="2" c="1" v="报销人" xl="x0"/><c r="2" c="3" v="部门" xl="x0"/><c r="2" c="5" v="日期" xl="x0"/>
  <c r="3" c="1" v="事由" xl="x0"/><c r="3" c="2" cs="5"/>
  <c r="4" c="1" v="费用类别" xl="x4"/><c r="4" c="2" v="摘要" xl="x4"/><c r="4" c="3" v="数量" xl="x4"/>
  <c r="4" c="4" v="单价" xl="x4"/><c r="4" c="5" v="金额" xl="x4"/><c r="4" c="6" v="发票日期" xl="x4"/>
  <c r="8" c="1" v="合计" xl="x0" cs="4"/><c r="9" c="1" v="预算" xl="x0"/><c r="9" c="3" v="占预算" xl="x0"/>
  <c r="10" c="1" v="备注" xl="x0"/><c r="10" c="2" cs="5"/></cells></sh></bk>
<css><fonts><font id="1" name="宋体" size="10pt"/><font id="2" name="黑体" size="16pt" style="bold"/></fonts>
 <borders><border id="1" weight="2" style="1"/></borders>
 <xl id="x0" fontid="1" border="1 1 1 1"/>
 <xl id="x1" fontid="2" align="center,center,"/>
 <xl id="x2" fontid="1" border="1 1 1 1" color="#FFFFEE" flds="1,2,3,4,5,6,7,8,10,12,14"/>
 <xl id="x3" fontid="1" border="1 1 1 1" color="#EEEEEE" align="right,," flds="9,11,13"/>
 <xl id="x4" fontid="1" border="1 1 1 1" color="#DDEEFF" align="center,,"/>
 <xl id="xwarn" fontid="1" border="1 1 1 1" color="#FF9999" align="right,,"/></css>
<sts><st id="s1" t="1" nfl="#,##0.00" d="2" c="1" flds="8,9,11"/><st id="s2" t="2" d="1" flds="13"/>
 <st id="s3" t="3" s="d4" nfl="yyyy-mm-dd" flds="3,10"/></sts>
<fs>
 <fm><txt1>@1*@2</txt1><pas><pa i="1" sh="1">@1</pa><pa i="2" sh="1">@2</pa></pas>
  <rcs><rc sh="1" r1="5" c1="5" r2="7" c2="5" deep="1" step="0">
   <pc i="1" sh="1" r1="5" c1="3" r2="5" c2="3" r1_n="7" r2_n="7"/><pc i="2" sh="1" r1="5" c1="4" r2="5" c2="4" r1_n="7" r2_n="7"/></rc></rcs></fm>
 <fm><txt1>SUM(@1)</txt1><pas><pa i="1" sh="1">@1</pa></pas>
  <rcs><rc sh="1" r1="8" c1="5" r2="8" c2="5" deep="2"><pc i="1" sh="1" r1="5" c1="5" r2="7" c2="5"/></rc></rcs></fm>
 <fm><txt1>@1/@2</txt1><pas><pa i="1" sh="1">@1</pa><pa i="2" sh="1">@2</pa></pas>
  <rcs><rc sh="1" r1="9" c1="4" r2="9" c2="4" deep="3"><pc i="1" sh="1" r1="8" c1="5" r2="8" c2="5"/><pc i="2" sh="1" r1="9" c1="2" r2="9" c2="2"/></rc></rcs></fm>
</fs>
<fcsall><fcs><rng sh="1" r1="8" c1="5" r2="8" c2="5" xl="x3"/>
 <fc type="1" op="5" xl="xwarn"><fm i="1" txt1="@1"><pa i="1" sh="1">@1</pa><pc i="1" sh="1" r1="9" c1="2" r2="9" c2="2"/></fm></fc></fcs></fcsall>
<dvsall><dvs><rng sh="1" r1="5" c1="3" r2="7" c2="3"/>
 <dv t="1" op="1" it="数量" im="请输入 1 到 1000 的整数" as="1" et="数量无效" em="数量须为 1 到 1000 的整数" ib="1" si="0" se="1" ime="0">
  <fm i="1" txt1="1"/><fm i="2" txt1="1000"/></dv></dvs></dvsall>
<charts><chart sheet="0" left="480" top="20" width="320" height="200"><chartType>0</chartType>
 <datasource><series><caption>金额</caption><catagory><item type="0" sheet="1" r1="5" c1="1" r2="7" c2="1"/></catagory>
  <values><item type="0" sheet="1" r1="5" c1="5" r2="7" c2="5"/></values><dataLabel ifHas="1"/></series></datasource>
 <chartOption><title caption="费用构成"><font name="宋体" size="10pt" style="bold"/></title><legend ifHas="1" position="0"/></chartOption></chart></charts>
</WebContent>'
WHERE rtId = '1';
