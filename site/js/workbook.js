// 表单页(Appfunc/main.aspx)及其保存对话框共用的客户端脚本：服务器端代码输出的调用在这里落地。
// 单元格的修改即时送到 requestCal.aspx 重算，会话中的表单因此总是最新的；保存先经 rtlverify.aspx
// 校验，再在隐藏的 iframe 中打开 preSave.aspx。
var ES = window.ES || {};
ES.ActiveBook = ES.ActiveBook || {};
ES.chart = ES.chart || {
  moveChart: function () { },
  // 双击图表换图表类型(getChart.aspx 重画图片)
  initChartMenu: function () {
    var imgs = document.querySelectorAll('img.chart');
    for (var i = 0; i < imgs.length; i++) imgs[i].ondblclick = function () {
      var t = window.prompt('图表类型(编号)', '');
      if (t) ES.chart.setType(this, t);
    };
  },
  setType: function (img, t) {
    var src = img.getAttribute('src').split('?')[0];
    ES.post('../requesturl/getChart.aspx?k=' + ES.kk(), { p: src, t: t, data: '[]' }, function (o) {
      if (o.isOk) img.src = src + '?' + new Date().getTime(); else ES.msg(o.errMsg);
    });
  }
};
var dirtyBuffer = { bufferSize: 50 };
var ops = {};
var toolbar1 = { items: { get: function (id) { return document.getElementById(id) || { focus: function () { } }; } } };
ES.xhId = 0;

if (!document.createStyleSheet) {
  document.createStyleSheet = function (href) {
    var l = document.createElement('link');
    l.rel = 'stylesheet';
    l.href = href;
    document.getElementsByTagName('head')[0].appendChild(l);
  };
}

// 服务器的回答：JSON、转义过的 JSON 或脚本对象字面量
ES.parse = function (t) {
  try { return JSON.parse(t); } catch (e) { }
  try { return JSON.parse(JSON.parse('"' + t + '"')); } catch (e) { }
  try { return (new Function('return (' + t + ');'))(); } catch (e) { }
  return { isOk: false, errMsg: t };
};

// POST 表单字段到请求页；带 xh-id 头，回答带回同一个 xh-id
ES.post = function (url, fields, done) {
  var x = new XMLHttpRequest(), body = [];
  for (var k in fields) body.push(encodeURIComponent(k) + '=' + encodeURIComponent(fields[k]));
  x.open('POST', url, true);
  x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded; charset=utf-8');
  x.setRequestHeader('xh-id', String(++ES.xhId));
  x.onreadystatechange = function () {
    if (x.readyState != 4) return;
    done(ES.parse(x.responseText || '{"isOk":false}'));
  };
  x.send(body.join('&'));
};

ES.msg = function (html) {
  var m = document.getElementById('bookMsg');
  if (m) m.innerHTML = html;
};
ES.hidWaiting = function (b) { ES.msg(b ? '请稍候…' : ''); };
function getNotifier() { return { hide: function () { }, show: function (s) { ES.msg(s); } }; }
function feedback(s) { ES.msg(s); }
function openError() { ES.ActiveBook.pageLoadError = true; ES.msg('表单未能打开。'); }

function addActiveBookProp(name, v) {
  try { ES.ActiveBook[name] = typeof v == 'string' ? JSON.parse(v) : v; } catch (e) { ES.ActiveBook[name] = v; }
}

ES.kk = function () { return document.getElementById('hidCssFile').value; };
ES.grid = function (t) { return document.getElementById('Grid' + t); };
ES.cell = function (t, r, c) {
  var g = ES.grid(t);
  return g ? g.querySelector('td[x="' + r + '"][y="' + c + '"]') : null;
};

// 表格初始化：n 为工作表数
function WorkBook_init(n) {
  ES.ActiveBook.sheetCount = n;
  for (var t = 0; t < n; t++) {
    var g = ES.grid(t);
    if (!g) continue;
    (function (t) {
      g.addEventListener('click', function (e) {
        var td = e.target.closest ? e.target.closest('td') : e.target;
        if (!td || td.getAttribute('x') == null) return;
        document.getElementById('hidCurR').value = td.getAttribute('x');
        document.getElementById('hidCurC').value = td.getAttribute('y');
        if (e.target.closest('a,img')) return;
        if (!ES.ActiveBook.readonly && td.getAttribute('fid') && parseInt(td.getAttribute('s'), 10) >= 0) ES.edit(t, td);
      });
      g.addEventListener('contextmenu', function (e) {
        var td = e.target.closest('td');
        if (!td || ES.ActiveBook.readonly || !td.getAttribute('fid') || parseInt(td.getAttribute('s'), 10) < 0) return;
        e.preventDefault();
        ES.cellMenu(e, t, td);
      });
    })(t);
  }
  window.addEventListener('pagehide', ES.leave);
  // 由浏览器缓存退回的页面，其表单已离开会话：重新打开
  window.addEventListener('pageshow', function (e) { if (e.persisted) location.replace(location.href); });
  var cur = document.getElementById('txtCurSheet');
  clkSheet(parseInt(cur && cur.value || '0', 10), 0);
  ES.loadRows();
  ES.post('../requesturl/common.aspx?k=' + ES.kk(), { opType: 'getClientConfig' }, function (o) {
    if (o.isOk && o.clientConfig) dirtyBuffer.bufferSize = o.clientConfig.bufferSize;
  });
  if (ES.ActiveBook.readonly) {
    var tb = document.getElementById('bookToolbar');
    if (tb) tb.className = 'readonly';
  }
  var m = window.thisMenu || {};
  for (var id in m) {
    var b = document.getElementById(id == 'btnSaveTempWi' ? 'tbtn_saveTemp' : id == 'btnUntreadWi' ? 'tbtn_untread' : id);
    if (b && m[id] == 'hidden') b.style.display = 'none';
    if (b && m[id] == 'disable') b.disabled = true;
  }
}

// 单元格编辑：列表、树的字段打开其选择页；否则文本框，或有下拉项(ops)时的下拉框
ES.edit = function (t, td) {
  if (td.querySelector('input,select') || ES.popup(t, td)) return;
  var fid = td.getAttribute('fid'), old = td.getAttribute('v') || '', html = td.innerHTML, ed;
  var items = ops[fid];
  if (items && parseInt(td.getAttribute('s'), 10) == 1) {
    ed = document.createElement('select');
    ed.appendChild(new Option('', ''));
    for (var i = 0; i < items.length; i++) ed.appendChild(new Option(items[i], items[i]));
  } else {
    ed = document.createElement('input');
    ed.type = 'text';
  }
  ed.value = old;
  ed.className = 'cellEditor';
  td.innerHTML = '';
  td.appendChild(ed);
  ed.focus();
  var done = false;
  var finish = function () {
    if (done) return;
    done = true;
    var v = ed.value;
    td.removeChild(ed);
    if (v == old) td.innerHTML = html; else td.textContent = td.getAttribute('txt') || old;
    if (v != old) ES.setCell(t, parseInt(td.getAttribute('x'), 10), parseInt(td.getAttribute('y'), 10), v);
  };
  ed.addEventListener('blur', finish);
  ed.addEventListener('change', finish);
  ed.addEventListener('keydown', function (e) { if (e.keyCode == 13) { e.preventDefault(); finish(); } });
};

// 选择页：列表字段(s 3)开 popupList.aspx，树字段(s 4、5)开 scratch.aspx；列表或树的名称和参数在 treeSpec
// ("名称,字段号": [字段号, 参数])。选定的值由 setListValues、setTreeValue 写回单元格
ES.pickAt = null;
ES.popup = function (t, td) {
  var fid = td.getAttribute('fid'), s = parseInt(td.getAttribute('s'), 10), spec = ES.ActiveBook.treeSpec || {}, name = null;
  for (var key in spec) if (String(spec[key][0]) == fid) name = key.substring(0, key.lastIndexOf(','));
  if (name == null || (s != 3 && s != 4 && s != 5)) return false;
  ES.pickAt = { t: t, r: parseInt(td.getAttribute('x'), 10), c: parseInt(td.getAttribute('y'), 10) };
  var q = '?k=' + ES.kk() + '&data=%5B%5D&id=' + fid + '&t=' + t + '&r=' + ES.pickAt.r + '&c=' + ES.pickAt.c +
    '&paras=' + encodeURIComponent(spec[name + ',' + fid][1]);
  if (s == 3) window.open('popupList.aspx' + q + '&name=' + encodeURIComponent(name), 'popupList', 'width=760,height=520');
  else window.open('scratch.aspx' + q + '&treeName=' + encodeURIComponent(name) + '&value=' + encodeURIComponent(td.getAttribute('v') || ''),
    'scratch', 'width=420,height=520');
  return true;
};
// popupList.aspx：[{t, r, c, rtfid, v}]
function setListValues(cells) {
  for (var i = 0; i < cells.length; i++) ES.setCell(cells[i].t, cells[i].r, cells[i].c, cells[i].v);
}
// scratch.aspx："键,...|文字,..."，文字写入打开它的单元格
function setTreeValue(rtfId, value) {
  var p = ES.pickAt, v = String(value).substring(String(value).indexOf('|') + 1);
  if (p && v != (ES.cell(p.t, p.r, p.c).getAttribute('v') || '')) ES.setCell(p.t, p.r, p.c, v);
}

ES.show = function (td, v, txt) {
  if (!td) return;
  td.setAttribute('v', v == null ? '' : v);
  var s = (txt != null && txt !== '') ? txt : (v == null ? '' : v);
  td.setAttribute('txt', s);
  td.textContent = s;
};

// 写入一个单元格并请服务器重算：先是公式、图表、条件格式和数据有效性(auto 1+4+8+16)，
// 再是单元格所在区域的规则(auto 2；没有规则的区域到此为止，不再看格式)
ES.setCell = function (t, r, c, v) {
  ES.show(ES.cell(t, r, c), v, v);
  ES.pending = (ES.pending || 0) + 1;
  var url = '../requesturl/requestCal.aspx?k=' + ES.kk();
  ES.post(url, { data: JSON.stringify([{ t: t, r: r, c: c, v: v }]), auto: 29, t: t, r: r, c: c }, function (o) {
    ES.applyResult(o);
    if (!o.isOk) { ES.pending--; return; }
    ES.post(url, { data: '[]', auto: 2, t: t, r: r, c: c }, function (o2) {
      ES.pending--;
      ES.applyResult(o2);
    });
  });
};

ES.applyResult = function (o) {
  if (!o.isOk) { ES.msg(o.errMsg || '错误'); return; }
  if (o.expand) { ES.reload(); return; }
  var res = o.res || [];
  for (var i = 0; i < res.length; i++) {
    var it = res[i], td = ES.cell(it.t, it.r, it.c);
    if (it.v !== undefined) ES.show(td, it.v, it.txt);
    if (td && it.css) td.className = it.css;
    if (td && it.style != null) td.style.cssText = it.style;
    // 数据有效性：无效时给出出错警告
    if (td && it.dv) {
      td.title = it.dv.ok ? (it.dv.im || '') : it.dv.em;
      td.classList.toggle('invalid', !it.dv.ok);
      if (!it.dv.ok) ES.msg((it.dv.et ? it.dv.et + '：' : '') + it.dv.em);
    }
  }
  if (o.ops) ops = o.ops;
  if (o.charts) {
    for (var j = 0; j < o.charts.length; j++) {
      var img = document.getElementById(o.charts[j]);
      if (img) img.src = img.src.split('?')[0] + '?' + new Date().getTime();
    }
  }
};

// 回发本页，由会话中的表单重新画出
ES.reload = function () { ES.staying = true; document.getElementById('Form1').submit(); };

// 离开本页(未保存也一样)时放开表单：leave.aspx(useBy=leaveMain)；本页自己的回发不算离开
ES.staying = false;
ES.leave = function () {
  if (ES.staying) { ES.staying = false; return; }
  navigator.sendBeacon('../requesturl/leave.aspx?k=' + ES.kk(), new URLSearchParams({ useBy: 'leaveMain' }));
};

// 其余的行：工作表的行多于首次载入的行时，用 getRows.aspx 取回
ES.loadRows = function () {
  var info = ES.ActiveBook.sheetInfo || [];
  for (var t = 0; t < info.length; t++) {
    (function (t) {
      var sh = info[t], g = ES.grid(t);
      if (!g || sh.rowsLoaded >= sh.rows) return;
      var x = new XMLHttpRequest();
      x.open('GET', '../requesturl/getRows.aspx?k=' + ES.kk() + '&sheetNo=' + t + '&begin=' + (sh.rowsLoaded + 1) +
        '&n=' + (sh.rows - sh.rowsLoaded) + '&header=' + (sh.DisplayHeader ? 1 : 0), true);
      x.onreadystatechange = function () {
        if (x.readyState != 4) return;
        var o = ES.parse(x.responseText);
        if (!o.isOk) return;
        var body = g.tBodies[g.tBodies.length - 1] || g;
        body.insertAdjacentHTML('beforeend', o.main);
        sh.rowsLoaded = sh.rows;
      };
      x.send();
    })(t);
  }
};

// 工作表标签
function clkSheet(no, btnNo) {
  for (var i = 0; ; i++) {
    var p = document.getElementById('Panel' + i);
    if (!p) break;
    p.style.display = i == no ? '' : 'none';
  }
  document.getElementById('txtCurSheet').value = no;
  document.getElementById('txtCurBtn').value = btnNo;
}
function clkSheetPos(where, maxNo) {
  var cur = parseInt(document.getElementById('txtCurBtn').value || '0', 10), n = maxNo == null ? (ES.ActiveBook.sheetCount || 1) - 1 : maxNo;
  var to = where == 'begin' ? 0 : where == 'end' ? n : where == 'left' ? Math.max(0, cur - 1) : Math.min(n, cur + 1);
  clkSheet(to, to);
}

// 规则列表的全选
function selectAll(gridId) {
  var g = document.getElementById(gridId || 'GridRules');
  if (!g) return;
  var boxes = g.querySelectorAll('input[type=checkbox]'), all = true;
  for (var i = 0; i < boxes.length; i++) all = all && boxes[i].checked;
  for (var j = 0; j < boxes.length; j++) boxes[j].checked = !all;
}

// 执行选中的手动规则；有输入变量的先在 InputVar.aspx 中填写，它以 setInputVars 交回
ES.applyRules = function (input) {
  var g = document.getElementById('GridRules'), ids = [];
  if (!g) return;
  var rows = g.querySelectorAll('tr');
  for (var i = 0; i < rows.length; i++) {
    var c = rows[i].querySelector('input[type=checkbox]'), h = rows[i].querySelector('input[type=hidden]');
    if (c && h && c.checked) ids.push(h.value);
  }
  if (!ids.length) { ES.msg('请先选择要执行的规则。'); return; }
  if (input == null) {
    var vars = document.getElementById('hidInputVars').value.replace(/&lt;/g, '<').replace(/&gt;/g, '>');
    var doc = vars ? new DOMParser().parseFromString(vars, 'text/xml') : null;
    var list = doc ? doc.getElementsByTagName('InputVars') : [];
    for (var j = 0; j < list.length; j++) {
      if (ids.indexOf(list[j].getAttribute('id')) >= 0 && list[j].getElementsByTagName('InputVar').length) {
        window.open('InputVar.aspx?k=' + ES.kk() + '&sSelRules=' + ids.join(','), 'inputVar', 'width=560,height=360');
        return;
      }
    }
  }
  ES.post('../requesturl/applyRules.aspx?k=' + ES.kk(), {
    data: '[]', t: 'Grid' + document.getElementById('txtCurSheet').value,
    r: document.getElementById('hidCurR').value || -1, c: document.getElementById('hidCurC').value || -1,
    rules: ids.join(','), input: input || ''
  }, ES.applyResult);
};
// InputVar.aspx："规则|变量|值" 一行一个
function setInputVars(lines) {
  var input = [], ls = lines ? lines.split('\n') : [];
  for (var i = 0; i < ls.length; i++) input.push(ls[i].split('|').join(','));
  ES.applyRules(input.join(';'));
}

// 插入/删除行列：在选中的单元格处，由本页的服务器按钮完成
ES.rowCol = function (btn) {
  if (!document.getElementById('hidCurR').value) { ES.msg('请先选择一个单元格。'); return; }
  if (btn.indexOf('Del') >= 0 && !window.confirm('删除选中的行(列)？')) return;
  ES.staying = true;
  __doPostBack(btn, '');
};

// 明细表末尾追加行(expendForm.aspx)
ES.addRows = function (num) {
  var r = document.getElementById('hidCurR').value, c = document.getElementById('hidCurC').value;
  if (!r) { ES.msg('请先选择明细表中的一个单元格。'); return; }
  ES.post('../requesturl/expendForm.aspx?k=' + ES.kk(), {
    data: '[]', cs: document.getElementById('txtCurSheet').value, cr: r, cc: c, num: num || 1, fillnum: 0, flds: ''
  }, function (o) { if (o.isOk) ES.reload(); else ES.msg(o.errMsg); });
};

// 保存：先校验必填，再打开保存对话框；submit 为 btnSaveTempWi(存草稿)或 btnUntreadWi(退回)
ES.save = function (submit) {
  if (ES.pending > 0) { setTimeout(function () { ES.save(submit); }, 200); return; }
  var go = function () {
    var f = document.getElementById('saveFrame');
    f.src = ES.ActiveBook.saveUrl + (submit ? '&submit=' + submit : '');
  };
  if (submit == 'btnUntreadWi') { go(); return; }
  ES.hidWaiting(true);
  ES.post('../requesturl/rtlverify.aspx?k=' + ES.kk(), { data: '[]', verifynull: submit == 'btnSaveTempWi' ? 'false' : 'true' }, function (o) {
    if (!o.isOk) {
      ES.msg(o.errMsg || '错误');
      if (o.errSheetNo != null && o.errSheetNo >= 0) clkSheet(o.errSheetNo, o.errSheetNo);
      return;
    }
    go();
  });
};

// 保存对话框(preSave.aspx)调用的函数
function preSaveDialogIsShow() { document.getElementById('saveFrame').className = 'saveFrame shown'; }
ES.closeSaveDialog = function () { document.getElementById('saveFrame').className = 'saveFrame'; };
function handleSaveResponse(aepUrl, msg, updId, mainUrl) {
  ES.closeSaveDialog();
  ES.ActiveBook.saved = true;
  if (updId) ES.ActiveBook.savedRcId = updId;
  // 本页在 aepUrl 所指的框架页之中(如 rcFrame.aspx 的 rcMain)时，返回到那个框架页本身，而不在本页处再套一层
  var up = aepUrl && parent != window && parent.location.pathname.toLowerCase().indexOf('/' + aepUrl.split('?')[0].toLowerCase()) >= 0;
  var back = aepUrl && aepUrl.charAt(0) != '?' ? ' <a id="aBack" href="' + aepUrl + '"' + (up ? ' target="_parent"' : '') + '>返回</a>' : '';
  var next = mainUrl ? ' <a id="aNext" href="' + mainUrl + '">继续填报</a>' : '';
  ES.msg(msg + back + next);
  var tb = document.getElementById('bookToolbar');
  if (tb) tb.className = 'saved';
}
function handleSaveOut() {
  ES.closeSaveDialog();
  window.top.location.href = '../index.aspx';
}
function OpenPrint(aepUrl, msg, updId, mainUrl, popprint, loadcase) {
  handleSaveResponse(aepUrl, msg, updId, mainUrl);
  OpenPrintOptions();
}
// 打印：先取打印数据(getprintdata.aspx)，再由浏览器打印。options 为 "份数,范围,对象|方向"(对象 1 当前工作表、
// 0 整个表单；方向 0 纵向、1 横向)，由打印选项页(prePrintOptions.aspx)给出
ES.print = function (options) {
  options = options || '1,0,1|0';
  var parts = options.split('|'), cur = document.getElementById('txtCurSheet').value, all = parts[0].split(',')[2] != '1';
  ES.post('../requesturl/getprintdata.aspx?k=' + ES.kk(), { data: '[]', options: options, activesheet: cur }, function (o) {
    if (!o.isOk) { ES.msg(o.errMsg); return; }
    var st = document.getElementById('printPage') || document.head.appendChild(document.createElement('style'));
    st.id = 'printPage';
    st.textContent = '@page { size: ' + (parts[1] == '1' ? 'landscape' : 'portrait') + '; }';
    for (var i = 0; all && document.getElementById('Panel' + i); i++) document.getElementById('Panel' + i).style.display = '';
    window.print();
    if (all) clkSheet(parseInt(cur, 10), parseInt(document.getElementById('txtCurBtn').value || '0', 10));
  });
};
// 打印菜单：打印选项页
function OpenPrintOptions() { window.open('prePrintOptions.aspx', 'printOptions', 'width=420,height=320'); }

// 单元格中的链接、图片
function GotoLink(fld, r, c, kk) {
  window.open('../requesturl/openLink.aspx?k=' + encodeURIComponent(kk) + '&fld=' + fld + '&r=' + r + '&c=' + c, '_blank');
}
function clickImage() { }
function createMenu() { }

// 单元格的菜单(右键)：插入图片、文件或链接(FileUpload.aspx，在本页的对话框中)；删除单元格中的图片、文件或链接
ES.cellMenu = function (e, t, td) {
  var m = document.getElementById('cellMenu');
  if (!m) {
    m = document.body.appendChild(document.createElement('div'));
    m.id = 'cellMenu';
    document.addEventListener('click', function () { m.style.display = 'none'; });
  }
  m.innerHTML = '';
  var item = function (text, fn) {
    var a = m.appendChild(document.createElement('a'));
    a.href = '#';
    a.textContent = text;
    a.onclick = function (ev) { ev.preventDefault(); m.style.display = 'none'; fn(); };
  };
  item('插入图片、文件或链接…', function () { ES.upload(t, td); });
  var kind = td.querySelector('img') ? 'Image' : td.querySelector('a[href^="../chart/"]') ? 'File' : td.querySelector('a[target]') ? 'Link' : '';
  if (kind) item('删除' + { Image: '图片', File: '文件', Link: '链接' }[kind], function () { ES.delFile(t, td, kind); });
  m.style.left = e.pageX + 'px';
  m.style.top = e.pageY + 'px';
  m.style.display = 'block';
};
ES.cellParams = function (t, td) {
  return '?k=' + ES.kk() + '&t=' + t + '&r=' + td.getAttribute('x') + '&c=' + td.getAttribute('y') + '&fld=' + td.getAttribute('fid');
};
var uploadDialog = { hide: function () { var f = document.getElementById('uploadFrame'); if (f) f.className = 'saveFrame'; } };
ES.upload = function (t, td) {
  ES.uploadAt = td;
  var f = document.getElementById('uploadFrame');
  if (!f) {
    f = document.body.appendChild(document.createElement('iframe'));
    f.id = 'uploadFrame';
  }
  f.src = 'FileUpload.aspx' + ES.cellParams(t, td);
  f.className = 'saveFrame shown uploadFrame';
};
// FileUpload.aspx 存好后：name 为 chart 下的文件(链接：其编号)，op 为 InsertImage、InsertFile 或 InsertLink
function uploadDone(name, op, display) {
  var td = ES.uploadAt, a;
  uploadDialog.hide();
  td.innerHTML = '';
  if (op == 'InsertImage') {
    a = td.appendChild(document.createElement('img'));
    a.src = '../chart/' + name;
    a.className = 'contextmenu1';
    return;
  }
  a = td.appendChild(document.createElement('a'));
  a.href = op == 'InsertLink' ? display : '../chart/' + name;
  a.target = '_blank';
  a.className = 'contextmenu0';
  a.textContent = display;
}
ES.delFile = function (t, td, kind) {
  ES.post('FileUpload.aspx' + ES.cellParams(t, td), { OpType: 'Delete' + kind, ExtraParas: '0|' + t + '-' + td.getAttribute('x') + '-' + td.getAttribute('y'),
    hidFldId: td.getAttribute('fid') }, function (o) {
    if (!o.isOk) { ES.msg(o.errMsg || '错误'); return; }
    ES.reload();
  });
};

// 保存对话框(preSave.aspx)中：取消，选择下一步的处理人
function doCancel() { if (window.parent && parent.ES && parent.ES.closeSaveDialog) parent.ES.closeSaveDialog(); }
ES.popTarget = null;
function popUp(userId, userNameId, exceptCom, roles, depts, rtId) {
  ES.popTarget = [userId, userNameId];
  window.open('selUser1.aspx?ExceptCom=' + encodeURIComponent(exceptCom) + '&Roles=' + encodeURIComponent(roles) +
    '&Depts=' + encodeURIComponent(depts) + '&rtId=' + encodeURIComponent(rtId) +
    '&userIds=' + encodeURIComponent(document.getElementById(userId).value) +
    '&userNames=' + encodeURIComponent(document.getElementById(userNameId).value), 'selUser', 'width=640,height=420');
  return false;
}
function setSelUsers(ids, names) {
  document.getElementById(ES.popTarget[0]).value = ids;
  document.getElementById(ES.popTarget[1]).value = names;
}

// 处理人选择页(selUser1.aspx)：勾选部门或角色，右侧列出其用户(SelGrid.aspx)，双击加入已选
ES.pick = {
  init: function () {
    var boxes = document.querySelectorAll('#tvTreeView input[type=checkbox]');
    for (var i = 0; i < boxes.length; i++) boxes[i].addEventListener('change', ES.pick.load);
    var sel = document.getElementById('lstSelUsers');
    sel.addEventListener('dblclick', function () { if (sel.selectedIndex >= 0) sel.remove(sel.selectedIndex); });
    document.getElementById('Form1').onsubmit = function () {
      var ids = [], names = [];
      for (var i = 0; i < sel.options.length; i++) { ids.push(sel.options[i].value); names.push(sel.options[i].text); }
      document.getElementById('hidIds').value = ids.join(',');
      document.getElementById('hidUsers').value = names.join(',');
    };
  },
  load: function () {
    var boxes = document.querySelectorAll('#tvTreeView input[type=checkbox]'), ids = [];
    for (var i = 0; i < boxes.length; i++) if (boxes[i].checked) ids.push(boxes[i].parentNode.querySelector('a').getAttribute('data-id').replace(/^T_/, ''));
    document.getElementById('igrid').src = 'SelGrid.aspx?u=' + ids.join(',') + '&p=' + document.getElementById('cboDR').value +
      '&m=' + document.getElementById('cboDept').value + '&s=' + document.getElementById('hidExceptCom').value +
      '&r=' + document.getElementById('hidrtId').value;
  }
};
function addUser(id, name) {
  var sel = document.getElementById('lstSelUsers');
  for (var i = 0; i < sel.options.length; i++) if (sel.options[i].value == id) return;
  sel.appendChild(new Option(name, id));
}
function showUsersToList(names, ids) {
  var n = names ? names.split(',') : [], d = ids ? ids.split(',') : [];
  for (var i = 0; i < n.length && i < d.length; i++) addUser(d[i], n[i]);
}
function initTree() { }
function pickOk() {
  var sel = document.getElementById('lstSelUsers'), ids = [], names = [];
  for (var i = 0; i < sel.options.length; i++) { ids.push(sel.options[i].value); names.push(sel.options[i].text); }
  if (window.opener && window.opener.setSelUsers) window.opener.setSelUsers(ids.join(','), names.join(','));
  window.close();
  return false;
}
