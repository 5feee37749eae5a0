Imports psm_atm

' Does what a caller of psm_atm does: PC user, organisation check, numbers from text
Module Program
    Sub Main(ByVal args() As String)
        Console.WriteLine("user: " & psm_sys.sys_GetUserA())
        Console.WriteLine("IsCorrectUser: " & psm_sys.IsCorrectUser())
        For Each a As String In args
            Console.WriteLine(a & " -> " & psm_sys.str_GetN(a))
        Next
    End Sub
End Module
