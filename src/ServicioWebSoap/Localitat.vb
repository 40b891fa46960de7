Imports System.Net.WebRequestMethods
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Namespace ServicioWebSoap
''' <summary>
''' Holds a locality's data as strings and a list of Platges that add_Platja keeps free of repeated
''' GS_id values.
''' </summary>
Public Class Localitat
    Private _id As String
    Private _Nombre As String
    Private _id_pr As String
    Private _longitud$
    Private _latitud$
    Private Llista_p As New List(Of Platges)
    Public Sub New(ByVal ident As String, ByVal Nom As String, ByVal id_pr As String, ByVal longitud As String, ByVal latitud As String)
        Constructor()
        _id = ident
        _Nombre = Nom
        _id_pr = id_pr
        _longitud = longitud
        _latitud = latitud
    End Sub
    Public Sub New()
        Constructor()
    End Sub
    ''' <summary>
    ''' Constructor leaves _longitud and _latitud unset, so after New() both read as Nothing.
    ''' </summary>
    Private Sub Constructor()
        _id = ""
        _Nombre = ""
        _id_pr = ""
    End Sub
    Public Property GS_Nombre() As String
        Get
            Return _Nombre
        End Get
        Set(ByVal value As String)
            _Nombre = value
        End Set
    End Property
    Public Property GS_id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    Public Property GS_id_pr() As String
        Get
            Return _id_pr
        End Get
        Set(ByVal value As String)
            _id_pr = value
        End Set
    End Property
    Public Property GS_longitud() As String
        Get
            Return _longitud
        End Get
        Set(ByVal value As String)
            _longitud = value
        End Set
    End Property
    Public Property GS_latitud() As String
        Get
            Return _latitud
        End Get
        Set(ByVal value As String)
            _latitud = value
        End Set
    End Property
    ''' <summary>
    ''' Adds the beach only when Existe_Playa returns True, meaning no stored beach has the same
    ''' GS_id. For example, a second beach with id "5" is dropped and the first one is kept.
    ''' Declared without As, the function returns Nothing.
    ''' </summary>
    Public Function add_Platja(ByVal Playa As Platges)
        If Existe_Playa(Playa) = True Then
            Llista_p.Add(Playa)
        End If

    End Function
    ''' <summary>
    ''' Scans the list by GS_id. It returns False at the first match and True when nothing matches
    ''' or the list is empty, so True means the id is absent.
    ''' </summary>
    Function Existe_Playa(ByVal playa As Platges) As Boolean
        Dim i = 0
        While i < Llista_p.Count()
            Dim play As Platges
            play = Llista_p(i)
            If play.GS_id = playa.GS_id Then
                Return False
            End If
            i = i + 1
        End While
        Return True
    End Function
End Class
End Namespace
