Imports System.IO

Namespace ESWeb10
Partial Public Module PubWeb
    ''' <summary>删除目录中一天以前的临时文件（图片、导出文件等）</summary>
    Public Sub DeleteOldFileInDir(ByVal dir As String)
        If Not Directory.Exists(dir) Then Return
        For Each f As String In Directory.GetFiles(dir)
            Try
                If File.GetLastWriteTime(f) < Now.AddDays(-1) Then File.Delete(f)
            Catch ex As IOException
            End Try
        Next
    End Sub
End Module
End Namespace
