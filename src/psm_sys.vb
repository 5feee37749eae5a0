''' <summary>
''' Keeps shared application state and general string helpers. SET_INIT_NEW builds the path of
''' psm_ui.dll next to this assembly and loads or creates the current user through psm_u_data. It
''' reads the user ID and hands it to PSM_APP_INIT, which fills the shared status, organisation code
''' and install date. IsCorrectUser reads OrgID later, so it depends on that call order. The
''' remaining functions are stand-alone helpers that search substrings, count occurrences, parse
''' numbers and convert flag strings.
''' </summary>
Public Class psm_sys
    Public Const STAB_VER_PSW As Boolean = False    ' ДЛЯ ОТЛАДКИ !!! ОБЯЗАТЕЛЬНО УСТАНОВИТЬ FALSE В ФИНАЛЬНОЙ ВЕРСИИ !!!

    '----------------------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------------------
    Public Shared DATA_MAKE As String    ' Install time, return in psm_ui module. call from load dll procedure
    ''' <summary>
    ''' Values for Psm_Status; SET_INIT_NEW always passes APP_STAT_WORK.
    ''' </summary>
    Public Shared APP_STAT_WORK As Integer = 0   ' Application in working status
    Public Shared APP_STAT_TIME As Integer = 1   ' Application in time out
    Public Shared APP_STAT_DEMO As Integer = 2   ' Application in demo version

    ''' <summary>
    ''' Written only by PSM_APP_INIT; until then both are 0, and IsCorrectUser then does no server
    ''' check.
    ''' </summary>
    Public Shared Psm_Status As Integer     '  Status application 
    Public Shared OrgID As Integer          '  Code organisation for distrib

    ''' <summary>
    ''' ANSI Win32 calls. The API fills the String buffer, and the ByRef size goes in as the buffer
    ''' length and comes back changed by the call.
    ''' </summary>
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    Public Declare Function GetComputerName Lib "Kernel32.dll" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef lpnSize As Integer) As Boolean

#Region "Dicts"
    Public Const TC_AZT As String = "Азотопровод"
    Public Const TC_CO2 As String = "Сеть СО2"
    Public Const TC_TTP As String = "Топливопровод"
    Public Const TC_NFT As String = "Нефтепровод"
    Public Const TC_VDP As String = "Водопровод"
    Public Const TC_KSM As String = "Бытовая канализация"
    Public Const TC_KNP As String = "Напорная канализация"
    Public Const TC_VDS_D As String = "Дренаж"
    Public Const TC_VDS_1 As String = "Дождевая канализация"
    Public Const TC_LOT As String = "Лотковый водосбор"
    Public Const TC_TEL_ As String = "Телефонная канализация"
    Public Const TC_KKN As String = "Кабельная канализация"
    Public Const TC_TPS As String = "Теплосеть"
    Public Const TC_ELE As String = "Сеть электроснабжения от 110 кВ"
    Public Const TC_GAZ As String = "Газопровод"
    Public Const TC_GNB As String = "Проект ГНБ (кабель)" 'ПЕРЕПИСАНО 29.05.2020 ДЛЯ ГНБ НА КАБЕЛЬ
    Public Const TC_KLL As String = "Коллектор"
    Public Const TC_MET As String = "Метрополитен"
    Public Const TC_POS As String = "Решение ПОС"
    Public Const TC_NONE As String = "(не установлен)"
    Public Const TC_GNG As String = "Проект ГНБ (газопровод)" 'ДОБАВЛЕНО 29.05.2020 ДЛЯ ГНБ НА ГАЗОПРОВОД
    Public Const TC_GNB_OLD As String = "Проект ГНБ" 'Старое название ГНБ
#End Region


    Public Shared Function Functional_ver() As String   ' Вернуть значение DEMO,FULL_SS,FULL_PS
        Return "usb"  ' TEST ONLY !!!
    End Function

    Public Shared Function ReadHash(ByVal fn As String) As String
        Return "NOT HESH"
    End Function

    ''' <summary>
    ''' Returns 0 or 1 and shows a message box when the result is 1. Only codes 1 and 77 test a
    ''' directory. Code 111 enters the block but matches neither branch, so it yields 0, as do all
    ''' other codes.
    ''' </summary>
    Public Shared Function IsCorrectUser() As Integer

        Dim Er As Integer = 0
        Dim src As String = ""

        If (OrgID = 1 Or OrgID = 111 Or OrgID = 77) Then
            Dim flag As Boolean
            Try
                Er = 0
                If OrgID = 1 Then
                    src = "АО ""Проектная организация"""
                    flag = FileIO.FileSystem.DirectoryExists("\\fileserver.example\common\Иванов Иван\PR_SERVER")
                    If flag = True Then
                    Else
                        Er = 1
                    End If
                ElseIf OrgID = 77 Then
                    src = "ООО ""Проектное бюро"""
                    flag = FileIO.FileSystem.DirectoryExists("I:\_СЕРВЕР_ПРОФИЛЬ")
                    If flag = True Then
                    Else
                        Er = 1
                    End If
                End If
            Catch ex As Exception
                ' An exception while checking the folder counts as an unreachable server. src is
                ' already set, so the message still names the organisation.
                Er = 1
            End Try
        End If

        If Er <> 0 Then
            MsgBox("Ошибка: 33. Сервер " & src & Chr(13) & " не доступен или не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Return Er
    End Function

    ''' <summary>
    ''' Overwrites all three shared fields on each call; acLT_mode is not stored.
    ''' </summary>
    Public Shared Sub PSM_APP_INIT(ByVal AppStatus As Integer, ByVal CodeOrganisation As Integer, ByVal acLT_mode As Boolean, ByVal AppDate As String)
        DATA_MAKE = AppDate
        Psm_Status = AppStatus
        OrgID = CodeOrganisation
    End Sub

    ' Получить путь к рабочей папке приложений
    Public Shared Function _sys_GetAppPathWork(ByVal ReplText As Boolean) As String
        ' Location is the full path of this assembly's file. The loop walks back from the last
        ' character to the final backslash and keeps the folder without a trailing slash,
        ' upper-cased. For example, C:\App\MLOCAL\AC\x.dll becomes C:\APP\MLOCAL\AC.
        Dim aPath As String = Reflection.Assembly.GetExecutingAssembly.Location
        Dim c As Integer = aPath.Length - 1
        Do While (aPath.Substring(c, 1) <> "\")
            c -= 1
        Loop
        aPath = aPath.Substring(0, c).ToUpper
        If ReplText Then
            ' Replace compares case-sensitively by default, and the path was upper-cased for that
            ' reason. With ReplText, C:\APP\MLOCAL\AC becomes C:\APP.
            aPath = Replace(aPath, "\MLOCAL\AC", "")
            aPath = Replace(aPath, "\MREMOTE\AC", "")
            aPath = Replace(aPath, "\MLOCAL\OLD", "")
            aPath = Replace(aPath, "\MREMOTE\OLD", "")
            aPath = Replace(aPath, "\MLOCAL\ZW", "")
            aPath = Replace(aPath, "\MREMOTE\ZW", "")
            aPath = Replace(aPath, "\MLOCAL\BC", "")
            aPath = Replace(aPath, "\MREMOTE\BC", "")
        End If
        Return aPath
    End Function



    Public Shared Sub SET_INIT_NEW(ByVal for_ac As Boolean, ByVal dateApp As String)
        'Открыть пути и необходимые файлы

        Try


            ' ReplText is False here, so the dll is looked for in the assembly's own folder, not
            ' in the trimmed parent.
            Dim src As String = _sys_GetAppPathWork(False) & "\psm_ui.dll"

            psm_u_data.[function].GET_CURRENT_USER(src) ' откроет существующий или создаст новый
            ' Has to follow GET_CURRENT_USER, which opens or creates the user data that this ID
            ' comes from.
            Dim IDNum As Integer = psm_u_data.[function].LOAD_USER_ID()

            PSM_APP_INIT(psm_sys.APP_STAT_WORK, IDNum, False, dateApp)


        Catch ex As Exception
            ' On any failure PSM_APP_INIT is skipped, and the shared status, OrgID and DATA_MAKE
            ' keep their earlier values.
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Shared Function sys_Get_Folders(ByVal Path As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Try
            ' Any error, such as a missing folder or no access, yields Nothing instead of an empty
            ' collection, so callers must test for Nothing.
            Return FileIO.FileSystem.GetDirectories(Path)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'Получение имени пользователя ПК
    Public Shared Function sys_GetUserA() As String
        Dim sBuffer As String
        Dim lSize As Integer
        Dim s As String
        ' 25 spaces give the API room for the name plus its null terminator; the API's return
        ' value is ignored.
        sBuffer = New String(" "c, 25)
        lSize = 25
        GetUserName(sBuffer, lSize)
        Try
            ' Cuts the name at the null character; "bob" plus a null gives InStr 4 and Left 3. If
            ' there is no null, InStr returns 0, Left gets -1 and throws, and "default_user" is
            ' returned.
            s = Left(sBuffer, (InStr(sBuffer, vbNullChar) - 1))
        Catch ex As Exception
            s = "default_user"
        End Try
        Return s
    End Function


    'Поиск подстроки в строке 
    Public Shared Function Str_FindSubStr(ByVal Str As String, ByVal SubStr As String, Optional ByVal modeUp As Boolean = True,
    Optional ByVal modeFnd As Integer = 0) As Boolean
        ' Either argument being Nothing gives False. By default the match ignores case. Mode 0
        ' removes every occurrence and compares lengths: "ABCABC" with "BC" leaves "AA", 2 < 6, so
        ' the result is True. A mode outside 0 to 4 leaves a at False.
        Dim a As Boolean
        If Str Is Nothing Or SubStr Is Nothing Then Return False
        If modeUp Then
            Str = UCase(Str)
            SubStr = UCase(SubStr)
        End If

        Try
            'modeFnd= 0  Поиск подстроки любом месте
            'modeFnd= 1  Поиск подстроки в начале строки
            'modeFnd= 2  Поиск подстроки в конце строки
            'modeFnd= 3  Поиск строки полностью совпадающей с искомым шаблоном
            'modeFnd= 4  Поиск строки полностью совпадающей с искомым шаблоном - пробелы со строк убираются 
            If modeFnd = 0 Then a = Str.Length > Replace(Str, SubStr, "").Length  ' любая позиция

            If modeFnd = 1 Then a = Mid(Str, 1, SubStr.Length) = SubStr ' начало строки
            ' If SubStr is longer than Str, the start position is below 1, Mid throws, and the
            ' result is False.
            If modeFnd = 2 Then a = Mid(Str, Str.Length - SubStr.Length + 1, SubStr.Length) = SubStr
            If modeFnd = 3 Then a = Str = SubStr   ' Полностью
            ' Only Str is trimmed, so a SubStr with leading or trailing spaces never matches in
            ' mode 4.
            If modeFnd = 4 Then a = Trim(Str) = SubStr   ' Полностью

        Catch ex As Exception
            a = False
        End Try

        Str_FindSubStr = a

    End Function

    'Возвращает количество подстроки в предложении
    Public Shared Function sys_str_GetCountChar(ByVal txt As String, ByVal Ch As String)
        ' Returns the number of characters removed, which equals the number of occurrences only
        ' when Ch is one character. For example, "a;b;c" with ";" gives 5 - 3 = 2. A Nothing txt
        ' or an empty Ch throws and gives 0.
        Dim t As String
        t = txt
        Try
            Dim l1 As Integer
            l1 = txt.Length
            t = t.Replace(Ch, "")
            sys_str_GetCountChar = l1 - t.Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

    'Проверяет, если ли данный код для фильтрации на поиск модели (если ли в списке) в данной строке 
    Public Shared Function str_FindAnyStringFromList(ByVal sList As String, ByVal fndStr As String, ByVal filterCode As Integer, Optional ByVal delim As String = ";") As Boolean
        Dim s() As String
        Try
            ' CChar keeps only the first character of delim. Empty or blank entries are skipped.
            ' filterCode is passed as the Str_FindSubStr mode, case-insensitive, and the first
            ' match returns True. Without a match, the function falls through to the default
            ' False.
            s = sList.Split(CChar(delim))
            For j As Integer = 0 To s.Length - 1
                If Not s(j) Is Nothing Then
                    If s(j).Trim <> "" Then
                        If Str_FindSubStr(fndStr, s(j), True, filterCode) Then Return True
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Преобразовать строку вида "200мм" в 200
    Public Shared Function str_GetN(ByVal str As String) As Double
        ' A fully numeric string is converted directly. Otherwise, digits are collected until the
        ' first non-numeric character, so "200мм" collects "200" and returns 200. An empty string
        ' returns 0.
        str = Trim(str)
        If IsNumeric(str) Then Return _CDBL(str)

        Dim d1 As String = Nothing
        For j As Integer = 0 To str.Length - 1
            Try
                If Not IsNumeric(str(j)) Then
                    Return _CDBL(d1)
                Else
                    d1 += str(j)
                End If
            Catch ex As Exception
            End Try
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Tries a dot as decimal separator first, then a comma, so "1,5" and "1.5" are both accepted
    ''' whatever the culture. If the second attempt also fails, its exception reaches the caller.
    ''' </summary>
    Public Shared Function _CDBL(ByVal val As String) As Double
        Dim b As String
        b = Replace(val, ",", ".")
        Dim z As Double
        Try
            z = CDbl(b)
        Catch ex As Exception
            b = Replace(val, ".", ",")
            z = CDbl(b)
        End Try

        Return z
    End Function

    Public Shared Function isFileType(ByVal s As String, ByVal val As String) As Boolean
        s = UCase(s)
        ' Compares the last five characters of s with val, ignoring case; for "PLAN.DWG" the
        ' compared part is "N.DWG".
        Return Mid(s, s.Length - 4, 5) = val.ToUpper

    End Function

    ''' <summary>
    ''' Each character other than "0" becomes True, so "101" gives True, False, True.
    ''' Sys_Str_SetFlagsFromString does the reverse.
    ''' </summary>
    Public Shared Function Sys_Str_GetFlagsFromString(ByVal str As String) As Boolean()
        Dim d() As Boolean
        Try
            ReDim d(str.Length - 1)
            For j As Integer = 0 To str.Length - 1
                d(j) = (str(j) <> "0")
            Next
            Return d
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True becomes "1" and False becomes "0", so an empty array gives "".
    ''' </summary>
    Public Shared Function Sys_Str_SetFlagsFromString(ByVal b() As Boolean) As String
        Dim d As String = ""
        Try
            For j As Integer = 0 To b.Length - 1
                d += IIf(b(j), "1", "0")
            Next
            Return d
        Catch ex As Exception

        End Try
    End Function


    'Возвращает количество стандартных диаметров (для размера 1600мм, значение = для ф 1400 = 1))
    Public Shared Function Str_GetCountDia(ByRef sdiams As String, ByVal dia As String, ByVal delim As String) As Integer
        ' Divides the number of removed characters by the length of dia to count its occurrences.
        ' With "1400;1600;1400" and "1400", 14 - 6 = 8 and 8 / 4 gives 2. sdiams is changed for
        ' the caller: doubled delimiters are collapsed first, then every dia is removed, leaving
        ' ";1600;". An empty dia throws, returns 0 and leaves sdiams unchanged.
        Try

            Dim l1 As Integer = sdiams.Length
            Dim l2 As Integer = sdiams.Replace(dia, "").Length
            sdiams = sdiams.Replace(delim & delim, delim)
            Dim c As Integer = l1 - l2 ' количество подстановок
            sdiams = sdiams.Replace(dia, "")
            Str_GetCountDia = CInt(c / dia.Length) 'Возвращаем количество диаметров  (для размера 1600мм, значение = для ф 1400 = 1)
        Catch ex As Exception
            Return 0
        End Try
    End Function



End Class
