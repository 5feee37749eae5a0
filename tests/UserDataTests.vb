Imports psm_atm.psm_u_data

' Job 2: the current PC user's data file
Public Class UserDataTests
    Private Function NewFolder() As String
        ' Each test gets its own random folder, so a user file from another test never affects it.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub NewUserFileIsCreatedWithIdZero()
        Dim folder As String = NewFolder()
        ' Only the folder up to the last backslash is used, so "psm_ui.dll" need not exist; a
        ' missing user file is created holding "0".
        [function].GET_CURRENT_USER(folder & "\psm_ui.dll")
        Assert.True(File.Exists(Path.Combine(folder, Environment.UserName & ".usr")))
        Assert.Equal(0, [function].LOAD_USER_ID())
    End Sub

    <Fact>
    Public Sub ExistingUserFileGivesItsId()
        Dim folder As String = NewFolder()
        ' An existing file is kept as it is, not overwritten.
        File.WriteAllText(Path.Combine(folder, Environment.UserName & ".usr"), "77")
        [function].GET_CURRENT_USER(folder & "\psm_ui.dll")
        ' LOAD_USER_ID reads the file chosen by the last GET_CURRENT_USER call, so that call must
        ' come first.
        Assert.Equal(77, [function].LOAD_USER_ID())
    End Sub
End Class
