Imports System.Globalization
Imports System.Net

Partial Friend Class ExportJob

    ''' <summary>
    ''' Prépare les valeurs d'une requête puis l'envoie ; l'adresse de base des requêtes est lue dans
    ''' la variable d'environnement GFXGATEWAY_URL_REQUETES.
    ''' </summary>
    Private NotInheritable Class RequestBuilder
        Private Const CstVariableAdresseBase As String = "GFXGATEWAY_URL_REQUETES"
        Private ReadOnly _Valeurs As New Specialized.NameValueCollection()

        ''' <summary>Ajoute une valeur à la prochaine requête.</summary>
        Public Sub AjouterValeur(ByVal ipNom As String, ByVal ipValeur As String)
            _Valeurs.Add(ipNom, ipValeur)
        End Sub

        ''' <summary>Ajoute le contenu d'un fichier à la prochaine requête.</summary>
        Public Sub AjouterFichier(ByVal ipNom As String, ByVal ipCheminFichier As String)
            _Valeurs.Add(ipNom, IO.File.ReadAllText(ipCheminFichier))
        End Sub

        ''' <summary>
        ''' Envoie les valeurs ajoutées à l'url (relative à l'adresse de base) et retourne les octets
        ''' de la réponse ; opDerniereRequete reçoit l'url envoyée.
        ''' </summary>
        Public Sub Envoyer(ByVal ipUrl As String, ByRef opContenu As Byte(), ByRef opDerniereRequete As String)
            Using _Client As New WebClient()
                _Client.BaseAddress = Environment.GetEnvironmentVariable(CstVariableAdresseBase)
                Try
                    opContenu = _Client.UploadValues(ipUrl, _Valeurs)
                Catch ex As WebException When ex.Response IsNot Nothing
                    ' La réponse d'erreur libère sa connexion avant que l'erreur ne remonte.
                    ex.Response.Close()
                    Throw
                End Try
            End Using
            _Valeurs.Clear()
            opDerniereRequete = ipUrl
        End Sub
    End Class

    ''' <summary>
    ''' Champs d'un bloc de réponse "Nouveau scénario…Nouvel article ", séparés par '|'.
    ''' </summary>
    Private Shared Function LireChamps(ByVal ipBloc As String) As String()
        Dim _Texte = ipBloc.Replace("Nouveau scénario", String.Empty).Replace("Nouvel article ", String.Empty)
        Return _Texte.Split("|"c).Select(Function(c) c.Trim()).ToArray()
    End Function

    Partial Private NotInheritable Class ExportSection

        ''' <summary>Numéro du scénario.</summary>
        Public Function NumeroScenario() As Integer
            Return _NoScenario
        End Function

        ''' <summary>Libellé du scénario.</summary>
        Public Function LibelleScenario() As String
            Return _LibelleScenario
        End Function

        ''' <summary>Nombre d'articles annoncés par le scénario.</summary>
        Public Function NombreArticles() As Integer
            Return _NombreArticles
        End Function

        ''' <summary>Articles du scénario.</summary>
        Public Function Articles() As List(Of ExportOption)
            Return _ListeArticles
        End Function

        ''' <summary>
        ''' Un scénario lu d'un bloc "no|libellé|critère|nombre d'articles[|xquery dates[|Oui]]",
        ''' Nothing quand le bloc ne s'y prête pas.
        ''' </summary>
        Public Shared Function Lire(ByVal ipBloc As String) As ExportSection
            Dim _Champs = LireChamps(ipBloc)
            Dim _No, _NombreArticles As Integer
            If _Champs.Length < 4 OrElse Not Integer.TryParse(_Champs(0), _No) OrElse Not Integer.TryParse(_Champs(3), _NombreArticles) Then
                Return Nothing
            End If
            Return New ExportSection(_No, _Champs(1), _Champs(2), _NombreArticles,
                                     If(_Champs.Length > 4, _Champs(4), String.Empty),
                                     _Champs.Length > 5 AndAlso _Champs(5) = "Oui")
        End Function

        Partial Public NotInheritable Class ExportOption

            ''' <summary>Numéro d'ordre de l'article.</summary>
            Public Function NumeroOrdre() As Integer
                Return _NoOrdre
            End Function

            ''' <summary>
            ''' Un article lu d'un bloc "no d'ordre|libellé[|Oui]", Nothing quand le bloc ne s'y prête
            ''' pas ou que son libellé ne contient pas le filtre.
            ''' </summary>
            Public Shared Function Lire(ByVal ipBloc As String, ByVal ipFiltre As String) As ExportOption
                Dim _Champs = LireChamps(ipBloc)
                Dim _No As Integer
                If _Champs.Length < 2 OrElse Not Integer.TryParse(_Champs(0), NumberStyles.Integer, CultureInfo.InvariantCulture, _No) Then
                    Return Nothing
                End If
                If Not String.IsNullOrEmpty(ipFiltre) AndAlso Not _Champs(1).Contains(ipFiltre) Then
                    Return Nothing
                End If
                Return New ExportOption(_No, _Champs(1), _Champs.Length > 2 AndAlso _Champs(2) = "Oui")
            End Function
        End Class
    End Class
End Class
