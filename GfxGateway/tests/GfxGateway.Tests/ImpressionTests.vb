Imports System.Runtime.InteropServices
Imports GfxGateway

Public Class ImpressionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, which is passed to Impression as its
    ''' application folder.
    ''' </summary>
    Private ReadOnly _Appli As String = Path.Combine(Path.GetTempPath(), "gfx_imp_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Passed to Document_Debut. Impression adds its error messages here, and the tests expect it
    ''' to stay empty or to hold exactly one message.
    ''' </summary>
    Private ReadOnly _Erreurs As New Specialized.StringCollection
    ''' <summary>
    ''' The text file the spooler writes as its rendering; the helpers read it and then delete it so
    ''' the next send starts clean.
    ''' </summary>
    Private ReadOnly _Rendu As String

    ''' <summary>Même disposition que les blocs écrits par Impression.</summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure Bloc
        ''' <summary>
        ''' How the tests read record kinds: 1 is a chapter title, 2 a table header (Column 0
        ''' carries the table width as text), 3 a value or table cell.
        ''' </summary>
        Public Kind As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=255)> Public Text() As Char
        Public PosX As Integer
        Public PosY As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=50)> Public FontName() As Char
        Public Alignment As Short
        Public Style As Short
        Public Border As Short
        Public FontSize As Single
        Public Column As Short
        Public Padding As Short
        Public Color As Integer
        Public ImageWidth As Single
        ''' <summary>
        ''' With Pack 1 and one byte per Char, a record takes 2+255+4+4+50+2+2+2+4+2+2+4+4+4 = 341
        ''' bytes, the stride the pagination test uses to splice records.
        ''' </summary>
        Public ImageHeight As Single
    End Structure

    Public Sub New()
        Directory.CreateDirectory(_Appli)
        ' Copies the two template files and the spooler executable from the test output folder.
        ' The first test checks that only these, plus its image, remain after a send.
        For Each _Nom In {"F2GfxGateway01.tmp", "temp_pag2.tmp", "spoolergfx.exe"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _Nom), Path.Combine(_Appli, _Nom))
        Next
        _Rendu = Path.Combine(_Appli, "temp_pag2.lot11.txt")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete also removes anything the spooler left in the folder.
        Directory.Delete(_Appli, True)
    End Sub

    ''' <summary>
    ''' Document_Debut must succeed before anything is inserted. An empty pagination path gives the
    ''' same three-page-break template as a missing file, as the pagination test shows.
    ''' </summary>
    Private Function Debuter(Optional ByVal ipPagination As String = "") As Impression
        Dim _Imp As New Impression(_Appli)
        Assert.True(_Imp.Document_Debut(_Erreurs, ipPagination))
        Return _Imp
    End Function

    ''' <summary>Envoie le document et rend le rendu du spooler, sans les trois sauts de page du modèle de pagination.</summary>
    Private Function Envoyer(ByVal ipImp As Impression, Optional ByVal ipDestination As Impression.CST_Imp_type = Impression.CST_Imp_type.CST_IMP_Word) As String()
        ' Polls up to 100 times every 100 ms (about 10 s) until the rendering exists and its .tmp
        ' twin is gone, which means the spooler has finished writing.
        Assert.True(ipImp.Document_Envoi(ipDestination, True))
        For i = 1 To 100
            If File.Exists(_Rendu) AndAlso Not File.Exists(Path.Combine(_Appli, "temp_pag2.lot11.tmp")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim _Lignes = File.ReadAllLines(_Rendu)
        File.Delete(_Rendu)
        ' The template puts three page breaks at the top of every rendering; they are checked,
        ' then dropped from the result.
        Assert.Equal({"[saut de page]", "[saut de page]", "[saut de page]"}, _Lignes.Take(3).ToArray())
        Return _Lignes.Skip(3).ToArray()
    End Function

    ''' <summary>Les blocs écrits jusqu'ici dans le fichier de travail.</summary>
    Private Function Blocs() As List(Of Bloc)
        Dim _Copie = Path.Combine(_Appli, "copie.bin")
        ' Reads from a copy so the work file itself stays untouched while the document is still
        ' open; exactly one F1*1.tmp must exist.
        File.Copy(Directory.GetFiles(_Appli, "F1*1.tmp").Single(), _Copie, True)
        Dim _Fichier As New BeldaTia.FichierStructure(Of Bloc)(_Copie, FileMode.Open, FileAccess.Read)
        Dim _Liste As New List(Of Bloc)
        Dim _Bloc As New Bloc
        ' Bloc is a structure, so each Add stores its own copy even though _Bloc is refilled on
        ' every pass.
        While _Fichier.LireBloc(_Bloc)
            _Liste.Add(_Bloc)
        End While
        _Fichier.Fermer()
        File.Delete(_Copie)
        Return _Liste
    End Function

    Private Shared Function Texte(ByVal ipChars As Char()) As String
        ' Fixed-size char arrays are padded with spaces or nulls; trimming both gives back the
        ' text that was written.
        Return New String(ipChars).TrimEnd(" "c, ControlChars.NullChar)
    End Function

    <Fact>
    Public Sub Document_Envoi_RendLeContenuAuSpoolerEtNettoie()
        Dim _Image = Path.Combine(_Appli, "logo.png")
        Using _Bmp As New Bitmap(4, 4)
            _Bmp.Save(_Image)
        End Using
        Dim _Imp = Debuter()
        _Imp.DefinirMargesValeur(Impression.enumNumColonne.colonne1, 0, 2000, 2500)
        _Imp.InsererValeur("Nom", "Dupont")
        _Imp.InsererValeur("Age", "42", String.Empty, Impression.enumNumColonne.colonne2)
        _Imp.DefinirMargesValeurCentre(500, 7000)
        _Imp.InsererValeurCentre("Surface", "120", String.Empty)
        _Imp.InsererValeurCentre("Volume", "300", String.Empty)
        Assert.True(_Imp.Image(_Image, 10, 20))
        ' Each centred value produces two Kind-3 blocks placed at the two margins given above (500
        ' and 7000), so two values give four PosX entries.
        Assert.Equal({500, 7000, 500, 7000}, Blocs().Where(Function(b) b.Kind = 3).Select(Function(b) b.PosX).ToArray())
        _Imp.OuvrirChapitre("Intro", "intro")
        _Imp.Ligne_Texte("Texte du chapitre")
        _Imp.FermerChapitre("Intro")
        _Imp.Tableau_Creation(Impression.CST_Imp_pagination.cst_imp_pagination_Tableau, 2)
        _Imp.Tableau_titre(1, 1, "Col A")
        _Imp.Tableau_titre(1, 2, "Col B")
        _Imp.Tableau_Donnee(1, 1, "a1")
        _Imp.Tableau_Donnee(1, 2, "b1")
        _Imp.Image(_Image, 10, 20)
        _Imp.Saut_ligne(100)
        _Imp.Saut_page()
        _Imp.InsererFichierDocx("/annexes/annexe.docx")
        ' This chapter is never closed before the send, yet it still appears as the last line of
        ' the rendering.
        _Imp.OuvrirChapitre("Ouvert")

        ' Le spooler a rendu le document quand l'envoi revient.
        Assert.True(_Imp.Document_Envoi(Impression.CST_Imp_type.CST_IMP_Word, True, ipAttendreFinExecutionSpooler:=True))
        Dim _Lignes = File.ReadAllLines(_Rendu).Skip(3).ToArray()
        File.Delete(_Rendu)

        ' Expected rendering: both column values on one line, the centred values as a two-column
        ' table with a header, images as their path, chapter titles prefixed with " - ", and one
        ' blank line where Saut_ligne was called.
        Assert.Equal({"Nom : Dupont Age : 42", "[tableau]", "# colonnes 1 | colonnes 2", "| Surface | 120", "| Volume | 300", "",
                      "[image] " & _Image, " - Intro", "Texte du chapitre", "[tableau]", "# Col A | Col B", "| a1 | b1",
                      "[image] " & _Image, "", "[saut de page]", "[docx] /annexes/annexe.docx", " - Ouvert"}, _Lignes)
        ' After the send only the copied files and the test image remain; the work files are gone.
        ' Ordinal sorting makes the comparison independent of the directory listing order.
        Assert.Equal({"F2GfxGateway01.tmp", "logo.png", "spoolergfx.exe", "temp_pag2.tmp"},
                     Directory.GetFiles(_Appli).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub Document_Envoi_ImpressionEtGenerationSeule()
        Dim _Imp = Debuter()
        _Imp.Ligne_Texte("Pour l'imprimante")
        ' Sending to the printer still produces the same rendering file that Envoyer reads.
        Assert.Equal({"Pour l'imprimante"}, Envoyer(_Imp, Impression.CST_Imp_type.CST_IMP_imprime))

        _Imp = Debuter()
        _Imp.Ligne_Texte("Génération seule")
        Assert.True(_Imp.Document_Envoi(Impression.CST_Imp_type.CST_IMP_GenerationUniquement, False))
        ' La génération attend la fin du spooler.
        Assert.Equal({"Génération seule"}, File.ReadAllLines(_Rendu).Skip(3).ToArray())
    End Sub

    <Fact>
    Public Sub Chapitres_NumerotationEtFermeture()
        Dim _Imp = Debuter()
        _Imp.OuvrirChapitre("A")
        _Imp.OuvrirChapitre("B", "pgnb")
        _Imp.FermerChapitre("B")
        _Imp.OuvrirChapitre("C", ipAfficherNumerotation:=False)
        _Imp.OuvrirChapitre("D")
        _Imp.FermerChapitre("D")
        _Imp.FermerChapitre("C")
        _Imp.FermerChapitre("A")

        Dim _Titres = Blocs().Where(Function(b) b.Kind = 1).ToList()
        ' Nested chapters get numbered prefixes: "1 / " for B under A, "2 / 1 / " for D two levels
        ' down. C, opened with numbering off, shows its bare title and no " - ".
        Assert.Equal({" - A", "1 /  - B", "C", "2 / 1 /  - D"}, _Titres.Select(Function(b) Texte(b.Text)).ToArray())
        ' A tag passed to OuvrirChapitre is placed before TITLE in the font-name field; without
        ' one the field is just TITLE.
        Assert.Equal({"TITLE", "pgnb TITLE", "TITLE", "TITLE"}, _Titres.Select(Function(b) Texte(b.FontName)).ToArray())
        ' Font size goes down with depth: 16 at level one, 12 at level two (B and C), 11 at level
        ' three (D).
        Assert.Equal({16.0F, 12.0F, 12.0F, 11.0F}, _Titres.Select(Function(b) b.FontSize).ToArray())
        Assert.Empty(_Erreurs)

        ' Closing a chapter that is not open adds one error message instead of throwing.
        _Imp.FermerChapitre("en trop")
        Assert.Single(_Erreurs)

        _Imp.UtiliserStylePourChapitre = True
        _Imp.OuvrirChapitre("E", "e")
        ' With UtiliserStylePourChapitre set, the font name holds the tag followed by a number;
        ' the expected value is pinned as it stands.
        Assert.Equal("pgne 17534155371", Texte(Blocs().Last().FontName))
    End Sub

    <Fact>
    Public Sub LignesTableauxEtSauts_DecoupentAgrandissentEtFusionnent()
        Dim _Imp = Debuter()
        ' The line is longer than the 255-char Text field, so it is split. The first piece is 254
        ' a's plus ';'. The next piece repeats ';' before 254 b's. The last piece holds the
        ' remaining 46 b's (300 − 254).
        _Imp.Ligne_Texte(New String("a"c, 254) & ";" & New String("b"c, 300))
        ' The table width 7000 is stored as text in the Kind-2 block of column 0, which the
        ' assertion below reads.
        _Imp.Tableau_Creation(Impression.CST_Imp_pagination.cst_imp_pagination_Tableau, 2, -1, 7000)
        _Imp.Tableau_titre(1, 1, "T1")
        _Imp.Tableau_titre(1, 2, "T2", 3000)
        _Imp.Tableau_Donnee(1, 1, "neutre", Impression.CST_Imp_pagination.CST_IMP_Pagination_neutre)
        ' Writing to row 3 grows the table, so row 2 is rendered with two empty cells.
        _Imp.Tableau_Donnee(3, 2, "fin")
        _Imp.Saut_page()
        ' The second break comes straight after the first, and only one "[saut de page]" shows at
        ' the end of the rendering.
        _Imp.Saut_page()
        Assert.Equal("7000", Texte(Blocs().Single(Function(b) b.Kind = 2 AndAlso b.Column = 0).Text))

        Dim _Lignes = Envoyer(_Imp)

        Assert.Equal({New String("a"c, 254) & ";", ";" & New String("b"c, 254), New String("b"c, 46),
                      "[tableau]", "# T1 | T2", "| neutre | ", "|  | ", "|  | fin", "[saut de page]"}, _Lignes)
    End Sub

    <Fact>
    Public Sub AjouterTableau_FormatsLargeursStylesEtLignesAlternees()
        Dim _Imp = Debuter()
        Dim _Tableau As New Impression.TableauSimple(
            New Impression.TableauSimple.ColonneTableau("Pièce", 4000),
            New Impression.TableauSimple.ColonneTableau("Surface", 2000, "0.00", Impression.EnumStyle.Gras, Impression.EnumAlignement.Droite))
        _Tableau.LignesAlterness = Impression.TableauSimple.EnumTableauSimpleLignesAlternees.Alterne1
        _Tableau.AjouterLigne("Salon", 25.5)
        _Tableau.AjouterLigne("Cuisine", 0)
        _Tableau.ListeColonne(0).ListeLigne(1).Style.CouleurTexte = Color.FromArgb(1, 2, 3)
        _Imp.AjouterTableau(_Tableau)
        _Imp.Tableau_Fin()

        Dim _Blocs = Blocs()
        Dim _Titres = _Blocs.Where(Function(b) b.Kind = 2 AndAlso b.Column > 0).ToList()
        ' Column header blocks carry the column width in PosX: 4000 and 2000.
        Assert.Equal({4000, 2000}, _Titres.Select(Function(b) b.PosX).ToArray())
        ' The header border differs by column: none for the first, a full frame for the second.
        Assert.Equal({CShort(Impression.CST_imp_cadre.CST_IMP_cadre_aucun), CShort(Impression.CST_imp_cadre.CST_IMP_cadre_Cadre_Entier)}, _Titres.Select(Function(b) b.Border).ToArray())
        Dim _Cases = _Blocs.Where(Function(b) b.Kind = 3).ToList()
        ' Numbers are formatted with the column format "0.00" in the current culture, so the
        ' expected strings use the same ToString.
        Assert.Equal({"Salon", (25.5).ToString("0.00"), "Cuisine", (0.0).ToString("0.00")}, _Cases.Select(Function(b) Texte(b.Text)).ToArray())
        ' With Alterne1 the second row gets the cf#f5f5f5 background and the first row keeps
        ' TITLE. The text colour set on that row's first cell adds ctrgb(1,2,3).
        Assert.Equal({"TITLE", "TITLE", "cf#f5f5f5 ctrgb(1,2,3)", "cf#f5f5f5"}, _Cases.Select(Function(b) Texte(b.FontName)).ToArray())
        ' Style 1 marks every cell of the bold column; the first column stays 0.
        Assert.Equal({0S, 1S, 0S, 1S}, _Cases.Select(Function(b) b.Style).ToArray())
        ' In the framed column, the first row's cell is open at the bottom and the last row's cell
        ' is open at the top.
        Assert.Equal({CShort(Impression.CST_imp_cadre.CST_IMP_Cadre_Sans_Bas), CShort(Impression.CST_imp_cadre.CST_IMP_Cadre_Sans_Haut)}, _Cases.Where(Function(b) b.Column = 1).Select(Function(b) b.Border).ToArray())
    End Sub

    <Fact>
    Public Sub Pagination_FichierDonneOuModeleParDefaut()
        Dim _Pagination = Path.Combine(_Appli, "pagination.tmp")
        Dim _Modele = File.ReadAllBytes(Path.Combine(_Appli, "F2GfxGateway01.tmp"))
        ' Splices two copies of the first 341-byte record in after the third, so the template
        ' keeps its records and gains two at indexes 3 and 4.
        Dim _Contenu = _Modele.Take(3 * 341).Concat(_Modele.Take(341)).Concat(_Modele.Take(341)).Concat(_Modele.Skip(3 * 341)).ToArray()
        ' Le second bloc, sur la même ligne, porte une balise de pagination, retirée de son texte.
        For Each _Bloc In {Tuple.Create(3, "ENTETE"), Tuple.Create(4, "[pgn12Balise")}
            Dim _Texte = Text.Encoding.ASCII.GetBytes(_Bloc.Item2)
            ' Writing 1 to the record's first byte sets the low byte of Kind; the text starts at
            ' offset 2, right after the two-byte Kind.
            _Contenu(_Bloc.Item1 * 341) = 1
            Array.Copy(_Texte, 0, _Contenu, _Bloc.Item1 * 341 + 2, _Texte.Length)
        Next
        File.WriteAllBytes(_Pagination, _Contenu)

        Dim _Imp = Debuter(_Pagination)
        _Imp.Ligne_Texte("Corps")
        Assert.True(_Imp.Document_Envoi(Impression.CST_Imp_type.CST_IMP_GenerationUniquement, True))
        ' Both new records render on one line, with "[pgn12" removed so only "Balise" is left.
        ' They come before the template's three page breaks, and the body follows.
        Assert.Equal({"ENTETE Balise", "[saut de page]", "[saut de page]", "[saut de page]", "Corps"}, File.ReadAllLines(_Rendu))

        ' A missing pagination file gives the same three-page-break start that Envoyer checks for.
        _Imp = Debuter(Path.Combine(_Appli, "absente.tmp"))
        _Imp.Ligne_Texte("Défaut")
        Assert.Equal({"Défaut"}, Envoyer(_Imp))
    End Sub

    <Fact>
    Public Sub ImageAbsenteEtSpoolerUtilitaire_ErreurPlaceholderEtRetoursZero()
        Dim _Imp = Debuter()
        ' A missing image returns False and logs one message quoting the path.
        Assert.False(_Imp.Image(Path.Combine(_Appli, "absente.png"), 0, 0))
        Assert.Equal("Le fichier image n'existe pas : """ & Path.Combine(_Appli, "absente.png") & """", _Erreurs.Cast(Of String).Single())
        _Erreurs.Clear()
        ' The missing image is still rendered, as a placeholder line.
        Assert.Equal({"???? image ????"}, Envoyer(_Imp))

        Dim _Lot = Path.Combine(_Appli, "lot.tmp")
        ' New Byte(340) gives 341 bytes: one record of zeros.
        File.WriteAllBytes(_Lot, New Byte(340) {})
        ' Each case changes one argument (the fifth set to 0, an unknown mode name, the second set
        ' to 2), and every call returns 0.
        For Each _Cas In {Tuple.Create(1, 1, "gray_Visu"), Tuple.Create(1, 0, "gray_Visu"), Tuple.Create(1, 1, "inconnu"), Tuple.Create(2, 1, "gray_Visu")}
            Assert.Equal(0, _Imp.appelUtilitaireSpooler(_Appli, _Cas.Item1, _Lot, String.Empty, _Cas.Item2, _Cas.Item3, 3, "titre", 0))
        Next
        ' A missing batch file also returns 0 rather than throwing.
        Assert.Equal(0, _Imp.appelUtilitaireSpooler(_Appli, 1, Path.Combine(_Appli, "absent.tmp"), String.Empty, 1, "gray_Pdf", 3, "titre", 0))
    End Sub
End Class
