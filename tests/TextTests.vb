' Jobs 9-15: psm_sys's text helpers
Public Class TextTests
    <Fact>
    Public Sub SubStringSearchModes()
        ' With no mode the search is a case-insensitive "contains": "CD" is found in "abcdef".
        Assert.True(psm_sys.Str_FindSubStr("abcdef", "CD"))
        Assert.False(psm_sys.Str_FindSubStr("abcdef", "x"))
        ' Mode 1 checks the start, so "cd" in the middle fails.
        Assert.True(psm_sys.Str_FindSubStr("abcdef", "ab", True, 1))
        Assert.False(psm_sys.Str_FindSubStr("abcdef", "cd", True, 1))
        ' Mode 2 checks the end; a pattern longer than the text gives False.
        Assert.True(psm_sys.Str_FindSubStr("abcdef", "ef", True, 2))
        Assert.False(psm_sys.Str_FindSubStr("ab", "abc", True, 2))
        ' Mode 3 needs the whole text to match, and the third argument decides whether case is
        ' ignored.
        Assert.True(psm_sys.Str_FindSubStr("abc", "ABC", True, 3))
        Assert.False(psm_sys.Str_FindSubStr("abc", "ABC", False, 3))
        ' Mode 4 trims the text before matching.
        Assert.True(psm_sys.Str_FindSubStr("  abc ", "abc", True, 4))
        Assert.False(psm_sys.Str_FindSubStr(Nothing, "a"))
    End Sub

    <Fact>
    Public Sub AnyOfListSkipsBlankEntries()
        ' The list is split on ";" and blank entries are skipped; "cd" is found.
        Assert.True(psm_sys.str_FindAnyStringFromList("x; ;cd", "abcdef", 0))
        Assert.False(psm_sys.str_FindAnyStringFromList(" ; ", " ", 3))
        Assert.False(psm_sys.str_FindAnyStringFromList("x;y", "abcdef", 0))
    End Sub

    <Fact>
    Public Sub CountsRemovedCharacters()
        ' Both "ab" pairs are removed, which is four characters; Nothing gives 0.
        Assert.Equal(4, psm_sys.sys_str_GetCountChar("abab", "ab"))
        Assert.Equal(0, psm_sys.sys_str_GetCountChar(Nothing, "ab"))
    End Sub

    <Fact>
    Public Sub NumbersFromText()
        ' Only the leading number is read, so "200мм" gives 200.
        Assert.Equal(200.0, psm_sys.str_GetN("200мм"))
        Assert.Equal(12.5, psm_sys.str_GetN("12.5"))
        ' _CDBL accepts either a comma or a dot as decimal separator.
        Assert.Equal(12.5, psm_sys._CDBL("12,5"))
        Assert.Equal(12.5, psm_sys._CDBL("12.5"))
    End Sub

    <Fact>
    Public Sub FileTypeComparesLastFiveCharacters()
        ' Only the last five characters are compared, ignoring case; "k.xls" differs from ".XLSX".
        Assert.True(psm_sys.isFileType("book.xlsx", ".XLSX"))
        Assert.False(psm_sys.isFileType("book.xls", ".XLSX"))
    End Sub

    <Fact>
    Public Sub FlagStringsBothWays()
        ' Each character becomes one flag: "1" and "2" give True, "0" gives False.
        Assert.Equal({True, False, True, False}, psm_sys.Sys_Str_GetFlagsFromString("1020"))
        Assert.Equal("0110", psm_sys.Sys_Str_SetFlagsFromString(psm_sys.Sys_Str_GetFlagsFromString("0110")))
    End Sub

    <Fact>
    Public Sub StandardDiametersCountAndChangeTheList()
        Dim sdiams As String = "1600;1400;1600"
        ' One "1400" is counted and blanked inside the caller's own string, leaving "1600;;1600".
        Assert.Equal(1, psm_sys.Str_GetCountDia(sdiams, "1400", ";"))
        Assert.Equal("1600;;1600", sdiams)
    End Sub
End Class
