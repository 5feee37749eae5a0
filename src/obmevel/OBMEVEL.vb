' Holds small serializable data objects. Two points (2D and 3D) format their coordinates as text
' with a dot as decimal separator. Dict is a key/value pair of strings. Dicts is a string list
' whose entries have the form "key:value". getDict turns an entry into a Dict, and Add can skip
' blank or repeated entries depending on two flags.
Imports psm_dc.ZS


Namespace obmevel
<Serializable()> Public Class psm_point2d
    ''' <summary>
    ''' Default pattern for FX, FY and FZ: at least three integer digits padded with zeros and two
    ''' decimals, so 3.5 becomes "003.50".
    ''' </summary>
    Public Const F_PIK As String = "000.00"

    Private px As Double        'X coordinate for 2Dpoint
    Private py As Double        'Y coordinate for 2Dpoint

    Public Property x() As Double
        Get
            Return px
        End Get
        Set(ByVal value As Double)
            px = value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return py
        End Get
        Set(ByVal value As Double)
            py = value
        End Set
    End Property

    Public Function FX(Optional ByVal Frm As String = F_PIK) As String
        ' Format uses the current culture, so where the decimal separator is a comma, 3.5 first
        ' gives "003,50" and Replace turns it into "003.50".
        Return Replace(Format(px, Frm), ",", ".")
    End Function

    Public Function FY(Optional ByVal frm As String = F_PIK) As String
        Return Replace(Format(py, frm), ",", ".")
    End Function

    Public mode As Boolean
    Public _H1 As String = "нет значения"
    Public _H2 As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal newx As Double, ByVal newy As Double)
        px = newx
        py = newy
    End Sub
End Class

' Класс для работы с 3D точкой 
<Serializable()> _
Public Class psmPoint3d
    Inherits psm_point2d
    Private _z As Double        'Z coordinate for 3Dpoint

    Public Sub New()

    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' x and y are kept in the base class's private fields; only z is stored in this class.
        MyBase.New(x, y)
        Me._z = z
    End Sub

    Public Property z() As Double
        Get
            Return _z
        End Get
        Set(ByVal value As Double)
            _z = value
        End Set
    End Property

    Public Function FZ(Optional ByVal frm As String = F_PIK) As String
        ' Reads through the z property and formats the same way as FX and FY.
        Return Replace(Format(z, frm), ",", ".")
    End Function

End Class

<Serializable()> Public Class Dict
    Private _Key As String
    Private _Value As String

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal nKey As String, ByVal nVal As String)
        _Key = nKey
        _Value = nVal
    End Sub

End Class

<Serializable()> Public Class Dicts
    Inherits List(Of String)
    ''' <summary>
    ''' Both flags start as False, so a Dicts built with New() accepts every item, including blanks
    ''' and repeats.
    ''' </summary>
    Private _unic, _none As Boolean

    ''' <summary>
    ''' Splits the entry at each colon and takes the first two pieces, so "a:b:c" gives key "a" and
    ''' value "b". An entry without a colon, or an index outside the list, raises an exception, and
    ''' the method returns Nothing.
    ''' </summary>
    Public Function getDict(ByVal index As Integer) As Dict
        Try
            Dim key As String = Me.Item(index).Split(":"c)(0)
            Dim val As String = Me.Item(index).Split(":"c)(1)
            Return New Dict(key, val)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Property none() As Boolean
        Get
            Return _none
        End Get
        Set(ByVal value As Boolean)
            _none = value
        End Set
    End Property

    Public Property unic() As Boolean
        Get
            Return _unic
        End Get
        Set(ByVal value As Boolean)
            _unic = value
        End Set
    End Property


    ''' <summary>
    ''' Hides List.Add by signature, so the checks run only when the call is made through a Dicts
    ''' reference; a call through a List(Of String) reference uses the base Add. When none is set,
    ''' items that are empty or only spaces are dropped. When unic is set, IndexOf does an exact,
    ''' case-sensitive scan and skips an item already present.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As String)
        If Me._none Then
            If Trim(item) = "" Then Exit Sub
        End If

        If Me.unic Then
            If Me.IndexOf(item) = -1 Then
                MyBase.Add(item)
            End If
        Else
            MyBase.Add(item)
        End If

    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets only the uniqueness flag; none stays False.
    ''' </summary>
    Public Sub New(ByVal nUnic As Boolean)
        _unic = nUnic
    End Sub

End Class


End Namespace
