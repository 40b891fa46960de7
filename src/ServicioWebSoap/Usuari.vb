' Holds one user's identifier, name, password and locality as strings, each read and written
' unchanged through a matching property. Both constructors first call the shared private routine
' that blanks every field; the four-argument one then overwrites them.
Option Strict Off


Imports System.Xml.Serialization
Imports System.Web.Services
Imports System.Web.HttpContext

Namespace ServicioWebSoap
''' <summary>
'''  Clase Usuari 
''' </summary>

Public Class Usuari

    Private id As String
    Private Nombre As String
    Private password As String
    Private localidad As String


    Public Sub New(ByVal ident As String, ByVal Nom As String, ByVal pass As String, ByVal local As String)
        ' Visual Basic names are case-insensitive, so this calls the private Constructor routine
        ' below.
        constructor()
        id = ident
        Nombre = Nom
        password = pass
        localidad = local

    End Sub

    ''' <summary>
    ''' A user built this way has four empty strings until its properties are set.
    ''' </summary>
    Public Sub New()
        Constructor()
    End Sub
    ''' <summary>
    ''' Funcio Constructora
    ''' </summary>
    ''' 
    Private Sub Constructor()
        ' Empty strings rather than Nothing, so every getter returns "" before any value is
        ' assigned.
        id = ""
        Nombre = ""
        password = ""
        localidad = ""

    End Sub

    Public Property GS_id() As String
        Get
            Return id
        End Get
        Set(ByVal valor As String)
            ' Setters store the value as given with no checks; assigning Nothing stores Nothing.
            id = valor
        End Set
    End Property

    Public Property GS_Nombre() As String
        Get
            Return Nombre
        End Get
        Set(ByVal valor As String)
            Nombre = valor
        End Set
    End Property

    Public Property GS_pass() As String
        Get
            Return password
        End Get
        Set(ByVal valor As String)
            password = valor
        End Set
    End Property


    Public Property GS_localidad() As String
        Get
            Return localidad
        End Get
        Set(ByVal valor As String)
            localidad = valor
        End Set
    End Property

End Class

End Namespace
