' Builds a generated document by sending a fixed series of requests through one RequestBuilder to
' a single page, then writes the last response's bytes to the target path. The constructor loads
' the source XML from a file and parses the RSE settings from XML text. Export reads a date from
' the source to choose a scenario filter, and fetches scenario lists that AnalyserScenarii turns
' into ExportSection objects, each holding ExportOption articles. It then sends one round of
' fields per article of the global scenario before a closing request. Pair is a separate mutable
' holder for two values.
Imports BeldaTia
Imports GfxGateway.Tools
Imports System.Globalization
Imports System.IO

Partial Friend Class ExportJob
    ''' <summary>
    ''' Path of the source XML, used both for loading and as the file that AjouterFichier attaches
    ''' to the global request.
    ''' </summary>
    Private ReadOnly _CheminFichierXML As String
    ''' <summary>
    ''' Read only for the housing number and the date, through absolute /BaseDocument paths.
    ''' </summary>
    Private ReadOnly _XElemSource As XElement
    ''' <summary>
    ''' Supplies every field value sent to the page, including the per-article blocks addressed by
    ''' position.
    ''' </summary>
    Private ReadOnly _XElemRSE As XElement
    ''' <summary>
    ''' Destination of the final response bytes, which File.WriteAllBytes overwrites if the file
    ''' already exists.
    ''' </summary>
    Private ReadOnly _CheminADocxInitial As String

    ''' <summary>
    ''' Exceptions from XElement.Load or XElement.Parse are not caught, so a missing file or
    ''' malformed XML fails construction before any request is made.
    ''' </summary>
    Public Sub New(ByVal cheminFichierXML As String, ByVal cheminFichierAST As String, cheminADocxInitial As String)
        Loggeur.Notifier("Rapproche document généré du document RSE: {0}", cheminFichierXML)
        Me._CheminFichierXML = cheminFichierXML
        _XElemSource = XElement.Load(cheminFichierXML)
        ' This argument holds XML text rather than a path, because XElement.Parse reads its
        ' content directly.
        _XElemRSE = XElement.Parse(cheminFichierAST)
        _CheminADocxInitial = cheminADocxInitial
    End Sub

    ''' <summary>
    ''' Returns ModèleDocumentIntrouvable if the first response contains the marker,
    ''' AucunScénarioTrouvé if the scenario condition fails, TypeActionInconnu if an article has an
    ''' unrecognised type, and RAS otherwise; only the last two write the output file.
    ''' </summary>
    Public Function Export() As AttestationResult
        ' Queued values build up in the generator until the next Envoyer, and contenuReponse is
        ' read after each send as the latest response.
        Dim generateur As New RequestBuilder()
        Dim contenuReponse As Byte() = Nothing
        Dim derniereRequete As String = Nothing

        ' Trimmed only when present, because this value is compared with LibelleScenario() below.
        Dim no_logement = XExtension.XPathEvaluerString(_XElemSource, "/BaseDocument/DES_Administrativ/DES_AdministrativList/DES_Administrativ/Ldd_solo")

        ' A missing housing number is left as it is, so it only matches a LibelleScenario() that
        ' evaluates to the same value.
        If Not String.IsNullOrEmpty(no_logement) Then
            no_logement = no_logement.Trim()
        End If
        'On va aller chercher le scénario correspondant
        Dim DateEtatLieux = XExtension.XPathEvaluerString(_XElemSource, "/BaseDocument/DES_Administrativ/DES_AdministrativList/DES_Administrativ/Date_edl_compteur_eau")

        Dim dateEdlCompteurEau As Date
        ' Only the exact day/month/year form parses. For example, "05/03/2016" gives 5 March 2016,
        ' but "5/3/2016" or an empty value fails.
        If Not Date.TryParseExact(DateEtatLieux, "dd/MM/yyyy", CultureInfo.InvariantCulture,
                                    DateTimeStyles.None, dateEdlCompteurEau) Then

            ' An unreadable date counts as today, which falls on or after the cutoff below, so it
            ' takes the "#USER#" branch.
            dateEdlCompteurEau = Date.Today
        End If

        Dim FiltreScenario As String
        Dim filtreUtilisateur As Boolean
        ' Dates before the cutoff use an empty filter and send no user fields. Dates on or after
        ' it use "#USER#" and add the two user fields for eligible articles.
        If dateEdlCompteurEau < #1/1/2015# Then
            FiltreScenario = String.Empty
            filtreUtilisateur = False
        Else
            ' The filter goes into every list and article URL and is also passed to
            ' AnalyserScenarii, which forwards it to ExportOption.Lire.
            FiltreScenario = "#USER#"
            filtreUtilisateur = True
        End If
        ' Every request URL built below is formatted with this page name.
        Dim pageRequetes = "ConsommationEauEDL_Computer.asp"
        ' The two values queued here travel with the first list request.
        With generateur
            .AjouterValeur(LocalizedStrings.dj(1753408722), XExtension.XPathEvaluerString(_XElemRSE, "RSEGate/QueryStringAuthorization"))
            .AjouterValeur(LocalizedStrings.dj(1753408713), XExtension.XPathEvaluerString(_XElemRSE, LocalizedStrings.dj(1753408766)))
            'On va tenir compte de la date pour faire jouer le cas échéant les règles de gestion liées aux changements temporels de périmètre
            .Envoyer(String.Format(LocalizedStrings.dj(1753408747), pageRequetes, FiltreScenario), contenuReponse, derniereRequete)
            'On récupère les principaux éléments de réponse
        End With

        ' The first response is decoded as UTF-8. If it contains "ASTGate", the export stops
        ' before any file is written.
        If System.Text.Encoding.UTF8.GetString(contenuReponse).Contains("ASTGate") Then
            Return AttestationResult.ModèleDocumentIntrouvable
        End If
        Dim strContenuXML As String
        ' The same list request is sent again, and the plain scenario is parsed from this second
        ' response.
        generateur.Envoyer(String.Format(LocalizedStrings.dj(1753408747), pageRequetes, FiltreScenario), contenuReponse, derniereRequete)
        strContenuXML = System.Text.Encoding.UTF8.GetString(contenuReponse)

        '<>>On va chercher le critère de rapprochement dans le document source
        Dim lstScénarii As List(Of ExportSection) = AnalyserScenarii(strContenuXML, FiltreScenario)
        ' Keeps only the first parsed scenario, or Nothing when the list is empty.
        Dim scénario = CType(If(lstScénarii.Count > 0, lstScénarii.First(), Nothing), ExportSection)

        ' The list request is repeated after the "#GLOBAL#" step and the AjouterFichier call, and
        ' its first scenario becomes the global one.
        generateur.AjouterValeur(LocalizedStrings.dj(1753408586), "#GLOBAL#")

        ' True only for the exact text "Oui". It selects the AjouterFichier argument and which
        ' version fields each article sends.
        Dim ajouterNumerosVersion = XExtension.XPathEvaluerString(_XElemRSE, "RSEGate/AjouterNumerosVersionRubriques") = "Oui"
        If ajouterNumerosVersion Then
            generateur.AjouterFichier(LocalizedStrings.dj(1753408543), _CheminFichierXML)
        Else
            generateur.AjouterFichier(LocalizedStrings.dj(1753408563), _CheminFichierXML)
        End If

        ' This third send of the list request carries the "#GLOBAL#" value and the attached file.
        generateur.Envoyer(String.Format(LocalizedStrings.dj(1753408747), pageRequetes, FiltreScenario), contenuReponse, derniereRequete)

        strContenuXML = System.Text.Encoding.UTF8.GetString(contenuReponse)
        lstScénarii = AnalyserScenarii(strContenuXML, FiltreScenario)
        Dim scénarioGlobal = CType(If(lstScénarii.Count > 0, lstScénarii.First(), Nothing), ExportSection)

        Dim résultat As AttestationResult
        ' Goes ahead only when a global scenario exists and one of two cases holds. Either no
        ' plain scenario was found, or both exist, their NumeroScenario() values differ, and the
        ' global one's LibelleScenario() equals the trimmed housing number. Equal NumeroScenario()
        ' values end with AucunScénarioTrouvé and nothing is written.
        If (scénarioGlobal IsNot Nothing AndAlso scénario Is Nothing) OrElse
           (scénarioGlobal IsNot Nothing AndAlso scénario IsNot Nothing AndAlso scénarioGlobal.NumeroScenario() <> scénario.NumeroScenario() AndAlso scénarioGlobal.LibelleScenario() = no_logement) Then

            ' Built from the page, the filter and the global scenario number. It is sent twice, so
            ' the three values queued between the sends go out with the second one.
            Dim requêteScénario = String.Format(LocalizedStrings.dj(1753408569), pageRequetes, FiltreScenario, scénarioGlobal.NumeroScenario().ToString())
            generateur.Envoyer(requêteScénario, contenuReponse, derniereRequete)
            generateur.AjouterValeur(LocalizedStrings.dj(1753409002), XExtension.XPathEvaluerString(_XElemRSE, LocalizedStrings.dj(1753408899)))
            generateur.AjouterValeur(LocalizedStrings.dj(1753408955), XExtension.XPathEvaluerString(_XElemRSE, LocalizedStrings.dj(1753408862)))
            generateur.AjouterValeur(LocalizedStrings.dj(1753408864), XExtension.XPathEvaluerString(_XElemRSE, LocalizedStrings.dj(1753408794)))
            generateur.Envoyer(requêteScénario, contenuReponse, derniereRequete)
            ' Set before the loop. Only an unknown article type replaces it.
            résultat = AttestationResult.RAS
            ' Article numbers start at 1 and follow the order of Articles(). The number is raised only
            ' at the end of a complete pass.
            Dim noArticle = 1
            ' Each pass sends the list request and then the article request, queues that article's
            ' fields, and submits them by sending the article request again.
            For Each article In scénarioGlobal.Articles()
                generateur.Envoyer(String.Format(LocalizedStrings.dj(1753408747), pageRequetes, FiltreScenario), contenuReponse, derniereRequete)
                Dim requêteArticle = String.Format(LocalizedStrings.dj(1753408819), pageRequetes, FiltreScenario, article.NumeroOrdre().ToString())
                generateur.Envoyer(requêteArticle, contenuReponse, derniereRequete)
                ' The RSE block is chosen by position, not by NumeroOrdre(). For example, the
                ' third article with NumeroOrdre 7 reads RSE block 3 but requests order 7.
                Dim cheminArticle = LocalizedStrings.dj(1753409277) & noArticle & LocalizedStrings.dj(1753415409)
                Dim typeArticle = XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409181))
                Dim typeChamp As FieldKind
                ' Three groups of three type values map to the three FieldKind values.
                Select Case typeArticle
                    Case LocalizedStrings.dj(1753409161), LocalizedStrings.dj(1753409204), LocalizedStrings.dj(1753409188)
                        typeChamp = FieldKind.AuPlusUnNode
                    Case LocalizedStrings.dj(1753409108), LocalizedStrings.dj(1753409088), LocalizedStrings.dj(1753409137)
                        typeChamp = FieldKind.PlusieursNodes
                    Case LocalizedStrings.dj(1753409122), LocalizedStrings.dj(1753409042), LocalizedStrings.dj(1753409031)
                        typeChamp = FieldKind.Tous
                    Case Else
                        ' Exit For leaves the article loop, so the remaining articles are skipped.
                        ' The closing request and the file write still run afterwards.
                        résultat = AttestationResult.TypeActionInconnu
                        Exit For
                End Select
                ' These three fields are queued for every article type.
                generateur.AjouterValeur(LocalizedStrings.dj(1753409076), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409068)))
                generateur.AjouterValeur(LocalizedStrings.dj(1753409483), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409504)))
                generateur.AjouterValeur(LocalizedStrings.dj(1753409436), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409469)))
                ' Without version numbers, only PlusieursNodes and Tous add a field here. With
                ' them, every type adds a different field.
                If Not ajouterNumerosVersion Then
                    Select Case typeChamp
                        Case FieldKind.PlusieursNodes, FieldKind.Tous
                            generateur.AjouterValeur(LocalizedStrings.dj(1753409373), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409398)))
                    End Select
                Else
                    generateur.AjouterValeur(LocalizedStrings.dj(1753409390), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409295)))
                End If
                If filtreUtilisateur Then
                    Select Case typeChamp
                        Case FieldKind.AuPlusUnNode, FieldKind.Tous
                            generateur.AjouterValeur(LocalizedStrings.dj(1753409327), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407686)))
                            ' The If operator substitutes "Undefined" only when the evaluation
                            ' returns Nothing; an empty string is sent unchanged.
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407740), If(XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407647)), "Undefined"))
                    End Select
                End If
                If ajouterNumerosVersion Then
                    Select Case typeChamp
                        Case FieldKind.AuPlusUnNode, FieldKind.Tous
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407673), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407579)))
                    End Select
                End If
                ' Each of these three optional values is queued only when it is non-empty.
                Dim valeur = XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407604))
                If Not String.IsNullOrEmpty(valeur) Then
                    generateur.AjouterValeur(LocalizedStrings.dj(1753407508), valeur)
                End If
                valeur = XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407541))
                If Not String.IsNullOrEmpty(valeur) Then
                    generateur.AjouterValeur(LocalizedStrings.dj(1753407957), valeur)
                End If
                valeur = XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407990))
                If Not String.IsNullOrEmpty(valeur) Then
                    generateur.AjouterValeur(LocalizedStrings.dj(1753407888), valeur)
                End If
                ' Each "Oui" flag adds the same key with a different value, so that key can be
                ' queued up to five times. The closing field of each branch is always added.
                Select Case typeChamp
                    Case FieldKind.PlusieursNodes, FieldKind.Tous
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407923)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753407845))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753407754)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408209))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408198)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408149))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408178)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408076))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408020)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753409108))
                        End If
                        generateur.AjouterValeur(LocalizedStrings.dj(1753408058), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408467)))
                    ' AuPlusUnNode checks its own five flags and closing field under the same
                    ' repeated key.
                    Case FieldKind.AuPlusUnNode
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408459)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408495))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408409)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408445))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408431)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408371))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408381)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753408257))
                        End If
                        If XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753408307)) = "Oui" Then
                            generateur.AjouterValeur(LocalizedStrings.dj(1753407818), LocalizedStrings.dj(1753406679))
                        End If
                        generateur.AjouterValeur(LocalizedStrings.dj(1753406657), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753406697)))
                End Select
                ' Only AuPlusUnNode gets this extra field, and only when version numbers are
                ' enabled.
                If ajouterNumerosVersion Then
                    Select Case typeChamp
                        Case FieldKind.AuPlusUnNode
                            generateur.AjouterValeur(LocalizedStrings.dj(1753406640), XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753406550)))
                    End Select
                End If
                ' The parsed order number and the raw type text under "Cas" are queued, then an
                ' empty-valued field.
                generateur.AjouterValeur(LocalizedStrings.dj(1753406587), article.NumeroOrdre().ToString())
                generateur.AjouterValeur("Cas", XExtension.XPathEvaluerString(_XElemRSE, cheminArticle & LocalizedStrings.dj(1753409181)))
                generateur.AjouterValeur(LocalizedStrings.dj(1753406562), String.Empty)
                generateur.Envoyer(requêteArticle, contenuReponse, derniereRequete)
                noArticle += 1
            Next
            ' The closing request omits the filter and uses only the page and the global scenario
            ' number.
            Dim requêteFin = String.Format(LocalizedStrings.dj(1753406573), pageRequetes, scénarioGlobal.NumeroScenario().ToString())
            generateur.Envoyer(requêteFin, contenuReponse, derniereRequete)
            ' Whatever the closing response holds is written as is, with no content check.
            File.WriteAllBytes(_CheminADocxInitial, contenuReponse)
        Else
            résultat = AttestationResult.AucunScénarioTrouvé
        End If
        Return résultat
    End Function

    ''' <summary>
    ''' Walks the response text with ExplorateurTexte. Each "Nouveau scénario" chunk, ending at the
    ''' next "Nouvel article " marker inclusive, is parsed as a scenario, and the next
    ''' NombreArticles() chunks are parsed as its articles with the filter string.
    ''' </summary>
    Private Function AnalyserScenarii(ByVal contenuXML As String, chaineRésultats As String) As List(Of ExportSection)

        Loggeur.Notifier("Analyse des scénarii")
        ' Raised here and lowered before the return, so the indentation level is balanced even
        ' when no marker is found.
        Loggeur.Indentation += 1
        Dim lstScénarii As New List(Of ExportSection)()
        Dim exp As New ExplorateurTexte(contenuXML)

        ' If the first marker is absent, an empty list is returned, and Export then treats the
        ' scenario as Nothing.
        If exp.TrouverSuivant("Nouveau scénario") Then
            ' Moves past the first article marker so that the loop starts from the next scenario
            ' marker.
            exp.TrouverSuivant("Nouvel article ")
            While (exp.TrouverSuivant("Nouveau scénario", ExplorateurTexte.EnumNouveauPositionnement.DebutChaineRecherche_HandleWithCare))
                Dim scénarioTrouvé = exp.RecupererJusquA("Nouvel article ", ExplorateurTexte.EnumInclureChaineRecherche.Oui)
                Dim scénario = ExportSection.Lire(scénarioTrouvé)
                ' A chunk for which Lire returns Nothing adds no scenario.
                If scénario IsNot Nothing Then
                    Loggeur.Indentation += 1
                    ' Runs NombreArticles() passes. A pass that finds no marker, or gets Nothing from
                    ' Lire, adds nothing, so the list can end shorter than NombreArticles().
                    For i = 0 To scénario.NombreArticles() - 1
                        If exp.TrouverSuivant("Nouveau scénario", ExplorateurTexte.EnumNouveauPositionnement.DebutChaineRecherche_HandleWithCare) Then
                            Dim articledetecté = exp.RecupererJusquA("Nouvel article ", ExplorateurTexte.EnumInclureChaineRecherche.Oui)
                            Dim article = ExportSection.ExportOption.Lire(articledetecté, chaineRésultats)
                            If article IsNot Nothing Then
                                scénario.Articles().Add(article)
                            End If

                        End If
                    Next
                    Loggeur.Indentation -= 1
                    ' Added even when fewer articles were read than NombreArticles() announced.
                    lstScénarii.Add(scénario)
                End If
            End While
        End If
        Loggeur.Indentation -= 1
        Return lstScénarii
    End Function

    Partial Private NotInheritable Class ExportSection
        ''' <summary>
        ''' Filled through Articles() by AnalyserScenarii, in the order the chunks appear.
        ''' </summary>
        Private ReadOnly _ListeArticles As New List(Of ExportOption)()
        Private ReadOnly _NoScenario As Integer
        Private ReadOnly _LibelleScenario As String
        Private ReadOnly _ExpressionRégulièreTitre As String
        Private ReadOnly _NombreArticles As Integer
        Private ReadOnly _FournisseurDatesScenarioXQuery As String
        Private ReadOnly _AppliquerCritèreSupplémentaire As Boolean

        ''' <summary>
        ''' Private, so instances are created only from code inside this class.
        ''' </summary>
        Private Sub New(ByVal idScenario As Integer, ByVal libelleScénario As String,
               ByVal expressionRégulièreTitre As String,
               ByVal nombreArticles As Integer, ByVal fournisseurDatesScenarioXQuery As String,
               ByVal bAppliquerCritèreSupplémentaire As Boolean)
            Me._NoScenario = idScenario
            Me._LibelleScenario = libelleScénario
            ' Calling Trim on a Nothing title expression throws NullReferenceException.
            Me._ExpressionRégulièreTitre = expressionRégulièreTitre.Trim()
            Me._NombreArticles = nombreArticles
            Me._FournisseurDatesScenarioXQuery = fournisseurDatesScenarioXQuery
            Me._AppliquerCritèreSupplémentaire = bAppliquerCritèreSupplémentaire
            Loggeur.Notifier("Analyse du scénario no {0} pour critère {1}", idScenario, Me._ExpressionRégulièreTitre, Me._AppliquerCritèreSupplémentaire)
        End Sub

        Partial Public NotInheritable Class ExportOption
            Private ReadOnly _NoOrdre As Integer
            Private ReadOnly _LibelleArticle As String
            Private ReadOnly _Actif As Boolean

            Public Sub New(ByVal noOrdreArticle As Integer, ByVal libelleArticle As String, ByVal actif As Boolean)
                Me._NoOrdre = noOrdreArticle
                ' The label is trimmed, so a Nothing label throws here.
                Me._LibelleArticle = libelleArticle.Trim()
                Me._Actif = actif
                Loggeur.Notifier(LocalizedStrings.dj(1753410131), Me._NoOrdre, Me._LibelleArticle, Me._Actif)
            End Sub
        End Class
    End Class
End Class

''' <summary>
''' Mutable holder whose Get and Set methods read and replace each value directly.
''' </summary>
Friend NotInheritable Class Pair(Of TSource, TDestination)
    Private _Source As TSource
    Private _Destination As TDestination

    Public Sub New(ByVal source As TSource, ByVal destination As TDestination)
        Me._Source = source
        Me._Destination = destination
    End Sub

    Public Overrides Function ToString() As String
        ' Produces "{ Source: label=>value, Destination: label=>value}" with fixed labels. Only
        ' the two values vary, formatted by AppendFormat.
        Dim strResult As New System.Text.StringBuilder("{")
        strResult.AppendFormat(" Source: {0}=>{1}", LocalizedStrings.dj(1753406814), _Source)
        strResult.AppendFormat(", Destination: {0}=>{1}", "ShééÉSùűú", _Destination)
        strResult.Append("}"c)
        Return strResult.ToString()
    End Function

    Public Function GetFirst() As TSource
        Return _Source
    End Function

    Public Sub SetFirst(ByVal value As TSource)
        _Source = value
    End Sub

    Public Function GetSecond() As TDestination
        Return _Destination
    End Function

    Public Sub SetSecond(ByVal value As TDestination)
        _Destination = value
    End Sub
End Class
