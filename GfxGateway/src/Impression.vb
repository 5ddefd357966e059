' Builds a print document as a stream of BlockRecord entries appended to a temporary work file,
' then hands it to an external spooler executable. Document_Debut resets chapter state and copies
' a pagination template. Text, breaks, images and inserted files are written at once, while table
' headers and cells are buffered in two arrays until Tableau_Fin flushes them, and nearly every
' writer triggers that flush first. The shared mBloc scratch record and the mIdLigne line counter
' tie the writers together, and a lazily opened two-column table collects centred label/value
' pairs. Document_Envoi ends the document, confirms recorded errors, merges the cleaned pagination
' copy with the work records into a lot file and starts the spooler, while TableauSimple describes
' a table column by column for AjouterTableau to replay through the same table calls.
Imports System.Runtime.InteropServices
Imports BeldaTia

Public Class Impression

	''' <summary>
	''' Error messages gathered while building, without duplicates; Document_Debut either adopts the
	''' caller's collection, so the caller sees the same entries, or creates a new one, and
	''' Document_Envoi lists them before sending.
	''' </summary>
	Private mListeErreur As Specialized.StringCollection
	''' <summary>
	''' When True, OuvrirChapitre marks titles with a level tag instead of inline numbering and
	''' fixed title formatting.
	''' </summary>
	Private mUtiliserStylePourChapitre As Boolean = False
	''' <summary>
	''' Set while the two-column table of InsererValeurCentre is buffered; mLigneValeurCentre is the
	''' row its next pair goes to, starting at 1.
	''' </summary>
	Private mValeurCentreOuvert As Boolean
	Private mLigneValeurCentre As Integer
	Public Const CstVisuTx As Boolean = True 'pour les impressions de texte uniquement
	Public Const ModeDemo As Boolean = False

	''' <summary>
	''' Buffered data cells of the open table. Index 0 is filler; the cell at row r, column c sits
	''' at (r - 1) * mNombreColonne + c, so with 3 columns row 2, column 3 is index 6.
	''' </summary>
	Private mTableauDonnees() As BlockRecord			' tableau a la chaine
	''' <summary>
	''' Buffered header cells, indexed like the data cells; index 0 holds the table start record
	''' built by Tableau_Creation and is written first by Tableau_Fin.
	''' </summary>
	Private mTableauTitres() As BlockRecord			' tableau dans les titres
	''' <summary>
	''' Column count of the buffered table; 0 makes Tableau_Fin return without writing.
	''' </summary>
	Private mNombreColonne As Integer		  ' nombre de colonne
	''' <summary>
	''' Set by a successful Document_Debut and cleared by Document_Fin, so the closing steps and the
	''' chapter check run once per document.
	''' </summary>
	Private mImpressionEnCours As Boolean		 ' detecte d'une impression est en cours

	''' <summary>
	''' Work file receiving every record in call order; created by the constructor, read back from
	''' position 0 and closed in Document_Envoi.
	''' </summary>
	Private mFichierTravail As BeldaTia.FichierStructure(Of BlockRecord)

	''' <summary>
	''' Indexed directly by enumNumColonne (1 to 4), so entry 0 is not used by DefinirMargesValeur
	''' or InsererValeur.
	''' </summary>
	Dim mMarges(4) As MarginSet

	''' <summary>
	''' X positions given to the label and value cells of the centred value table.
	''' </summary>
	Dim mMargeIntituleCentre, mMargeValeurCentre As Integer

	''' <summary>
	''' Chapter counter per depth: entry k counts chapters opened when the depth was k.
	''' OuvrirChapitre resizes it to the current depth, so deeper counters are dropped and restart
	''' at 1 under a new parent.
	''' </summary>
	Dim mNumerosChapitre() As Integer
	Dim mNiveauChapitre As Integer
	Dim mDernierTitre As String

	''' <summary>
	''' One tag per open chapter, pushed by OuvrirChapitre and popped by FermerChapitre; Nothing
	''' until the first chapter of a document.
	''' </summary>
	Private mBalisesChapitre As Specialized.StringCollection
	Private mUtiliseSpoolerDocx As Boolean = True

	''' <summary>
	''' Running record count, starting at 1 so Saut_page can tell whether anything was written yet.
	''' </summary>
	Private mNombreBloc As Integer
	''' <summary>
	''' Line order number stored in PosY of text, break and table records; writers that pass
	''' ligne_davant step it back so their record shares the previous line number.
	''' </summary>
	Private mIdLigne As Integer
	''' <summary>
	''' Scratch record shared by the writers. Saut_ligne, Saut_page, Image and InsererFichierDocx
	''' set only some fields, so the others keep whatever the previous writer left in it.
	''' </summary>
	Private mBloc As BlockRecord
	''' <summary>
	''' Private copy of the pagination template, named in Document_Debut and deleted by
	''' Document_Envoi.
	''' </summary>
	Private mFichierPagination As String
	Private mCheminTravail As String
	Private mCheminAppli As String
	''' <summary>
	''' Default font sizes; 0 makes NouveauBloc fall back (title size to data size, then any
	''' remaining zero to 8).
	''' </summary>
	Private mTailleTexteDefault As Integer
	Private mTailleTexteDefaultTableauDonnee As Integer
	Private mTailleTexteDefaultTableauTitre As Integer

	''' <summary>
	''' Picks the first number whose work file name is free, counting from 1, then creates that file
	''' at once so the later name searches in Document_Debut and Document_Envoi, which use the same
	''' prefix and pattern, skip it. Example: with numbers 1 and 2 taken, the work file gets 3.
	''' </summary>
	Public Sub New(ByVal ipCheminAppli As String)
		Dim i As Integer
		TailleTexteDefault = 0
		TailleTexteDefaultTableauDonnee = 0
		TailleTexteDefaultTableauTitre = 0
		Tools.AddPrivateBinPath()
		mCheminAppli = Utilitaire.AvecSlash(ipCheminAppli)
		i = 1
		Do
			mCheminTravail = PrefixeFichierTravail() & LocalizedStrings.dj(1753414918) & Trim(Str(i)) & ".tmp"
			i = i + 1
		Loop While System.IO.File.Exists(mCheminTravail)
		mFichierTravail = New FichierStructure(Of BlockRecord)(mCheminTravail, IO.FileMode.Create, IO.FileAccess.ReadWrite)
		' Starts at 1, matching the Saut_page test that only looks back once a record has been
		' written.
		mNombreBloc = 1
	End Sub

	''' <summary>
	''' Values are stored as they are in the Alignment field of a page break record by Saut_page.
	''' </summary>
	Public Enum CST_IMP_Orientation
		CST_IMP_Orientation_Neutre = 0
		CST_IMP_Orientation_Portrait = -1
		CST_IMP_Orientation_Paysage = -2
	End Enum

	Public Enum CST_imp_cadre
		CST_IMP_cadre_Neutre = -1
		CST_IMP_cadre_aucun = 0
		CST_IMP_cadre_haut = 1
		CST_IMP_cadre_Droite = 2
		CST_IMP_cadre_bas = 4
		CST_IMP_cadre_gauche = 8
		CST_IMP_cadre_DoubleVerticale = 16
		CST_IMP_cadre_DoubleHorizontale = 32
		CST_IMP_Cadre_Double = CST_IMP_cadre_DoubleVerticale + CST_IMP_cadre_DoubleHorizontale
		CST_IMP_cadre_Cadre_Entier = CST_IMP_cadre_gauche + CST_IMP_cadre_bas + CST_IMP_cadre_haut + CST_IMP_cadre_Droite
		CST_IMP_Cadre_Sans_Bas = CST_IMP_cadre_gauche + CST_IMP_cadre_haut + CST_IMP_cadre_Droite
		CST_IMP_Sans_Haut_Sans_Bas = CST_IMP_cadre_gauche + CST_IMP_cadre_Droite	' cadre uniquement droite/gauche
		CST_IMP_Cadre_Sans_Haut = CST_IMP_cadre_gauche + CST_IMP_cadre_bas + CST_IMP_cadre_Droite
		CstCadreH = CST_IMP_cadre_haut
		CstCadreB = CST_IMP_cadre_bas
		CstCadreGH = CST_IMP_cadre_gauche + CST_IMP_cadre_haut
		CstCadreDH = CST_IMP_cadre_Droite + CST_IMP_cadre_haut
		CstCadreGD = CST_IMP_cadre_gauche + CST_IMP_cadre_Droite
		CstCadreGDB = CST_IMP_cadre_gauche + CST_IMP_cadre_Droite + CST_IMP_cadre_bas
		CstCadreGDHB = CST_IMP_cadre_gauche + CST_IMP_cadre_Droite + CST_IMP_cadre_haut + CST_IMP_cadre_bas
		CstCadreGDH = CST_IMP_cadre_gauche + CST_IMP_cadre_Droite + CST_IMP_cadre_haut
		CstCadreAucun = CST_IMP_cadre_aucun
	End Enum

	Public Enum CST_Imp_alignement
		cst_imp_align_neutre = 0
		cst_imp_align_gauche = 1
		cst_imp_align_centre = 2
		cst_imp_align_droite = 3
		cst_imp_align_gauche_decale = 4
		cst_imp_align_Centre_decale = 5
		cst_imp_align_droite_decale = 6
	End Enum

	''' <summary>
	''' Bit values; toute is the sum of all six (1 + 2 + 4 + 8 + 16 + 32 = 63). Neutre has a special
	''' meaning in Tableau_Donnee, where it keeps the cell already buffered instead of starting a
	''' fresh one.
	''' </summary>
	Public Enum CST_Imp_pagination
		CST_IMP_Pagination_neutre = -1
		CST_IMP_Pagination_toute = 63
		cst_imp_pagination_texte = 1
		cst_imp_pagination_Texte2 = 2
		cst_imp_pagination_Titre = 4
		cst_imp_pagination_Titre2 = 8
		cst_imp_pagination_Tableau = 16
		cst_imp_pagination_Donnee_numerique = 32
	End Enum

	''' <summary>
	''' Flags combined by addition; OuvrirChapitre uses Gras + Souligne = 5 for top-level titles.
	''' Neutre leaves the record's style unchanged.
	''' </summary>
	Public Enum CST_imp_Style
		cst_imp_style_neutre = -1
		cst_imp_style_normal = 0
		CST_IMP_style_Gras = 1
		CST_IMP_style_Italique = 2
		CST_IMP_style_Souligne = 4
	End Enum

	''' <summary>
	''' Sequential layout with packing 1 and fixed-length character arrays (255 for text, 50 for
	''' font name) fix the marshalled size of each record. Field meanings depend on Kind: 1 text, 2
	''' table start or header cell, 3 data cell, 4 image, 5 line or page break, 10 inserted file, 0
	''' blank filler written by NettoyerFichier.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Pack:=1)>
	Private Structure BlockRecord
		Public Kind As Short
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=255)>
		Public Text() As Char				   ' texte contenant la cellule
		Public PosX As Integer				   'Position en X
		Public PosY As Integer				   'Position en Y
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=50)>
		Public FontName() As Char
		Public Alignment As Short
		Public Style As Short
		Public Border As Short
		Public FontSize As Single
		Public Column As Short
		Public Padding As Short
		Public Color As Integer
		Public ImageWidth As Single
		Public ImageHeight As Single
	End Structure

	''' <summary>
	''' X positions for the label, the colon and the value written by InsererValeur for one column.
	''' </summary>
	Private Structure MarginSet
		Public LabelMargin As Integer
		Public SeparatorMargin As Integer
		Public ValueMargin As Integer
	End Structure

	Public Enum CST_Orientation_page
		CSt_Orientation_page_imprimante = 0
		CSt_Orientation_page_Portrait = -1
		CSt_Orientation_page_Paysage = -2
	End Enum

	''' <summary>
	''' Document_Envoi folds imprime into TxImpression, keeps GenerationUniquement and sends every
	''' other value to Word.
	''' </summary>
	Public Enum CST_Imp_type
		CST_IMP_visu
		CST_IMP_imprime
		CST_IMP_exporte
		CST_IMP_exporteHTML
		CST_IMP_exportePdf
		CST_IMP_exporteCsvAuto
		CST_IMP_Word
		CST_IMP_WordTxtCtrl
		CST_IMP_TxImpression
		CST_IMP_GenerationUniquement
	End Enum

	Public Enum enumNumColonne
		colonne1 = 1
		colonne2 = 2
		colonne3 = 3
		colonne4 = 4

	End Enum

	''' <summary>
	''' Selects only the default font size in NouveauBloc; it is unrelated to the Kind codes stored
	''' in BlockRecord.
	''' </summary>
	Private Enum BlockKind
		Texte
		TableauDonnee
		TableauTitre
	End Enum

	Public Enum EnumModeInsertionImage
		ParDefaut = 0
		GarderDimensionPhysiqueImage = 1
	End Enum

	''' <summary>
	''' Same numbers as CST_Imp_alignement, so AjouterTableau can assign these values straight to
	''' the print enum.
	''' </summary>
	Public Enum EnumAlignement
		Neutre = 0
		Gauche = 1
		Centre = 2
		Droite = 3
		GaucheDecale = 4
		CentreDecale = 5
		DroiteDecale = 6
	End Enum

	''' <summary>
	''' Same numbers as CST_imp_Style, which lets column and cell styles be used directly as print
	''' styles.
	''' </summary>
	Public Enum EnumStyle
		Neutre = -1
		Normal = 0
		Gras = 1
		Italique = 2
		Souligne = 4
	End Enum

	Public Enum CSt_Zone_position
		CSt_Zone_position_libre = 0
		CSt_Zone_position_sup_gauche = 1
		CSt_Zone_position_sup_droit = 2
		CSt_Zone_position_inf_gauche = 3
		CSt_Zone_position_inf_droit = 4
	End Enum

	Public Property UtiliserStylePourChapitre As Boolean
		Get
			Return mUtiliserStylePourChapitre
		End Get
		Set(ipValue As Boolean)
			mUtiliserStylePourChapitre = ipValue
		End Set
	End Property

	''' <summary>
	''' The work, pagination and lot files all use this prefix followed by the same numbered name
	''' pattern, which is why each name search checks the disk.
	''' </summary>
	Private Function PrefixeFichierTravail() As String
		Return mCheminAppli & "\F1"
	End Function

	''' <summary>
	''' Prefix of the default pagination template used by Document_Debut.
	''' </summary>
	Private Function PrefixeFichierModele() As String
		Return mCheminAppli & "\F2"
	End Function

	Public ReadOnly Property LargeurPageA4 As Integer
		Get
			Return 10400
		End Get
	End Property

	''' <summary>
	''' Stores positions for one column; the enum value is the array index.
	''' </summary>
	Public Sub DefinirMargesValeur(ByVal ipNumColonne As enumNumColonne, ByVal ipMargeIntitule As Integer,
								   ByVal ipMargeSeparateur As Integer, ByVal ipMargeValeur As Integer)
		mMarges(ipNumColonne).LabelMargin = ipMargeIntitule
		mMarges(ipNumColonne).SeparatorMargin = ipMargeSeparateur
		mMarges(ipNumColonne).ValueMargin = ipMargeValeur
	End Sub

	Public Sub InsererValeur(ByVal ipIntitule As String, ByVal ipValeur As String, Optional ByVal ipExtra As String = "", Optional ByVal ipNumColonne As enumNumColonne = enumNumColonne.colonne1)
		' Ends a pending centred value table first so these lines follow it in the file.
		FermerTableauValeurCentre()
		Dim lbColonne1 As Boolean
		With mMarges(ipNumColonne)
			lbColonne1 = (ipNumColonne = enumNumColonne.colonne1)
			If Not UtiliseSpoolerDocx Then ipExtra = String.Empty
			Ligne_Texte(ipIntitule, CST_Imp_pagination.cst_imp_pagination_texte, .LabelMargin, Not lbColonne1,
						CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre, String.Empty, 0)
			Ligne_Texte(":", CST_Imp_pagination.cst_imp_pagination_texte, .SeparatorMargin, True,
						CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre, String.Empty, 0)
			Ligne_Texte(ipValeur, CST_Imp_pagination.cst_imp_pagination_texte, .ValueMargin, True,
						CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre, ipExtra, 0)

		End With
	End Sub

	Public Sub DefinirMargesValeurCentre(ByVal ipMargeIntituleCentre As Integer, ByVal ipMargeValeurCentre As Integer)
		mMargeIntituleCentre = ipMargeIntituleCentre
		mMargeValeurCentre = ipMargeValeurCentre
	End Sub

	Public Property UtiliseSpoolerDocx As Boolean
		Get
			Return mUtiliseSpoolerDocx Or True
		End Get
		Set(ipvalue As Boolean)
			mUtiliseSpoolerDocx = ipvalue
		End Set
	End Property

	''' <summary>
	''' Joins the open chapter tags after the fixed prefix, separated by " / ", and ends with " }".
	''' Example: tags A and B give "InsertionValeurA / B }".
	''' </summary>
	Private Function ListeBalises() As String
		Dim liste As String = "InsertionValeur"
		If mBalisesChapitre IsNot Nothing Then
			For compteur As Integer = 0 To mBalisesChapitre.Count - 1
				If compteur = 0 Then
					liste &= mBalisesChapitre(compteur)
				Else
					liste &= " / " & mBalisesChapitre(compteur)
				End If
			Next
		End If
		liste &= " }"
		Return liste
	End Function

	''' <summary>
	''' Any nonzero depth means chapters were left open; the error log carries the depth, the last
	''' title and the tag list. Called by Document_Fin.
	''' </summary>
	Public Sub VerifierFinChapitrage()
		If mNiveauChapitre Then
			Dim chaine As String = ListeBalises()
			Loggeur.NotifierErr("Chapitrage non fermé (encore à : {0}) - ('{1}', tag xml : '{2}", mNiveauChapitre, mDernierTitre, chaine)
		Else
			Loggeur.Notifier("Chapitrage OK (bien fermé)")
		End If
	End Sub

	''' <summary>
	''' Message and complement are joined (a Nothing complement adds nothing) and stored once, so
	''' repeated failures show a single entry in Document_Envoi's prompt.
	''' </summary>
	Public Sub ajouterErreur(ByRef ipMessageErreur As String, Optional ByRef ipComplementInterne As String = Nothing)
		Dim lMessage As String = ipMessageErreur & ipComplementInterne
		If Not mListeErreur.Contains(lMessage) Then
			mListeErreur.Add(lMessage)
		End If
	End Sub


	''' <summary>
	''' Returns False without writing a record when the file is missing, after logging the error and
	''' writing a placeholder line. Otherwise writes one Kind 4 record positioned at X, Y, leaving
	''' mIdLigne unchanged, and returns True.
	''' </summary>
	Public Function Image(ByVal quel_fichier_image As String, _
	  ByVal X As Integer, _
	  ByVal Y As Integer, _
	  Optional ByVal quelle_mode As EnumModeInsertionImage = EnumModeInsertionImage.ParDefaut, _
	  Optional ByVal quelle_Largeur As Integer = 0, _
	  Optional ByVal quelle_Hauteur As Integer = 0, _
	  Optional ByVal quel_cadre As CST_imp_cadre = CST_imp_cadre.CST_IMP_cadre_aucun, _
	  Optional ByVal quel_alignement As CST_Imp_alignement = CST_Imp_alignement.cst_imp_align_gauche, _
	  Optional ByVal Option_efface_fichier_travail As Boolean = True, Optional ByVal couleur_trait As Integer = 0) _
	  As Boolean

		If Not System.IO.File.Exists(quel_fichier_image) Then
			ajouterErreur("Le fichier image n'existe pas : ", """" & quel_fichier_image & """")
			Ligne_Texte("???? image ????")
			Exit Function
		End If

		' Both closes are needed: the centred table is closed and spaced, then any other buffered
		' table is flushed, so the image record lands after them.
		FermerTableauValeurCentre()
		Tableau_Fin()
		mBloc.Border = Convert.ToInt16(quel_cadre)
		mBloc.Alignment = Convert.ToInt16(quel_alignement)
		' For images, FontSize holds the width, Style 999 marks the file for deletion, and Column
		' holds the insertion mode.
		mBloc.FontSize = quelle_Largeur
		' The font field carries the width option, with one of two prefixes depending on whether
		' the physical-size flag is set in the mode; a width of 0 leaves it empty.
		Dim parametreLargeur As String
		If quelle_Largeur <> 0 Then
			If (quelle_mode And EnumModeInsertionImage.GarderDimensionPhysiqueImage) <> 0 Then
				parametreLargeur = LocalizedStrings.dj(1753415620) & quelle_Largeur
			Else
				parametreLargeur = LocalizedStrings.dj(1753415668) & quelle_Largeur
			End If
		Else
			parametreLargeur = String.Empty
		End If
		mBloc.FontName = Utilitaire.VersTableauChar(parametreLargeur, 50)

		If (Option_efface_fichier_travail) Then
			mBloc.Style = 999
		Else
			mBloc.Style = 0
		End If

		mBloc.Column = Convert.ToInt16(quelle_mode)
		mBloc.PosX = X
		mBloc.PosY = Y
		mBloc.Text = Utilitaire.VersTableauChar(Trim(quel_fichier_image), 255)
		mBloc.Color = couleur_trait
		mBloc.Kind = 4
		mFichierTravail.EcrireBloc(mBloc)
		mNombreBloc = mNombreBloc + 1
		Image = True
	End Function

	''' <summary>
	''' Starts a document: adopts or creates the error list, resets chapter state, picks a free
	''' pagination file name and copies the template into it. Returns False when the name search
	''' runs out; for example, when numbers 1 to 998 are all taken the call returns False.
	''' </summary>
	Public Function Document_Debut(Optional ipListeErreur As Specialized.StringCollection = Nothing,
									Optional ByVal Pagination_fichier As String = "") As Boolean
		Dim compteur As Integer

		' Each new document starts in docx spooler mode regardless of earlier setter calls.
		mUtiliseSpoolerDocx = True
		If Not ipListeErreur Is Nothing Then
			mListeErreur = ipListeErreur
		Else
			mListeErreur = New Specialized.StringCollection
		End If

		mNombreColonne = 0
		' Depth 0 with a single zero counter, so the first chapter of the document becomes number
		' 1.
		ReDim mNumerosChapitre(0)
		mNumerosChapitre(0) = 0
		mNiveauChapitre = 0
		mDernierTitre = String.Empty
		mBalisesChapitre = Nothing
		compteur = 1
		Do
			mFichierPagination = PrefixeFichierTravail() & LocalizedStrings.dj(1753414918) & Trim(Str(compteur)) & ".tmp"
			compteur = compteur + 1
		Loop Until Not System.IO.File.Exists(mFichierPagination) Or (compteur > 999)

		If (compteur > 999) Then
			Document_Debut = False	 ' sortie
		Else
			' A missing or empty path selects the default template F2GfxGateway01.tmp under the
			' application folder.
			If Not System.IO.File.Exists(Pagination_fichier) Then
				' fichier pagination par defaut
				FileCopy((PrefixeFichierModele() & "GfxGateway01.tmp"), mFichierPagination)
			Else
				FileCopy(Pagination_fichier, mFichierPagination)
			End If

			Document_Debut = True
			' Passes the application's assembly name, prefixed with pgn, as the tag of an empty
			' text line.
			If mUtiliseSpoolerDocx Then
				Ligne_Texte(String.Empty, CST_Imp_pagination.cst_imp_pagination_texte, -1, False,
							CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre,
							"pgn" & My.Application.Info.AssemblyName & " ", 0) 'pour tag xml par défaut
			End If
			mImpressionEnCours = True

		End If
	End Function


	''' <summary>
	''' Opens the centred table on first use: two header cells of widths 6500 and 3900, the second
	''' right-aligned. Each call then adds one row, label in column 1 at mMargeIntituleCentre and
	''' value in column 2 right-aligned with ipExtra in its font field. Rows stay buffered until a
	''' writer calls FermerTableauValeurCentre.
	''' </summary>
	Public Sub InsererValeurCentre(ByVal ipIntitule As String, ByVal ipValeur As String, ByVal ipExtra As String)
		If Not UtiliseSpoolerDocx Then ipExtra = String.Empty
		If Not mValeurCentreOuvert Then
			Tableau_Creation(CST_Imp_pagination.CST_IMP_Pagination_neutre, 2, -1, 5000, CST_Imp_alignement.cst_imp_align_neutre, False, CST_imp_cadre.CST_IMP_cadre_Neutre,
							 LocalizedStrings.dj(1753415562))	  'pour tag xml par défaut
			Tableau_titre(1, 1, "colonnes 1", 6500, CST_Imp_pagination.cst_imp_pagination_Tableau, CST_imp_cadre.CST_IMP_cadre_Cadre_Entier,
						  CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, String.Empty, 0)
			Tableau_titre(1, 2, "colonnes 2", 3900, CST_Imp_pagination.cst_imp_pagination_Tableau, CST_imp_cadre.CST_IMP_cadre_Cadre_Entier,
						  CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_droite, String.Empty, 0)
			' Reset per table, so each new centred table numbers its rows from 1.
			mLigneValeurCentre = 1
			mValeurCentreOuvert = True
		End If
		Tableau_Donnee(mLigneValeurCentre, 1, ipIntitule, CST_Imp_pagination.cst_imp_pagination_Donnee_numerique, CST_imp_cadre.CST_IMP_cadre_Cadre_Entier, CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, String.Empty, 0, mMargeIntituleCentre)
		Tableau_Donnee(mLigneValeurCentre, 2, ipValeur, CST_Imp_pagination.cst_imp_pagination_Donnee_numerique, CST_imp_cadre.CST_IMP_cadre_Cadre_Entier, CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_droite, ipExtra, 0, mMargeValeurCentre)
		mLigneValeurCentre = mLigneValeurCentre + 1
	End Sub

	''' <summary>
	''' Opens one chapter level: bumps the counter of the current depth, builds the title prefix and
	''' tag, writes the title as a text line and pushes the tag. Example: a first chapter and then
	''' one inside it gives depth 2 with counter 1 at index 1, so the inner title reads "1 /  - "
	''' followed by the title; a top-level title only gets " - ".
	''' </summary>
	Public Sub OuvrirChapitre(ByVal ipTitre As String, Optional ByVal ipBaliseXml As String = "", Optional ByVal ipAfficherNumerotation As Boolean = True)
		Dim lfontSize As Single
		Dim lAlignement As CST_Imp_alignement
		Dim xmlTag As String
		Dim numero As String = String.Empty
		xmlTag = String.Empty
		Dim lPagination As CST_Imp_pagination
		Dim lStyle As CST_imp_Style

		FermerTableauValeurCentre()
		' Resizing to the current depth keeps the counters of enclosing levels and discards deeper
		' ones, so a sub-chapter opened under a new parent restarts at 1.
		ReDim Preserve mNumerosChapitre(mNiveauChapitre)
		mNumerosChapitre(mNiveauChapitre) += 1
		mNiveauChapitre = mNiveauChapitre + 1

		If ipAfficherNumerotation And Not mUtiliserStylePourChapitre Then
			For compteur As Integer = 1 To mNiveauChapitre - 1
				numero = numero & mNumerosChapitre(compteur) & " / "
			Next
			numero &= " - "
		End If
		If UtiliseSpoolerDocx Then
			' A tag that already starts with pgn and is longer than three characters loses that
			' prefix, so "pgnX" and "X" both end as "pgnX". The stripped form is what is pushed
			' onto the tag stack.
			If Len(ipBaliseXml) > 3 AndAlso Mid(ipBaliseXml, 1, 3) = "pgn" Then
				ipBaliseXml = Mid(ipBaliseXml, 4)
			End If
			If ipBaliseXml <> String.Empty Then
				xmlTag = "pgn" & ipBaliseXml
			End If
		End If

		' In style mode the tag gets a level marker (with the depth when numbering is shown);
		' pagination, alignment and style stay neutral and the font size stays 0, so NouveauBloc's
		' default size applies.
		If mUtiliserStylePourChapitre Then
			If xmlTag <> String.Empty Then xmlTag &= " "
			If ipAfficherNumerotation Then
				xmlTag &= LocalizedStrings.dj(1753415537) & mNiveauChapitre
			Else
				xmlTag &= LocalizedStrings.dj(1753415527)
			End If

			lPagination = CST_Imp_pagination.cst_imp_pagination_texte
			lAlignement = CST_Imp_alignement.cst_imp_align_neutre
			lStyle = CST_imp_Style.cst_imp_style_neutre
		Else
			If xmlTag <> String.Empty Then xmlTag &= " "
			xmlTag &= "TITLE"

			' Depth 1 gives a centred 16-point bold underlined title, depth 2 a 12-point bold one,
			' deeper levels 11-point bold body text.
			Select Case mNiveauChapitre
				Case 1
					lPagination = CST_Imp_pagination.cst_imp_pagination_Titre
					lStyle = CST_imp_Style.CST_IMP_style_Gras + CST_imp_Style.CST_IMP_style_Souligne
					lAlignement = CST_Imp_alignement.cst_imp_align_centre
					lfontSize = 16

				Case 2
					lPagination = CST_Imp_pagination.cst_imp_pagination_Titre2
					lStyle = CST_imp_Style.CST_IMP_style_Gras
					lAlignement = CST_Imp_alignement.cst_imp_align_neutre
					lfontSize = 12
				Case Else
					lPagination = CST_Imp_pagination.cst_imp_pagination_texte
					lStyle = CST_imp_Style.CST_IMP_style_Gras
					lAlignement = CST_Imp_alignement.cst_imp_align_neutre
					lfontSize = 11
			End Select
		End If
		Ligne_Texte((numero & ipTitre), lPagination, 0, False, lStyle, lAlignement,
					CST_imp_cadre.CST_IMP_cadre_Neutre, xmlTag, lfontSize)

		mDernierTitre = ipTitre
		If mBalisesChapitre Is Nothing Then mBalisesChapitre = New Specialized.StringCollection
		mBalisesChapitre.Add(ipBaliseXml)
		Loggeur.Notifier(String.Concat("Info - ", ListeBalises(), " - chapitrage vers '", ipTitre, "'"))
	End Sub

	''' <summary>
	''' Closes the innermost chapter: lowers the depth, writes a closing line when that chapter had
	''' a tag, and pops the tag. At depth 0 only an error is recorded and nothing is popped. The
	''' name is only used in the log.
	''' </summary>
	Public Sub FermerChapitre(ByVal ipNomChapitre As String)
		FermerTableauValeurCentre()
		If mNiveauChapitre > 0 Then
			mNiveauChapitre = mNiveauChapitre - 1
			If UtiliseSpoolerDocx AndAlso mBalisesChapitre(mBalisesChapitre.Count - 1) <> String.Empty Then
				' ici : object ouvert : fin de contexte de l'object (pas de champs a la fin d'un titre : donc on perd le dernier contexte renseigné (le titre)
				' pour eviter ca, on met une chaine vide par defaut
				Ligne_Texte(String.Empty, CST_Imp_pagination.cst_imp_pagination_texte, -1, False,
							CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre,
							LocalizedStrings.dj(1753413842), 0)
			End If
			mBalisesChapitre.RemoveAt(mBalisesChapitre.Count - 1)
		Else
			ajouterErreur("Plus de titre a femer (ce qui est a fermer : '" & mDernierTitre, String.Empty)
		End If
		Loggeur.Notifier(String.Concat("Info - ", ListeBalises(), " - chapitrage - fermeture '", ipNomChapitre, "'"))
	End Sub

	''' <summary>
	''' The flag is cleared before Tableau_Fin and Saut_ligne run, because Saut_ligne calls this
	''' method again; left set, the calls would recurse. The 100 gap separates the table from what
	''' follows.
	''' </summary>
	Public Sub FermerTableauValeurCentre()
		If mValeurCentreOuvert Then
			mValeurCentreOuvert = False
			Tableau_Fin()
			Saut_ligne(100)
		End If
	End Sub

	''' <summary>
	''' Writes a Kind 5 record with Column 1, which NettoyerFichier does not count as a page break
	''' (only Column 0 is). The line number advances by one.
	''' </summary>
	Public Sub Saut_ligne(ByRef N_twips As Integer)

		FermerTableauValeurCentre()
		Tableau_Fin()
		mBloc.Kind = 5
		mBloc.PosY = mIdLigne		   ' ordre de la ligne de tableau/page
		mBloc.PosX = N_twips		   ' nb de twips de saut de ligne
		mBloc.Column = 1
		mFichierTravail.EcrireBloc(mBloc)
		mNombreBloc = mNombreBloc + 1
		mIdLigne = mIdLigne + 1
	End Sub

	' taille du texte par défaut
	Public Property TailleTexteDefault() As Integer
		Get
			Return mTailleTexteDefault
		End Get
		Set(ByVal value As Integer)
			mTailleTexteDefault = value
		End Set
	End Property

	' taille du texte par défaut
	Public Property TailleTexteDefaultTableauDonnee() As Integer
		Get
			Return mTailleTexteDefaultTableauDonnee
		End Get
		Set(ByVal value As Integer)
			mTailleTexteDefaultTableauDonnee = value
		End Set
	End Property

	' taille du texte par défaut
	Public Property TailleTexteDefaultTableauTitre() As Integer
		Get
			Return mTailleTexteDefaultTableauTitre
		End Get
		Set(ByVal value As Integer)
			mTailleTexteDefaultTableauTitre = value
		End Set
	End Property

	''' <summary>
	''' Writes a Kind 5 record with Column 0; Alignment carries the orientation (-1 portrait, -2
	''' landscape, 0 unchanged) and Style is 1 when header and footer notes are asked for. The line
	''' counter restarts at 1 for the new page.
	''' </summary>
	Public Sub Saut_page(Optional ByRef Note_Bas_Haut As Boolean = False, Optional ByRef Orientation_page As CST_IMP_Orientation = CST_IMP_Orientation.CST_IMP_Orientation_Neutre)
		Dim dernierBloc As BlockRecord = New BlockRecord
		FermerTableauValeurCentre()
		Tableau_Fin()
		mBloc.Column = 0
		Select Case Orientation_page
			Case CST_IMP_Orientation.CST_IMP_Orientation_Portrait
				mBloc.Alignment = -1
			Case CST_IMP_Orientation.CST_IMP_Orientation_Paysage
				mBloc.Alignment = -2
			Case CST_IMP_Orientation.CST_IMP_Orientation_Neutre
				mBloc.Alignment = 0
		End Select
		If Note_Bas_Haut Then
			mBloc.Style = 1
		Else
			mBloc.Style = 0
		End If
		mBloc.Kind = 5
		' When the last record of the work file is already a page break, the position is moved
		' back onto it so the new break overwrites it: consecutive page breaks collapse into one
		' carrying the latest settings. Otherwise the read leaves the position at the end and the
		' break is appended.
		If mNombreBloc - 1 > 0 Then
			mFichierTravail.PositionBloc = mFichierTravail.NombreBloc - 1    'lit le dernier
			mFichierTravail.LireBloc(dernierBloc)
			If dernierBloc.Kind = 5 And dernierBloc.Column = 0 Then
				mFichierTravail.PositionBloc = mFichierTravail.NombreBloc - 1
			End If
		End If
		mFichierTravail.EcrireBloc(mBloc)
		mNombreBloc = mNombreBloc + 1
		mIdLigne = 1     'note pour page de garde
	End Sub

	''' <summary>
	''' Stores one data cell in the buffer, growing it to full rows first, and writes nothing to
	''' disk. Needs Tableau_Creation to have set up the buffers and column count. Example with 2
	''' columns: row 3, column 1 grows the array to index 6 with blank texts and stores at index 5.
	''' </summary>
	Public Sub Tableau_Donnee( _
		ByVal indice_ligne As Integer, _
		ByVal indice_colonne As Integer, _
		ByVal texte As String, _
		Optional ByVal quel_pagination As CST_Imp_pagination = CST_Imp_pagination.cst_imp_pagination_Donnee_numerique, _
		Optional ByVal cadre_tmp As CST_imp_cadre = CST_imp_cadre.CST_IMP_cadre_Neutre, _
		Optional ByVal style_tmp As CST_imp_Style = CST_imp_Style.cst_imp_style_neutre, _
		Optional ByVal align_tmp As CST_Imp_alignement = CST_Imp_alignement.cst_imp_align_neutre, _
		Optional ByVal police_tmp As String = "",
		Optional ByVal taille_tmp As Single = 0,
		Optional ByVal X As Integer = -1)

		' Growing covers the whole row, so cells can arrive in any order, including column by
		' column as AjouterTableau sends them.
		If indice_ligne * mNombreColonne > UBound(mTableauDonnees) Then
			Dim indice As Integer = UBound(mTableauDonnees)
			ReDim Preserve mTableauDonnees(indice_ligne * mNombreColonne) 'On agrandit quand un intercalaire est inseré
			While indice < UBound(mTableauDonnees)
				indice += 1
				mTableauDonnees(indice).Text = Utilitaire.VersTableauChar(String.Empty, 255)
			End While
		End If
		' Neutral pagination starts from the cell already buffered so earlier formatting survives;
		' any other value starts from a fresh record with the default font size.
		If quel_pagination = CST_Imp_pagination.CST_IMP_Pagination_neutre Then
			mBloc = mTableauDonnees((indice_ligne - 1) * mNombreColonne + indice_colonne)		  'Redirige vers tableau géré par programmateur 
		Else
			mBloc = NouveauBloc(BlockKind.TableauDonnee)
		End If
		mBloc.Kind = 3
		mBloc.Column = Convert.ToInt16(indice_colonne) 'ler colonne;2eme...
		mBloc.Text = Utilitaire.VersTableauChar(texte, 255)

		If align_tmp <> CST_Imp_alignement.cst_imp_align_neutre Then
			mBloc.Alignment = Convert.ToInt16(align_tmp)
		End If

		If style_tmp <> CST_imp_Style.cst_imp_style_neutre Then
			mBloc.Style = Convert.ToInt16(style_tmp)
		End If

		If taille_tmp > 0 Then mBloc.FontSize = taille_tmp
		If police_tmp <> String.Empty Then
			mBloc.FontName = Utilitaire.VersTableauChar(police_tmp, 50)
		End If

		' Tested as >= 0 so the neutral border (-1) keeps the existing one, while 0 explicitly
		' removes borders.
		If cadre_tmp >= 0 Then mBloc.Border = Convert.ToInt16(cadre_tmp)

		If X <> -1 Then mBloc.PosX = X
		mTableauDonnees((indice_ligne - 1) * mNombreColonne + indice_colonne) = mBloc
	End Sub

	''' <summary>
	''' Builds a fresh header record and stores it like a data cell; a width other than -1 goes into
	''' PosX, and Kind is left to Tableau_Fin. A column beyond the column count on the last row is
	''' reported in a message box and dropped: with 2 columns, row 1 column 3 gives index 3 against
	''' an upper bound of 2.
	''' </summary>
	Public Sub Tableau_titre(ByVal indice_ligne As Integer, _
  ByVal indice_colonne As Integer, _
  ByVal Lbl_colonnes As String, _
  Optional ByVal largeur_colonne As Integer = -1, _
  Optional ByVal quel_pagination As CST_Imp_pagination = CST_Imp_pagination.cst_imp_pagination_Tableau, _
  Optional ByVal cadre_tmp As CST_imp_cadre = CST_imp_cadre.CST_IMP_cadre_Neutre, _
  Optional ByVal style_tmp As CST_imp_Style = CST_imp_Style.cst_imp_style_neutre, _
  Optional ByVal align_tmp As CST_Imp_alignement = CST_Imp_alignement.cst_imp_align_neutre, _
  Optional ByVal police_tmp As String = "", _
  Optional ByVal taille_tmp As Single = 0)

		mBloc = NouveauBloc(BlockKind.TableauTitre)
		mBloc.Column = Convert.ToInt16(indice_colonne) 'ler colonne;2eme...
		mBloc.Text = Utilitaire.VersTableauChar(Lbl_colonnes, 255)
		If largeur_colonne <> -1 Then mBloc.PosX = largeur_colonne

		If align_tmp <> CST_Imp_alignement.cst_imp_align_neutre Then
			mBloc.Alignment = Convert.ToInt16(align_tmp)
		End If

		If style_tmp <> CST_imp_Style.cst_imp_style_neutre Then
			mBloc.Style = Convert.ToInt16(style_tmp)
		End If

		If taille_tmp > 0 Then mBloc.FontSize = taille_tmp
		If police_tmp <> String.Empty Then
			mBloc.FontName = Utilitaire.VersTableauChar(police_tmp, 50)
		End If

		If cadre_tmp <> CST_imp_cadre.CST_IMP_cadre_Neutre Then mBloc.Border = Convert.ToInt16(cadre_tmp)

		If indice_ligne * mNombreColonne > UBound(mTableauTitres) Then
			Dim x As Integer = UBound(mTableauTitres)
			ReDim Preserve mTableauTitres(indice_ligne * mNombreColonne) 'On agrandit quand un intercalaire est inseré
			While x < UBound(mTableauTitres)
				x += 1
				mTableauTitres(x).Text = Utilitaire.VersTableauChar(String.Empty, 255)
			End While
		End If

		If (indice_ligne - 1) * mNombreColonne + indice_colonne > UBound(mTableauTitres) Then
			MsgBox("ERREUR - tableau")
			Exit Sub
		End If

		mTableauTitres((indice_ligne - 1) * mNombreColonne + indice_colonne) = mBloc

	End Sub

	' creation d'un tableau :
	' utilisation :
	' appel a tableau-creation
	' tableau_titre( titre)
	' tableau_donnee( ..)

	Public Sub Tableau_Creation(ByVal quel_pagination As CST_Imp_pagination, _
	  ByVal Nombre_colonne As Integer,
	  Optional ByVal X As Integer = -1, _
	  Optional ByVal hauteur_mini_necessaire As Integer = 5000, _
	   Optional ByVal align_tmp As CST_Imp_alignement = CST_Imp_alignement.cst_imp_align_neutre, _
	   Optional ByVal titre_cache As Boolean = False, _
	   Optional ByVal cadre_tmp As CST_imp_cadre = CST_imp_cadre.CST_IMP_cadre_Neutre,
	   Optional extra As String = "")

		FermerTableauValeurCentre()
		Tableau_Fin()

		Erase mTableauDonnees
		Erase mTableauTitres
		mNombreColonne = 0
		mBloc = NouveauBloc(BlockKind.TableauTitre)
		mBloc.Kind = 2
		mBloc.Column = 0
		If X <> -1 Then mBloc.PosX = X

		mBloc.Text = Utilitaire.VersTableauChar(Trim(Str(hauteur_mini_necessaire)), 255)
		mBloc.FontName = Utilitaire.VersTableauChar(extra, 50)

		If align_tmp <> CST_Imp_alignement.cst_imp_align_neutre Then
			mBloc.Alignment = Convert.ToInt16(align_tmp)
		End If

		If titre_cache Then
			mBloc.Style = 999
		Else
			mBloc.Style = 0
		End If
		If cadre_tmp <> CST_imp_cadre.CST_IMP_cadre_Neutre Then mBloc.Border = Convert.ToInt16(cadre_tmp)
		mNombreColonne = Nombre_colonne

		ReDim mTableauTitres(0)
		ReDim mTableauDonnees(0)
		mTableauTitres(0) = mBloc
		mTableauDonnees(0).Text = Utilitaire.VersTableauChar(String.Empty, 255)
	End Sub


	''' <summary>
	''' Writes the buffered table: the start record, then each header row and each data row, all
	''' cells of a row sharing one line number that advances per row. Exits early when no table is
	''' set up or no data cell was stored, and empties the data buffer after writing, so repeated
	''' calls by other writers add nothing more.
	''' </summary>
	Public Sub Tableau_Fin()
		Dim i, j As Integer
		Dim Taille As Integer

		If mNombreColonne <= 0 Then Exit Sub
		If UBound(mTableauDonnees) <= 0 Then Exit Sub

		' Stepping back puts the start record on the line number of the record before it.
		mIdLigne = mIdLigne - 1

		mTableauTitres(0).Kind = 2
		mTableauTitres(0).Column = 0
		mTableauTitres(0).PosY = mIdLigne	   'ligne de tableau (pas de page car tableau peut capter + de une ligne de page
		mFichierTravail.EcrireBloc(mTableauTitres(0))
		mNombreBloc = mNombreBloc + 1

		' Rows are taken in groups of mNombreColonne entries after index 0. Example with 2 columns
		' and one header row: the upper bound is 2, so only i = 0 runs and entries 1 and 2 are
		' written.
		Taille = UBound(mTableauTitres) - 1
		i = 0
		While i <= Taille
			For j = 1 To mNombreColonne
				mTableauTitres(i + j).PosY = mIdLigne	 'ligne de tableau (pas de page car tableau peut capter + de une ligne de page
				mTableauTitres(i + j).Kind = 2
				mTableauTitres(i + j).Column = Convert.ToInt16(j) 'num colonne
				mFichierTravail.EcrireBloc(mTableauTitres(i + j))		   'ecrire le titre
				mNombreBloc = mNombreBloc + 1
			Next j
			mIdLigne = mIdLigne + 1
			i = i + mNombreColonne
		End While

		' Same row walk for data: 2 columns and 3 rows give an upper bound of 6, so i takes 0, 2
		' and 4.
		Taille = UBound(mTableauDonnees) - 1
		i = 0
		While i <= Taille
			For j = 1 To mNombreColonne
				mTableauDonnees(i + j).PosY = i + 1    'ligne
				mTableauDonnees(i + j).Kind = 3
				mTableauDonnees(i + j).Column = Convert.ToInt16(j) 'num colonne
				mTableauDonnees(i + j).PosY = mIdLigne	  'ligne de tableau (pas de page car tableau peut capter + de une ligne de page
				mFichierTravail.EcrireBloc(mTableauDonnees(i + j))
				mNombreBloc = mNombreBloc + 1
			Next j
			mIdLigne = mIdLigne + 1
			i = i + mNombreColonne
		End While
		' Only the data buffer is emptied; the header buffer and column count stay until the next
		' Tableau_Creation.
		ReDim mTableauDonnees(0)
	End Sub

	''' <summary>
	''' Writes a Kind 10 record carrying the file path and advances the line counter; the text is
	''' cleared afterwards so the path does not carry over into the next writer that reuses the
	''' scratch record.
	''' </summary>
	Public Sub InsererFichierDocx(ByVal ipCheminFichier As String)
		FermerTableauValeurCentre()
		Tableau_Fin()
		mBloc.Kind = 10
		mBloc.Text = Utilitaire.VersTableauChar(ipCheminFichier, 255)
		mFichierTravail.EcrireBloc(mBloc)
		mIdLigne += 1
		mNombreBloc = mNombreBloc + 1
		mBloc.Text = Utilitaire.VersTableauChar(String.Empty, 255)
	End Sub


	''' <summary>
	''' Writes the text as Kind 1 records of at most 255 characters, each on its own line number
	''' unless ligne_davant pulls it back onto the previous one. Tables pending at the time are
	''' written first.
	''' </summary>
	Public Sub Ligne_Texte( _
		ByVal ipTexte As String, _
		Optional ByVal quel_pagination As CST_Imp_pagination = CST_Imp_pagination.cst_imp_pagination_texte, _
		Optional ByVal X As Integer = -1, _
		Optional ByVal ligne_davant As Boolean = False, _
		Optional ByVal style_tmp As CST_imp_Style = CST_imp_Style.cst_imp_style_neutre, _
		Optional ByVal align_tmp As CST_Imp_alignement = CST_Imp_alignement.cst_imp_align_neutre, _
		Optional ByVal cadre_tmp As CST_imp_cadre = CST_imp_cadre.CST_IMP_cadre_Neutre, _
		Optional ByVal police_tmp As String = "", _
		Optional ByVal taille_tmp As Single = 0 _
		)
		FermerTableauValeurCentre()
		Tableau_Fin()
		Dim Ligne_tx As String
		Dim Pos As Integer


		' A chunk ending in ";" makes the next chunk start one character earlier, so the semicolon
		' is repeated at its start. Example: 300 characters with ";" at position 255 give chunks 1
		' to 255 and 255 to 300.
		For Pos = 1 To Len(ipTexte) Step 255
			Ligne_tx = Mid(ipTexte, Pos, 255)
			If Len(Ligne_tx) > 1 Then
				If Right(Ligne_tx, 1) = ";" Then
					Pos = Pos - 1	  'ligne coupé
				End If
			End If

			mBloc = NouveauBloc(BlockKind.Texte)
			mBloc.Kind = 1
			If ligne_davant Then mIdLigne = mIdLigne - 1
			mBloc.PosY = mIdLigne

			If align_tmp <> CST_Imp_alignement.cst_imp_align_neutre Then
				mBloc.Alignment = Convert.ToInt16(align_tmp)
			End If

			If style_tmp <> CST_imp_Style.cst_imp_style_neutre Then
				mBloc.Style = Convert.ToInt16(style_tmp)
			End If

			' The size is rounded to a whole number before storing.
			If taille_tmp > 0 Then mBloc.FontSize = Convert.ToInt16(taille_tmp)

			If cadre_tmp <> CST_imp_cadre.CST_IMP_cadre_Neutre Then mBloc.Border = Convert.ToInt16(cadre_tmp) '(cadre dans sense 1 (vertical))

			' Only the first chunk takes police_tmp (or keeps NouveauBloc's default); every later
			' chunk gets "Title" in the font field.
			If Pos <= 1 Then
				If police_tmp <> String.Empty Then
					mBloc.FontName = Utilitaire.VersTableauChar(police_tmp, 50)
				End If
			Else
				mBloc.FontName = Utilitaire.VersTableauChar("Title", 50)
			End If

			mBloc.Text = Utilitaire.VersTableauChar(Ligne_tx, 255)
			If X <> -1 Then mBloc.PosX = X

			mFichierTravail.EcrireBloc(mBloc)
			mIdLigne = mIdLigne + 1
			mNombreBloc = mNombreBloc + 1		'nb ligne total
		Next Pos

	End Sub

	''' <summary>
	''' Returns a blank record with "TITLE" in the font field and the default size for its kind; a
	''' table header with no own default uses the data default, and any remaining 0 becomes 8. An
	''' unexpected kind is logged and also gets 8.
	''' </summary>
	Private Function NouveauBloc(ByVal i As BlockKind) As BlockRecord
		Dim lignetmp As BlockRecord = New BlockRecord
		lignetmp.FontName = Utilitaire.VersTableauChar("TITLE", 50)

		Select Case i
			Case BlockKind.TableauTitre
				lignetmp.FontSize = TailleTexteDefaultTableauTitre
				If lignetmp.FontSize = 0 Then _
				  lignetmp.FontSize = TailleTexteDefaultTableauDonnee
			Case BlockKind.TableauDonnee
				lignetmp.FontSize = TailleTexteDefaultTableauDonnee
			Case BlockKind.Texte
				lignetmp.FontSize = TailleTexteDefault
			Case Else
				Loggeur.NotifierErr("Erreur dans la gestion du type de texte utilisé : ", i)
				lignetmp.FontSize = 8
		End Select

		If lignetmp.FontSize = 0 Then _
		  lignetmp.FontSize = 8

		Return lignetmp
	End Function

	''' <summary>
	''' Prepares the lot copy of the pagination template in place. After skipping three leading
	''' records, it rewrites each non-break record with its pgn markers removed, stops after the
	''' third page break or at the end, then overwrites the remaining records with blank Kind 0
	''' fillers. Returns the index of the last record it kept.
	''' </summary>
	Private Function NettoyerFichier(ByRef ipFichier As FichierStructure(Of BlockRecord)) As Integer	   'sort:La derniere ligne valide du fichier temporaire
		Dim blocIgnore As BlockRecord = New BlockRecord
		Dim texteNettoye As String
		Dim blocVide As BlockRecord = New BlockRecord
		Dim nbSautsPage As Integer
		Dim indice As Integer = 3
		Dim nbBlocs As Integer
		Dim derniereLigne As Integer
		Dim texte As String
		Dim numeroBalise, positionBalise As Integer

		ipFichier.LireBloc(blocIgnore)    '/1ligne
		ipFichier.LireBloc(blocIgnore)    '/2ligne
		ipFichier.LireBloc(blocIgnore)    '/3ligne

		nbSautsPage = 0
		nbBlocs = ipFichier.NombreBloc
		Do Until nbSautsPage >= 3 Or indice > nbBlocs
			ipFichier.LireBloc(mBloc)
			If mBloc.Kind = 5 Then
				If mBloc.Column = 0 Then 'Si lignevide
					nbSautsPage += 1
				End If
			Else
				texte = RTrim(New String(mBloc.Text))		' vire les blancs de fin de ligne
				texteNettoye = String.Empty
				positionBalise = InStr(1, texte, "[pgn", CompareMethod.Binary)
				If positionBalise > 0 Then
					' Each pass drops the text up to and including "[pgn" and the number after it,
					' parsed from at most four characters. Example: "ab[pgn12]cd" becomes "]cd";
					' text reduced to "[pgn" alone becomes empty.
					While positionBalise > 0
						numeroBalise = Convert.ToInt32(Val(Mid(texte, (positionBalise + 4), 4)))

						texte = Right(texte, Len(texte) - positionBalise - 3 - Len(Trim(Str(numeroBalise))))
						If texte = "[pgn" Then texte = String.Empty
						positionBalise = InStr(1, texte, "[pgn", CompareMethod.Binary)
					End While
					texteNettoye = texte
				Else
					texteNettoye = texte
				End If

				mBloc.Text = Utilitaire.VersTableauChar(texteNettoye, 255)
				' Stepping back one record makes the write overwrite the record just read instead
				' of the next one.
				ipFichier.PositionBloc = ipFichier.PositionBloc - 1
				ipFichier.EcrireBloc(mBloc)
			End If
			indice += 1
		Loop

		derniereLigne = indice - 1
		blocVide.Text = Utilitaire.VersTableauChar(String.Empty, 255)
		blocVide.Column = 0
		blocVide.Kind = 0
		blocVide.PosX = 0
		blocVide.PosY = 0

		' Fillers run from the first unread position to the end, so template content after the
		' third page break is blanked.
		For indice = indice To ipFichier.NombreBloc	'Marquage Fin apres calcul des vides
			ipFichier.EcrireBloc(blocVide)
		Next indice
		Return derniereLigne
	End Function


	''' <summary>
	''' Sends the document: ends it, normalises the destination, lets the user abandon on recorded
	''' errors, builds a lot file from the cleaned template plus every work record, deletes the
	''' temporary files and starts the spooler. Returns False when abandoned or when no block was
	''' counted, True otherwise whatever the spooler returned.
	''' </summary>
	Public Function Document_Envoi( _
		ByVal destination As CST_Imp_type, _
		ByVal Page_de_garde As Boolean, _
		Optional ByVal page_depart As Integer = 0, _
		Optional ByVal titre As String = "", _
		Optional ByVal Note_Haut_Bas_Page As Boolean = True, _
		Optional ByVal Orientation_page As CST_Orientation_page = CST_Orientation_page.CSt_Orientation_page_imprimante, _
		Optional ByVal quelle_etude As Object = Nothing, Optional ipLigneCommandeSpoolerDocx As String = "", Optional ipAttendreFinExecutionSpooler As Boolean = False) As Boolean

		Dim fixerPageDeGarde As String = String.Empty
		' Without a cover page the spooler gets "gray_" as complement.
		If Not Page_de_garde Then fixerPageDeGarde = "gray_"
		' Ending first closes pending tables and checks chapter nesting before anything is copied.
		Document_Fin()

		Select Case destination
			'Les options imprimées et impression seront regroupé par compatibilité ascendante
			Case CST_Imp_type.CST_IMP_imprime, CST_Imp_type.CST_IMP_TxImpression
				destination = CST_Imp_type.CST_IMP_TxImpression
			Case CST_Imp_type.CST_IMP_GenerationUniquement
			Case Else
				destination = CST_Imp_type.CST_IMP_Word
		End Select

		Dim compteur As Integer
		Dim fichierLot As String

		' Each distinct error recorded since Document_Debut is listed. Any answer other than Yes
		' abandons the send, closes and removes the work and pagination files, and returns False.
		If Not mListeErreur Is Nothing AndAlso mListeErreur.Count > 0 Then
			Dim message As String
			If mListeErreur.Count = 1 Then
				message = "Une erreur a été détectée sur l'impression : "
			Else
				message = "Plusieurs erreurs ont été détectées sur l'impression : "
			End If
			For compteur = 1 To mListeErreur.Count
				message = message & vbNewLine & " - '" & Convert.ToString(mListeErreur(compteur - 1))
			Next compteur
			message &= vbNewLine & "Voulez-vous imprimer quand même ?"
			Dim choix As MsgBoxResult = MsgBox(message, MsgBoxStyle.YesNoCancel, "Confirmation pour l'impression")
			If choix <> MsgBoxResult.Yes Then
				mFichierTravail.Fermer()
				If System.IO.File.Exists(mCheminTravail) Then System.IO.File.Delete(mCheminTravail)
				If System.IO.File.Exists(mFichierPagination) Then System.IO.File.Delete(mFichierPagination)
				Document_Envoi = False
				Exit Function
			End If
		End If


		' Lot name uses the same search as the work and pagination files; both of those still
		' exist here, so their numbers are skipped.
		compteur = 1
		Do
			fichierLot = PrefixeFichierTravail() & LocalizedStrings.dj(1753414918) & Trim(Str(compteur)) & ".tmp"
			compteur = compteur + 1
		Loop While (System.IO.File.Exists(fichierLot))

		FileCopy(mFichierPagination, fichierLot)

		' Opened for reading and writing because NettoyerFichier rewrites records in place.
		Dim structureLot As New FichierStructure(Of BlockRecord)(fichierLot, IO.FileMode.Open, IO.FileAccess.ReadWrite)

		mNombreBloc = NettoyerFichier(structureLot)	'Supprime les espaces vides de fin de fichier pour ajouts manuels derrières l'édition automatisée
		mFichierTravail.PositionBloc = 0	 'Recopie tableau sur impression normale
		' Work records are appended after the last record of the cleaned lot.
		structureLot.PositionBloc = structureLot.NombreBloc
		mNombreBloc = mFichierTravail.NombreBloc

		Dim lBloc As BlockRecord = New BlockRecord
		While mFichierTravail.LireBloc(lBloc)
			structureLot.EcrireBloc(lBloc)
			mNombreBloc = mNombreBloc + 1
		End While

		mFichierTravail.Fermer()
		structureLot.Fermer()

		If System.IO.File.Exists(mCheminTravail) Then System.IO.File.Delete(mCheminTravail)
		' efface fichier P_pagination
		If System.IO.File.Exists(mFichierPagination) Then System.IO.File.Delete(mFichierPagination)

		If mNombreBloc <= 0 Then	   'pagination vide
			If System.IO.File.Exists(fichierLot) Then System.IO.File.Delete(fichierLot)
			Document_Envoi = False
			Exit Function
		End If
		' An empty title defaults to a text built from the application description.
		If titre = String.Empty Then titre = "Impression pour " & My.Application.Info.Description
		Select Case destination
			Case CST_Imp_type.CST_IMP_imprime
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_imprime", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_visu
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_Visu", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_exporte
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_export", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_exporteHTML
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_ExportHTML", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_exporteCsvAuto
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_Csv", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_exportePdf
				compteur = appelUtilitaireSpooler(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_Pdf", 3, titre, page_depart)
			Case CST_Imp_type.CST_IMP_Word
				compteur = AppelSpoolerDocx(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_InsertionFichierDocx", 3, titre, page_depart, _
				  fixerPageDeGarde, ipLigneCommandeSpoolerDocx, ipAttendreFinExecutionSpooler)
			Case CST_Imp_type.CST_IMP_WordTxtCtrl
				compteur = AppelSpoolerDocx(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_docx", 3, titre, page_depart, _
					fixerPageDeGarde, ipLigneCommandeSpoolerDocx, ipAttendreFinExecutionSpooler)
			Case CST_Imp_type.CST_IMP_TxImpression
				compteur = AppelSpoolerDocx(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_imprime", 3, titre, page_depart, String.Empty, String.Empty, False)
			Case (CST_Imp_type.CST_IMP_GenerationUniquement)
				compteur = AppelSpoolerDocx(mCheminAppli, 1, fichierLot, String.Empty, 1, "gray_GenerationHTML", 3, titre, page_depart, _
				  fixerPageDeGarde, ipLigneCommandeSpoolerDocx, ipAttendreFinExecutionSpooler)
		End Select

		' The spooler calls copy the lot to their own file name before starting the process, so
		' the lot can be deleted right after.
		If System.IO.File.Exists(fichierLot) Then System.IO.File.Delete(fichierLot)
		Document_Envoi = True
	End Function


	''' <summary>
	''' A second call only closes the centred table; the closing tag call and the chapter check run
	''' only while a document is in progress.
	''' </summary>
	Public Sub Document_Fin()
		FermerTableauValeurCentre()
		If mImpressionEnCours Then
			mImpressionEnCours = False
			If mUtiliseSpoolerDocx Then
				Ligne_Texte(String.Empty, CST_Imp_pagination.cst_imp_pagination_texte, -1, False,
							CST_imp_Style.cst_imp_style_neutre, CST_Imp_alignement.cst_imp_align_neutre, CST_imp_cadre.CST_IMP_cadre_Neutre,
							LocalizedStrings.dj(1753413842), 0) ' ne sert que lors de la restitution avec le spooler propriétaire
			End If
			VerifierFinChapitrage()
		End If
	End Sub

	''' <summary>
	''' Starts the spooler for the classic modes. Value 1 does the work, Value 2 returns 0 and any
	''' other value shows a message. With Value 1 it returns 0 when a marker file exists in the
	''' application folder, when no instance letter is free, when indice is not positive, when the
	''' mode is not one of the six listed or when the work file is missing; otherwise it copies the
	''' work file to temp_pag2.lot plus instance and indice, starts the spooler without waiting and
	''' returns the process id.
	''' </summary>
	Public Function appelUtilitaireSpooler(ByRef chemin_princ As String, ByRef Value As Integer, ByRef Fichier_travail As String,
										   ByVal instance As String, ByRef indice As Integer, ByRef mode As String, ByRef option_travail As Integer,
										   ByRef titre As String, ByRef page_depart As Integer) As Integer
		Dim shellpid As Integer
		' Any runtime error sets the result to 0 and resumes at the next statement, so a failing
		' Shell leaves shellpid at 0 and the function returns 0.
		On Error GoTo compte_rendu_shell_erreur
		If Value = 1 Then
			If System.IO.File.Exists(chemin_princ & LocalizedStrings.dj(1753414335)) Then
				appelUtilitaireSpooler = 0
				Exit Function
			End If
			' Instance names walk character codes from "1" upward while the matching temp_pag2.lot
			' file exists; past "Z" (code 90) nothing is left. Example: with temp_pag2.lot1.tmp
			' and temp_pag2.lot2.tmp present, instance becomes "3".
			If Trim(instance) = String.Empty Then
				instance = "1"
				While System.IO.File.Exists(chemin_princ & "\temp_pag2.lot" & instance & ".tmp")
					instance = Chr(Asc(instance) + 1)
				End While
				If Asc(instance) > 90 Then
					appelUtilitaireSpooler = 0
					Exit Function
				End If
			End If
			If indice <= 0 Then
				appelUtilitaireSpooler = 0
				Exit Function
			End If
			mode = Trim(mode)
			If Trim(mode) = "gray_Visu" Or Trim(mode) = "gray_imprime" Or Trim(mode) = "gray_export" Or _
			  Trim(mode) = "gray_ExportHTML" Or Trim(mode) = "gray_Csv" Or Trim(mode) = "gray_Pdf" Then
				If System.IO.File.Exists(Fichier_travail) Then
					FileCopy(Fichier_travail, chemin_princ & "\temp_pag2.lot" & instance & Trim(Str(indice)) & ".tmp")
					shellpid = Shell(chemin_princ & LocalizedStrings.dj(1753414196) & Trim(instance) & " " & Trim(Str(indice)) & " " & _
									 Trim(mode) & " " & Trim(Str(option_travail)) & " " & Trim(titre) & " " & Str(page_depart) & _
									 LocalizedStrings.dj(1753414184), AppWinStyle.NormalFocus, False, -1)
					If shellpid = 0 Then
						appelUtilitaireSpooler = 0
					Else
						appelUtilitaireSpooler = shellpid
					End If
				Else
					appelUtilitaireSpooler = 0
				End If
			Else
				appelUtilitaireSpooler = 0
			End If
			Exit Function
		End If
		If Value = 2 Then
			appelUtilitaireSpooler = 0
			Exit Function
		End If
		MsgBox(LocalizedStrings.dj(1753414558))
		Exit Function
compte_rendu_shell_erreur:
		appelUtilitaireSpooler = 0
		Resume Next
	End Function

	''' <summary>
	''' Docx variant: requires temp_pag2.tmp in the application folder, picks an instance like
	''' appelUtilitaireSpooler, copies the lot to temp_pag2.lot plus instance and indice, and quotes
	''' the spooler path so folders with spaces work. A non-empty command line takes precedence over
	''' the mode; otherwise the complement and a mode-specific suffix are appended. Returns the
	''' process id or 0.
	''' </summary>
	Private Function AppelSpoolerDocx(ByRef chemin_princ As String, ByRef Value As Integer, ByRef Fichier_travail As String,
									  ByVal instance As String, ByRef indice As Integer, ByVal mode As String, ByRef option_travail As Integer,
									  ByRef titre As String, ByRef page_depart As Integer,
									  ByRef complement As String, ByVal ligneCommande As String, ByVal attendreFin As Boolean) As Integer
		Dim shellpid As Integer
		Dim argumentsSpooler As String
		Dim cmd As String

		If mode = "gray_docx" Then mode = "gray_InsertionFichierDocx"

		' HTML generation, or a caller that asks for it, makes Shell wait for the spooler to exit before returning.
		Dim lwaitShellFinish As Boolean = (mode = "gray_GenerationHTML") Or attendreFin

		On Error GoTo compte_rendu_shell_erreur
		If Value = 1 Then
			Dim LotTmp As String = chemin_princ & "\temp_pag2.tmp"
			If Not System.IO.File.Exists(LotTmp) Then
				AppelSpoolerDocx = 0
				Exit Function
			End If
			If Trim(instance) = String.Empty Then
				instance = "1"
				While System.IO.File.Exists(chemin_princ & "\temp_pag2.lot" & instance & ".tmp")
					instance = Chr(Asc(instance) + 1)
				End While
				If Asc(instance) > 90 Then
					AppelSpoolerDocx = 0
					Exit Function
				End If
			End If

			' créer un fichier pre-travail :
			If indice <= 0 Then
				MsgBox("Erreur dans les paramètres d'impression, le lot n'existe pas : PR_PROFI_pagination.tmp")
				AppelSpoolerDocx = 0
				Exit Function
			End If

			mode = Trim(mode)

			If ligneCommande <> String.Empty Then	 ' cas particulier : lancement d'un docx avec un document en parametres
				If System.IO.File.Exists(Fichier_travail) Then
					FileCopy(Fichier_travail, chemin_princ & "\temp_pag2.lot" & instance & Trim(Str(indice)) & ".tmp")
					' Arguments are the instance and indice followed by two fixed localized parts,
					' then the caller's command line is appended as it is.
					argumentsSpooler = Trim(instance) & " " & Trim(Str(indice)) & " " & _
					  Trim(LocalizedStrings.dj(1753414463)) & LocalizedStrings.dj(1753414439)
					cmd = """" & chemin_princ & "\spoolergfx.exe"" " & argumentsSpooler & ligneCommande
					' The closing quote only closes an open one: Mono refuses an unbalanced quote that Windows ignores.
					If (cmd.Length - cmd.Replace("""", "").Length) Mod 2 = 1 Then cmd &= """"
					shellpid = Shell(cmd, AppWinStyle.NormalFocus, lwaitShellFinish, -1)
					If shellpid = 0 Then
						AppelSpoolerDocx = 0
					Else
						AppelSpoolerDocx = shellpid
					End If
				Else
					AppelSpoolerDocx = 0
				End If
			ElseIf Trim(mode) = "gray_docx" Then
				If System.IO.File.Exists(Fichier_travail) Then
					FileCopy(Fichier_travail, chemin_princ & "\temp_pag2.lot" & instance & Trim(Str(indice)) & ".tmp")
					shellpid = Shell(chemin_princ & "\spoolergfx " & Trim(instance) & " " & Trim(Str(indice)) & " " & Trim(CStr(1)) & _
									 LocalizedStrings.dj(1753412754), AppWinStyle.NormalFocus, False, -1)
					If shellpid = 0 Then
						AppelSpoolerDocx = 0
					Else
						AppelSpoolerDocx = shellpid
					End If
				Else
					AppelSpoolerDocx = 0
				End If
			ElseIf (Trim(mode) = "gray_InsertionFichierDocx") Or (Trim(mode) = "gray_imprime") Or _
			  (Trim(mode) = "gray_GenerationHTML") Then

				If System.IO.File.Exists(Fichier_travail) Then
					FileCopy(Fichier_travail, chemin_princ & "\temp_pag2.lot" & instance & Trim(Str(indice)) & ".tmp")

					' Each of these modes starts with instance, indice, the constant 1 and a
					' localized part; the complement (gray_ when Document_Envoi has no cover page)
					' comes before the mode suffix.
					argumentsSpooler = Trim(instance) & " " & Trim(Str(indice)) & " " & Trim(CStr(1)) & LocalizedStrings.dj(1753412754)
					If Trim(mode) = "gray_InsertionFichierDocx" Then
						argumentsSpooler = argumentsSpooler & " " & complement & LocalizedStrings.dj(1753412736)
					ElseIf Trim(mode) = "gray_imprime" Then
						argumentsSpooler = argumentsSpooler & " " & complement & LocalizedStrings.dj(1753412785)
					ElseIf Trim(mode) = "gray_GenerationHTML" Then
						argumentsSpooler = argumentsSpooler & " " & complement & LocalizedStrings.dj(1753412775)
					End If
					cmd = """" & chemin_princ & "\spoolergfx.exe"" " & argumentsSpooler
					' The closing quote only closes an open one: Mono refuses an unbalanced quote that Windows ignores.
					If (cmd.Length - cmd.Replace("""", "").Length) Mod 2 = 1 Then cmd &= """"
					shellpid = Shell(cmd, AppWinStyle.NormalFocus, lwaitShellFinish, -1)
					If shellpid = 0 Then
						AppelSpoolerDocx = 0
					Else
						AppelSpoolerDocx = shellpid
					End If
				Else
					AppelSpoolerDocx = 0
				End If
			Else
				MsgBox("Erreur dans type d'impression envoyé")
				AppelSpoolerDocx = 0
			End If
			Exit Function
		End If
		If Value = 2 Then
			AppelSpoolerDocx = 0
			Exit Function
		End If
		MsgBox("Erreur dans les paraetres d'appel de l'utilitaire de spool !")
		Exit Function
compte_rendu_shell_erreur:
		AppelSpoolerDocx = 0
		Resume Next
	End Function

	''' <summary>
	''' Replays a TableauSimple through the table calls: one header row from the column names,
	''' widths and header styles, then every cell column by column. The table is only buffered; it
	''' reaches the work file at the next call that runs Tableau_Fin.
	''' </summary>
	Public Sub AjouterTableau(ByVal ipTableau As TableauSimple)
		Dim compteurLigne As Integer = 1, compteurColonne As Integer = 1

		Tableau_Creation(CST_Imp_pagination.CST_IMP_Pagination_neutre, ipTableau.ListeColonne.Count, -1, 5000, CST_Imp_alignement.cst_imp_align_neutre, False, CST_imp_cadre.CST_IMP_cadre_Neutre, String.Empty)

		Dim alignement As CST_Imp_alignement
		Dim uneColonne As TableauSimple.ColonneTableau
		Dim couleursEntete As String
		Dim styleTexte As CST_imp_Style
		For Each uneColonne In ipTableau.ListeColonne
			Dim cadre As CST_imp_cadre
			If uneColonne.Style IsNot Nothing AndAlso uneColonne.Style.Cadre.HasValue Then
				cadre = uneColonne.Style.Cadre.Value
			Else
				' Without a header border setting, the first column gets none and the others a
				' full frame.
				If compteurColonne = 1 Then
					cadre = CST_imp_cadre.CST_IMP_cadre_aucun
				Else
					cadre = CST_imp_cadre.CST_IMP_cadre_Cadre_Entier
				End If
			End If
			If uneColonne.Style IsNot Nothing AndAlso uneColonne.Style.Alignement.HasValue Then
				alignement = uneColonne.Style.Alignement.Value
			Else
				alignement = uneColonne.AlignementDefaut
			End If
			If uneColonne.Style IsNot Nothing AndAlso uneColonne.Style.StyleTexte.HasValue Then
				styleTexte = uneColonne.Style.StyleTexte.Value
			Else
				styleTexte = uneColonne.StyleTexteDefaut
			End If
			' Header colours go into the font field as "cf" background and "ct" text colour,
			' separated by a space.
			couleursEntete = String.Empty
			If uneColonne.Style IsNot Nothing AndAlso uneColonne.Style.CouleurFond.HasValue Then
				couleursEntete &= "cf" & Utilitaire.CouleurVersChaine(uneColonne.Style.CouleurFond.Value)
			End If
			If uneColonne.Style IsNot Nothing AndAlso uneColonne.Style.CouleurTexte.HasValue Then
				If couleursEntete.Length > 0 Then couleursEntete &= " "
				couleursEntete &= "ct" & Utilitaire.CouleurVersChaine(uneColonne.Style.CouleurTexte.Value)
			End If
			Tableau_titre(compteurLigne, compteurColonne, uneColonne.Nom, uneColonne.LargeurImpression,
						  CST_Imp_pagination.cst_imp_pagination_Tableau, cadre,
						  styleTexte, alignement, couleursEntete, 0)
			compteurColonne += 1
		Next
		compteurLigne = 1
		compteurColonne = 1
		For Each uneColonne In ipTableau.ListeColonne
			compteurLigne = 1
			For Each uneCase As TableauSimple.CaseTableau In uneColonne.ListeLigne
				' Default cell border is left and right (8 + 2 = 10), plus top on the first row
				' and bottom on the last; a one-row column gets all four (15). A cell border
				' setting replaces this entirely.
				Dim cadre As CST_imp_cadre = CST_imp_cadre.CST_IMP_Sans_Haut_Sans_Bas
				If compteurLigne = 1 Then cadre = cadre Or CST_imp_cadre.CST_IMP_cadre_haut
				If compteurLigne = uneColonne.ListeLigne.Count Then cadre = cadre Or CST_imp_cadre.CST_IMP_cadre_bas
				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.Cadre.HasValue Then
					cadre = uneCase.Style.Cadre.Value
				End If

				Dim valeur As String
				Dim formatage As String
				' A cell format wins even when it is an empty string; the column format only
				' counts when non-empty, and "#" is the last resort, which prints 0 as an empty
				' string and 1234.4 as "1234".
				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.FormatChaine IsNot Nothing Then
					formatage = uneCase.Style.FormatChaine
				ElseIf Not String.IsNullOrEmpty(uneColonne.FormatChaineDefaut) Then
					formatage = uneColonne.FormatChaineDefaut
				Else
					formatage = "#"
				End If
				' Cells holding text, or a NaN value, print their name instead of a number.
				If Not String.IsNullOrEmpty(uneCase.Nom) OrElse Double.IsNaN(uneCase.Valeur) Then
					valeur = uneCase.Nom
				Else
					valeur = uneCase.Valeur.ToString(formatage)
				End If


				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.Alignement.HasValue Then
					alignement = uneCase.Style.Alignement.Value
				Else
					alignement = uneColonne.AlignementDefaut
				End If
				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.StyleTexte.HasValue Then
					styleTexte = uneCase.Style.StyleTexte.Value
				Else
					styleTexte = uneColonne.StyleTexteDefaut
				End If

				Dim intituleEtStyle As String
				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.CouleurFond.HasValue Then
					intituleEtStyle = "cf" & Utilitaire.CouleurVersChaine(uneCase.Style.CouleurFond.Value)
				Else
					' With Alterne1, even rows without their own background get the light grey
					' "cf#f5f5f5"; any other alternation value is logged and left plain.
					Select Case ipTableau.LignesAlterness
						Case TableauSimple.EnumTableauSimpleLignesAlternees.Alterne1
							If compteurLigne Mod 2 = 0 Then
								intituleEtStyle = "cf#f5f5f5"
							Else
								intituleEtStyle = String.Empty
							End If
						Case TableauSimple.EnumTableauSimpleLignesAlternees.NonAlterne
							intituleEtStyle = String.Empty
						Case Else
							Loggeur.NotifierErr("Type d'alternance non géré")
							intituleEtStyle = String.Empty
					End Select
				End If
				If uneCase.Style IsNot Nothing AndAlso uneCase.Style.CouleurTexte.HasValue Then
					If intituleEtStyle.Length > 0 Then intituleEtStyle &= " "
					intituleEtStyle &= "ct" & Utilitaire.CouleurVersChaine(uneCase.Style.CouleurTexte.Value)
				End If
				Tableau_Donnee(compteurLigne, compteurColonne, valeur, CST_Imp_pagination.cst_imp_pagination_Donnee_numerique,
							   cadre, styleTexte, alignement, intituleEtStyle, 0, -1)
				compteurLigne += 1
			Next
			compteurColonne += 1
		Next

	End Sub

#Region "New Tableau"

	''' <summary>
	''' Table described column by column: each column holds its own list of cells, and a row is the
	''' set of same-index cells across columns.
	''' </summary>
	Public Class TableauSimple

		Public Enum EnumTableauSimpleLignesAlternees
			NonAlterne
			Alterne1
		End Enum

		Public Enum EnumElementTableau
			EETIntitule
			EETTaille
		End Enum

		Private ReadOnly mrListeColonne As New List(Of ColonneTableau)
		Private mstLignesAlterness As EnumTableauSimpleLignesAlternees = EnumTableauSimpleLignesAlternees.NonAlterne

		Public Sub New(ParamArray ipListeColonne() As ColonneTableau)
			AjouterColonne(ipListeColonne)
		End Sub
		Public Sub New(ParamArray ipListeIntituleColonne() As String)
			AjouterColonne(ipListeIntituleColonne)
		End Sub

		Public ReadOnly Property ListeColonne As List(Of ColonneTableau)
			Get
				Return mrListeColonne
			End Get
		End Property

		''' <summary>
		''' Columns made from names alone get width -1 (keep the default position), no format,
		''' normal style and left alignment.
		''' </summary>
		Public Sub AjouterColonne(ParamArray ipListeIntituleColonne() As String)
			For Each lcstr As String In ipListeIntituleColonne
				mrListeColonne.Add(New ColonneTableau(lcstr, -1, String.Empty, EnumStyle.Normal, EnumAlignement.Gauche, Nothing))
			Next
		End Sub

		Public Sub AjouterColonne(ParamArray ipListeNomColonne() As ColonneTableau)
			For Each lcstr As ColonneTableau In ipListeNomColonne
				mrListeColonne.Add(lcstr)
			Next
		End Sub

		''' <summary>
		''' Widths apply in column order; extra values are ignored and columns without one get -1.
		''' </summary>
		Public Sub InitialiserLargeurColonne(ParamArray ipLargeurColonne As Integer())
			For i As Integer = 0 To mrListeColonne.Count - 1
				If i < ipLargeurColonne.Length Then
					mrListeColonne(i).LargeurImpression = ipLargeurColonne(i)
				Else
					mrListeColonne(i).LargeurImpression = -1
				End If
			Next
		End Sub

		''' <summary>
		''' Missing formats become empty, which AjouterTableau replaces by the default "#".
		''' </summary>
		Public Sub InitialiserFormatColonne(ParamArray ipFormatColonne As String())
			For i As Integer = 0 To mrListeColonne.Count - 1
				If i < ipFormatColonne.Length Then
					mrListeColonne(i).FormatChaineDefaut = ipFormatColonne(i)
				Else
					mrListeColonne(i).FormatChaineDefaut = String.Empty
				End If
			Next
		End Sub

		''' <summary>
		''' Adds one cell to every column. Strings become names with a NaN value; other values are
		''' converted to Double; columns beyond the given values get 0, which the default format
		''' prints as empty. Extra values are ignored.
		''' </summary>
		Public Sub AjouterLigne(ParamArray ipValeur As Object())
			For i As Integer = 0 To mrListeColonne.Count - 1
				Dim uneCase As New CaseTableau
				If i < ipValeur.Length Then
					If TypeOf ipValeur(i) Is String Then
						uneCase.Nom = ipValeur(i).ToString
						uneCase.Valeur = Double.NaN
					Else
						uneCase.Valeur = Convert.ToDouble(ipValeur(i))
					End If
				Else
					uneCase.Valeur = 0
				End If
				mrListeColonne(i).ListeLigne.Add(uneCase)
			Next
		End Sub

		Public Property LignesAlterness As EnumTableauSimpleLignesAlternees
			Get
				Return mstLignesAlterness
			End Get
			Set(ipValue As EnumTableauSimpleLignesAlternees)
				mstLignesAlterness = ipValue
			End Set
		End Property

		''' <summary>
		''' Holds a column's cells and the defaults its cells fall back on; Style carries the header
		''' cell settings.
		''' </summary>
		Public Class ColonneTableau : Inherits Colonne
			Private ReadOnly mrListeCase As New List(Of CaseTableau)
			Private mstrNom As String = String.Empty
			''' <summary>
			''' The parameterless constructor leaves width 0, which Tableau_titre stores as position
			''' 0, while the named constructor defaults to -1.
			''' </summary>
			Private miLargeurImpression As Integer = 0
			Private mstrFormatChaine As String = String.Empty
			Private mtitStyleTexteDefaut As EnumStyle = EnumStyle.Normal
			Private mtitAlignementDefaut As EnumAlignement = EnumAlignement.Gauche
			Private mrStyleEntete As New StyleCase
			''' <summary>
			''' Pre-fills the column with blank cells.
			''' </summary>
			Public Sub New(ipNombreLigne As Integer)
				For i As Integer = 1 To ipNombreLigne
					mrListeCase.Add(New CaseTableau)
				Next
			End Sub
			Public Sub New()
			End Sub
			Public Sub New(ipNom As String, Optional ipLargeurImpression As Integer = -1, Optional ipFormatDefaut As String = "",
						   Optional ipStyleTexteDefaut As EnumStyle = EnumStyle.Normal, Optional ipAlignementDefaut As EnumAlignement = EnumAlignement.Gauche,
						   Optional ipStyleEntete As StyleCase = Nothing)
				Nom = ipNom
				LargeurImpression = ipLargeurImpression
				FormatChaineDefaut = ipFormatDefaut
				StyleTexteDefaut = ipStyleTexteDefaut
				AlignementDefaut = ipAlignementDefaut
				' Keeps the fresh StyleCase when none is given, so Style is not Nothing right
				' after construction.
				If ipStyleEntete IsNot Nothing Then Style = ipStyleEntete
			End Sub

			Public ReadOnly Property ListeLigne As List(Of CaseTableau)
				Get
					Return mrListeCase
				End Get
			End Property

			Public Property Nom As String
				Get
					Return mstrNom
				End Get
				Set(ipValue As String)
					mstrNom = ipValue
				End Set
			End Property
			Public Property LargeurImpression As Integer
				Get
					Return miLargeurImpression
				End Get
				Set(ipValue As Integer)
					miLargeurImpression = ipValue
				End Set
			End Property
			Public Property FormatChaineDefaut As String
				Get
					Return mstrFormatChaine
				End Get
				Set(ipValue As String)
					mstrFormatChaine = ipValue
				End Set
			End Property
			Public Property StyleTexteDefaut As EnumStyle
				Get
					Return mtitStyleTexteDefaut
				End Get
				Set(ipValue As EnumStyle)
					mtitStyleTexteDefaut = ipValue
				End Set
			End Property
			Public Property AlignementDefaut As EnumAlignement
				Get
					Return mtitAlignementDefaut
				End Get
				Set(ipValue As EnumAlignement)
					mtitAlignementDefaut = ipValue
				End Set
			End Property

			Public Property Style As StyleCase
				Get
					Return mrStyleEntete
				End Get
				Set(ipValue As StyleCase)
					mrStyleEntete = ipValue
				End Set
			End Property

		End Class

		''' <summary>
		''' Each setting is nullable; Nothing makes AjouterTableau fall back to the column default
		''' or its own default.
		''' </summary>
		Public Class StyleCase
			Private mrCadre As CST_imp_cadre?
			Private mstCouleurFond As Color? = Nothing
			Private mstCouleurTexte As Color? = Nothing
			Private mstrFormatChaine As String = Nothing
			Private mtitStyleTexte As EnumStyle? = Nothing
			Private mtitAlignement As EnumAlignement? = Nothing

			Public Property Cadre As CST_imp_cadre?
				Get
					Return mrCadre
				End Get
				Set(ipValue As CST_imp_cadre?)
					mrCadre = ipValue
				End Set
			End Property

			Public Property CouleurFond As Color?
				Get
					Return mstCouleurFond
				End Get
				Set(ipValue As Color?)
					mstCouleurFond = ipValue
				End Set
			End Property

			Public Property CouleurTexte As Color?
				Get
					Return mstCouleurTexte
				End Get
				Set(ipValue As Color?)
					mstCouleurTexte = ipValue
				End Set
			End Property

			Public Property FormatChaine As String
				Get
					Return mstrFormatChaine
				End Get
				Set(ipValue As String)
					mstrFormatChaine = ipValue
				End Set
			End Property
			Public Property StyleTexte As EnumStyle?
				Get
					Return mtitStyleTexte
				End Get
				Set(ipValue As EnumStyle?)
					mtitStyleTexte = ipValue
				End Set
			End Property

			Public Property Alignement As EnumAlignement?
				Get
					Return mtitAlignement
				End Get
				Set(ipValue As EnumAlignement?)
					mtitAlignement = ipValue
				End Set
			End Property

		End Class

		Public Class CaseTableau : Inherits Ligne

			''' <summary>
			''' Each cell starts with its own empty StyleCase, so setting one cell's style does not
			''' touch other cells.
			''' </summary>
			Private mrStyle As New StyleCase

			Public Property Style As StyleCase
				Get
					Return mrStyle
				End Get
				Set(ipValue As StyleCase)
					mrStyle = ipValue
				End Set
			End Property
		End Class

	End Class

#End Region

End Class
