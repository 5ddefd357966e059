' Acts as the COM entry point that opens, creates, saves and closes a library file, then hands out
' XComTable wrappers over its tables. Opening loads a configuration first, then reads the file in
' one of two ways chosen by its extension. Files ending in ".scx" go through a cat-file reader
' with a ContexteBiblio; other files are opened directly as an XBib. Sauver repeats the same
' extension test on the stored path to pick the matching writer. The four fields are shared state
' that a successful open or create must fill before Sauver or RecupererTable is called, because
' both use mpXBib without checking it.
Imports BeldaTia
Imports lcpcat
Imports System.Runtime.InteropServices

<ComClass(XComBib.ClassId, XComBib.InterfaceId, XComBib.EventsId)> _
Public Class XComBib

#Region "Identifiants"
    ''' <summary>
    ''' These GUIDs are the identities COM clients register and bind to, so they must stay stable
    ''' between builds.
    ''' </summary>
    Public Const ClassId As String = "17d6cd37-5131-454d-a681-e972b78fd185"
    Public Const InterfaceId As String = "755bfb6d-6b80-42ad-95ec-fc2d09ff33da"
    Public Const EventsId As String = "d7b6d9ec-19e3-4cdd-b2ba-bc2fde0d9394"
#End Region

    Private mpContexte As lcpcat.ContexteBiblio
    Private mpConfiguration As XConfiguration
    Private mpXBib As XBib
    Private mpChemin As String

    ''' <summary>
    ''' COM creates the class through this public parameterless constructor, which calls
    ''' Tools.AddPrivateBinPath before anything else.
    ''' </summary>
    Public Sub New()
        Tools.AddPrivateBinPath()
    End Sub

    ''' <summary>
    ''' Friend accessor that XComEnregistrement.Dupliquer uses to reach the XBib of the destination
    ''' library.
    ''' </summary>
    Friend Function GetLibrary() As XBib
        Return mpXBib
    End Function
    ''' <summary>
    ''' Indique la version minimum de gfxGate compatible avec cette version de gfxpat
    ''' 0: Initial
    ''' 1: Utilisation de DbLong au lieu de DbInt
    ''' 2: Ajout du scx (Rétrocompatible, ne nécessite aucune modification GFX Gate)
    ''' </summary>
    Public ReadOnly Property VersionCompat() As Integer
        Get
            Return 2
        End Get
    End Property
    Public Function OuvrirScx(ByVal ipChemin As String, ByVal ipCheminBecpnet As String, ByVal ipCode As String, ByVal ipCx As String) As Boolean
        ' Closes any library already open, so a failed open leaves the object empty rather than
        ' still holding the previous file.
        Me.Fermer()
        ' A missing file throws, while a configuration that fails to load only makes the call
        ' return False.
        If IO.File.Exists(ipChemin) Then
            mpConfiguration = XConfiguration.Charger(ipCheminBecpnet, ipCode)
            If Not mpConfiguration Is Nothing Then
                mpChemin = ipChemin
                ' The test ignores case, so "DATA.SCX" takes the cat-file branch.
                If Not ipChemin.EndsWith(".scx", StringComparison.InvariantCultureIgnoreCase) Then
                    mpXBib = New XBib(mpConfiguration, ipChemin, False, ipCx)
                    ' A read-only library cannot be made compatible. Every field is reset here, so
                    ' the call returns False and the object stays closed.
                    If mpXBib.EstLectureSeule Then
                        Loggeur.NotifierErr("Impossible de convertir un fichier actuellement ouvert en gfxPat")
                        mpXBib.Fermer()
                        mpXBib = Nothing
                        mpChemin = String.Empty
                        mpConfiguration = Nothing
                    Else
                        mpXBib.RendreCompatible(mpConfiguration)
                    End If
                Else
                    ' mpContexte is set only on this branch, and Sauver needs it to write a ".scx"
                    ' file.
                    mpContexte = New ContexteBiblio(ipCheminBecpnet)
                    Dim vLecteurCat As New GestionFichierCat.LecteurFichierCat(ipChemin, mpContexte)
                    mpXBib = vLecteurCat.RecupererXBib(mpConfiguration)
                End If
            End If

            ' Returns False when the configuration fails to load, when the file is read-only, or
            ' when the reader returns no library.
            Return Not mpXBib Is Nothing
        Else
            Throw New Exception(String.Format("Le fichier {0} n'existe pas", ipChemin))
        End If
    End Function
    Public Function Ouvrir(ByVal ipChemin As String, ByVal ipCheminBecpnet As String, ByVal ipCode As String) As Boolean
        Return Me.OuvrirScx(ipChemin, ipCheminBecpnet, ipCode, String.Empty)
    End Function
    Public Function CreerXml(ByVal ipChemin As String, ByVal ipCheminBecpnet As String, ByVal ipCode As String) As Boolean
        ' Unlike OuvrirScx, any failure here is logged and reported as False instead of being
        ' thrown.
        Try
            Me.Fermer()
            mpConfiguration = XConfiguration.Charger(ipCheminBecpnet, ipCode)
            If Not mpConfiguration Is Nothing Then
                mpChemin = ipChemin
                mpXBib = mpConfiguration.CreerBibliotheque(True)
                mpXBib.Sauver(ipChemin)
            End If
            Return Not mpXBib Is Nothing
        Catch ex As Exception
            Loggeur.NotifierErr(ex)
            Return False
        End Try
    End Function
    Public Sub Sauver()
        ' Requires a prior successful open or create, because mpChemin and mpXBib are used
        ' unchecked. ".scx" paths are regenerated through the context using the configuration
        ' code.
        If Not mpChemin.EndsWith(".scx", StringComparison.InvariantCultureIgnoreCase) Then
            mpXBib.Sauver()
        Else
            mpContexte.EnregistreurFichierCat.GenererFichierCat(mpChemin, mpXBib, mpConfiguration.Code)
        End If
    End Sub
    Public Function RecupererTable(ByVal ipNomTable As String) As XComTable
        Dim vXTable As XTable = mpXBib.RecupererTable(ipNomTable)
        Return New XComTable(vXTable)
    End Function
    Public Sub Fermer()
        ' Does nothing when no library is open. mpChemin is not cleared.
        If Not mpXBib Is Nothing Then
            mpXBib.Fermer()
            mpXBib = Nothing
            mpContexte = Nothing
            mpConfiguration = Nothing
        End If
    End Sub
End Class
