Imports GfxGateway

Public Class FichierXmlTests
    Implements IDisposable

    ''' <summary>
    ''' Fixture document: a root that declares prefix n with a qualified attribute n:a, two Livre
    ''' elements (the second also has Auteur), then an empty Vide element. The counts and positions
    ''' asserted below depend on this exact shape.
    ''' </summary>
    Private Const CstXml As String = "<?xml version=""1.0"" encoding=""utf-8""?><Racine xmlns:n=""urn:n"" n:a=""1"" v=""2""><Livre id=""1""><Titre>A</Titre></Livre><Livre id=""2""><Titre>B</Titre><Auteur>X</Auteur></Livre><Vide/></Racine>"
    ''' <summary>
    ''' Each test instance builds a GUID-based name, so parallel instances never share a temp file;
    ''' Dispose deletes it if a test created it.
    ''' </summary>
    Private ReadOnly _Chemin As String = Path.Combine(Path.GetTempPath(), "gfx_xml_" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_Chemin) Then File.Delete(_Chemin)
    End Sub

    ''' <summary>
    ''' Each test reloads the constant string, so edits made in one test cannot reach another.
    ''' </summary>
    Private Shared Function Ouvrir() As FichierXml
        Dim _Fichier As New FichierXml
        _Fichier.OuvrirChaineXml(CstXml)
        Return _Fichier
    End Function

    <Fact>
    Public Sub Lire_ValeursListesEtComptes()
        Dim _Fichier = Ouvrir()

        ' Paths are resolved from the root element. An attribute path yields its value, a leaf
        ' element its text, an element with children its serialized XML, and an XPath function
        ' such as count its result as text.
        Assert.Equal("2", _Fichier.LireValeur("Livre[2]/@id"))
        Assert.Equal("B", _Fichier.LireValeur("Livre[2]/Titre"))
        Assert.Equal(XElement.Parse("<Livre id='1'><Titre>A</Titre></Livre>").ToString(), _Fichier.LireValeur("Livre[1]"))
        Assert.Equal("2", _Fichier.LireValeur("count(Livre)"))
        Assert.Null(_Fichier.LireValeur("Absent"))
        ' List reads start with a Nothing entry before the matches, so a path with no match gives
        ' a one-entry array rather than an empty one.
        Assert.Equal({Nothing, "A", "B"}, _Fichier.LireListeValeur("Livre/Titre"))
        Assert.Equal({Nothing}, _Fichier.LireListeValeur("Absent"))
        Assert.Equal({Nothing, "Titre", "Auteur"}, _Fichier.LireListeNomBalisePrincipale("Livre[2]/*"))
        ' Three root children match "*", but the expected list holds only Vide, so the two Livre
        ' elements are not reported here.
        Assert.Equal({Nothing, "Vide"}, _Fichier.LireListeNomBalisePrincipale("*"))
        Assert.Equal(2, _Fichier.Compter("Livre"))
        Assert.Equal(0, _Fichier.Compter("Absent"))
    End Sub

    <Fact>
    Public Sub Modifier_DefinirAjouterRemplacerSupprimerIntervertir()
        Dim _Fichier = Ouvrir()

        ' Missing elements along a simple path are created, and leading or trailing slashes are
        ' accepted. With two Livre elements, the value lands in Livre[1], as the next assertions
        ' check.
        _Fichier.DefinirValeurViaCheminSimple("Nouveau/Sous", "ici")
        _Fichier.DefinirValeurViaCheminSimple("/Livre/Titre/", "A2")
        Assert.Equal("ici", _Fichier.LireValeur("Nouveau/Sous"))
        Assert.Equal("A2", _Fichier.LireValeur("Livre[1]/Titre"))
        ' DefinirValeurViaXPath returns False and creates nothing when the XPath matches no node.
        Assert.True(_Fichier.DefinirValeurViaXPath("Livre[2]/@id", "20"))
        Assert.False(_Fichier.DefinirValeurViaXPath("Absent", "x"))
        Assert.Equal("20", _Fichier.LireValeur("Livre[2]/@id"))

        ' Without an index the fragment is added to every matching Livre, which gives two Prix
        ' elements.
        Assert.True(_Fichier.AjouterElementXml("Livre", "<Prix>5</Prix>"))
        Assert.Equal(2, _Fichier.Compter("Livre/Prix"))
        ' With True the existing Titre is replaced instead of duplicated: there is still one
        ' Titre, and it now holds B2 as the first child.
        Assert.True(_Fichier.AjouterElementXml("Livre[2]", "<Titre>B2</Titre>", True))
        Assert.Equal(1, _Fichier.Compter("Livre[2]/Titre"))
        Assert.Equal("B2", _Fichier.LireValeur("Livre[2]/*[1]"))
        Assert.False(_Fichier.AjouterElementXml("Absent", "<X/>"))

        ' After the swap Vide is the root's first child, and Livre[1] now refers to the former
        ' second book, whose id was set to 20 above.
        Assert.True(_Fichier.IntervertirBaliseXml("Livre[1]", "Vide"))
        Assert.Equal("Vide", _Fichier.LireValeur("name(*[1])"))
        Assert.Equal("20", _Fichier.LireValeur("Livre[1]/@id"))

        ' The union matches two Prix elements and two id attributes, and the return value counts
        ' every removed node: 4.
        Assert.Equal(4, _Fichier.SupprimerElement("Livre/Prix | Livre/@id"))
        Assert.Equal(0, _Fichier.Compter("Livre/Prix"))
    End Sub

    <Fact>
    Public Sub Contenu_MinusculesEnteteEspacesDeNomsEtEnregistrement()
        Dim _Fichier = Ouvrir()
        ' A document opened from a string has no path, so Enregistrer throws; EnregistrerSous
        ' below supplies one.
        Assert.Throws(Of Exception)(Sub() _Fichier.Enregistrer())

        ' Removing namespaces drops both xmlns:n and n:a. Lowercasing then renames every tag, and
        ' removing the declaration leaves the compact text compared next.
        _Fichier.SupprimerElementOuAttributAvecEspaceNom()
        _Fichier.ConvertirNomBaliseMinuscule()
        _Fichier.SupprimerEntete()
        Assert.Equal("<racine v=""2""><livre id=""1""><titre>A</titre></livre><livre id=""2""><titre>B</titre><auteur>X</auteur></livre><vide /></racine>", _Fichier.Contenu)
        ' Formatted output indents children by two spaces after an LF line break.
        Assert.Contains(vbLf & "  <livre id=""1"">", _Fichier.ContenuAvecFormattage)

        _Fichier.EnregistrerSous(_Chemin)
        Dim _Relu As New FichierXml
        _Relu.OuvrirFichier(_Chemin)
        ' A file opened with OuvrirFichier is saved back to the same path. Reopening after Fermer
        ' shows the change reached the disk.
        _Relu.DefinirValeurViaXPath("livre/titre", "Z")
        _Relu.Enregistrer()
        _Relu.Fermer()
        _Relu.OuvrirFichier(_Chemin)
        Assert.Equal("Z", _Relu.LireValeur("livre/titre"))

        ' Une racine dans un espace de noms reste ; ses enfants qualifiés et ses attributs qualifiés partent.
        Dim _Qualifie As New FichierXml
        _Qualifie.OuvrirChaineXml("<r:Racine xmlns:r=""urn:r"" r:a=""1""><r:A/><B/><C/></r:Racine>")
        _Qualifie.SupprimerElementOuAttributAvecEspaceNom()
        ' The root's prefix becomes a default namespace declaration, so the unqualified B and C
        ' are written with xmlns="" to stay outside it.
        Assert.Equal("<Racine xmlns=""urn:r""><B xmlns="""" /><C xmlns="""" /></Racine>", _Qualifie.Contenu)
    End Sub
End Class
