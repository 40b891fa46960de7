Imports System.Net.WebRequestMethods
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Namespace ServicioWebSoap
''' <summary>
''' Wraps one SqlConnection built from the DBPLATGES connection string, one SqlCommand and the last
''' SqlDataReader; every query method reuses these objects.
''' </summary>
Public Class Gestor
    Dim conexionSqlServer As SqlConnection
    Dim lector As SqlDataReader
    Dim comando As SqlCommand
    Sub New()
        conexionSqlServer = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("DBPLATGES").ConnectionString)
        comando = New SqlCommand
    End Sub
    Public Function consultar(ByVal tabla As String, ByVal condicion As String) As SqlDataReader

        comando.CommandText = "Select  * from " & tabla & " " & condicion
        ' Calling Close before Open lets the single connection be reopened on each call. It also
        ' ends any reader returned earlier, so callers must finish reading before making the next
        ' Gestor call.
        conexionSqlServer.Close()
        conexionSqlServer.Open()
        comando.Connection = conexionSqlServer
        lector = comando.ExecuteReader
        Return lector
    End Function
    ''' <summary>
    ''' Closes the connection first and the reader afterwards. Declared without As, it returns
    ''' Nothing.
    ''' </summary>
    Function cerrar_conexiones()
        conexionSqlServer.Close()
        If lector IsNot Nothing Then lector.Close()
    End Function
    Public Function consulta_dina(ByVal seleccion As String, ByVal tabla As String, ByVal condicion As String) As SqlDataReader
        ' Removes only the parameter at index 0, so a command holding two parameters keeps the
        ' second one.
        If comando.Parameters.Count > 0 Then
            comando.Parameters.RemoveAt(0)
            comando.CommandText = ""
        End If
        comando.CommandText = "select " + seleccion + " from " + tabla + " " + condicion
        conexionSqlServer.Close()
        conexionSqlServer.Open()
        comando.Connection = conexionSqlServer
        lector = comando.ExecuteReader
        Return lector
    End Function
    Public Function borrar_registro(ByVal tabla As String, ByVal condicion As String) As Boolean
        comando.CommandText = "DELETE FROM " & tabla & " " & condicion
        conexionSqlServer.Close()
        conexionSqlServer.Open()
        comando.Connection = conexionSqlServer
        ' Open sits outside the Try, so a connection failure propagates to the caller; only errors
        ' raised while running the DELETE produce False.
        Try
            lector = comando.ExecuteReader

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Function actualizar(ByVal tabla As String, ByVal actualizo As String, ByVal condicion As String)
        comando.CommandText = "UPDATE " & tabla & " SET " & actualizo & " " & condicion
        conexionSqlServer.Close()
        conexionSqlServer.Open()
        comando.Connection = conexionSqlServer
        ' Returns 1 on success and -1 when executing the UPDATE throws. The return type is Object
        ' because no As clause is given.
        Try
            lector = comando.ExecuteReader
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Function inserto(ByVal tabla As String, ByVal campos As String, ByVal VALORES As String, ByVal campo_res As String) As Integer
        comando.CommandText = "INSERT INTO " & tabla & " (" & campos & ") VALUES (" & VALORES + ")"
        conexionSqlServer.Close()
        conexionSqlServer.Open()
        comando.Connection = conexionSqlServer
        Try
            ' After the INSERT runs, consulta_dina reopens the connection, which closes this
            ' reader. It then fetches the row with the highest campo_res and returns that row's
            ' first column as an Integer. For example, with campo_res "id" and ids 3 and 7, it
            ' returns column 0 of row 7. If the table is empty, no Return runs and the result is
            ' 0. Any error, including a non-numeric first column, gives -1.
            comando.ExecuteReader()
            Dim etiqueta As String
            lector = consulta_dina("top(1) *", tabla, "order by " + campo_res + " desc")
            If lector.HasRows Then
                If lector.Read Then
                    etiqueta = lector.Item(0).ToString
                    Return CInt(etiqueta)
                End If

            End If
        Catch ex As Exception
            Return -1
        End Try

    End Function
End Class
End Namespace
