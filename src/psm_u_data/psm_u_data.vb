Namespace psm_u_data
    ' Данные пользователя ПК: файл <имя пользователя>.usr в папке приложения, в нём ID организации
    Public Class [function]
        Private Shared usr_file As String    ' открытый файл пользователя

        ' Открыть файл текущего пользователя или создать новый (ID = 0)
        Public Shared Sub GET_CURRENT_USER(ByVal src As String)
            usr_file = Left(src, InStrRev(src, "\")) & psm_sys.sys_GetUserA() & ".usr"
            If Not FileIO.FileSystem.FileExists(usr_file) Then
                FileIO.FileSystem.WriteAllText(usr_file, "0", False)
            End If
        End Sub

        ' Вернуть ID из открытого файла пользователя
        Public Shared Function LOAD_USER_ID() As Integer
            Return CInt(FileIO.FileSystem.ReadAllText(usr_file))
        End Function
    End Class
End Namespace
