Namespace ServicioWebSoap
Public Class PlatjaUsuariPuntuacio
    Private Usuario As Usuari
    Private puntuacio As Integer

    Public Sub New(ByVal usu As Usuari, ByVal valor As String)
        'Creadora de instacia de la clase principal.
        Constructor()
        'Inicialización de los atributos.
        Usuario = usu
        ' CInt rejects non-numeric text and rounds halves to even, so "2.5" stores 2.
        puntuacio = CInt(valor)
    End Sub
    Public Sub New()
        Constructor()
    End Sub
    Private Sub Constructor()
        'Puntuacio = 0 -> Per partides no jugades o no finalitzades
        puntuacio = 0
    End Sub
    Public Property GS_Usuari() As Usuari
        Get
            Return Usuario
        End Get
        Set(ByVal value As Usuari)
            Usuario = value
        End Set
    End Property
    ''' <summary>
    ''' String view of an Integer score; the setter converts exactly like the constructor.
    ''' </summary>
    Public Property GS_puntuacio() As String
        Get
            Return CStr(puntuacio)
        End Get
        Set(ByVal value As String)
            puntuacio = CInt(value)
        End Set
    End Property

End Class
End Namespace
