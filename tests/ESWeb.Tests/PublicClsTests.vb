Imports ESWeb10
Imports Xunit

''' <summary>The reply and message rules of publicCls that the request handlers rest on.</summary>
Public Class PublicClsTests
    <Fact>
    Public Sub ToJsonEscapesQuotesOnlyWhenAsked()
        Dim h As New Hashtable From {{"errMsg", "a""b"}}
        ' Passing False gives plain JSON with the quote escaped once; the default call escapes the
        ' whole result again, so every quote and backslash gains another backslash.
        Assert.Equal("{""errMsg"":""a\""b""}", publicCls.toJson(h, False))
        Assert.Equal("{\""errMsg\"":\""a\\\""b\""}", publicCls.toJson(h))
        Assert.Equal("[1,true,""x""]", publicCls.toJson(New ArrayList From {1, True, "x"}, False))
    End Sub

    <Fact>
    Public Sub RmFuncFillsThePlaceholdersInOrder()
        Assert.Equal("从[a]到[b]", publicCls.rmFunc("从@到@", "a", "b"))
        ' When the template has fewer @ marks than values, the extra values are dropped.
        Assert.Equal("只有[a]", publicCls.rmFunc("只有@", "a", "b"))
    End Sub
End Class
