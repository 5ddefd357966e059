Option Explicit On
Option Strict On

Imports System.Xml.Linq
Imports System.Xml.XPath

<ComClass(FichierXml.ClassId, FichierXml.InterfaceId, FichierXml.EventsId)> _
Public Class FichierXml

    ''' <summary>
    ''' COM clients bind to these fixed identifiers, so changing any of them breaks callers
    ''' registered against the old ones.
    ''' </summary>
    Public Const ClassId As String = "e5484614-b244-45c5-be8a-d20123916cbf"
    Public Const InterfaceId As String = "8c9e6ca8-4ae2-4464-84fb-4d5952027689"
    Public Const EventsId As String = "20db9ba2-5a61-469c-8f79-5de4885265cc"
    Private Const NOT_FILE_ERROR As String = "Aucun fichier associé au document : utiliser EnregistrerSous"

    Dim Doc As XDocument
    Dim NomFichier As String = Nothing


    Public Sub New()
        Tools.AddPrivateBinPath()
    End Sub


    Public ReadOnly Property VersionCompat() As Integer
        Get
            Return 4
        End Get
    End Property

    Public Sub OuvrirFichier(ByVal ipNomFichier As String)
        ' If Load throws, the previously opened document and file name stay as they were,
        ' because both fields are assigned only after a successful load.
        Doc = XDocument.Load(ipNomFichier)
        NomFichier = ipNomFichier
    End Sub

    Public Sub OuvrirChaineXml(ByVal ipChaineXml As String)
        Doc = XDocument.Parse(ipChaineXml)
        ' A document parsed from a string has no file name, so Enregistrer throws for it and
        ' only EnregistrerSous can save it.
        NomFichier = Nothing
    End Sub


    Private Function DeduireValeur(ByVal i As Object) As String
        'extract a value from a node/attrib/element/etc

        If i Is Nothing Then Return Nothing

        If TypeOf i Is XAttribute Then
            Dim o As XAttribute = DirectCast(i, XAttribute)
            Return o.Value
        ElseIf TypeOf i Is XElement Then
            Dim o As XElement = DirectCast(i, XElement)
            'test si possede des balises fille
            If o.HasElements Then
                'return raw data of the current tag with its children
                Return o.ToString
            Else
                'return raw data enclosed in the current tag
                Return o.Value
            End If
        Else
            'undocumented behaviour but probably returning tag content
            Return i.ToString
        End If
    End Function


    Public Function LireValeur(ByVal ipChemin As String) As String
        'return the first read value or nothing

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)

        If obj Is Nothing Then
            Return Nothing
        Else
            If TypeOf obj Is System.Collections.IEnumerable AndAlso Not TypeOf obj Is String Then
                'try to cast to enumerable (obj is a collection tyope of IList, IEnumerable, ICollecton, XElements, XAttributes etc) for usual path
                Dim objColl = DirectCast(obj, System.Collections.IEnumerable)
                ' Only the first match is used; an empty node set leaves the loop without
                ' returning and ends at the final Return Nothing.
                For Each eachObj In objColl
                    'we affect the first value we found and we exit the loop
                    Return DeduireValeur(eachObj)
                Next
            Else
                'obj was maybe not enumerable (string, integer, boolean, int16, double, etc)
                Return DeduireValeur(obj)
            End If
            Return Nothing
        End If

    End Function

    Public Function LireListeValeur(ByVal ipChemin As String) As String()
        'Return list of string values or nothing

        Dim ind As Integer = 0
        Dim ret() As String
        ' Slot 0 is reserved and stays Nothing, so values start at index 1. Two matches give
        ' an array of length 3, and no match gives a one-slot array rather than Nothing.
        ReDim Preserve ret(ind)
        ind += 1

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)

        If obj Is Nothing Then
            'do nothing (return nothing)
        Else
            If TypeOf obj Is System.Collections.IEnumerable AndAlso Not TypeOf obj Is String Then
                'try to cast to enumerable (obj is a collection tyope of IList, IEnumerable, ICollecton, XElements, XAttributes etc) for usual path
                Dim objColl = DirectCast(obj, System.Collections.IEnumerable)
                For Each eachObj In objColl
                    ReDim Preserve ret(ind)
                    ret(ind) = DeduireValeur(eachObj)
                    ind += 1
                Next
            Else
                ReDim Preserve ret(ind)
                ret(ind) = DeduireValeur(obj)
                ind += 1
            End If
        End If

        Return ret

    End Function

    Public Function Compter(ByVal ipChemin As String) As Integer
        'return the number of XElement in the iPCHemin

        Dim ret As Integer = 0

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)
        If obj IsNot Nothing Then
            ' The path must select nodes; a numeric or boolean XPath result is not enumerable
            ' and this cast fails.
            Dim objColl = DirectCast(obj, System.Collections.IEnumerable)
            For Each eachObj In objColl
                ret += 1
            Next
        End If

        Return ret
    End Function


    Private Sub ConvertirNomBalise(ByRef ipNode As XElement)
        ' Only the local name is kept, so the element also loses its namespace. Attribute
        ' names are left unchanged.
        ipNode.Name = ipNode.Name.LocalName.ToLower
        For Each child In ipNode.Elements
            ConvertirNomBalise(child)
        Next
    End Sub

    Public Sub ConvertirNomBaliseMinuscule()
        'rend toutes les balises en minuscules
        ConvertirNomBalise(Doc.Root)
    End Sub

    Public Function LireListeNomBalisePrincipale(ByVal ipChemin As String) As String()
        'return only the main element name (do not look into children and xattribute, etc)
        Dim ind As Integer = 0
        Dim ret() As String
        ' As with LireListeValeur, index 0 stays Nothing. Only leaf elements are listed;
        ' attributes and elements with children are skipped.
        ReDim Preserve ret(ind)
        ind += 1

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)

        If obj IsNot Nothing Then
            For Each eachObj In DirectCast(obj, System.Collections.IEnumerable)
                If TypeOf eachObj Is XElement Then
                    Dim xel As XElement = DirectCast(eachObj, XElement)

                    'only consider xelement which have no child element => we only want the main tag to be returned
                    If xel.HasElements = False Then
                        ReDim Preserve ret(ind)
                        ret(ind) = xel.Name.LocalName
                        ind += 1
                    End If

                End If
            Next
        End If

        Return ret
    End Function

    Public Sub Fermer()
        ' After this, every method except the two open methods fails until a document is
        ' opened again.
        Doc = Nothing
        NomFichier = Nothing
    End Sub


    Public Function IntervertirBaliseXml(ByVal ipChemin1 As String, ByVal ipChemin2 As String) As Boolean
        'intervert 2 elements xml
        'Return TRUE if no problem/false otherwise

        Dim listObjs1 As System.Collections.IEnumerable = CType(Doc.Root.XPathEvaluate(ipChemin1), System.Collections.IEnumerable)
        Dim listObjs2 As System.Collections.IEnumerable = CType(Doc.Root.XPathEvaluate(ipChemin2), System.Collections.IEnumerable)

        ' Only the first match of each path is swapped, and both must be elements.
        If TypeOf (listObjs1(0)) Is XElement AndAlso TypeOf (listObjs2(0)) Is XElement Then
            Dim xel1 As XElement = CType(listObjs1(0), XElement)
            Dim xel2 As XElement = CType(listObjs2(0), XElement)
            ' Copies are inserted next to the originals before the originals are removed, so
            ' each original is still in the tree to serve as the position marker.
            xel1.AddAfterSelf(New XElement(xel2))
            xel2.AddAfterSelf(New XElement(xel1))
            xel1.Remove()
            xel2.Remove()
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub Enregistrer()
        If NomFichier IsNot Nothing Then
            Doc.Save(NomFichier)
        Else
            Throw New Exception(NOT_FILE_ERROR)
        End If
    End Sub

    Public Sub EnregistrerSous(ByVal cheminDest As String)
        Doc.Save(cheminDest)
    End Sub


    Public Sub DefinirValeurViaCheminSimple(ByVal ipCheminSimpleSansRacineDocumentSepareParSlash As String, ByVal ipValeur As String)
        'chemin simple = suit que de balise imbriques les une dans les autres : pas de xpath => le xpath est plus lourd a parser, le chemin simple plus simple => plus rapide donc
        'chemin sans racine document => le document doit commencer avec la 1ere baliste fille et se termine par la derniere baliste qui a des donnes (le tosring donn comme value)
        'Ex: "versionlibrairie/titre"

        Dim xelm = Doc.Root
        Dim node As XElement
        ' Empty segments are dropped, so leading, trailing or doubled slashes are ignored. A
        ' missing segment is created as a new child, and an existing one is reused by taking
        ' the first child with that name.
        For Each eachCommande As String In ipCheminSimpleSansRacineDocumentSepareParSlash.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            If xelm.Element(eachCommande) Is Nothing Then
                node = New XElement(eachCommande)
                xelm.Add(node)
            Else
                node = xelm.Element(eachCommande)
            End If
            xelm = node
        Next
        ' A null value becomes an empty string, so the target element always exists
        ' afterwards, and SetValue replaces any children it had with text.
        xelm.SetValue(IIf(ipValeur IsNot Nothing, ipValeur, String.Empty))

    End Sub

    Public Function DefinirValeurViaXPath(ByVal ipChemin As String, ByVal ipValeur As String) As Boolean
        Dim obj = Doc.Root.XPathEvaluate(ipChemin)
        If obj IsNot Nothing Then
            If TypeOf obj Is System.Collections.IEnumerable Then
                'on cast en IEnumer pour la condition suivante permettant de différentier les cas de chemin autres que @hum_id et les cas avec @hum_id
                Dim objColl = DirectCast(obj, System.Collections.IEnumerable)
                ' Only the first match is written. If the first match is neither an attribute
                ' nor an element, nothing is changed and False is returned.
                For Each eachObj In objColl
                    If TypeOf eachObj Is XAttribute Then
                        Dim o As XAttribute = DirectCast(eachObj, XAttribute)
                        o.SetValue(IIf(ipValeur IsNot Nothing, ipValeur, String.Empty))
                        Return True
                    ElseIf TypeOf eachObj Is XElement Then
                        Dim o As XElement = DirectCast(eachObj, XElement)
                        o.SetValue(IIf(ipValeur IsNot Nothing, ipValeur, String.Empty))
                        Return True
                    Else
                        Exit For
                    End If
                Next
            End If
        End If

        Return False
    End Function

    Public Function AjouterElementXml(ByVal ipChemin As String, ByVal ipChaineXml As String, Optional ByVal ipRemplaceElementExistant As Boolean = False) As Boolean
        'ajoute un element xml dans les elements enfants des elements du chemin
        'Si remplaceElementDemandeSiExistant => remplace l'element en question par lui meme
        'Return FALSE si pas d'element dans le chemin (non trouvé)
        Dim RetValeurModif As Boolean

        ' The fragment is parsed once. Adding an element that already has a parent makes LINQ
        ' to XML add a copy, so each further target receives its own clone.
        Dim elmXmlAAjouter As XElement = XElement.Parse(ipChaineXml) 'return the 1st Xelement of ipchaine

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)
        If obj IsNot Nothing AndAlso TypeOf obj Is System.Collections.IEnumerable Then
            Dim objColl = DirectCast(obj, System.Collections.IEnumerable)

            'on suppose un seul element
            For Each eachObj In objColl

                If TypeOf eachObj Is XElement Then
                    Dim o As XElement = DirectCast(eachObj, XElement)

                    If ipRemplaceElementExistant = False Then
                        o.Add(elmXmlAAjouter)
                    Else
                        'test si l'element a remplacer est present
                        Dim elmARemplacer As XElement = o.Element(elmXmlAAjouter.Name)

                        If elmARemplacer IsNot Nothing Then
                            ' The new element is inserted before the old one is removed, so it
                            ' takes the old element's position among its siblings.
                            elmARemplacer.AddAfterSelf(elmXmlAAjouter)
                            elmARemplacer.Remove()
                        Else
                            'l'element a remplacer n'existe pas => on se contente juste de l'ajouter
                            o.Add(elmXmlAAjouter)
                        End If
                    End If

                    ' True once at least one matched element received the fragment. Matches
                    ' that are not elements are ignored.
                    RetValeurModif = True
                End If

            Next
        Else
            'pas d'element xml dans le chemin => error
            RetValeurModif = False
        End If

        Return RetValeurModif

    End Function

    Public Function SupprimerElement(ByVal ipChemin As String) As Integer
        'return the number of element deleted
        'do not recurse into children

        Dim liste As New List(Of XElement)
        Dim listeAttrib As New List(Of XAttribute)

        Dim obj = Doc.Root.XPathEvaluate(ipChemin)
        Dim ret As Integer 'number elements removed
        If obj IsNot Nothing AndAlso TypeOf obj Is System.Collections.IEnumerable Then
            'eventual multiple element are captured by XPathEvaluate
            For Each eachObj In DirectCast(obj, System.Collections.IEnumerable)

                If TypeOf eachObj Is XAttribute Then
                    Dim xattrib As XAttribute = DirectCast(eachObj, XAttribute)
                    listeAttrib.Add(xattrib)
                ElseIf TypeOf eachObj Is XElement Then
                    Dim xel As XElement = DirectCast(eachObj, XElement)
                    liste.Add(xel)
                End If

            Next
            ' Matches are collected first and removed afterwards, because changing the tree
            ' while the XPath result is still being enumerated disturbs the enumeration. The
            ' count covers both attributes and elements.
            ret = listeAttrib.Count + liste.Count
            'remove element and attrib to avoiud deleting 2 time a parent node with element and attribute
            For Each e In listeAttrib
                e.Remove()
            Next
            For Each e In liste
                e.Remove()
            Next
        Else
            ret = 0
        End If

        Return ret
    End Function

    Public ReadOnly Property Contenu() As String
        Get
            Return Doc.ToString(SaveOptions.DisableFormatting)
        End Get
    End Property

    Public ReadOnly Property ContenuAvecFormattage() As String
        Get
            Return Doc.ToString(SaveOptions.None)
        End Get
    End Property

    ''' <summary>
    ''' Building a new document from the root drops the declaration and any comments or
    ''' processing instructions outside the root.
    ''' </summary>
    Public Sub SupprimerEntete()
        'delete prolog of the xml file
        Doc = New XDocument(Doc.Root)
    End Sub

    Public Sub SupprimerElementOuAttributAvecEspaceNom()
        'qualified name (with namespace) are deleted !
        'note this does not process for the node children)

        'for the root
        Dim ltsXAttributes As New List(Of XAttribute)
        Dim ltsXElement As New List(Of XElement)

        'loop over each element of the root
        For Each xel As XElement In Doc.Root.Elements
            If String.IsNullOrEmpty(xel.Name.Namespace.NamespaceName) = False Then
                ltsXElement.Add(xel) 'elements of the root tree
            Else
                'search in attributes of the root
                For Each xattr As XAttribute In Doc.Root.Attributes
                    If String.IsNullOrEmpty(xattr.Name.Namespace.NamespaceName) = False AndAlso Not ltsXAttributes.Contains(xattr) Then
                        ltsXAttributes.Add(xattr) 'attributes of the root element, listed once for all the children
                    End If
                Next 'attribut loop
            End If 'test if qualified name (ie with namespace)
        Next 'Element of the root loop

        'remove attribut and element but the list
        Dim cptDel As Long 'count the deleted element

        For cptDel = ltsXAttributes.Count - 1 To 0 Step -1
            ltsXAttributes(CInt(cptDel)).Remove()
        Next

        For cptDel = ltsXElement.Count - 1 To 0 Step -1
            ltsXElement(CInt(cptDel)).Remove()
        Next

    End Sub


End Class
