Imports System.Net.WebRequestMethods
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Namespace ServicioWebSoap
''' <summary>
''' Holds one beach's data as strings, plus an ArrayList of PlatjaUsuariComentari entries and an
''' ArrayList of icon strings.
''' </summary>
Public Class Platges
    Dim id As String
    Dim Nombre As String
    Dim latitud$
    Dim longitud$
    Dim _id_localitat$
    Dim _id_usuari$
    ''' <summary>
    ''' This is an untyped ArrayList, but addComentari only ever adds PlatjaUsuariComentari objects
    ''' to it.
    ''' </summary>
    Dim PuntuacioComentari As New ArrayList
    Dim lista_iconos As New ArrayList
    Sub New(ByVal ident As String, ByVal Nom As String, ByVal lat As String, ByVal lon As String, ByVal id_localitat As String, ByVal id_usuari As String)
        Constructor()
        id = ident
        Nombre = Nom
        latitud = lat
        longitud = lon
        _id_localitat = id_localitat
        _id_usuari = id_usuari
    End Sub
    Sub New()
        Constructor()
    End Sub
    ''' <summary>
    ''' Constructor resets every field except _id_usuari. After New(), GS_id_usuari is Nothing while
    ''' the other string fields are empty.
    ''' </summary>
    Private Sub Constructor()
        id = ""
        Nombre = ""
        latitud = ""
        longitud = ""
        _id_localitat = ""
    End Sub
    Public Property GS_id() As String
        Get
            Return id
        End Get
        Set(ByVal value As String)
            id = value
        End Set
    End Property
    Public Property GS_Nombre() As String
        Get
            Return Nombre
        End Get
        Set(ByVal value As String)
            Nombre = value
        End Set
    End Property
    Public Property GS_latitud() As String
        Get
            Return latitud
        End Get
        Set(ByVal value As String)
            latitud = value
        End Set
    End Property
    Public Property GS_longitud() As String
        Get
            Return longitud
        End Get
        Set(ByVal value As String)
            longitud = value
        End Set
    End Property

    ''' <summary>
    ''' Only the user's GS_Nombre string is copied into the entry. The score goes through CInt,
    ''' which throws on non-numeric text and rounds halves to even, so "3.5" is stored as "4" and
    ''' "2.5" as "2". Declared without As, the function returns Nothing.
    ''' </summary>
    Function addComentari(ByVal usuario As Usuari, ByVal valor As String, ByVal puntuacio As String)
        Dim PC As PlatjaUsuariComentari
        PC = New PlatjaUsuariComentari(usuario.GS_Nombre, valor, CInt(puntuacio))
        PuntuacioComentari.Add(PC)
    End Function
    ''' <summary>
    ''' ArrayList.Contains compares strings by value and case. Adding "sol" twice keeps one copy,
    ''' but "Sol" and "sol" are both kept.
    ''' </summary>
    Function addIcones(ByVal valor As String)
        If lista_iconos.Contains(valor) = False Then
            lista_iconos.Add(valor)
        End If

    End Function
    ''' <summary>
    ''' Returns the internal list itself, so items a caller adds or removes change this beach's
    ''' icons and skip the duplicate check.
    ''' </summary>
    Public Function geticonos() As ArrayList
        Return lista_iconos
    End Function
    Public Property GS_id_localitat() As String
        Get
            Return _id_localitat
        End Get
        Set(ByVal value As String)
            _id_localitat = value
        End Set
    End Property
    Public Property GS_id_usuari() As String
        Get
            Return _id_usuari
        End Get
        Set(ByVal value As String)
            _id_usuari = value
        End Set
    End Property
End Class

''' <summary>
''' Stores one comment on a beach as strings: the commenter's name, the text and the score.
''' </summary>
Public Class PlatjaUsuariComentari
    Dim Usuario$
    Dim comentari$
    Dim puntuacio$
    Sub New(ByVal usu As String, ByVal valor As String, ByVal puntu As Integer)
        Constructor()
        Usuario = usu
        comentari = valor
        puntuacio = CStr(puntu)
    End Sub
    Sub New()
        Constructor()
    End Sub
    ''' <summary>
    ''' Constructor leaves Usuario unset. After New(), GS_Usuari is Nothing while GS_comentari and
    ''' GS_puntuacio are empty strings.
    ''' </summary>
    Private Sub Constructor()
        comentari = ""
        puntuacio = ""
    End Sub
    Public Property GS_Usuari() As String
        Get
            Return Usuario
        End Get
        Set(ByVal value As String)
            Usuario = value
        End Set
    End Property
    Public Property GS_comentari() As String
        Get
            Return comentari
        End Get
        Set(ByVal value As String)
            comentari = value
        End Set
    End Property
    Public Property GS_puntuacio() As String
        Get
            Return puntuacio
        End Get
        Set(ByVal value As String)
            puntuacio = value
        End Set
    End Property

End Class
End Namespace
