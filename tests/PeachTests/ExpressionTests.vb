Imports Peach

''' <summary>The text rules of Expression that the bar data rests on.</summary>
Public Class ExpressionTests
    <Fact>
    Public Sub RaiseA_replaces_the_codes_and_ends()
        ' RaiseA takes the text ByRef and rewrites it in place, so t itself is checked afterwards.
        Dim t = "Jm A1 xqg y C20"
        Expression.RaiseA(t)
        Assert.Equal(";蠶C20", t)
    End Sub

    <Fact>
    Public Sub GetChang_and_GetChang2_read_each_code_and_GetValue_the_value_SetValue_wrote()
        Dim cd1, cd2 As Integer, cd3 As Integer = 9, m As String = Nothing
        Dim t = "变 1 2 A;"
        ' cd3 starts at 9 and comes back 0, so GetChang2 resets the codes it does not read rather
        ' than leaving them as they were.
        Assert.Equal(2, Expression.GetChang2(t, cd1, cd2, cd3, m))
        Assert.Equal({1, 2, 0}, {cd1, cd2, cd3})
        t = "KL1 变 b ;"
        ' GetChang returns the code upper-cased ("b" becomes "B") and strips the marker section
        ' from t, leaving "KL1".
        Assert.Equal("B", Expression.GetChang(t))
        Assert.Equal("KL1", t)
        Dim cd4, cd5 As Integer
        t = "KL1 变 1 2 . 4 5 a; x"
        ' The text after the ";" survives: the marker section is cut out, leaving "KL1 x", and the
        ' letter comes back upper-cased in m.
        Assert.Equal(2, Expression.GetChang3(t, cd1, cd2, cd3, cd4, cd5, m))
        Assert.Equal({1, 2, 0, 4, 5}, {cd1, cd2, cd3, cd4, cd5})
        Assert.Equal(("KL1 x", "A"), (t, m))
        t = "KL1 变 . 2 3 4 5 A;"
        ' With "." in the first place, GetChang3 returns 0 and leaves t untouched.
        Assert.Equal(0, Expression.GetChang3(t, cd1, cd2, cd3, cd4, cd5, m))
        Assert.Equal("KL1 变 . 2 3 4 5 A;", t)
        Dim d = ""
        ' SetValue writes the value into the text between its markers, and GetValue reads the same
        ' key back.
        Expression.SetValue(d, "偏距：", "150")
        Assert.Equal("150", Expression.GetValue(d, "偏距："))
    End Sub

    <Fact>
    Public Sub LjData_reads_the_atlas_marker_with_or_without_its_prefix()
        Assert.StartsWith("A;集1-W;", Expression.LjData("例-A-集1-2-3; KL1"))
        Assert.StartsWith("集2-W;", Expression.LjData("例-集2-2-3; KL1"))
    End Sub
End Class
