<%@ Page AutoEventWireup="false" Inherits="ESWeb10.insertPic" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>插入图片</title><link rel="stylesheet" href="../css/site.css" /></head>
<body>
  <form id="Form1" runat="server" enctype="multipart/form-data">
    <input type="file" id="myFile" runat="server" accept="image/*" />
    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="myFile" ErrorMessage="请选择图片文件。" />
    <input type="submit" value="确定" />
  </form>
</body>
</html>
