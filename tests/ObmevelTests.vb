Imports System.Globalization
Imports System.Threading
Imports psm_atm.obmevel

' Jobs 18-19: points and key:value lists
Public Class ObmevelTests
    <Fact>
    Public Sub PointsPrintWithADotUnderACommaCulture()
        ' Saves the thread culture so the Finally block can restore it; ru-RU uses a comma as
        ' decimal separator, yet FX, FY and FZ are expected zero-padded to three digits before a
        ' dot, e.g. 1.25 as "001.25".
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Try
            Dim p As New psmPoint3d(12.5, 1.25, 3)
            Assert.Equal("012.50|001.25|003.00", p.FX & "|" & p.FY & "|" & p.FZ)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub DictsKeepUniqueNonBlankItems()
        ' Built with True and none set to True, the list keeps the first "a:1", drops the repeat
        ' and the blank " ", and so holds only "a:1" and "b:2".
        Dim d As New Dicts(True) With {.none = True}
        d.Add("a:1")
        d.Add("a:1")
        d.Add(" ")
        d.Add("b:2")
        Assert.Equal({"a:1", "b:2"}, d)
        ' getDict splits the item at index 1 at its colon into key "b" and value "2"; index 2 is
        ' past the end and gives Nothing.
        Assert.Equal("b=2", d.getDict(1).Key & "=" & d.getDict(1).Value)
        Assert.Null(d.getDict(2))
    End Sub
End Class
