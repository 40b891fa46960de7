' Declares an empty public class Cliente, which has no members, inside the ServicioWebSoap
' namespace.
Namespace ServicioWebSoap
Public Class Cliente
End Class
End Namespace
