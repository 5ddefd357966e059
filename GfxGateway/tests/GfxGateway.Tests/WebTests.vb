Imports System.Net
Imports System.Net.Sockets
Imports GfxGateway

Public Class WebTests
    Implements IClassFixture(Of ServeurWebFixture), IDisposable

    ''' <summary>
    ''' A class fixture, so this one web server is shared by every test in the class, and its record
    ''' of received requests builds up across them.
    ''' </summary>
    Private ReadOnly _Serveur As ServeurWebFixture
    ''' <summary>
    ''' Each test gets a fresh instance of the class under xUnit, so each test works in its own
    ''' uniquely named temporary folder and never sees another test's files.
    ''' </summary>
    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "gfx_web_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Tools As New Tools

    Public Sub New(ByVal ipServeur As ServeurWebFixture)
        _Serveur = ipServeur
        Directory.CreateDirectory(_Dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete removes the folder together with every file the test wrote into it.
        Directory.Delete(_Dossier, True)
    End Sub

    ''' <summary>
    ''' Writes the text into the test's folder, replacing any earlier file of the same name, and
    ''' returns the full path for the calls under test.
    ''' </summary>
    Private Function Ecrire(ByVal ipNom As String, ByVal ipContenu As String) As String
        Dim _Chemin = Path.Combine(_Dossier, ipNom)
        File.WriteAllText(_Chemin, ipContenu)
        Return _Chemin
    End Function

    <Fact>
    Public Sub AppelerWebService_PosteLeDocumentEtRendLaReponse()
        Dim _Demande = Ecrire("demande.xml", "<Demande><Ligne/><Ligne/></Demande>")
        Dim _Retour As String = Nothing

        ' The expected count of 3 is the root Demande plus its two Ligne children, as echoed back
        ' by the fixture server.
        Assert.True(_Tools.AppelerWebService(_Serveur.Adresse & "service.asmx", "Calculer", _Demande, _Retour))
        Assert.Equal("<Reponse Methode=""Calculer"" Racine=""Demande"" NombreElements=""3"" />", _Retour)
        ' The method is passed as "/Totaliser/", yet the expected reply names Totaliser with no
        ' slashes.
        Assert.True(_Tools.AppelerWebServiceProxyAuto(_Serveur.Adresse & "service.asmx", "/Totaliser/", _Demande, _Retour))
        Assert.Equal("<Reponse Methode=""Totaliser"" Racine=""Demande"" NombreElements=""3"" />", _Retour)
    End Sub

    <Fact>
    Public Sub AppelerWebService_FichierAbsentOuServeurArreteRendFaux()
        Dim _Retour As String = Nothing
        ' A missing input file gives False, and the returned text carries the message, which names
        ' the file.
        Assert.False(_Tools.AppelerWebService(_Serveur.Adresse, "Calculer", Path.Combine(_Dossier, "absent.xml"), _Retour))
        Assert.Contains("absent.xml", _Retour)

        Dim _Demande = Ecrire("demande.xml", "<Demande/>")
        ' PortLibre supplies a port that nothing listens on, so the call fails at connection time;
        ' only a non-empty message is required.
        Dim _Arrete = "http://127.0.0.1:" & ServeurWebFixture.PortLibre() & "/"
        Assert.False(_Tools.AppelerWebServiceProxyAuto(_Arrete, "Calculer", _Demande, _Retour))
        Assert.False(String.IsNullOrEmpty(_Retour))
    End Sub

    <Fact>
    Public Sub EnvoyerRset_RecoitLePdfEnXmlEtEnZip()
        Dim _Reporting = Ecrire("reporting.xml", "<?xml version=""1.0"" encoding=""utf-8""?><Rapport><A/><B>é</B></Rapport>")

        ' Avec la trace active, le message de réception nomme l'url.
        BeldaTia.Loggeur.FichierLog = Path.Combine(_Dossier, "trace.log")
        Try
            ' False then True selects the plain XML mode with graphique=true; Nothing means
            ' success.
            Assert.Null(_Tools.EnvoyerRset(_Reporting, False, True, "CLE1", Path.Combine(_Dossier, "xml.pdf")))
        Finally
            ' Reset in Finally so that later tests do not keep writing to this test's trace file.
            BeldaTia.Loggeur.FichierLog = Nothing
        End Try
        Assert.Contains("reporting?cle=CLE1&graphique=true, OK", File.ReadAllText(Path.Combine(_Dossier, "trace.log"), BeldaTia.Utilitaire.EncodageLatin))
        ' True then False selects the zip mode; the expected request below shows that this mode
        ' puts no key in its query string, yet the server still records CLE2.
        Assert.Null(_Tools.EnvoyerRset(_Reporting, True, False, "CLE2", Path.Combine(_Dossier, "zip.pdf")))

        For Each _Nom In {"xml.pdf", "zip.pdf"}
            Dim _Pdf = File.ReadAllText(Path.Combine(_Dossier, _Nom))
            Assert.StartsWith("%PDF-", _Pdf)
            ' The 3 elements are Rapport, A and B.
            Assert.Contains("(Racine Rapport, 3 elements)", _Pdf)
        Next
        Assert.True(_Serveur.ARecu("POST /reporting?cle=CLE1&graphique=true"))
        Assert.True(_Serveur.ARecu("POST /reporting?graphique=false"))
        ' Les deux modes transmettent le texte accentué tel quel.
        Assert.True(_Serveur.ARecu("reporting CLE1 " & Uri.EscapeDataString("é")))
        Assert.True(_Serveur.ARecu("reporting CLE2 " & Uri.EscapeDataString("é")))
    End Sub

    <Fact>
    Public Sub EnvoyerRset_SansCleOuSansDeclarationRendLeMessage()
        Dim _Reporting = Ecrire("reporting.xml", "<?xml version=""1.0"" encoding=""utf-8""?><Rapport/>")
        ' An empty key returns this message, and the test then checks that no PDF was written.
        Assert.Equal("Clé absente CLE_ABSENTE", _Tools.EnvoyerRset(_Reporting, True, True, String.Empty, Path.Combine(_Dossier, "non.pdf")))
        Assert.False(File.Exists(Path.Combine(_Dossier, "non.pdf")))

        Dim _SansDeclaration = Ecrire("brut.xml", "<Rapport/>")
        ' A document without a declaration has a Nothing Declaration, so setting its encoding
        ' throws; the expected text is taken from that same failure rather than written out,
        ' because exception messages depend on the runtime's language.
        Dim _Attendu = Assert.ThrowsAny(Of Exception)(Sub() XDocument.Load(_SansDeclaration).Declaration.Encoding = "ISO-8859-1").Message
        Assert.Equal(_Attendu, _Tools.EnvoyerRset(_SansDeclaration, False, True, "CLE", Path.Combine(_Dossier, "non.pdf")))
    End Sub

    <Fact>
    Public Sub GenererAttB_EnvoieSaPremiereRequeteEtRendAutre()
        Dim _Source = Ecrire("source.xml", "<BaseDocument><DES_Administrativ><DES_AdministrativList><DES_Administrativ><Ldd_solo> 12 </Ldd_solo></DES_Administrativ></DES_AdministrativList></DES_Administrativ></BaseDocument>")
        Dim _Complement = "<RSEGate><QueryStringAuthorization>jeton</QueryStringAuthorization></RSEGate>"

        ' The call ends with Autre, and the checks below show that it did send its first request
        ' and wrote no document.
        Assert.Equal(CInt(AttestationResult.Autre), _Tools.GenererAttB(_Source, _Complement, Path.Combine(_Dossier, "att.docx")))
        Assert.True(_Serveur.ARecu("POST /attestation/1753408747"))
        Assert.False(File.Exists(Path.Combine(_Dossier, "att.docx")))
    End Sub

    <Fact>
    Public Sub GenererAttB_ViolationDeProtocoleRendContentLengthManquante()
        ' Port 0 lets the system pick a free port, which is read back on the next line.
        Dim _Ecoute As New TcpListener(IPAddress.Loopback, 0)
        _Ecoute.Start()
        Dim _Adresse = "http://127.0.0.1:" & DirectCast(_Ecoute.LocalEndpoint, IPEndPoint).Port & "/"
        Dim _Reponse = Threading.Tasks.Task.Run(
            Sub()
                Using _Client = _Ecoute.AcceptTcpClient()
                    Dim _Flux = _Client.GetStream()
                    ' La requête entière est lue (son corps suit l'attente du « 100 Continue ») avant la réponse.
                    _Flux.Read(New Byte(4095) {}, 0, 4096)
                    Threading.Thread.Sleep(1000)
                    While _Client.Available > 0
                        _Flux.Read(New Byte(4095) {}, 0, 4096)
                    End While
                    ' A reply that is not valid HTTP, which the call under test must report as
                    ' ContentLengthManquante.
                    Dim _Octets = Text.Encoding.ASCII.GetBytes("pas une reponse HTTP" & vbCrLf & vbCrLf)
                    _Flux.Write(_Octets, 0, _Octets.Length)
                    ' Lit le reste de la requête jusqu'à sa fermeture, pour ne pas la couper avant sa lecture.
                    _Client.Client.Shutdown(SocketShutdown.Send)
                    ' The timeout keeps the final read from blocking forever; the IOException it
                    ' raises on expiry is ignored.
                    _Flux.ReadTimeout = 5000
                    Try
                        While _Flux.Read(New Byte(4095) {}, 0, 4096) > 0
                        End While
                    Catch ex As IOException
                    End Try
                End Using
            End Sub)
        ' The previous value is saved and put back in Finally, so other tests keep the URL they
        ' expect.
        Dim _Avant = Environment.GetEnvironmentVariable("GFXGATEWAY_URL_REQUETES")
        ' Points GenererAttB's requests at the fake listener above.
        Environment.SetEnvironmentVariable("GFXGATEWAY_URL_REQUETES", _Adresse)
        Try
            Dim _Source = Ecrire("source.xml", "<BaseDocument/>")
            Assert.Equal(CInt(AttestationResult.ContentLengthManquante), _Tools.GenererAttB(_Source, "<RSEGate/>", Path.Combine(_Dossier, "att.docx")))
        Finally
            Environment.SetEnvironmentVariable("GFXGATEWAY_URL_REQUETES", _Avant)
            ' Waits for the fake server to finish with its client before the listener is stopped.
            _Reponse.Wait()
            _Ecoute.Stop()
        End Try
    End Sub
End Class
