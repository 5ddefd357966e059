' Builds a new XML document by walking a base document and, for each element, copying the matching
' content from a template document. The constructor loads both documents and creates an empty
' result root that takes the template's declaration and root name. Merge() starts the recursion
' from the three roots, and Save writes the result, so Save before Merge writes only the empty
' root. Leaf elements come from the template or from their Cas and Valeur attributes. Sections are
' matched by name, through alternate container names, or through a "_Absents" container.
Imports BeldaTia

Friend Class XmlConfigMerger
    Private ReadOnly _DocumentRacine As XDocument
    Private ReadOnly _DocumentModèle As XDocument
    Private ReadOnly _DocumentBase As XDocument
    Private ReadOnly _CheminDocumentRacine As String
    ''' <summary>
    ''' When true, a comment naming the computed key is added before each generated text element.
    ''' </summary>
    Private ReadOnly _BalisageNouvellesSections As Boolean
    ''' <summary>
    ''' Template containers that hold sections under another name; they are searched in collection
    ''' order.
    ''' </summary>
    Private ReadOnly _ElémentsNPartageantPasLeurNom As Specialized.StringCollection

    Public Sub New(
        ByVal cheminDocumentBase As String,
        ByVal cheminFichierXsd As String,
        cheminModèleMaster As String,
        ByVal NomDocumentRésultat As String,
        ByVal elémentsNPartageantPasLeurNom As Specialized.StringCollection,
        Optional balisageNouvellesSections As Boolean = False)

        ' Logging failures are swallowed so that they cannot stop the merge.
        Try
            Loggeur.Notifier("Modèle utilisé: {0}", cheminModèleMaster)
        Catch
        End Try

        _DocumentModèle = XDocument.Load(cheminModèleMaster)
        Dim documentDéclaration = _DocumentModèle.Declaration
        ' The result root copies only the template root's name, with none of its attributes or
        ' children.
        _DocumentRacine = New XDocument(documentDéclaration, New XElement(_DocumentModèle.Root.Name))

        _DocumentBase = XDocument.Load(cheminDocumentBase)
        _BalisageNouvellesSections = balisageNouvellesSections
        _CheminDocumentRacine = NomDocumentRésultat
        _ElémentsNPartageantPasLeurNom = elémentsNPartageantPasLeurNom

    End Sub

    ''' <summary>
    ''' Recursive step: each child of the base element is matched against the template element and
    ''' written under the result element, in base order.
    ''' </summary>
    Private Sub Merge(ByVal elmDocBase As XElement, ByVal elmDocModèle As XElement, ByVal elmDocRacine As XElement, ByVal nIndent As Integer)
        Dim strPrefix = New String(" "c, nIndent * 2)
        For Each elmBase In elmDocBase.Elements
            'Si Texte
            If Not elmBase.HasElements() Then
                Dim elmModèle = elmDocModèle.Element(elmBase.Name)
                ' The base element's own text is never copied. The value comes from the template
                ' or, when the template element is missing or empty, from the Cas and Valeur
                ' attributes.
                If elmModèle Is Nothing OrElse elmModèle.Value.Length = 0 Then
                    Dim clé As String = Nothing
                    elmModèle = New XElement(elmBase.Name)
                    elmModèle.Value = GérerExpressionSélection(elmBase, clé)
                    Try
                        Loggeur.Notifier("  Texte: {0} => {1} ({2})", elmModèle.Name.LocalName, elmModèle.Value, clé, strPrefix)
                    Catch
                    End Try
                    If _BalisageNouvellesSections Then
                        ' Added before the element itself, so the comment sits just above it in
                        ' the output.
                        elmDocRacine.Add(New XComment(String.Format("ajout de texte {0}", clé)))
                    End If
                Else
                    Try
                        Loggeur.Notifier("  Modèle: {0} pour élément {1} ", elmModèle.Name.LocalName, elmModèle.Value, strPrefix)
                    Catch
                    End Try
                End If
                ' A copy is added so that the template element stays in the template document.
                elmDocRacine.Add(New XElement(elmModèle))
                ' After a ClauseParticuliere leaf, a ClauseParticuliereOption is added unless the
                ' template parent is PutClauseOption. It is taken from the template or defaults to
                ' "Oui".
                If elmBase.Name = "ClauseParticuliere" Then
                    Select Case elmDocModèle.Name
                        Case "PutClauseOption"
                            Continue For
                        Case Else
                            elmModèle = elmDocModèle.Element("ClauseParticuliereOption")
                            If elmModèle Is Nothing Then
                                elmModèle = New XElement("ClauseParticuliereOption")
                                elmModèle.Value = "Oui"
                                Try
                                    Loggeur.Notifier("   + Modèle par défaut {0} pour élément {1} ", "ClauseParticuliereOption", elmModèle.Value, strPrefix)
                                Catch
                                End Try
                            Else
                                Try
                                    Loggeur.Notifier("  Modèle: {0} pour élément {1} ", "ClauseParticuliereOption", elmModèle.Value, strPrefix)
                                Catch
                                End Try
                            End If
                            elmDocRacine.Add(New XElement(elmModèle))
                    End Select
                End If
            Else 'section Tblx
                Dim trouvé As Boolean = False
                ' A direct match takes the first template child with the same local name and
                ' recurses into it.
                Dim elmModèleSource As XElement = elmDocModèle.Element(elmBase.Name.LocalName)
                If elmModèleSource IsNot Nothing Then
                    Dim elmModèle = New XElement(elmBase.Name)
                    elmDocRacine.Add(elmModèle)
                    Try
                        Loggeur.Notifier("  Section: {0} pour élément {1} ", elmBase.Name, strPrefix)
                    Catch
                    End Try
                    Merge(elmBase, elmModèleSource, elmModèle, nIndent + 1)
                    trouvé = True
                Else
                    Dim elmModèleDestination As XElement = Nothing
                    ' The first container in the template that has children named like the base
                    ' section wins. The result reuses an existing container of that name, or adds
                    ' a new one only when a match exists.
                    For Each nomAutorisé In _ElémentsNPartageantPasLeurNom
                        elmModèleSource = elmDocModèle.Element(nomAutorisé)
                        If elmModèleSource IsNot Nothing Then
                            elmModèleDestination = elmDocRacine.Element(nomAutorisé)
                            Dim collectionVide = False
                            If elmModèleDestination Is Nothing Then
                                elmModèleDestination = New XElement(nomAutorisé)
                                collectionVide = True
                            Else
                                collectionVide = False
                            End If
                            If elmModèleSource.Elements(elmBase.Name.LocalName).Count > 0 Then
                                trouvé = True
                                If collectionVide Then
                                    elmDocRacine.Add(elmModèleDestination)
                                End If
                                Exit For
                            End If
                        End If
                    Next
                    'On crée une section vide pour collecter les articles absents
                    If Not trouvé Then
                        ' For example, an unmatched section "Piece" looks for a template child
                        ' "Piece_Absents", unless that name is itself an alternate container. A
                        ' new container is added for each such section.
                        Dim nomCollection = elmBase.Name.LocalName & "_Absents"
                        If Not _ElémentsNPartageantPasLeurNom.Contains(nomCollection) Then
                            elmModèleSource = elmDocModèle.Element(nomCollection)
                            If elmModèleSource IsNot Nothing Then
                                trouvé = True
                                elmModèleDestination = New XElement(nomCollection)
                                elmDocRacine.Add(elmModèleDestination)
                            End If
                        End If
                    End If

                    If trouvé AndAlso elmModèleDestination IsNot Nothing Then
                        ' The base section is merged once for each matching template child, so two
                        ' template entries give two result sections with the same base content.
                        For Each elmModèleSousSection In elmModèleSource.Elements(elmBase.Name.LocalName)
                            Dim elmModèle = New XElement(elmBase.Name)
                            elmModèleDestination.Add(elmModèle)
                            Try
                                Loggeur.Notifier("   + Modèle {0} pour élément {1} ", elmBase.Name, strPrefix, elmModèleDestination.Name)
                            Catch
                            End Try
                            Merge(elmBase, elmModèleSousSection, elmModèle, nIndent + 1)
                        Next
                    End If
                End If
                If Not trouvé Then
                    Try
                        Loggeur.Notifier("   - Modèle non trouvé pour élément {0} ", elmBase.Name, strPrefix)
                    Catch
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no Cas attribute, when Cas is none of the three cases,
    ''' or when Valeur is missing. It returns "Oui" only for Valeur exactly "Oui", and "Undefined"
    ''' for any other Valeur.
    ''' </summary>
    Private Function GérerExpressionSélection(ByVal elmTexte As XElement, ByRef clé As String) As String
        Dim vrai As String = Nothing
        GérerExpressionSélection = String.Empty
        Dim xaCas = elmTexte.Attribute("Cas")
        If xaCas IsNot Nothing Then
            vrai = xaCas.Value
            If vrai.StartsWith("Chaque fois") OrElse vrai.StartsWith("Quand") Then
                ' For example, Cas="Quand X" gives the key "Quand X_Quand X_Complément" and is
                ' then handled as the Complementaire case.
                clé = vrai & String.Format("_{0}_Complément", vrai)
                vrai = "Complementaire"
            Else
                clé = vrai
            End If
            Select Case vrai
                Case "Mandataire", "Locataire", "Complementaire"
                    Dim xaValeur = elmTexte.Attribute("Valeur")
                    If xaValeur IsNot Nothing Then
                        Dim valeur = xaValeur.Value
                        Select Case valeur
                            Case "Oui"
                                GérerExpressionSélection = "Oui"
                            Case Else
                                GérerExpressionSélection = "Undefined"
                        End Select
                    End If
            End Select
        Else
            ' With no Cas, the key stays Nothing, so the optional comment reads "ajout de texte "
            ' with nothing after it.
            clé = Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds to the same result root each time, so calling it twice appends the merged content a
    ''' second time.
    ''' </summary>
    Public Sub Merge()
        Merge(_DocumentBase.Root, _DocumentModèle.Root, _DocumentRacine.Root, 0)
    End Sub

    Public Sub Save()
        ' Writes to the result path given to the constructor, replacing any existing file.
        _DocumentRacine.Save(_CheminDocumentRacine)
    End Sub

End Class
