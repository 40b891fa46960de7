Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports ServicioWebSOAP.ServicioWebSoap


''' <summary>
''' Every public function below is a SOAP web method, and each one creates its own Gestor and calls
''' cerrar_conexiones on it along its normal path. SQL text is built by concatenation: text values
''' pass through Texto and most unquoted ids through Numero. The write methods catch any exception
''' and return -1 or False. None of the read methods has a Try block, so their exceptions leave the
''' web method.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://elmeuserveiweb.net/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ServicioPlatges
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Returns whatever gestor.inserto yields for the new Localitat row, with "L_id" as its last
    ''' argument, or -1 if anything throws. A Nothing nombre makes nombre.ToString throw, so the
    ''' call ends as -1. A Nothing longitud or latitud passes through Texto unchanged and
    ''' concatenates as empty text.
    ''' </summary>
    <WebMethod()> _
     Public Function insertar_Localitat(ByVal nombre As String, ByVal longitud As String, ByVal latitud As String) As Integer
        Dim gestor As New Gestor
        Dim id_registro As Integer
        Try
            id_registro = gestor.inserto("Localitat", "L_Nombre,L_longitud,L_latitud", "'" + Texto(nombre.ToString) + "','" + Texto(longitud) + "','" + Texto(latitud) + "'", "L_id")
            gestor.cerrar_conexiones()
            insertar_Localitat = id_registro
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Links an icon name to a beach. Both values are written inside quotes, so id_platja is
    ''' escaped with Texto rather than parsed by Numero, and a non-numeric id reaches the database
    ''' as quoted text. Returns inserto's result, or -1 on any exception.
    ''' </summary>
    <WebMethod()> _
     Public Function insertar_iconos_playa(ByVal id_platja As String, ByVal icono As String) As Integer
        Dim gestor As New Gestor
        Dim id_registro As Integer
        Try

            id_registro = gestor.inserto("IconesPlatges", "IP_icono, IP_id_platja", "'" + Texto(icono) + "','" + Texto(id_platja) + "'", "IP_id_platja")
            gestor.cerrar_conexiones()
            insertar_iconos_playa = id_registro
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Overwrites name, password and locality of one Usuari row and returns what gestor.actualizar
    ''' yields, or -1. Numero runs while the SQL string is built, so an id such as "abc", or one
    ''' beyond the Long range, throws before actualizar is called, and the method returns -1.
    ''' </summary>
    <WebMethod()> _
    Public Function actualitzo_usuari(ByVal id As String, ByVal nombre As String, ByVal pass As String, ByVal localitat As String) As Integer
        Dim gestor As New Gestor
        Dim resultado As Integer

        Try
            resultado = gestor.actualizar("Usuari", "Nom = '" + Texto(nombre) + "',Password = '" + Texto(pass) + "',Localitat ='" + Texto(localitat) + "'", " Where (idUsuari = " + Numero(id) + ")")
            gestor.cerrar_conexiones()
            actualitzo_usuari = resultado
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as actualitzo_usuari, applied to one Localitat row chosen by L_id. It returns
    ''' actualizar's result, or -1 when Numero or the update throws.
    ''' </summary>
    <WebMethod()> _
   Public Function actualitzo_Localitat(ByVal id As String, ByVal nombre As String, ByVal longitud As String, ByVal latitud As String) As Integer
        Dim gestor As New Gestor
        Dim resultado As Integer

        Try
            resultado = gestor.actualizar("Localitat", "L_Nombre = '" + Texto(nombre) + "',L_longitud = '" + Texto(longitud) + "',L_latitud ='" + Texto(latitud) + "'", " Where (L_id = " + Numero(id) + ")")
            gestor.cerrar_conexiones()
            actualitzo_Localitat = resultado
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' id_usuari is already an Integer, so it is appended with &amp; and needs no Texto. The other
    ''' four values are escaped text, and id_localitat is quoted rather than parsed. A Nothing in
    ''' any of the four ToString calls throws and returns -1.
    ''' </summary>
    <WebMethod()> _
    Public Function insertar_Platges(ByVal nombre As String, ByVal latitud As String, ByVal longitud As String, ByVal id_localitat As String, ByVal id_usuari As Integer) As Integer
        Dim gestor As New Gestor
        Dim id_registro As Integer

        Try
            id_registro = gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'" + Texto(nombre.ToString) + "','" + Texto(latitud.ToString) + "','" + Texto(longitud.ToString) + "','" + Texto(id_localitat) + "','" & id_usuari & "'", "P_id")
            gestor.cerrar_conexiones()
            insertar_Platges = id_registro
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Deletes a beach only when no comment references it. It returns 0 after deleting, -1 when
    ''' comments exist, and -1 on any exception. A second Gestor holds the comment reader so that
    ''' reader can be closed on its own before the deletes start.
    ''' </summary>
    <WebMethod()> _
    Public Function borrar_Platges(ByVal id_platja As String) As Integer
        Dim gestor As New Gestor
        Dim gestor_platja As New Gestor
        Try
            Dim dr As SqlDataReader
            ' Numero(id_platja) runs first here, so a non-numeric id throws at this check and no
            ' delete is attempted.
            dr = gestor_platja.consultar("PlatjaUsuariComentari", "Where (PUC_id_platja=" + Numero(id_platja) + ")")
            If dr.HasRows = False Then
                gestor_platja.cerrar_conexiones()
                ' Icons of the beach are removed before the beach row itself, so no IconesPlatges
                ' row is left holding a P_id that no longer exists in Platges.
                gestor.borrar_registro("IconesPlatges", "Where (IP_id_platja=" + Numero(id_platja) + ")")
                gestor.cerrar_conexiones()
                gestor.borrar_registro("Platges", "Where (P_id=" + Numero(id_platja) + ")")
                gestor.cerrar_conexiones()
                ' 0 only means neither delete threw; the number of rows each one touched is not
                ' checked.
                borrar_Platges = 0
            Else
                gestor_platja.cerrar_conexiones()
                borrar_Platges = -1
            End If
        Catch ex As Exception
            gestor_platja.cerrar_conexiones()
            gestor.cerrar_conexiones()
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' comentari is escaped inline instead of through Texto, so a Nothing comment throws on
    ''' ToString and the method returns -1. Nothing for the other three arguments concatenates as
    ''' empty text instead. For example, the comment It's fine is sent as the literal 'It''s fine'.
    ''' </summary>
    <WebMethod()> _
    Public Function insertarComentari(ByVal usuari As String, ByVal platja As String, ByVal comentari As String, ByVal puntuacio As String) As Integer
        Dim gestor As New Gestor
        Dim id_registro As Integer
        Try
            id_registro = gestor.inserto("PlatjaUsuariComentari", "PUC_id_usuari,PUC_id_platja,PUC_Comentari,PUC_puntuacio", "'" + Texto(usuari) + "','" + Texto(platja) + "','" + comentari.ToString.Replace("'", "''") + "','" + Texto(puntuacio) + "'", "PUC_id_usuari")
            gestor.cerrar_conexiones()
            insertarComentari = id_registro
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns every locality with its beaches nested inside, each beach carrying its comments and
    ''' icons. gestoraux runs the per-locality beach query because dr on gestor is still being read.
    ''' GetComentarisPlatjaObj and GetIconesPlatges each open further Gestor objects per beach. A
    ''' locality with 3 beaches and no comments therefore costs one beach query plus 6 more, and
    ''' every comment adds 4 user lookups.
    ''' </summary>
    <WebMethod()> _
    Public Function GetLocalitats() As List(Of Localitat)
        Dim gestor As New Gestor
        Dim gestoraux As New Gestor
        Dim dr As SqlDataReader
        Dim llista As New List(Of Localitat)
        dr = gestor.consultar("Localitat", "")
        If dr.HasRows Then
            While dr.Read()
                ' Localitat is built from columns 0 to 3 by position, with the literal "1" as its
                ' third argument. loc.GS_id, read back from that object, is spliced into the beach
                ' query without going through Numero.
                Dim loc As New Localitat(dr(0).ToString, dr(1).ToString, "1", dr(2).ToString, dr(3).ToString)
                Dim dra As SqlDataReader
                dra = gestoraux.consultar("Platges", "Where (P_id_localitat = " + loc.GS_id + ")")

                If dra.HasRows Then
                    While dra.Read()
                        ' Platges takes the first six columns positionally, so the Platges table's
                        ' column order has to line up with this constructor.
                        Dim pl As New Platges(dra(0).ToString, dra(1).ToString, dra(2).ToString, dra(3).ToString, dra(4).ToString, dra(5).ToString)
                        pl = GetComentarisPlatjaObj(pl)
                        pl = GetIconesPlatges(pl)
                        loc.add_Platja(pl)
                    End While
                End If
                llista.Add(loc)
            End While
            gestor.cerrar_conexiones()
            gestoraux.cerrar_conexiones()
            Return llista
        Else
            gestor.cerrar_conexiones()
            Return llista
        End If
    End Function

    ''' <summary>
    ''' Same shape as GetLocalitats, but for a single L_id, returning a list of at most one element.
    ''' A non-numeric id_localitat makes Numero throw, and with no Try block that exception leaves
    ''' the web method.
    ''' </summary>
    <WebMethod()> _
 Public Function GetLocalitat(ByVal id_localitat As String) As List(Of Localitat)
        Dim gestor As New Gestor
        Dim gestoraux As New Gestor
        Dim dr As SqlDataReader
        Dim llista As New List(Of Localitat)
        dr = gestor.consultar("Localitat", " Where (L_id = " + Numero(id_localitat) + ")")
        If dr.HasRows Then
            If dr.Read() Then
                Dim loc As New Localitat(dr(0).ToString, dr(1).ToString, "1", dr(2).ToString, dr(3).ToString)
                Dim dra As SqlDataReader
                dra = gestoraux.consultar("Platges", "Where (P_id_localitat = " + loc.GS_id + ")")
                If dra.HasRows Then
                    While dra.Read()
                        Dim pl As New Platges(dra(0).ToString, dra(1).ToString, dra(2).ToString, dra(3).ToString, dra(4).ToString, dra(5).ToString)
                        pl = GetComentarisPlatjaObj(pl)
                        pl = GetIconesPlatges(pl)
                        loc.add_Platja(pl)
                    End While
                End If
                llista.Add(loc)
                gestor.cerrar_conexiones()
                gestoraux.cerrar_conexiones()
                GetLocalitat = llista
            Else

            End If
        Else
            gestor.cerrar_conexiones()
            GetLocalitat = llista
        End If

    End Function

    ''' <summary>
    ''' Loads one user by idUsuari. The returned Usuari keeps id_usu exactly as passed, not the
    ''' stored value, so "007" yields an id of "007" although the query used 7. Its password slot is
    ''' always "" because column 2 is never read. When no row matches, a default-constructed Usuari
    ''' is returned.
    ''' </summary>
    <WebMethod()> _
Public Function GetUsuari(ByVal id_usu As String) As Usuari
        Dim gestor As New Gestor
        Dim dr As SqlDataReader

        dr = gestor.consultar("Usuari", "Where (idUsuari =" + Numero(id_usu) + ")")
        If dr.HasRows Then
            If dr.Read() Then
                Dim U As New Usuari(id_usu, dr(1).ToString, "", dr(3).ToString)
                gestor.cerrar_conexiones()
                Return U
            Else
            End If
        Else
            gestor.cerrar_conexiones()
            Return New Usuari
        End If
    End Function

    ''' <summary>
    ''' Returns a list holding the first Usuari whose Nom and Password both equal the given text, or
    ''' an empty list. Only one row is read even if several match. Unlike GetUsuari, this result
    ''' includes column 2, and dr(0) is passed as its raw value rather than as a string.
    ''' </summary>
    <WebMethod()> _
    Public Function Login(ByVal usuari As String, ByVal pass As String) As List(Of Usuari)
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim llista As New List(Of Usuari)
        ' In VB a Nothing string compares equal to "", so both Nothing and "" take the else
        ' branch. That branch matches only rows whose Password is stored as an empty string.
        If pass <> "" Then
            dr = gestor.consultar("Usuari", "Where (Nom ='" + Texto(usuari) + "') and (Password = '" + Texto(pass) + "')")
        Else
            dr = gestor.consultar("Usuari", "Where (Nom ='" + Texto(usuari) + "') and (Password = '')")
        End If


        If dr.HasRows Then
            If dr.Read() Then
                Dim U As New Usuari(dr(0), dr(1).ToString, dr(2).ToString, dr(3).ToString)
                llista.Add(U)
            End If
            gestor.cerrar_conexiones()
            Return llista
        Else
            gestor.cerrar_conexiones()
            Return llista
        End If

    End Function

    ''' <summary>
    ''' Creates a user and returns inserto's result for idUsuari, or -1 when the insert or the
    ''' escaping throws.
    ''' </summary>
    <WebMethod()> _
    Public Function Registre(ByVal usuari As String, ByVal pass As String, localidad As String) As Integer
        Dim gestor As New Gestor
        Try
            Dim id_registre As Integer
            id_registre = gestor.inserto("Usuari", "Nom,Password,Localitat", "'" + Texto(usuari) + "','" + Texto(pass) + "','" + Texto(localidad) + "'", "idUsuari")
            gestor.cerrar_conexiones()
            Registre = id_registre
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns a list with zero or one beach, filled with its comments and then its icons. Each
    ''' helper opens its own Gestor while dr here stays open.
    ''' </summary>
    <WebMethod()> _
   Public Function GetPlatja(ByVal id_platja As String) As List(Of Platges)
        Dim gestor As New Gestor

        Dim dr As SqlDataReader
        Dim llista As New List(Of Platges)
        dr = gestor.consultar("Platges", "Where (P_id = " + Numero(id_platja) + ")")
        If dr.HasRows Then
            If dr.Read() Then
                Dim pl As New Platges(dr(0).ToString, dr(1).ToString, dr(2).ToString, dr(3).ToString, dr(4).ToString, dr(5).ToString)
                pl = GetComentarisPlatjaObj(pl)
                pl = GetIconesPlatges(pl)
                llista.Add(pl)
            End If
            gestor.cerrar_conexiones()
            Return llista
        Else
            gestor.cerrar_conexiones()
            Return llista
        End If

    End Function

    ''' <summary>
    ''' Lists every beach with its comments and icons; an empty Platges table gives an empty list.
    ''' </summary>
    <WebMethod()> _
 Public Function GetPlatges() As List(Of Platges)
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim llista As New List(Of Platges)
        dr = gestor.consultar("Platges", "")

        If dr.HasRows Then
            While dr.Read()

                Dim pl As New Platges(dr(0).ToString, dr(1).ToString, dr(2).ToString, dr(3).ToString, dr(4).ToString, dr(5).ToString)
                pl = GetComentarisPlatjaObj(pl)
                ' Unlike the other callers, this result is not assigned back to pl.
                ' GetIconesPlatges calls addIcones on the object it is given and returns that same
                ' object.
                GetIconesPlatges(pl)
                llista.Add(pl)
            End While
            gestor.cerrar_conexiones()
            Return llista
        Else
            gestor.cerrar_conexiones()
            Return llista
        End If

    End Function

    ''' <summary>
    ''' Adds every comment for platja to it and hands the same object back, so callers may reassign
    ''' or ignore the return value. Column 0 of each PlatjaUsuariComentari row is taken as the
    ''' author id, column 2 as the text and column 3 as the score. A GS_id that is not a whole
    ''' number makes Numero throw.
    ''' </summary>
    <WebMethod()> _
    Public Function GetComentarisPlatjaObj(ByVal platja As Platges) As Platges
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        dr = gestor.consultar("PlatjaUsuariComentari", "Where (PUC_id_platja = " + Numero(platja.GS_id) + ")")
        If dr.HasRows Then
            While dr.Read()
                ' GetUsuari runs four times for each row, each time with its own Gestor and query,
                ' and one field is taken from each result. The password it supplies is always "".
                ' An author id with no Usuari row contributes a default Usuari's fields.
                Dim usu As New Usuari(GetUsuari(dr(0).ToString).GS_id, GetUsuari(dr(0).ToString).GS_Nombre, GetUsuari(dr(0).ToString).GS_pass, GetUsuari(dr(0).ToString).GS_localidad)

                platja.addComentari(usu, dr(2).ToString, dr(3).ToString)
            End While
        End If
        gestor.cerrar_conexiones()
        Return platja

    End Function


    ''' <summary>
    ''' Returns each comment on one beach as author name, text and score. The INNER JOIN drops
    ''' comments whose PUC_id_usuari has no matching Usuari row, so this list can be shorter than
    ''' the one GetComentarisPlatjaObj builds for the same beach.
    ''' </summary>
    <WebMethod()> _
    Public Function GetComentarisPlatja(ByVal id_platja As String) As List(Of PlatjaUsuariComentari)
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim llista As New List(Of PlatjaUsuariComentari)
        dr = gestor.consulta_dina("  Usuari.Nom, PlatjaUsuariComentari.PUC_Comentari, PlatjaUsuariComentari.PUC_puntuacio", "Usuari INNER JOIN  PlatjaUsuariComentari ON Usuari.idUsuari = PlatjaUsuariComentari.PUC_id_usuari", "Where (PlatjaUsuariComentari.PUC_id_platja = " + Numero(id_platja) + ")")
        If dr.HasRows Then
            While dr.Read()
                Dim comentaris As New PlatjaUsuariComentari(dr(0).ToString, dr(1).ToString, dr(2).ToString)
                llista.Add(comentaris)
            End While

        End If
        gestor.cerrar_conexiones()
        Return llista

    End Function

    ''' <summary>
    ''' Collects only column 2 of each comment the user wrote, as strings in an ArrayList. usu.GS_id
    ''' must parse as a Long, or Numero throws.
    ''' </summary>
    <WebMethod()> _
    Public Function GetComentarisUsuari(ByVal usu As Usuari) As ArrayList
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim arraycomentaris As New ArrayList
        dr = gestor.consultar("PlatjaUsuariComentari", "Where (PUC_id_usuari = " + Numero(usu.GS_id) + ")")
        If dr.HasRows Then
            While dr.Read()
                arraycomentaris.Add(dr(2).ToString)
            End While

        End If
        gestor.cerrar_conexiones()
        Return arraycomentaris

    End Function

    ''' <summary>
    ''' Appends column 0 of each IconesPlatges row for the beach via addIcones and returns the same
    ''' object. A beach without icons comes back unchanged.
    ''' </summary>
    <WebMethod()> _
    Public Function GetIconesPlatges(ByVal platja As Platges) As Platges
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        dr = gestor.consultar("IconesPlatges", "WHERE (IP_id_platja = " + Numero(platja.GS_id) + ")")
        If dr.HasRows Then
            While dr.Read()
                platja.addIcones(dr(0).ToString)
            End While

        End If
        gestor.cerrar_conexiones()
        Return platja

    End Function


    ''' <summary>
    ''' Returns one Icones per row, built from the first two columns. Only a beach id is needed, not
    ''' a Platges object.
    ''' </summary>
    <WebMethod()> _
    Public Function GetIconIdPlatges(ByVal id_platja As String) As List(Of Icones)
        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim llista_icones As New List(Of Icones)
        dr = gestor.consultar("IconesPlatges", "WHERE (IP_id_platja = " + Numero(id_platja) + ")")
        If dr.HasRows Then
            While dr.Read()
                Dim icona As New Icones(dr(0).ToString, dr(1).ToString)
                llista_icones.Add(icona)
            End While

        End If
        gestor.cerrar_conexiones()
        Return llista_icones
    End Function


    ''' <summary>
    ''' Lists the beaches of one locality as bare Platges objects; unlike GetLocalitat, it attaches
    ''' no comments or icons.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPlatgesLocalitat(ByVal id_localitat As String) As List(Of ServicioWebSoap.Platges)

        Dim gestor As New Gestor
        Dim dr As SqlDataReader
        Dim llista_platges As New List(Of Platges)
        dr = gestor.consultar("Platges", "WHERE   (P_id_localitat = " + Numero(id_localitat) + ")")
        If dr.HasRows Then
            While dr.Read()
                Dim pl As New Platges(dr(0).ToString, dr(1).ToString, dr(2).ToString, dr(3).ToString, dr(4).ToString, dr(5).ToString)
                llista_platges.Add(pl)
            End While

        End If
        gestor.cerrar_conexiones()
        Return llista_platges

    End Function


    ''' <summary>
    ''' Inserts a fixed set of beaches under locality ids 1 to 5, all with user id 1, both written
    ''' as unquoted numbers, and returns True if no insert threw. Existing rows are not looked up,
    ''' so each call adds the whole set again. If one insert throws, the rows already written stay
    ''' and the method returns False.
    ''' </summary>
    <WebMethod()> _
    Public Function TEST_AFEGIR_PLATGES() As Boolean
        Dim gestor As New Gestor
        Try
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala carbó','38.8947','1.21816',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Codolà', '38.9482', '1.22789',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Compte','38.9647', '1.22607',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Coral', '38.9432', '1.23039',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala de Porroig','38.8667', '1.30523',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Llentia'  ,'38.9454' ,'1.22695',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Llentrisca','38.8927', '1.2197',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Molí','38.9266', '1.2291',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Roig / Cala Rotja'  ,'38.969' , '1.23212',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Tarida'   ,'38.9408' , '1.23541',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Truja'   ,'38.8933' , '1.21782',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Vedella / Cala Vadella'   ,'38.9133' , '1.22087',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja En Bossa'   ,'38.8791' , '1.4035',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Cavallet'   ,'38.8429' , '1.40239',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Codolá'   ,'38.8691' , '1.34823',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Cuco'  ,'38.8703' , '1.30373',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Xarcu'  ,'38.8685' , '1.31398',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Jondal', '38.8666', '1.31857',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Les Ovelles'   ,'38.877' , '1.29433',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Pinet', '37.5676', '-1.18877',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Pont de Baix'  ,'38.8557' , '1.36424',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Punta Xinxó / Cala de Bou','38.9717' , '1.28939',4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Sa Caixota'   ,'38.8748' , '1.29876' , 4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Sa Caleta','38.8703' , '1.3448' , 4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Sa Figuera Borda'   ,'38.9543' , '1.22014' , 4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Ses Salines / Mitjorn'  , '38.840810693119046' ,'1.3855218887329102' , 4,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Vivé','38.897','1.41687', 5,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Ses Figueretes','38.8993','1.41927', 5,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Talamanca','38.9154','1.45273', 5,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Portinatx','39.103','1.50916', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala San Vicente / Cala Sant Vicenç','39.0758','1.59207', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Xarraca','39.0985','1.49689', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Xuclá','39.1027','1.50918', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Port de Benirras / Cala Biniaraix','39.0899','1.45443', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Port de Sant Miquel','39.0803','1.44058', 2,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Passeig','38.983331','1.534475', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala llonga','38.952885','1.519717', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Es Canar','38.999474','1.578924', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Es Figueral','39.015816','1.584814', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Can Martina','38.991571','1.572736', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Pada','38.993439','1.561076', 3,1", "P_id_localitat")
            ' Each doubled apostrophe inside this literal is the SQL escape for one single quote,
            ' the same form Texto produces.
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Caló de S''alga. Es Recó de S''Alga','38.97399','1.531026', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Nova','39.009981','1.582349', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja de S´Argamassa','38.992305','1.569144', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja de Niu Blau','38.992705','1.552407', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Boix','39.030253','1.606553', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Mastella','39.024852','1.595494', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Canal d´en Martí (Pou des Lleó)','39.03512','1.608283', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Aigües Blanques','39.053318','1.593863', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja de S´Estanyol','38.925696','1.487175', 3,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Cala Gracio','38.9917','1.2878', 1,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Llosar / Cala Llosá','39.0041','1.29291', 1,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Cala Salada','39.011','1.29808', 1,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Caló des Moro','38.9892','1.29218', 1,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja Es Puetó','38.9792','1.29729', 1,1", "P_id_localitat")
            gestor.inserto("Platges", "P_Nombre,P_latitud,P_longitud,P_id_localitat,P_id_usuari", "'Platja San Antonio / Es Regueró','38.975','1.30776', 1,1", "P_id_localitat")
            gestor.cerrar_conexiones()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Gives each beach read from Platges a growing number of icons, in table order, drawn from a
    ''' fixed list of five names. Each case repeats the names of the previous one and adds one more.
    ''' gestor_platges does the inserts because dr is still open on gestor. Returns True if nothing
    ''' threw.
    ''' </summary>
    <WebMethod()> _
    Public Function AfegirIconesTotesPlatges() As Boolean
        Dim gestor As New Gestor
        Dim gestor_platges As New Gestor
        Dim dr As SqlDataReader
        Try
            dr = gestor.consultar("Platges", "")

            If dr.HasRows Then
                Dim j As Integer = 0
                While dr.Read
                    Dim pl As New Platges(dr(0).ToString, dr(1).ToString, dr(2).ToString, dr(3).ToString, dr(4).ToString, dr(5).ToString)
                    ' j starts at 0 and matches no case, so the first beach gets no icons. After
                    ' that, Case 5 resets j to 0 just before j += 1 makes it 1, so the counts
                    ' repeat 1, 2, 3, 4, 5, 1 and so on. Seven beaches get 0, 1, 2, 3, 4, 5 and 1
                    ' icons.
                    Select Case j
                        Case Is = 1
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acces','" + pl.GS_id + "'", "IP_icono")
                        Case Is = 2
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acces','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acomodacio','" + pl.GS_id + "'", "IP_icono")
                        Case Is = 3
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acces','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acomodacio','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Activitats','" + pl.GS_id + "'", "IP_icono")
                        Case Is = 4
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acces','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acomodacio','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Activitats','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Naturalesa','" + pl.GS_id + "'", "IP_icono")
                        Case Is = 5
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acces','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Acomodacio','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Activitats','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Naturalesa','" + pl.GS_id + "'", "IP_icono")
                            gestor_platges.inserto("IconesPlatges", "IP_icono,IP_id_platja", "'Parking','" + pl.GS_id + "'", "IP_icono")
                            j = 0
                    End Select
                    j += 1
                End While
            End If
            gestor.cerrar_conexiones()
            gestor_platges.cerrar_conexiones()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Seeds five users, Usuari1 to Usuari5, each with a password equal to its name and Localitat
    ''' set to its index. It then gives each user a comment on every beach, scored with that index.
    ''' With 3 beaches that makes 5 users and 15 comments, and user 4 scores every beach 4.
    ''' </summary>
    <WebMethod()> _
  Public Function AfegirComentarisusuaris() As Boolean
        Dim gestor As New Gestor
        Dim gestor_usu As New Gestor
        Dim gestor_comentaris As New Gestor
        Dim dr As SqlDataReader
        Try
            For index As Integer = 1 To 5
                Dim id_registre As String

                ' The inserto result is stored in a String and spliced, quoted, into each comment
                ' insert as that user's PUC_id_usuari.
                id_registre = gestor_usu.inserto("Usuari", "Nom,Password,Localitat", "'Usuari" & index & "','Usuari" & index & "','" & index & "'", "idUsuari")

                dr = gestor.consultar("Platges", "")
                If dr.HasRows Then
                    While dr.Read()
                        Dim pl As New Platges(dr(0).ToString, dr(1).ToString, dr(2).ToString, dr(3).ToString, dr(4).ToString, dr(5).ToString)
                        gestor_comentaris.inserto("PlatjaUsuariComentari", "PUC_id_usuari,PUC_id_platja,PUC_Comentari,PUC_Puntuacio", "'" + id_registre + "','" + pl.GS_id + "','La platja Esta molt bé','" & index & "'", "PUC_id")
                    End While
                End If
                ' gestor is closed at the end of each pass, before its next Platges query runs on
                ' the following user.
                gestor.cerrar_conexiones()
            Next
            gestor_usu.cerrar_conexiones()
            gestor_comentaris.cerrar_conexiones()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example,
    ''' l'Illa becomes l''Illa. Nothing is returned as Nothing, which later concatenates as empty
    ''' text.
    ''' </summary>
    Private Shared Function Texto(ByVal valor As String) As String
        If valor Is Nothing Then
            Return valor
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Parses with Long.Parse under the invariant culture and writes the number back out, leaving
    ''' only an optional minus sign and digits: " +0042 " becomes "42". Empty or non-numeric text
    ''' throws FormatException, values beyond the Long range throw OverflowException, and Nothing
    ''' throws ArgumentNullException.
    ''' </summary>
    Private Shared Function Numero(ByVal valor As String) As String
        Return Long.Parse(valor, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
