Imports Xunit

' The helpers of Module_Sub that the rest of the program uses.
Public Class ModuleSubTests
    <Fact>
    Sub CodeLabels_GiveTheirLabels_AndMarksOutOfRange()
        Assert.Equal("混合", toStrSex(4))
        ' Codes outside each table give "XXXX", except toStrGakusyu1, which gives "XX".
        Assert.Equal("XXXX", toStrSex(0))
        Assert.Equal("個人メドレー", toStrSyumoku(5))
        Assert.Equal("XXXX", toStrSyumoku(6))
        ' Distances are right-aligned to five characters, so 75m gets two leading spaces.
        Assert.Equal(" 300m", toStrKyori(8))
        Assert.Equal("  75m", toStrKyori(9))
        Assert.Equal("XXXX", toStrKyori(10))
        Assert.Equal("", toStrJiyuu(0))
        Assert.Equal("失格", toStrJiyuu(2))
        Assert.Equal("XXXX", toStrJiyuu(3))
        Assert.Equal("一", toStrGakusyu1(5))
        Assert.Equal("XX", toStrGakusyu1(6))
        Assert.Equal("一般", toStrGakusyu2(5))
        Assert.Equal("XXXX", toStrGakusyu2(-1))
    End Sub

    <Fact>
    Sub ProgramLabel_JoinsTheLabels_WithPnAndRoundZeroLeftEmpty()
        Assert.Equal("No.  7 小学男子  100m 自由形 予選", toStrProgram(7, "小学", 1, 3, 1, 1))
        ' A program number of 0 leaves its three places blank, and round 0 leaves an empty label
        ' after the final space.
        Assert.Equal("No.    一般女子 1500m 平泳ぎ ", toStrProgram(0, "一般", 2, 7, 3, 0))
        ' With empty class text, sex code 3 gives 混成.
        Assert.Equal("No.123 混成  200m バタフライ Ａ決勝", toStrProgram(123, "", 3, 4, 4, 5))
        Assert.Equal("No. 12 XXXX XXXX XXXX XXXX", toStrProgram(12, "", 9, 0, 9, 8))
    End Sub

    <Fact>
    Sub SafeInt_ConvertsOrGivesTheDefault()
        Assert.Equal(0, SafeInt(Nothing))
        Assert.Equal(-1, SafeInt(DBNull.Value, -1))
        Assert.Equal(42, SafeInt("42"))
        ' A fractional value still converts, so 2.5 gives 2.
        Assert.Equal(2, SafeInt(2.5))
        ' Text that is not a number falls back to the given default instead of throwing.
        Assert.Equal(5, SafeInt("abc", 5))
    End Sub

    <Fact>
    Sub SafeString_GivesEmptyForNothingAndDBNull()
        Assert.Equal("", SafeString(Nothing))
        Assert.Equal("", SafeString(DBNull.Value))
        Assert.Equal("12", SafeString(12))
    End Sub
End Class
