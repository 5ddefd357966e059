Imports GfxGateway

''' <summary>
''' Each test runs in its own temporary folder, which the constructor creates and Dispose deletes,
''' so tests never share library files.
''' </summary>
Public Class BibliothequeTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID suffix gives every instance a distinct folder, so concurrent runs cannot overwrite
    ''' each other's files.
    ''' </summary>
    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "gfx_bib_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The Donnees/Config folder beside the test binaries is passed as configuration to every
    ''' CreerXml, Ouvrir and OuvrirScx call.
    ''' </summary>
    Private ReadOnly _Config As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Donnees", "Config")

    Public Sub New()
        Directory.CreateDirectory(_Dossier)
    End Sub

    ''' <summary>
    ''' Read-only attributes are cleared first because one test marks its copy read-only, and
    ''' Directory.Delete fails on read-only files.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each _Fichier In Directory.GetFiles(_Dossier)
            File.SetAttributes(_Fichier, FileAttributes.Normal)
        Next
        Directory.Delete(_Dossier, True)
    End Sub

    ''' <summary>
    ''' The fixture is copied from Donnees into the test folder so that opening, saving or locking
    ''' it never touches the shared original.
    ''' </summary>
    Private Function Copier(ByVal ipNom As String) As String
        Dim _Chemin = Path.Combine(_Dossier, ipNom)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Donnees", ipNom), _Chemin)
        Return _Chemin
    End Function

    ''' <summary>
    ''' This asserts that creation with code "BIB" succeeds, so a broken configuration fails the
    ''' calling test at this point.
    ''' </summary>
    Private Function Creer(ByVal ipNom As String) As XComBib
        Dim _Bib As New XComBib
        Assert.True(_Bib.CreerXml(Path.Combine(_Dossier, ipNom), _Config, "BIB"))
        Return _Bib
    End Function

    ''' <summary>
    ''' CreerElement only builds the record and AjouterElement stores it in the table. The record is
    ''' returned so that callers can keep setting values on it.
    ''' </summary>
    Private Shared Function Ajouter(ByVal ipTable As XComTable, ByVal ipTitre As String, ByVal ipPages As Integer) As XComEnregistrement
        Dim _Enr = ipTable.CreerElement()
        _Enr.DefinirValeurString("Titre", ipTitre)
        _Enr.DefinirValeurInteger("Pages", ipPages)
        ipTable.AjouterElement(_Enr)
        Return _Enr
    End Function

    <Fact>
    Public Sub CreerXml_CreeLaBibliothequeOuRefuseUnCodeInconnu()
        Dim _Chemin = Path.Combine(_Dossier, "neuve.xml")
        Dim _Bib As New XComBib
        ' Fermer on an instance that was never opened is accepted, and CreerXml still works
        ' afterwards.
        _Bib.Fermer()

        Assert.True(_Bib.CreerXml(_Chemin, _Config, "BIB"))
        Assert.True(File.Exists(_Chemin))
        Assert.Empty(_Bib.RecupererTable("Auteur").RecupererListeElement())
        ' An unknown library code makes CreerXml return False and leaves no file on disk.
        Assert.False(_Bib.CreerXml(Path.Combine(_Dossier, "autre.xml"), _Config, "INCONNU"))
        Assert.False(File.Exists(Path.Combine(_Dossier, "autre.xml")))
    End Sub

    <Fact>
    Public Sub Ouvrir_RendCompatibleRefuseLaLectureSeuleEtLesFichiersAbsents()
        Dim _Chemin = Copier("ancienne.xml")
        Dim _Bib As New XComBib

        Assert.True(_Bib.Ouvrir(_Chemin, _Config, "BIB"))
        Assert.Empty(_Bib.RecupererTable("Auteur").RecupererListeElement())
        ' The old-format file opens with its records intact; record 3 of Ouvrage reads Pages 120.
        Assert.Equal(120, _Bib.RecupererTable("Ouvrage").RecupererElement(3).RecupererValeurInteger("Pages"))

        File.SetAttributes(_Chemin, FileAttributes.ReadOnly)
        ' A read-only file is refused with False, and the library opened just before is dropped,
        ' so GetLibrary gives Nothing.
        Assert.False(_Bib.Ouvrir(_Chemin, _Config, "BIB"))
        Assert.Null(_Bib.GetLibrary())

        Dim _Absent = Path.Combine(_Dossier, "absente.xml")
        ' A missing file throws a plain Exception naming the path rather than returning False.
        Dim _Erreur = Assert.Throws(Of Exception)(Function() _Bib.Ouvrir(_Absent, _Config, "BIB"))
        Assert.Equal(String.Format("Le fichier {0} n'existe pas", _Absent), _Erreur.Message)
    End Sub

    <Fact>
    Public Sub Table_CreeAjouteRetrouveEtFiltreLesEnregistrements()
        Dim _Table = Creer("table.xml").RecupererTable("Ouvrage")
        Dim _Premier = Ajouter(_Table, "Alpha", 10)
        Dim _Second = Ajouter(_Table, "Beta", 20)
        Ajouter(_Table, "Alpha", 30)

        ' A new table numbers its records from 1 in the order they are added, so the second record
        ' gets Id 2.
        Assert.Equal(2, _Second.Id)
        Assert.Equal("Beta", _Table.RecupererElement(2).RecupererValeurString("Titre"))
        Assert.Null(_Table.RecupererElement(99))
        Assert.Equal(3, _Table.RecupererListeElement().Cast(Of XComEnregistrement)().Count())
        Dim _Filtre = _Table.RecupererListeElementFiltre("Titre", "Alpha").Cast(Of XComEnregistrement)()
        Assert.Equal({1, 3}, _Filtre.Select(Function(e) e.Id).ToArray())
        ' The filter matches whole values: Pages 10 does not match "1", so the result is empty.
        Assert.Empty(_Table.RecupererListeElementFiltre("Pages", "1"))

        ' Le wrapper de l'appelant pointe sur l'enregistrement gardé par la table.
        _Premier.DefinirValeurString("Titre", "Modifié")
        Assert.Equal("Modifié", _Table.RecupererElement(1).RecupererValeurString("Titre"))
    End Sub

    <Fact>
    Public Sub Enregistrement_ValeursTypeesSuppressionEtDuplication()
        Dim _Source = Creer("source.xml")
        Dim _Enr = Ajouter(_Source.RecupererTable("Ouvrage"), "Gamma", 5)
        ' This replaces the Pages value that Ajouter stored as an Integer.
        _Enr.DefinirValeurLong("Pages", 123456)
        _Enr.DefinirValeurDouble("Prix", 12.5)
        _Enr.DefinirValeurBoolean("Disponible", False)

        Assert.Equal(123456, _Enr.RecupererValeurLong("Pages"))
        Assert.Equal(12.5, _Enr.RecupererValeurDouble("Prix"))
        ' False is stored as the string "N", and the string "X" then reads back as True.
        Assert.Equal("N", _Enr.RecupererValeurString("Disponible"))
        Assert.False(_Enr.RecupererValeurBoolean("Disponible"))
        _Enr.DefinirValeurString("Disponible", "X")
        Assert.True(_Enr.RecupererValeurBoolean("Disponible"))
        ' A field the record does not hold reads as 0 instead of throwing.
        Assert.Equal(0, _Enr.RecupererValeurInteger("Titre2"))
        Assert.NotNull(_Enr.RecupererTable("Auteur"))

        Dim _Dest = Creer("dest.xml")
        Ajouter(_Dest.RecupererTable("Ouvrage"), "Déjà là", 1)
        Dim _NouvelId = _Enr.Dupliquer("IdParent", 42, _Dest)
        ' The destination already holds one record, so the duplicate gets Id 2 and receives
        ' IdParent 42 on top of the copied fields.
        Assert.Equal(2, _NouvelId)
        Dim _Copie = _Dest.RecupererTable("Ouvrage").RecupererElement(_NouvelId)
        Assert.Equal("Gamma", _Copie.RecupererValeurString("Titre"))
        Assert.Equal(42, _Copie.RecupererValeurInteger("IdParent"))

        _Enr.Supprimer()
        Assert.Null(_Source.RecupererTable("Ouvrage").RecupererElement(1))
    End Sub

    <Fact>
    Public Sub Sauver_XmlPuisRouvrirRelitCeQuiAEteEcrit()
        Dim _Chemin = Path.Combine(_Dossier, "relue.xml")
        Dim _Bib = Creer("relue.xml")
        Ajouter(_Bib.RecupererTable("Ouvrage"), "Delta", 7)
        ' Sauver writes to the path given to CreerXml, and Fermer releases it before the second
        ' instance reopens it.
        _Bib.Sauver()
        _Bib.Fermer()

        Dim _Relue As New XComBib
        Assert.True(_Relue.Ouvrir(_Chemin, _Config, "BIB"))
        Assert.Equal("Delta", _Relue.RecupererTable("Ouvrage").RecupererElement(1).RecupererValeurString("Titre"))
    End Sub

    <Fact>
    Public Sub Sauver_ScxPuisRouvrirRelitCeQuiAEteEcrit()
        Dim _Chemin = Copier("ancienne.scx")
        Dim _Bib As New XComBib
        Assert.True(_Bib.OuvrirScx(_Chemin, _Config, "BIB", String.Empty))
        Assert.Equal("Ancien", _Bib.RecupererTable("Ouvrage").RecupererElement(3).RecupererValeurString("Titre"))
        Dim _Nouveau = Ajouter(_Bib.RecupererTable("Auteur"), "sans titre", 0)
        _Nouveau.DefinirValeurString("Nom", "Durand")
        _Bib.Sauver()
        _Bib.Fermer()

        Dim _Relue As New XComBib
        Assert.True(_Relue.OuvrirScx(_Chemin, _Config, "BIB", String.Empty))
        ' After a save in the SCX format, both the new Auteur record and the existing Ouvrage
        ' record 3 read back.
        Assert.Equal("Durand", _Relue.RecupererTable("Auteur").RecupererElement(1).RecupererValeurString("Nom"))
        Assert.Equal("Ancien", _Relue.RecupererTable("Ouvrage").RecupererElement(3).RecupererValeurString("Titre"))
    End Sub
End Class
