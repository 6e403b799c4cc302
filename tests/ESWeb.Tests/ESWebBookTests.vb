Imports Xunit

' The store settings are one set for the whole test process (WorkbookTests sets them too): test classes run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Part 005's public call for outside callers: a new record of a template, saved on the server.</summary>
Public Class ESWebBookTests
    Public Sub New()
        StoreSettings.Load()
    End Sub

    <Fact>
    Public Sub NewCaseSavesANewRecordOfTheTemplate()
        Dim wb As New ESWebbook8.ESWeb10.ESWebBook
        Assert.True(wb.conn("127.0.0.1", 0), wb.errDesc())
        Dim before As Integer = CInt(ESCommon.Store.Scalar("select count(*) from cases"))
        Assert.True(wb.NewCase("ESApp1", "1", 3, "<d><t><r><f i=""F4"" v=""年会"" /></r></t></d>"), wb.errDesc())
        Assert.Equal(0, wb.errNumber())
        Dim rcId As String = CStr(ESCommon.Store.Scalar("select rcId from cases order by rowid desc limit 1"))
        Assert.Equal(before + 1, CInt(ESCommon.Store.Scalar("select count(*) from cases")))
        Assert.Equal("李四", ESCommon.Store.Scalar("select v from caseData where rcId = @p0 and fldId = 1", rcId))
        Assert.Equal("年会", ESCommon.Store.Scalar("select v from caseData where rcId = @p0 and fldId = 4", rcId))
        Assert.False(wb.NewCase("ESApp1", "9", 3))
        Assert.Equal("模板 9 不存在。", wb.errDesc())
    End Sub
End Class
