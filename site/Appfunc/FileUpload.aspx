<%@ Page AutoEventWireup="false" Inherits="ESWeb10.FileUpload" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title></title><link rel="stylesheet" href="../css/site.css" />
<script type="text/javascript">
  // The cell comes in the query (t 0-based sheet, r, c, fld field id); ExtraParas is "rand|t-r-c".
  function q(n) { var m = new RegExp('[?&]' + n + '=([^&]*)').exec(location.search); return m ? decodeURIComponent(m[1]) : ''; }
  function prepare() {
    var op = document.querySelector('input[name=op]:checked').value;
    document.getElementById('OpType').value = op;
    document.getElementById('ExtraParas').value = new Date().getTime() + '|' + (q('t') || 0) + '-' + q('r') + '-' + q('c');
    document.getElementById('hidFldId').value = q('fld');
    document.getElementById('hidUrl').value = document.getElementById('txtUrl').value;
    return true;
  }
  // The server's answer: an error text alone, or the stored file (name) with its kind and shown text.
  function feedback(err, name, op, display) {
    var msg = document.getElementById('msg');
    msg.textContent = arguments.length > 1 ? display : err;
    msg.className = arguments.length > 1 ? '' : 'status';
    if (arguments.length > 1 && parent !== window && parent.uploadDone) parent.uploadDone(name, op, display);
  }
  var uploadDialog = { hide: function () { if (parent !== window && parent.uploadDialog) parent.uploadDialog.hide(); } };
</script>
</head>
<body>
  <form id="UploadForm" runat="server" enctype="multipart/form-data" onsubmit="return prepare()">
    <label><input type="radio" name="op" value="InsertImage" checked="checked" />图片</label>
    <label><input type="radio" name="op" value="InsertFile" />文件</label>
    <label><input type="radio" name="op" value="InsertLink" />链接</label><br />
    <input type="file" id="File1" runat="server" /> <input type="text" id="txtUrl" placeholder="http://" /><br />
    <input type="hidden" id="hidUrl" runat="server" />
    <input type="hidden" id="ExtraParas" runat="server" />
    <input type="hidden" id="hidFldId" runat="server" />
    <input type="hidden" id="OpType" runat="server" />
    <input type="submit" value="确定" /> <input type="button" value="取消" onclick="uploadDialog.hide()" />
    <div id="msg"></div>
  </form>
</body>
</html>
