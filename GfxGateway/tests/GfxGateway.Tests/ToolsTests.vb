Imports GfxGateway

Public Class ToolsTests
    Implements IDisposable

    ''' <summary>
    ''' One temp folder per test instance, created in the constructor and deleted recursively in
    ''' Dispose.
    ''' </summary>
    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "gfx_tools_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Tools As New Tools

    Public Sub New()
        Directory.CreateDirectory(_Dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dossier, True)
    End Sub

    Private Function Chemin(ByVal ipNom As String) As String
        Return Path.Combine(_Dossier, ipNom)
    End Function

    Private Function CreerImage(ByVal ipNom As String, ByVal ipLargeur As Integer, ByVal ipHauteur As Integer, ByVal ipCouleur As Color) As String
        Using _Image As New Bitmap(ipLargeur, ipHauteur)
            Using _g = Graphics.FromImage(_Image)
                _g.Clear(ipCouleur)
            End Using
            _Image.Save(Chemin(ipNom), Imaging.ImageFormat.Png)
        End Using
        Return Chemin(ipNom)
    End Function

    ''' <summary>
    ''' Copying into a new Bitmap inside Using releases the lock that Image.FromFile holds, so
    ''' Dispose can delete the folder.
    ''' </summary>
    Private Shared Function Lire(ByVal ipChemin As String) As Bitmap
        Using _Image = Image.FromFile(ipChemin)
            Return New Bitmap(_Image)
        End Using
    End Function

    <Fact>
    Public Sub Images_AdditionnerRedimensionnerVignette()
        Dim _Fond = CreerImage("fond.png", 100, 80, Color.Blue)
        Dim _Tampon = CreerImage("tampon.png", 20, 10, Color.Red)

        ' The 20×10 stamp is placed at (30,40), so pixel (35,45) falls inside it and (5,5) stays
        ' blue.
        Assert.True(_Tools.AdditionnerImage(_Fond, _Tampon, 30, 40, Chemin("somme.png")))
        Dim _Somme = Lire(Chemin("somme.png"))
        Assert.Equal(Color.Red.ToArgb(), _Somme.GetPixel(35, 45).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), _Somme.GetPixel(5, 5).ToArgb())
        ' A missing stamp makes the call return False without writing an output file.
        Assert.False(_Tools.AdditionnerImage(_Fond, Chemin("absente.png"), 0, 0, Chemin("rien.png")))
        Assert.False(File.Exists(Chemin("rien.png")))

        ' Resizing by width turns 100×80 into 50×40 (80 × 50 / 100); the 999 height is not used.
        Assert.True(_Tools.RedimensionnerImage(_Fond, Chemin("l.bmp"), Tools.EnumMethodeRedim.CstRedimLargeur, 50, 999, Tools.EnumFormatImage.CstBmp))
        Assert.Equal(New Size(50, 40), Lire(Chemin("l.bmp")).Size)
        ' A target width of 500, larger than the source, does not enlarge it: the output stays
        ' 100×80.
        Assert.True(_Tools.RedimensionnerImage(_Fond, Chemin("g.bmp"), Tools.EnumMethodeRedim.CstRedimLargeur, 500, 999, Tools.EnumFormatImage.CstBmp))
        Assert.Equal(New Size(100, 80), Lire(Chemin("g.bmp")).Size)
        Assert.False(_Tools.RedimensionnerImage(Chemin("absente.png"), Chemin("x.png"), Tools.EnumMethodeRedim.CstRedimLargeur, 5, 5, Tools.EnumFormatImage.CstPng))
        Dim _Formats = {Tools.EnumFormatImage.CstJpg, Tools.EnumFormatImage.CstPng, Tools.EnumFormatImage.CstGif}
        Dim _Attendus = {Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png, Imaging.ImageFormat.Gif}
        For i = 0 To _Formats.Length - 1
            Dim _Dest = Chemin("lh" & i)
            ' Width-and-height mode gives exactly 30×60, ignoring the aspect ratio. The format is
            ' checked through the file's RawFormat GUID.
            Assert.True(_Tools.RedimensionnerImage(_Fond, _Dest, Tools.EnumMethodeRedim.CstRedimLargeurHauteur, 30, 60, _Formats(i)))
            Using _Image = Image.FromFile(_Dest)
                Assert.Equal(New Size(30, 60), _Image.Size)
                Assert.Equal(_Attendus(i).Guid, _Image.RawFormat.Guid)
            End Using
        Next

        Using _Vignette = _Tools.GenerateThumbnail(Lire(_Tampon), 8, 4)
            Assert.Equal(New Size(8, 4), _Vignette.Size)
        End Using
    End Sub

    <Fact>
    Public Sub CreerImageTexte_OrienteLeTexteEtLitLesCouleursOleOuArgb()
        Dim _Largeur, _Hauteur As Integer
        ' As an OLE colour &HFF is red (the low byte is red) and &HFFFFFF is white. The out
        ' arguments receive the image size, and horizontal text makes it wider than tall.
        _Tools.CreerImageTexte(Chemin("t0.png"), "Bonjour", &HFF, &HFFFFFF, "DejaVu Sans", 20, 0, Tools.EnumFormatImage.CstPng, _Largeur, _Hauteur)
        Assert.True(_Largeur > _Hauteur)
        Dim _Image = Lire(Chemin("t0.png"))
        Assert.Equal(New Size(_Largeur, _Hauteur), _Image.Size)
        Assert.Equal(Color.White.ToArgb(), _Image.GetPixel(0, 0).ToArgb())
        ' Some pixel is strongly red (R > 200, G < 60), which shows the text was drawn in the text
        ' colour.
        Assert.True(Enumerable.Range(0, _Largeur).Any(Function(x) Enumerable.Range(0, _Hauteur).Any(Function(y) _Image.GetPixel(x, y).R > 200 AndAlso _Image.GetPixel(x, y).G < 60)))

        For Each _Angle In {90, -90}
            Dim _L, _H As Integer
            ' Black.ToArgb() has its alpha byte set, so it is read as ARGB. &HFF00 is green under
            ' either reading and fills the background.
            _Tools.CreerImageTexte(Chemin("t" & _Angle & ".png"), "Bonjour", Color.Black.ToArgb(), &HFF00, "DejaVu Sans", 20, _Angle, Tools.EnumFormatImage.CstPng, _L, _H)
            ' Turning by ±90 swaps width and height compared with the horizontal image.
            Assert.Equal(_Largeur, _H)
            Assert.Equal(_Hauteur, _L)
            Dim _Tournee = Lire(Chemin("t" & _Angle & ".png"))
            Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), _Tournee.GetPixel(0, 0).ToArgb())
            Assert.True(Enumerable.Range(0, _L).Any(Function(x) Enumerable.Range(0, _H).Any(Function(y) _Tournee.GetPixel(x, y).G < 100)))
        Next
        ' An angle of 45 throws instead of producing an image.
        Assert.Throws(Of Exception)(Sub() _Tools.CreerImageTexte(Chemin("t45.png"), "x", 0, 0, "DejaVu Sans", 10, 45, Tools.EnumFormatImage.CstPng, _Largeur, _Hauteur))
    End Sub

    <Fact>
    Public Sub Textes_Base64EtLatin1()
        Dim _Source = Chemin("source.txt")
        File.WriteAllText(_Source, "Été")
        Dim _Sortie As String = Nothing
        Assert.True(_Tools.EncoderFichierEnBase64(_Source, _Sortie))
        ' The file's raw bytes are encoded, so the result equals Convert.ToBase64String of the
        ' same bytes.
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(_Source)), _Sortie)
        Assert.False(_Tools.EncoderFichierEnBase64(Chemin("absent.txt"), _Sortie))

        Dim _Code = _Tools.EncoderChaineEnBase64("déjà vu")
        ' The round trip keeps accented characters intact.
        Assert.Equal("déjà vu", _Tools.DecoderChaineBase64(_Code))
        _Tools.DecoderChaineBase64VersFichier(_Code, Chemin("decode.txt"))
        Assert.Equal("déjà vu", File.ReadAllText(Chemin("decode.txt")))

        Dim _Utf8 = Chemin("utf8.xml")
        File.WriteAllText(_Utf8, "<?xml version=""1.0"" encoding=""utf-8"" ?><a>é</a>", New Text.UTF8Encoding(False))
        ' The output is re-encoded as ISO-8859-1 (code page 28591) and its declaration is
        ' rewritten, so é becomes the single byte E9.
        _Tools.ConvertirUtf8VersLatin(_Utf8, Chemin("latin.xml"))
        Dim _Octets = File.ReadAllBytes(Chemin("latin.xml"))
        Assert.Equal("<?xml version=""1.0"" encoding=""iso-8859-1"" ?><a>é</a>", Text.Encoding.GetEncoding(28591).GetString(_Octets))
        Assert.Contains(CByte(&HE9), _Octets)
    End Sub

    <Fact>
    Public Sub ReorganiserXmlV116_RebatitLesTextesEtRangeLesSections()
        Dim _Reference = Chemin("reference.xml")
        File.WriteAllText(_Reference,
            "<Doc><Titre/><Clause Cas=""Mandataire"" Valeur=""Oui""/><Autre Cas=""Quand il pleut"" Valeur=""Non""/>" &
            "<ClauseParticuliere Cas=""Locataire"" Valeur=""Oui""/><PutClauseOption><ClauseParticuliere Cas=""Autre""/></PutClauseOption>" &
            "<Section><Nom/></Section><Piece><Surface/></Piece><Garage><Porte/></Garage><Inconnu><X/></Inconnu></Doc>")
        Dim _Source = Chemin("source.xml")
        File.WriteAllText(_Source,
            "<?xml version=""1.0"" encoding=""utf-8""?><Doc><Titre>Mon titre</Titre><PutClauseOption/><Section><Nom>S</Nom></Section>" &
            "<listeMc><Piece><Surface>10</Surface></Piece><Piece><Surface>20</Surface></Piece></listeMc>" &
            "<Garage_Absents><Garage><Porte>1</Porte></Garage></Garage_Absents></Doc>")

        ' listeMc is registered as an exception collection; in the result it keeps its two Piece
        ' children in place.
        _Tools.DefinirListeExceptionCollectionXmlV116({"listeMc"})
        ' True adds "ajout de texte" comments; the second call, without it, writes a file with no
        ' comments.
        _Tools.ReorganiserXmlV116(_Reference, Chemin("schema.xsd"), _Source, Chemin("dest.xml"), True)
        _Tools.ReorganiserXmlV116(_Reference, Chemin("schema.xsd"), _Source, Chemin("sanscommentaire.xml"))

        Dim _Resultat = XDocument.Load(Chemin("dest.xml"))
        Assert.Equal("1.0", _Resultat.Declaration.Version)
        ' Reference elements that carry Cas and Valeur become elements whose text comes from
        ' Valeur, with Non written as Undefined. Each is preceded by a comment naming its Cas.
        ' Source content and wrappers such as Garage_Absents are kept.
        Assert.Equal(
            "<Doc><Titre>Mon titre</Titre><!--ajout de texte Mandataire--><Clause>Oui</Clause>" &
            "<!--ajout de texte Quand il pleut_Quand il pleut_Complément--><Autre>Undefined</Autre>" &
            "<!--ajout de texte Locataire--><ClauseParticuliere>Oui</ClauseParticuliere><ClauseParticuliereOption>Oui</ClauseParticuliereOption>" &
            "<PutClauseOption><!--ajout de texte Autre--><ClauseParticuliere></ClauseParticuliere></PutClauseOption>" &
            "<Section><Nom>S</Nom></Section><listeMc><Piece><Surface>10</Surface></Piece><Piece><Surface>20</Surface></Piece></listeMc>" &
            "<Garage_Absents><Garage><Porte>1</Porte></Garage></Garage_Absents></Doc>",
            _Resultat.Root.ToString(SaveOptions.DisableFormatting))
        Assert.Empty(XDocument.Load(Chemin("sanscommentaire.xml")).DescendantNodes().OfType(Of XComment)())
    End Sub

    <Fact>
    Public Sub Attente_AfficheLeMessagePuisSeFerme()
        ' Comme un hôte COM, le test ne traite aucun message : la fenêtre est à l'écran au retour, puis en disparaît.
        _Tools.AfficherAttente("Patientez")
        ' Exactly one form must be open, and it is the waiting window.
        Dim _Fenetre = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Single()
        Assert.True(_Fenetre.Visible)
        Assert.Equal("Patientez", _Fenetre.Controls(0).Text)
        Dim _Cadre = _Fenetre.Bounds, _Fond = _Fenetre.BackColor.ToArgb()
        ' A pixel 8 px above the bottom centre, captured from the screen, has the form's
        ' background colour, so the window is really painted.
        Assert.Equal(_Fond, Ecran(_Cadre).GetPixel(_Cadre.Width \ 2, _Cadre.Height - 8).ToArgb())

        _Tools.MasquerAttente()
        Assert.Empty(Windows.Forms.Application.OpenForms)
        ' After MasquerAttente no form is open, and the same screen spot no longer shows that
        ' colour.
        Assert.NotEqual(_Fond, Ecran(_Cadre).GetPixel(_Cadre.Width \ 2, _Cadre.Height - 8).ToArgb())
    End Sub

    Private Shared Function Ecran(ByVal ipCadre As Rectangle) As Bitmap
        ' CopyFromScreen captures what is displayed, not what the form would draw.
        Dim _Image As New Bitmap(ipCadre.Width, ipCadre.Height)
        Using _Graphique = Graphics.FromImage(_Image)
            _Graphique.CopyFromScreen(ipCadre.Location, Point.Empty, ipCadre.Size)
        End Using
        Return _Image
    End Function

    <Fact>
    Public Sub AjouterPoint_VaALaPremiereSerieDeCeLibelleExact()
        Dim _Parametres As New ParametresGenerationGraphique
        ' Two series share the label "B", so the test can show which of them receives the point.
        _Parametres.Series = {New SerieDonneesMise("A"), New SerieDonneesMise("B"), New SerieDonneesMise("B")}

        _Parametres.AjouterPoint("B", 2.5D, "deux et demi")
        ' Labels match exactly and case-sensitively, so "b" matches no series and the point is
        ' dropped without error.
        _Parametres.AjouterPoint("b", 1D, "aucune")

        Assert.Empty(_Parametres.Series(0).Points)
        Assert.Equal(2.5D, _Parametres.Series(1).Points.Single().Valeur)
        Assert.Equal("deux et demi", _Parametres.Series(1).Points.Single().LibelleLabel)
        ' Only the first "B" series received the point.
        Assert.Empty(_Parametres.Series(2).Points)
    End Sub
End Class
