' Each job of ServicioPlatges called over SOAP 1.1, as its users call it, against the host and the
' SQL Server stand-in that "./start.sh test" starts. Every test makes its own data through the service.
Public Class ServicioPlatgesTests
    ''' <summary>
    ''' One client serves every test, and each call blocks on its answer, so the tests never overlap
    ''' requests on their own.
    ''' </summary>
    Shared ReadOnly Http As New HttpClient()
    Shared ReadOnly Ns As XNamespace = "http://elmeuserveiweb.net/"
    Shared ReadOnly SoapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    ' Posts method with its arguments (name, value, name, value...) and returns what stands in the
    ' answer's soap:Body: the method's response or a soap:Fault.
    Shared Function Soap(method As String, ParamArray args As Object()) As XElement
        Dim request = New XElement(Ns + method)
        ' Arguments come in name-value pairs, so the count must be even; a value may be an
        ' XElement or an array of them, which XElement nests as child elements, and this is how
        ' tests send an object such as a beach.
        For i = 0 To args.Length - 1 Step 2
            request.Add(New XElement(Ns + CStr(args(i)), args(i + 1)))
        Next
        Dim message As New HttpRequestMessage(HttpMethod.Post, "http://127.0.0.1:8080/Platges.asmx")
        message.Content = New StringContent(New XElement(SoapNs + "Envelope", New XElement(SoapNs + "Body", request)).ToString(), Encoding.UTF8, "text/xml")
        message.Headers.Add("SOAPAction", """http://elmeuserveiweb.net/" & method & """")
        ' The HTTP status is not checked, so a soap:Fault that comes back with an error status is
        ' parsed and returned like any other answer.
        Dim answer = Http.Send(message).Content.ReadAsStringAsync().Result
        ' The first child of soap:Body is either the method's response element (such as
        ' GetPlatjaResponse) or a soap:Fault, and callers tell the two apart by its name.
        Return XDocument.Parse(answer).Descendants(SoapNs + "Body").Elements().First()
    End Function

    Shared Function Number(method As String, ParamArray args As Object()) As Integer
        ' XElement.Value joins all the text beneath the response, so this works only when the
        ' response holds just one number, for example an answer with
        ' <insertar_PlatgesResult>42</insertar_PlatgesResult> gives 42.
        Return CInt(Soap(method, args).Value)
    End Function

    Shared Function Values(answer As XElement, field As String) As String()
        ' Descendants searches at any depth and keeps document order, so tests that compare arrays
        ' also check the order in which the service lists rows.
        Return answer.Descendants(Ns + field).Select(Function(e) e.Value).ToArray()
    End Function

    Shared Function Unique(name As String) As String
        ' The database is shared by every test and every run, so eight hex digits of a new GUID
        ' keep names apart, for example "Cala Bassa 3f9a0c21"; the Contains checks depend on this.
        Return name & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Shared Function NewBeach(name As String, Optional localitat As Integer = 1) As Integer
        ' The coordinates and user 1 are fixed here, and GetPlatja_ReturnsEveryFieldOfTheBeach
        ' expects exactly "38.89", "1.21" and user "1" back.
        Return Number("insertar_Platges", "nombre", name, "latitud", "38.89", "longitud", "1.21", "id_localitat", localitat, "id_usuari", 1)
    End Function

    Shared Function NewUser(name As String) As Integer
        ' Every user gets the password "clau" and the locality "Eivissa", which the Login and
        ' GetUsuari tests then expect.
        Return Number("Registre", "usuari", name, "pass", "clau", "localidad", "Eivissa")
    End Function

    Shared Function Beach(id As Object) As XElement
        ' Only the id is filled in, which is all a method taking a beach or user object needs to
        ' find its rows.
        Return New XElement(Ns + "GS_id", id)
    End Function

    <Fact> Sub InsertarLocalitat_AddsTheLocalityWithItsThreeValues()
        Dim name = Unique("Sant Josep")
        Dim id = Number("insertar_Localitat", "nombre", name, "longitud", "1.31", "latitud", "38.92")
        Assert.True(id > 0)
        Dim locality = Soap("GetLocalitat", "id_localitat", id)
        ' All three values come back as text, so the expected coordinates are written exactly as
        ' they were sent.
        Assert.Equal({name, "1.31", "38.92"}, {Values(locality, "GS_Nombre")(0), Values(locality, "GS_longitud")(0), Values(locality, "GS_latitud")(0)})
    End Sub

    <Fact> Sub ActualitzoLocalitat_ChangesTheLocality()
        Dim id = Number("insertar_Localitat", "nombre", Unique("Vila"), "longitud", "1", "latitud", "2")
        Dim name = Unique("Eivissa")
        Assert.Equal(1, Number("actualitzo_Localitat", "id", id, "nombre", name, "longitud", "1.43", "latitud", "38.91"))
        Assert.Equal({name}, Values(Soap("GetLocalitat", "id_localitat", id), "GS_Nombre"))
    End Sub

    <Fact> Sub GetLocalitats_ListsEveryLocality()
        Dim first = Unique("Santa Eulària"), second = Unique("Sant Antoni")
        Number("insertar_Localitat", "nombre", first, "longitud", "1.5", "latitud", "38.9")
        Number("insertar_Localitat", "nombre", second, "longitud", "1.3", "latitud", "38.9")
        Dim names = Values(Soap("GetLocalitats"), "GS_Nombre")
        Assert.Contains(first, names)
        Assert.Contains(second, names)
    End Sub

    <Fact> Sub GetLocalitat_ReturnsThatLocalityAlone()
        Dim name = Unique("Sant Joan")
        Dim id = Number("insertar_Localitat", "nombre", name, "longitud", "1.51", "latitud", "39.07")
        Dim answer = Soap("GetLocalitat", "id_localitat", id)
        Assert.Equal({id.ToString()}, Values(answer, "GS_id"))
        Assert.Equal({name}, Values(answer, "GS_Nombre"))
        ' An id that matches no locality still gives a result element rather than a fault.
        Assert.NotNull(Soap("GetLocalitat", "id_localitat", 0).Element(Ns + "GetLocalitatResult"))
    End Sub

    <Fact> Sub InsertarPlatges_StoresTheBeachAsSent()
        Dim name = Unique("Cala carbó")
        Dim id = NewBeach(name)
        Assert.True(id > 0)
        Assert.Equal({name}, Values(Soap("GetPlatja", "id_platja", id), "GS_Nombre"))
    End Sub

    <Fact> Sub GetPlatja_ReturnsEveryFieldOfTheBeach()
        Dim id = NewBeach(Unique("Cala Compte"), 4)
        ' User 0 matches no registered user; this checks that a comment without a user still
        ' leaves GetPlatja answering with exactly one beach, as Single would throw on zero or two.
        Number("insertarComentari", "usuari", 0, "platja", id, "comentari", "Sense usuari", "puntuacio", "3")
        Dim beach = Soap("GetPlatja", "id_platja", id).Descendants(Ns + "Platges").Single()
        Assert.Equal({id.ToString(), "38.89", "1.21", "4", "1"}, {"GS_id", "GS_latitud", "GS_longitud", "GS_id_localitat", "GS_id_usuari"}.Select(Function(f) beach.Element(Ns + f).Value))
        Assert.NotNull(Soap("GetPlatja", "id_platja", 0).Element(Ns + "GetPlatjaResult"))
    End Sub

    <Fact> Sub GetPlatges_ListsEveryBeach()
        Dim name = Unique("Cala Bassa")
        NewBeach(name)
        Assert.Contains(name, Values(Soap("GetPlatges"), "GS_Nombre"))
    End Sub

    <Fact> Sub GetPlatgesLocalitat_ListsTheBeachesOfThatLocality()
        Dim locality = Number("insertar_Localitat", "nombre", Unique("Formentera"), "longitud", "1.4", "latitud", "38.7")
        Dim first = Unique("Ses Illetes"), second = Unique("Migjorn")
        NewBeach(first, locality)
        NewBeach(second, locality)
        Dim answer = Soap("GetPlatgesLocalitat", "id_localitat", locality)
        ' Other beaches may share the answer only if they came from other runs, so just the two
        ' made here are kept, and the expected order is their insertion order.
        Assert.Equal({first, second}, Values(answer, "GS_Nombre").Where(Function(n) n = first Or n = second))
        Assert.All(Values(answer, "GS_id_localitat"), Sub(v) Assert.Equal(locality.ToString(), v))
    End Sub

    <Fact> Sub BorrarPlatges_DeletesTheBeachAndItsIcons()
        Dim id = NewBeach(Unique("Cala d'Hort"))
        Number("insertar_iconos_playa", "id_platja", id, "icono", "Parking")
        ' A successful delete answers 0, and the icon rows of the beach must be gone with it.
        Assert.Equal(0, Number("borrar_Platges", "id_platja", id))
        Assert.Empty(Values(Soap("GetPlatja", "id_platja", id), "GS_id"))
        Assert.Empty(Values(Soap("GetIconIdPlatges", "id_platja", id), "GS_nom"))
    End Sub

    <Fact> Sub InsertarIconosPlaya_AddsTheIcon()
        Dim id = NewBeach(Unique("Cala Salada"))
        Assert.True(Number("insertar_iconos_playa", "id_platja", id, "icono", "Acces") > 0)
        Assert.Equal({"Acces"}, Values(Soap("GetIconIdPlatges", "id_platja", id), "GS_nom"))
    End Sub

    <Fact> Sub GetIconIdPlatges_ListsTheIconsWithTheirIds()
        Dim id = NewBeach(Unique("Cala Tarida"))
        Number("insertar_iconos_playa", "id_platja", id, "icono", "Acces")
        Number("insertar_iconos_playa", "id_platja", id, "icono", "Parking")
        Dim answer = Soap("GetIconIdPlatges", "id_platja", id)
        Assert.Equal({"Acces", "Parking"}, Values(answer, "GS_nom"))
        Dim ids = Values(answer, "GS_id").Select(Function(v) CInt(v)).ToArray()
        ' Icon ids are expected to be positive and to increase in the order the icons were added.
        Assert.True(ids(0) > 0 And ids(1) > ids(0))
    End Sub

    <Fact> Sub GetIconesPlatges_AnswersTheBeachOwnFields()
        Dim name = Unique("Cala Llonga")
        Dim id = NewBeach(name)
        Number("insertar_iconos_playa", "id_platja", id, "icono", "Naturalesa")
        ' The beach is sent as an object holding only its id and name, and the answer must echo
        ' those fields without listing the icon added above.
        Dim answer = Soap("GetIconesPlatges", "platja", {Beach(id), New XElement(Ns + "GS_Nombre", name)})
        Assert.Equal({id.ToString()}, Values(answer, "GS_id"))
        Assert.Equal({name}, Values(answer, "GS_Nombre"))
        Assert.DoesNotContain("Naturalesa", answer.ToString())
    End Sub

    <Fact> Sub Registre_ReturnsTheNewUserId()
        Dim name = Unique("Joan")
        Dim id = NewUser(name)
        Assert.True(id > 0)
        Assert.Equal({name}, Values(Soap("GetUsuari", "id_usu", id), "GS_Nombre"))
    End Sub

    <Fact> Sub Login_ReturnsTheUserWhoseNameAndPasswordMatch()
        Dim name = Unique("Maria")
        Dim id = NewUser(name)
        Dim answer = Soap("Login", "usuari", name, "pass", "clau")
        Assert.Equal({id.ToString()}, Values(answer, "GS_id"))
        Assert.Equal({name}, Values(answer, "GS_Nombre"))
    End Sub

    <Fact> Sub GetUsuari_ReturnsTheUserButNotThePassword()
        Dim name = Unique("Pere")
        Dim id = NewUser(name)
        Dim answer = Soap("GetUsuari", "id_usu", id)
        ' The password field is expected to come back as an empty element, not missing and not
        ' holding "clau".
        Assert.Equal({id.ToString(), name, "", "Eivissa"}, {"GS_id", "GS_Nombre", "GS_pass", "GS_localidad"}.Select(Function(f) Values(answer, f)(0)))
    End Sub

    <Fact> Sub ActualitzoUsuari_ChangesTheUser()
        Dim id = NewUser(Unique("Toni"))
        Dim name = Unique("Antoni")
        Assert.Equal(1, Number("actualitzo_usuari", "id", id, "nombre", name, "pass", "nova", "localitat", "Sant Antoni"))
        Dim answer = Soap("Login", "usuari", name, "pass", "nova")
        Assert.Equal({id.ToString(), "Sant Antoni"}, {"GS_id", "GS_localidad"}.Select(Function(f) Values(answer, f)(0)))
    End Sub

    <Fact> Sub InsertarComentari_AddsTheCommentAndScore()
        Dim name = Unique("Clara")
        Dim user = NewUser(name), platja = NewBeach(Unique("Cala Xarraca"))
        Assert.True(Number("insertarComentari", "usuari", user, "platja", platja, "comentari", "Aigua clara", "puntuacio", "4") > 0)
        Dim answer = Soap("GetComentarisPlatja", "id_platja", platja)
        Assert.Equal({name, "Aigua clara", "4"}, {"GS_Usuari", "GS_comentari", "GS_puntuacio"}.Select(Function(f) Values(answer, f)(0)))
    End Sub

    <Fact> Sub GetComentarisPlatja_ListsEachUserCommentAndScore()
        Dim first = Unique("Neus"), second = Unique("Biel")
        Dim platja = NewBeach(Unique("Cala Boix"))
        Number("insertarComentari", "usuari", NewUser(first), "platja", platja, "comentari", "Molt bé", "puntuacio", "5")
        Number("insertarComentari", "usuari", NewUser(second), "platja", platja, "comentari", "Massa gent", "puntuacio", "2")
        Dim answer = Soap("GetComentarisPlatja", "id_platja", platja)
        Assert.Equal({first, second}, Values(answer, "GS_Usuari"))
        Assert.Equal({"Molt bé", "Massa gent"}, Values(answer, "GS_comentari"))
        Assert.Equal({"5", "2"}, Values(answer, "GS_puntuacio"))
    End Sub

    <Fact> Sub GetComentarisPlatjaObj_AnswersTheBeachOwnFields()
        Dim name = Unique("Cala Mastella")
        Dim platja = NewBeach(name)
        Number("insertarComentari", "usuari", NewUser(Unique("Vicent")), "platja", platja, "comentari", "Peix fresc", "puntuacio", "3")
        Dim answer = Soap("GetComentarisPlatjaObj", "platja", {Beach(platja), New XElement(Ns + "GS_Nombre", name)})
        Assert.Equal({platja.ToString()}, Values(answer, "GS_id"))
        Assert.Equal({name}, Values(answer, "GS_Nombre"))
        Assert.DoesNotContain("Peix fresc", answer.ToString())
    End Sub

    <Fact> Sub GetComentarisUsuari_ListsTheTextsOfTheUser()
        Dim user = NewUser(Unique("Catalina"))
        Number("insertarComentari", "usuari", user, "platja", NewBeach(Unique("Cala Nova")), "comentari", "Arena fina", "puntuacio", "4")
        Number("insertarComentari", "usuari", user, "platja", NewBeach(Unique("Es Canar")), "comentari", "Bon bany", "puntuacio", "3")
        ' This method answers a list of plain strings, each serialized as an element named
        ' anyType; the user goes in as an object holding only GS_id.
        Assert.Equal({"Arena fina", "Bon bany"}, Values(Soap("GetComentarisUsuari", "usu", Beach(user)), "anyType"))
    End Sub

    <Fact> Sub TestAfegirPlatges_LoadsTheIslandBeaches()
        Assert.Equal("true", Soap("TEST_AFEGIR_PLATGES").Value)
        ' Locality ids 5 and 3 are those the loaded island data gives to these beaches, so this
        ' test depends on that data and not on anything it creates itself.
        Assert.Contains("Platja Talamanca", Values(Soap("GetPlatgesLocalitat", "id_localitat", 5), "GS_Nombre"))
        Assert.Contains("Caló de S'alga. Es Recó de S'Alga", Values(Soap("GetPlatgesLocalitat", "id_localitat", 3), "GS_Nombre"))
    End Sub

    <Fact> Sub AfegirIconesTotesPlatges_GivesTheBeachesIcons()
        NewBeach(Unique("Cala Gració"))
        Dim id = NewBeach(Unique("Cala Gracioneta"))
        Assert.Equal("true", Soap("AfegirIconesTotesPlatges").Value)
        ' After the bulk load, a beach made by the test has "Acces" as its first icon.
        Assert.Equal("Acces", Values(Soap("GetIconIdPlatges", "id_platja", id), "GS_nom")(0))
    End Sub

    <Fact> Sub AfegirComentarisusuaris_FiveUsersCommentEveryBeach()
        Dim id = NewBeach(Unique("Cala Pada"))
        Assert.Equal("true", Soap("AfegirComentarisusuaris").Value)
        Dim answer = Soap("GetComentarisPlatja", "id_platja", id)
        ' After the bulk load, the new beach is expected to have exactly five comments, from
        ' Usuari1 to Usuari5 in order, scored 1 to 5.
        Assert.Equal({"Usuari1", "Usuari2", "Usuari3", "Usuari4", "Usuari5"}, Values(answer, "GS_Usuari"))
        Assert.Equal({"1", "2", "3", "4", "5"}, Values(answer, "GS_puntuacio"))
    End Sub

    <Fact> Sub Login_WrongOrEmptyPasswordFindsNoOne()
        Dim name = Unique("Margalida")
        NewUser(name)
        ' With a wrong or empty password, Login still answers a LoginResult element, but one with
        ' no user fields in it.
        Assert.Empty(Soap("Login", "usuari", name, "pass", "dolenta").Element(Ns + "LoginResult").Elements())
        Assert.Empty(Soap("Login", "usuari", name, "pass", "").Element(Ns + "LoginResult").Elements())
    End Sub

    <Fact> Sub BorrarPlatges_OfABeachWithCommentsAnswersMinusOneAndKeepsIt()
        Dim platja = NewBeach(Unique("Aigües Blanques"))
        Number("insertarComentari", "usuari", NewUser(Unique("Xico")), "platja", platja, "comentari", "Bé", "puntuacio", "4")
        ' A beach that has comments is not deleted: the answer is -1 and GetPlatja still finds it.
        Assert.Equal(-1, Number("borrar_Platges", "id_platja", platja))
        Assert.Equal({platja.ToString()}, Values(Soap("GetPlatja", "id_platja", platja), "GS_id"))
    End Sub

    <Fact> Sub NonNumericIdIsRefused()
        ' An id that is not a number makes actualitzo_usuari answer -1, while GetPlatja answers a
        ' soap:Fault instead.
        Assert.Equal(-1, Number("actualitzo_usuari", "id", "1 or 1=1", "nombre", "x", "pass", "x", "localitat", "x"))
        Assert.Equal(SoapNs + "Fault", Soap("GetPlatja", "id_platja", "1 or 1=1").Name)
    End Sub

    <Fact> Sub ApostropheIsStoredAsSent()
        Dim name = Unique("Cala d'en Serra")
        Dim platja = NewBeach(name)
        Number("insertarComentari", "usuari", NewUser(Unique("Jaume")), "platja", platja, "comentari", "L'aigua és neta", "puntuacio", "5")
        ' An apostrophe in a name or a comment must come back unchanged, both in GetPlatja and in
        ' GetComentarisPlatja.
        Assert.Equal({name}, Values(Soap("GetPlatja", "id_platja", platja), "GS_Nombre"))
        Assert.Equal({"L'aigua és neta"}, Values(Soap("GetComentarisPlatja", "id_platja", platja), "GS_comentari"))
    End Sub
End Class
