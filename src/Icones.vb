Imports System.Net.WebRequestMethods
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
''' <summary>
''' Pairs an identifier with a name as two strings. Both overloads of New run Constructor first, so
''' an instance made with New() holds empty strings rather than Nothing.
''' </summary>
Public Class Icones
    Dim _id$
    Dim _Nom$
    Sub New(ByVal id As String, ByVal valor As String)
        Constructor()
        _id = id
        _Nom = valor

    End Sub
    Sub New()
        Constructor()
    End Sub
    Private Sub Constructor()
        _id = ""
        _Nom = ""
    End Sub
    ''' <summary>
    ''' GS_id and GS_nom read and write the fields directly with no checks, so Nothing can be stored
    ''' through them.
    ''' </summary>
    Public Property GS_id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    Public Property GS_nom() As String
        Get
            Return _Nom
        End Get
        Set(ByVal value As String)
            _Nom = value
        End Set
    End Property

End Class
