Imports System.Reflection
Imports System.Windows.Forms

' Jobs 1 and 4-8: load-time init, organisation check, work folder, sub-folders, PC user and PC names
Public Class SystemTests
    ' Closes every MsgBox shown while it runs and keeps its title
    Private Function StartMessageCloser(ByVal titles As List(Of String)) As Timer
        ' A MsgBox blocks the calling thread, so the closer polls every 200 ms instead; a Windows
        ' Forms timer still ticks while the modal box runs its message loop.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' The forms are copied into a new list first because closing a
                                    ' form changes Application.OpenForms during the loop.
                                    For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                        titles.Add(f.Text)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Return closer
    End Function

    <Fact>
    Public Sub OrganisationCheckPassesUnlistedAndShowsServerError()
        Dim titles As New List(Of String)
        Dim closer As Timer = StartMessageCloser(titles)
        Try
            ' OrgID 0 and 111 both pass with 0 and show no box; only 77 here returns 1 and shows
            ' one box titled "ПС Профиль".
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
            ' OrgID is shared state, so it is reset for the other tests whatever the outcome.
            psm_sys.OrgID = 0
        End Try
    End Sub

    <Fact>
    Public Sub LoadTimeInitReadsTheUserFileBesidePsmUi()
        ' The work folder is upper-cased, so only a root folder with an upper-case name is found
        Dim root As String = "/PSMATM_" & Path.GetRandomFileName().ToUpper
        Directory.CreateDirectory(root)
        Dim titles As New List(Of String)
        Dim closer As Timer = StartMessageCloser(titles)
        Try
            ' The library is copied into the root and loaded from there with Assembly.LoadFile, so
            ' that copy's location decides the folder it reads and its shared fields are separate
            ' from the test's own psm_sys.
            File.Copy(GetType(psm_sys).Assembly.Location, root & "\psmatm.dll")
            ' The user file sits beside the copied library, named after the current user, with ID
            ' 77.
            File.WriteAllText(root & "\" & Environment.UserName & ".usr", "77")
            Dim sys As Type = Assembly.LoadFile(root & "\psmatm.dll").GetType("psm_atm.psm_sys")
            ' Expected afterwards: OrgID 77 read from the file, Psm_Status 0, DATA_MAKE holding
            ' the date string exactly as passed, and no message box.
            sys.GetMethod("SET_INIT_NEW").Invoke(Nothing, {False, "15.12.2026"})
            Assert.Empty(titles)
            Assert.Equal({77, 0, "15.12.2026"}, {sys.GetField("OrgID").GetValue(Nothing), sys.GetField("Psm_Status").GetValue(Nothing), sys.GetField("DATA_MAKE").GetValue(Nothing)})
        Finally
            closer.Stop()
            ' Deleted recursively because the root holds the library copy and the user file.
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub WorkFolderIsUpperCasedAndLosesMlocalAc()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "PSM", "MLOCAL", "AC"))
        Dim copy As String = root & "\PSM\MLOCAL\AC\psmatm.dll"
        File.Copy(GetType(psm_sys).Assembly.Location, copy)
        Dim work As MethodInfo = Assembly.LoadFile(copy).GetType("psm_atm.psm_sys").GetMethod("_sys_GetAppPathWork")
        ' With False the work folder is the library's own folder upper-cased; with True the
        ' trailing "\MLOCAL\AC" is removed, giving "...\PSM".
        Assert.Equal((root & "\PSM\MLOCAL\AC").ToUpper, work.Invoke(Nothing, {False}))
        Assert.Equal((root & "\PSM").ToUpper, work.Invoke(Nothing, {True}))
    End Sub

    <Fact>
    Public Sub SubFoldersOrNothingWhenMissing()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "a"))
        ' Sub-folders come back as full paths; a folder that does not exist gives Nothing instead
        ' of an exception.
        Assert.Equal({Path.Combine(root, "a")}, psm_sys.sys_Get_Folders(root))
        Assert.Null(psm_sys.sys_Get_Folders(Path.Combine(root, "missing")))
    End Sub

    <Fact>
    Public Sub UserAndComputerNamesComeFromTheSystem()
        Assert.Equal(Environment.UserName, psm_sys.sys_GetUserA())
        ' GetComputerName fills the 256-character buffer with the name followed by a null
        ' character; InStr is one-based, so one is subtracted to cut just before it.
        Dim buf As New String(" "c, 256)
        Assert.True(psm_sys.GetComputerName(buf, 256))
        Assert.Equal(Environment.MachineName, Left(buf, InStr(buf, vbNullChar) - 1))
    End Sub
End Class
