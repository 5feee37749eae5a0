Imports System.Reflection
Imports System.Windows.Forms

' Jobs 4-8: organisation check, work folder, sub-folders, PC user and PC names
Public Class SystemTests
    <Fact>
    Public Sub OrganisationCheckPassesUnlistedAndShowsServerError()
        Dim titles As New List(Of String)
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                        titles.Add(f.Text)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            psm_sys.OrgID = 0
            Assert.Equal(0, psm_sys.IsCorrectUser())
            psm_sys.OrgID = 111
            Assert.Equal(0, psm_sys.IsCorrectUser())
            Assert.Empty(titles)
            psm_sys.OrgID = 77
            Assert.Equal(1, psm_sys.IsCorrectUser())
            Assert.Equal({"ПС Профиль"}, titles)
        Finally
            closer.Stop()
            psm_sys.OrgID = 0
        End Try
    End Sub

    <Fact>
    Public Sub WorkFolderIsUpperCasedAndLosesMlocalAc()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "PSM", "MLOCAL", "AC"))
        Dim copy As String = root & "\PSM\MLOCAL\AC\psmatm.dll"
        File.Copy(GetType(psm_sys).Assembly.Location, copy)
        Dim work As MethodInfo = Assembly.LoadFile(copy).GetType("psm_atm.psm_sys").GetMethod("_sys_GetAppPathWork")
        Assert.Equal((root & "\PSM\MLOCAL\AC").ToUpper, work.Invoke(Nothing, {False}))
        Assert.Equal((root & "\PSM").ToUpper, work.Invoke(Nothing, {True}))
    End Sub

    <Fact>
    Public Sub SubFoldersOrNothingWhenMissing()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "a"))
        Assert.Equal({Path.Combine(root, "a")}, psm_sys.sys_Get_Folders(root))
        Assert.Null(psm_sys.sys_Get_Folders(Path.Combine(root, "missing")))
    End Sub

    <Fact>
    Public Sub UserAndComputerNamesComeFromTheSystem()
        Assert.Equal(Environment.UserName, psm_sys.sys_GetUserA())
        Dim buf As New String(" "c, 256)
        Assert.True(psm_sys.GetComputerName(buf, 256))
        Assert.Equal(Environment.MachineName, Left(buf, InStr(buf, vbNullChar) - 1))
    End Sub
End Class
