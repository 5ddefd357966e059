' Exposes to COM clients a set of helper operations: GDI+ image compositing, resizing and text
' rendering, UTF-8 to Latin text conversion, Base64 helpers, wait-display control, XML posting to
' web services, XML reorganisation through XmlConfigMerger, and report and attestation submission
' over HTTP. Image methods load files, draw through a Graphics object and save with the format
' chosen by FormatVbVersNetImage. EnvoyerRset builds a plain XML or zipped payload and passes it
' to EnvoyerFichierAuSite, whose response bytes and content type decide between writing a PDF and
' returning a message. The only instance state is the exception list read by ReorganiserXmlV116,
' which DefinirListeExceptionCollectionXmlV116 must set beforehand if the defaults are not wanted.
' Several methods report failure through a Boolean or a message string instead of throwing.
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Xml.Linq
Imports System.Net
Imports System.Text
Imports Ionic.Zip
Imports lcpui

<ComClass(Tools.ClassId, Tools.InterfaceId, Tools.EventsId)> _
<System.ComponentModel.DesignerCategory("")> _
Partial Public Class Tools

    ''' <summary>
    ''' Class, interface and events identifiers consumed by the ComClass attribute above; COM
    ''' clients bind to these values, so changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "280cbd4a-1a3f-45ae-bc7a-1d68c9a74928"
    Public Const InterfaceId As String = "aa8d2e44-3a79-41b1-8ab1-24685c9ed91f"
    Public Const EventsId As String = "f3cfc814-0ae1-4e11-862a-dcc3be5af6a1"

#Region "Types"
    ''' <summary>
    ''' Resize modes with fixed integer values so COM callers can pass plain numbers: 0 uses the
    ''' given width and height as they are, 1 keeps the aspect ratio from the width alone.
    ''' </summary>
    Public Enum EnumMethodeRedim
        CstRedimLargeurHauteur = 0
        CstRedimLargeur = 1
    End Enum

    ''' <summary>
    ''' Output formats mapped to GDI+ formats by FormatVbVersNetImage; the values are fixed for
    ''' callers passing integers, and any value outside these falls back to JPEG.
    ''' </summary>
    Public Enum EnumFormatImage
        CstJpg = 0
        CstBmp = 1
        CstPng = 2
        CstGif = 3
    End Enum

    ' Client Web affectant le délai ASP.NET par défaut de 100 sec
    ' par une nouvelle valeur passée en paramètre
    Private NotInheritable Class TimeoutWebClient
        Inherits WebClient

        ''' <summary>
        ''' Milliseconds applied to every request this client creates; the constructor starts it at
        ''' 100000, and GetWebRequest copies it onto each request.
        ''' </summary>
        Private _Timeout As Integer

        Public Sub New()
            MyBase.New()
            Timeout = 100000
        End Sub

        Public Property Timeout As Integer
            Get
                Return _Timeout
            End Get
            Set(value As Integer)
                _Timeout = value
            End Set
        End Property

        ''' <summary>
        ''' WebClient builds a new WebRequest for each operation, so this hook is where the Timeout
        ''' value reaches the actual request; a Nothing request is returned untouched.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ipAddress As Uri) As WebRequest
            Dim _WebRequest As WebRequest
            _WebRequest = MyBase.GetWebRequest(ipAddress)
            If Not (_WebRequest Is Nothing) Then
                _WebRequest.Timeout = Timeout
            End If
            Return _WebRequest
        End Function

    End Class

#End Region

#Region "Variables privées"
    ''' <summary>
    ''' Element names handed to XmlConfigMerger; stays Nothing until
    ''' DefinirListeExceptionCollectionXmlV116 or the first ReorganiserXmlV116 call fills it, and is
    ''' kept per instance for later calls.
    ''' </summary>
    Private _ListeExceptionCollectionXmlV116 As Specialized.StringCollection = Nothing
#End Region

#Region "Constructeur"
    ''' <summary>
    ''' Each new instance adjusts the application domain's probing path before any method runs.
    ''' </summary>
    Public Sub New()
        AddPrivateBinPath()
    End Sub
#End Region

#Region "Methodes statiques"
    ''' <summary>
    ''' Shared and Friend, so other classes of the assembly can run it without an instance. With no
    ''' private path yet it appends \Bin\; otherwise it appends \ only when the existing path does
    ''' not already contain \Bin\.
    ''' </summary>
    Friend Shared Sub AddPrivateBinPath()
        Const _CheminBin As String = "\Bin\"

        If AppDomain.CurrentDomain.SetupInformation.PrivateBinPath Is Nothing Then
            AppDomain.CurrentDomain.AppendPrivatePath(_CheminBin)
        ElseIf Not AppDomain.CurrentDomain.SetupInformation.PrivateBinPath.Contains(_CheminBin) Then
            AppDomain.CurrentDomain.AppendPrivatePath("\")
        End If
    End Sub

#End Region

#Region "Méthodes Tools"

    ''' <summary>
    ''' A constant, independent of any instance state.
    ''' </summary>
    Public ReadOnly Property VersionCompat As Integer
        Get
            Return 11
        End Get
    End Property

    ''' <summary>
    ''' Fusionne 2 images 
    ''' </summary>
    ''' <param name="ipCheminImage1">Image 1</param>
    ''' <param name="ipCheminImage2">Image à copier sur l'image 1</param>
    ''' <param name="ipX">Position d'insertion X de l'image 2</param>
    ''' <param name="ipY">Position d'insertion Y de l'Image 2</param>
    ''' <param name="ipCheminDest">Chemin de destination de la nouvelle image</param>
    ''' <returns></returns>
    Public Function AdditionnerImage(ipCheminImage1 As String, ipCheminImage2 As String, ipX As Integer, ipY As Integer, ipCheminDest As String) As Boolean

        ' Both sources must exist or the method returns False with no output; once loaded,
        ' decoding, drawing and saving errors are not caught and reach the caller, and
        ' Graphics.FromImage throws for indexed-pixel images such as many GIFs.
        If File.Exists(ipCheminImage1) AndAlso File.Exists(ipCheminImage2) Then
            Dim _Img1 As System.Drawing.Image = Bitmap.FromFile(ipCheminImage1)
            Dim _Img2 As System.Drawing.Image = Bitmap.FromFile(ipCheminImage2)

            Dim _g As Graphics = Graphics.FromImage(_Img1)
            ' Image 2 is drawn with its top-left corner at (ipX, ipY) and anything past image 1's
            ' edges is clipped; at equal resolutions, a 50-pixel-wide stamp at X=780 on an
            ' 800-pixel-wide image shows only 20 columns.
            _g.DrawImage(_Img2, ipX, ipY)
            ' The composite is copied into a separate image so image 1, and the Graphics drawing
            ' on it, can be released before the save.
            Dim _ImgSave As System.Drawing.Image = CType(_Img1.Clone, System.Drawing.Image)
            _Img1.Dispose()

            _g.Dispose()
            _Img2.Dispose()

            _ImgSave.Save(ipCheminDest)
            _ImgSave.Dispose()
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Redimensionne une image
    ''' </summary>
    ''' <returns></returns>
    Public Function RedimensionnerImage(ipNomFichierSource1 As String, ipNomFichierDest1 As String, ipMethode1 As EnumMethodeRedim, ipLargeurPx1 As Integer, ipHauteurPx1 As Integer, ipFormatImage As EnumFormatImage) As Boolean

        ' Returns False both when the source is missing and when any load, resize or save step
        ' throws.
        Dim _OK = File.Exists(ipNomFichierSource1)

        If _OK Then
            Try
                Dim _Img1 = Image.FromFile(ipNomFichierSource1)

                ' In width mode the height follows the aspect ratio: an 800x600 source with width
                ' 200 gives Convert.ToInt32(600 * 200 / 800) = 150. A source no wider than the
                ' target keeps its own size, so this mode never enlarges; the other mode uses both
                ' given sizes and can distort the picture.
                If ipMethode1 = EnumMethodeRedim.CstRedimLargeur Then
                    If _Img1.Width > ipLargeurPx1 Then
                        ipHauteurPx1 = Convert.ToInt32((_Img1.Height * ipLargeurPx1) / _Img1.Width)
                    Else
                        ipLargeurPx1 = _Img1.Width
                        ipHauteurPx1 = _Img1.Height
                    End If
                End If

                ' GenerateThumbnail returns a new bitmap owned here; both it and the loaded source
                ' are disposed after the save.
                Dim _CloneImage = GenerateThumbnail(_Img1, ipLargeurPx1, ipHauteurPx1)

                Dim _Format = FormatVbVersNetImage(ipFormatImage)
                _CloneImage.Save(ipNomFichierDest1, _Format)

                _Img1.Dispose()
                _CloneImage.Dispose()

            Catch ex As Exception
                _OK = False
            End Try
        End If

        Return _OK
    End Function

    ''' <summary>
    ''' Créé une vignette à partir d'une image + un format
    ''' </summary>
    ''' <param name="ipOriginal">Image originale</param>
    ''' <param name="ipLargeurPx1">Largeur en pixel</param>
    ''' <param name="ipHauteurPx1">Hauteur en pixel</param>
    ''' <returns></returns>
    Public Function GenerateThumbnail(ipOriginal As Image, ipLargeurPx1 As Integer, ipHauteurPx1 As Integer) As Image
        ' Stretches the whole original into a new bitmap of exactly the requested size, ignoring
        ' aspect ratio; zero or negative sizes make the Bitmap constructor throw. The caller owns
        ' and must dispose the returned image, while the original is left untouched.
        Dim _Result As New Bitmap(ipLargeurPx1, ipHauteurPx1)
        Dim _grp = Graphics.FromImage(_Result)
        ' High-quality bilinear filtering smooths the scaled pixels; the source rectangle below
        ' covers the full original, so nothing is cropped.
        _grp.InterpolationMode = InterpolationMode.HighQualityBilinear

        _grp.DrawImage(ipOriginal, New Rectangle(0, 0, _Result.Width, _Result.Height),
        0, 0, ipOriginal.Width, ipOriginal.Height, GraphicsUnit.Pixel)

        _grp.Dispose()

        Return _Result
    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-8, rewrites its XML declaration to name iso-8859-1, and writes
    ''' the text with BeldaTia.Utilitaire.EncodageLatin. Source and destination may be the same
    ''' path, since all text is read before the write.
    ''' </summary>
    Public Sub ConvertirUtf8VersLatin(ipNomFichierSource As String, ipNomFichierDest As String)
        Dim _ContenuUt8 = IO.File.ReadAllText(ipNomFichierSource, System.Text.Encoding.UTF8)

        ' The declaration is changed only when the text starts with exactly this lowercase form,
        ' with a space before ?>; other spellings pass through unchanged. The regex then replaces
        ' only that first occurrence (count 1).
        If _ContenuUt8.StartsWith("<?xml version=""1.0"" encoding=""utf-8"" ?>") Then
            Dim _Regex As New Regex("<\?xml version=""1\.0"" encoding=""utf-8"" \?>", RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
            _ContenuUt8 = _Regex.Replace(_ContenuUt8, "<?xml version=""1.0"" encoding=""iso-8859-1"" ?>", 1)
        End If

        IO.File.WriteAllText(ipNomFichierDest, _ContenuUt8, BeldaTia.Utilitaire.EncodageLatin)
    End Sub

    ''' <summary>
    ''' Starts the wait display with the given message; any error is logged and swallowed, and a
    ''' failure of the logger itself is ignored too, so callers never see an exception.
    ''' </summary>
    Public Sub AfficherAttente(ipMsg As String)
        Try
            Attente.Demarrer(Nothing, ipMsg)
        Catch ex As Exception
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Stops the wait display with the same handling as AfficherAttente: log, then ignore.
    ''' </summary>
    Public Sub MasquerAttente()
        Try
            Attente.Arreter()
        Catch ex As Exception
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Accepts either an ARGB integer or an OLE colour: when the top (alpha) byte is 0 the value is
    ''' read as OLE 0x00BBGGRR instead, so 255 gives red, while &amp;HFF0000FF stays opaque blue as
    ''' ARGB.
    ''' </summary>
    Private Function ClrFromInt(i As Integer) As Color
        Dim _Couleur = Color.FromArgb(i)

        If _Couleur.A = 0 Then _Couleur = System.Drawing.ColorTranslator.FromOle(i)

        Return _Couleur
    End Function

    ''' <summary>
    ''' Measures the message with the requested font, sizes a bitmap to the text rotated by 0, 90 or
    ''' -90 degrees, fills the optional background, draws the text and saves it; the final pixel
    ''' size comes back through opLargeurPixel and opHauteurPixel. Any other angle throws after
    ''' measuring, before anything is written.
    ''' </summary>
    Public Sub CreerImageTexte(ipChemin As String, ipMessage As String, ipCouleur As Integer, ipCouleurFond As Integer, ipFonte As String, ipTaille As Single, ipOrientationDegre As Integer, ipFormatImage As EnumFormatImage, ByRef opLargeurPixel As Integer, ByRef opHauteurPixel As Integer)

        ' Allocations d'un objet font pour déterminer la taille du message
        Dim _FontePourDeterminerTaille = New Font(ipFonte, ipTaille)

        ' Les objets Graphics-Bitmap sont requis pour calculer la taille du message
        '  avec la police et non pas les correspondances approximatives. 
        Dim _BitmapPourDeterminerTaille As Bitmap = New Bitmap(32, 32)
        ' The 32x32 bitmap only supplies a Graphics for MeasureString; its size does not limit the
        ' measurement.
        Dim _GraphicsPourDeterminerTaille As Graphics = Graphics.FromImage(_BitmapPourDeterminerTaille)

        Dim _TailleMessage As SizeF = _GraphicsPourDeterminerTaille.MeasureString(ipMessage, _FontePourDeterminerTaille)

        _GraphicsPourDeterminerTaille.Dispose()
        _BitmapPourDeterminerTaille.Dispose()

        ' Détermine la taille exacte du message après la rotation. 
        Dim _Rectangle As RectangleF
        ' For ±90 the width and height swap. After RotateTransform(90) a point (x, y) lands at
        ' (-y, x), so drawing from (0, -H) fills columns 0 to H and rows 0 to W; for -90 it lands
        ' at (y, -x), so starting at (-W, 0) gives the same box. Only X and Y of this rectangle
        ' are used for drawing.
        Select Case ipOrientationDegre
            Case 90
                _Rectangle = New RectangleF(0, -_TailleMessage.Height, _TailleMessage.Height, _TailleMessage.Width)
            Case -90
                _Rectangle = New RectangleF(-_TailleMessage.Width, 0, _TailleMessage.Height, _TailleMessage.Width)
            Case 0
                _Rectangle = New RectangleF(0, 0, _TailleMessage.Width, _TailleMessage.Height)
            Case Else
                Throw New Exception("Orientation de texte non prise en charge")
        End Select

        ' Convert.ToInt32 rounds to the nearest integer, ties to even, so text measuring 120.5 x
        ' 18.4 gives a 120x18 bitmap at 0 degrees, or 18x120 at 90.
        opLargeurPixel = Convert.ToInt32(_Rectangle.Width)
        opHauteurPixel = Convert.ToInt32(_Rectangle.Height)

        ' Construction d'un objet Graphics-Bitmap en utilisant la taille du message. 
        Dim _ImageDefinitive As Bitmap = New Bitmap(opLargeurPixel, opHauteurPixel)

        ' Création de l'objet Graphics définitif qui dessine pour le bitmap.  
        Dim _Graphics = Graphics.FromImage(_ImageDefinitive)

        ' Affiché la couleur de fond du message.
        If ipCouleurFond <> -1 Then
            ' -1 means no background; other values go through ClrFromInt, so white is still
            ' available as &HFFFFFF, read as OLE white. The fill runs before RotateTransform, so
            ' it covers the whole unrotated bitmap.
            Dim _Couleur As System.Drawing.Color = ClrFromInt(ipCouleurFond)
            Dim _backgroundColor As SolidBrush = New SolidBrush(_Couleur)
            _Graphics.FillRectangle(_backgroundColor, 0.0F, 0.0F, _Rectangle.Width, _Rectangle.Height)
            _backgroundColor.Dispose()
        End If

        ' Dessine le texte
        _Graphics.TextRenderingHint = TextRenderingHint.AntiAlias
        ' Applies the orientation to all later drawing; it must come after the background fill and
        ' before DrawString, whose start point was computed for this rotation.
        _Graphics.RotateTransform(CSng(ipOrientationDegre))

        Dim _ColorText As Color = ClrFromInt(ipCouleur)
        Dim _TextBrush As New SolidBrush(_ColorText)

        ' The measuring font is reused for drawing, so the computed size matches the rendered
        ' text; it is disposed only after this call.
        _Graphics.DrawString(ipMessage, _FontePourDeterminerTaille, _TextBrush, _Rectangle.X, _Rectangle.Y)

        ' Sauvegarde l'image dans le format demandé. 
        _ImageDefinitive.Save(ipChemin, FormatVbVersNetImage(ipFormatImage))

        ' Libère les ressources utilisées non gérées
        _TextBrush.Dispose()
        _Graphics.Dispose()
        _ImageDefinitive.Dispose()
        _FontePourDeterminerTaille.Dispose()

    End Sub

    ''' <summary>
    ''' Appelle un WebService qui reçoit en entrée une chaine et retourne
    ''' en sortie une chaine
    ''' </summary>
    ''' <param name="ipUrlWebService">Url du webservice</param>
    ''' <param name="ipNomWebMethod">Nom de la webmethod à appeler</param>
    ''' <param name="ipCheminFichierXml">Chemin d'accès du fichier xml à envoyer</param>
    ''' <param name="opRetour">Retour de l'appel</param>
    ''' <returns></returns>
    Public Function AppelerWebService(ipUrlWebService As String, ipNomWebMethod As String, ipCheminFichierXml As String, ByRef opRetour As String) As Boolean

        ' Posts the XML file as a UTF-8 string with the action header keyed by _SoapActionKey and
        ' returns the response text through opRetour. On any failure the error is logged, its
        ' message goes into opRetour and False is returned, so opRetour is response text only when
        ' the result is True.
        Dim _WebClient As TimeoutWebClient = Nothing

        Try
            Const _SlashInternet = "/"

            ' 1) Chargement du fichier xml 
            Dim _DocumentXmlAEnvoyer = XDocument.Load(ipCheminFichierXml)
            ' The loaded declaration is replaced by one built from _XmlVersion, _XmlEncodage and
            ' _XmlStandalone; XDocument.ToString omits the declaration, so it is prepended by
            ' hand, followed by CRLF.
            _DocumentXmlAEnvoyer.Declaration = New XDeclaration(_XmlVersion, _XmlEncodage, _XmlStandalone)
            Dim _DocumentXmlEnvoye = _DocumentXmlAEnvoyer.Declaration.ToString() & vbCrLf & _DocumentXmlAEnvoyer.ToString()


            ' 3) Appelle du WebService
            _WebClient = New TimeoutWebClient
            _WebClient.Headers.Add(_RequestTypeKey, _RequestTypeValue)
            _WebClient.Headers.Add(_ContentTypeKey, _ContentTypeValue)

            Dim _URL = String.Empty
            ' The method name is wrapped in slashes to form the action value: 'Envoyer' becomes
            ' '/Envoyer/', '/Envoyer/' is kept, and an empty name becomes '/'. A Nothing name
            ' throws here and ends in the general Catch.
            If Not ipNomWebMethod.StartsWith(_SlashInternet) Then
                _URL = _SlashInternet
            End If
            _URL &= ipNomWebMethod
            If Not _URL.EndsWith(_SlashInternet) Then
                _URL &= _SlashInternet
            End If

            _WebClient.Headers.Add(_SoapActionKey, _URL)
            ' BaseAddress is set, but UploadString also receives the full URL, so the request goes
            ' to ipUrlWebService itself.
            _WebClient.BaseAddress = ipUrlWebService
            _WebClient.Encoding = Encoding.UTF8
            ' 1h de timeout
            _WebClient.Timeout = 3600000

            ' Sends a POST, UploadString's default method, and blocks until the whole response is
            ' read or the one-hour timeout expires.
            opRetour = _WebClient.UploadString(ipUrlWebService, _DocumentXmlEnvoye)

            ' 6) Retour Ok
            Return True
        Catch ex As WebException
            ' WebException and other exceptions are handled the same way; the inner Try keeps a
            ' logger failure from replacing the original error.
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try

            opRetour = ex.Message
            Return False
        Catch ex As Exception
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try

            opRetour = ex.Message
            Return False
        Finally
            ' Disposed on both success and failure; the Nothing check covers failures that happen
            ' before the client exists, such as an unreadable XML file.
            If _WebClient IsNot Nothing Then
                _WebClient.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Meme fonction que précédente, mais les paramètres du proxy sont pris en compte automatiquement
    ''' ex : proxy nécessistant une identification
    ''' Appelle un WebService qui reçoit en entrée une chaine et retourne
    ''' en sortie une chaine
    ''' </summary>
    ''' <param name="ipUrlWebService">Url du webservice</param>
    ''' <param name="ipNomWebMethod">Nom de la webmethod à appeler</param>
    ''' <param name="ipCheminFichierXml">Chemin d'accès du fichier xml à envoyer</param>
    ''' <param name="opRetour">Retour de l'appel</param>
    ''' <returns></returns>
    Public Function AppelerWebServiceProxyAuto(ipUrlWebService As String, ipNomWebMethod As String, ipCheminFichierXml As String, ByRef opRetour As String) As Boolean

        ' Same flow as AppelerWebService, except that requests go through the system default
        ' proxy, authenticated with the current user's default credentials.
        Dim _WebClient As TimeoutWebClient = Nothing

        Try
            Const _SlashInternet = "/"

            ' 1) Chargement du fichier xml 
            Dim _DocumentXmlAEnvoyer = XDocument.Load(ipCheminFichierXml)
            _DocumentXmlAEnvoyer.Declaration = New XDeclaration(_XmlVersion, _XmlEncodage, _XmlStandalone)
            Dim _DocumentXmlEnvoye = _DocumentXmlAEnvoyer.Declaration.ToString() & vbCrLf & _DocumentXmlAEnvoyer.ToString()


            ' 3) Appelle du WebService
            _WebClient = New TimeoutWebClient

            ' DefaultWebProxy is a process-wide instance, so setting its Credentials here also
            ' affects other requests in the process that use the default proxy.
            Dim proxy As IWebProxy = WebRequest.DefaultWebProxy()
            proxy.Credentials = CredentialCache.DefaultCredentials
            _WebClient.Proxy = proxy

            _WebClient.Headers.Add(_RequestTypeKey, _RequestTypeValue)
            _WebClient.Headers.Add(_ContentTypeKey, _ContentTypeValue)

            Dim _URL = String.Empty
            If Not ipNomWebMethod.StartsWith(_SlashInternet) Then
                _URL = _SlashInternet
            End If
            _URL &= ipNomWebMethod
            If Not _URL.EndsWith(_SlashInternet) Then
                _URL &= _SlashInternet
            End If

            _WebClient.Headers.Add(_SoapActionKey, _URL)
            _WebClient.BaseAddress = ipUrlWebService
            _WebClient.Encoding = Encoding.UTF8
            ' 1h de timeout
            _WebClient.Timeout = 3600000


            opRetour = _WebClient.UploadString(ipUrlWebService, _DocumentXmlEnvoye)
            ' 6) Retour Ok
            Return True
        Catch ex As WebException
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try

            opRetour = ex.Message
            Return False
        Catch ex As Exception
            Try
                BeldaTia.Loggeur.NotifierErr(ex)
            Catch
            End Try

            opRetour = ex.Message
            Return False
        Finally
            If Not _WebClient Is Nothing Then
                _WebClient.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lecture du contenu d'un fichier à partir de son chemin
    ''' Retour du flux binaire codé en base 64
    ''' </summary>
    ''' <param name="ipCheminFichier">Chemin d'accès au fichier</param>
    ''' <param name="opSortie">Retour sous forme de string du flux</param>
    ''' <returns>Fonction OK ? </returns>
    Public Function EncoderFichierEnBase64(ipCheminFichier As String, ByRef opSortie As String) As Boolean
        ' On failure opSortie holds the exception message rather than Base64 text, so callers must
        ' check the return value first.
        Try
            opSortie = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(ipCheminFichier))
            Return True
        Catch ex As Exception
            opSortie = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Encodes the string's UTF-8 bytes, so 'Hi' gives 'SGk='; DecoderChaineBase64 reverses it. A
    ''' Nothing input throws.
    ''' </summary>
    Public Function EncoderChaineEnBase64(ipChaine As String) As String
        Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(ipChaine))
    End Function

    ''' <summary>
    ''' Expects Base64 of UTF-8 text; invalid Base64 throws FormatException, and bytes that are not
    ''' valid UTF-8 become replacement characters.
    ''' </summary>
    Public Function DecoderChaineBase64(ipChaine As String) As String
        Return System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(ipChaine))
    End Function

    ''' <summary>
    ''' Writes the decoded bytes as they are, creating or overwriting the file; invalid Base64
    ''' throws before the file is touched.
    ''' </summary>
    Public Sub DecoderChaineBase64VersFichier(ipChaine As String, ipCheminCompletFichier As String)
        IO.File.WriteAllBytes(ipCheminCompletFichier, Convert.FromBase64String(ipChaine))
    End Sub

    ''' <summary>
    ''' Définit la liste des exceptions utilisée pour réorganiser le fichier XML des V1.16
    ''' </summary>
    Public Sub DefinirListeExceptionCollectionXmlV116(ipListe As String())

        Try
            BeldaTia.Loggeur.Notifier("DefinirListeExceptionCollectionXmlV116")
        Catch
        End Try

        ' The list is replaced, not extended. It is created before the loop, so an empty array, or
        ' a Nothing argument that throws in the loop, leaves an empty list, and ReorganiserXmlV116
        ' then uses no exceptions instead of its defaults; duplicates are kept.
        _ListeExceptionCollectionXmlV116 = New Specialized.StringCollection
        For Each _ElementSequence In ipListe
            _ListeExceptionCollectionXmlV116.Add(_ElementSequence)
        Next

    End Sub

    ''' <summary>
    ''' Reorganise le fichier XML des V1.16  suite à l'ajout de collectionXXXX
    ''' qui est obligatoire pour le lit logiciel
    ''' </summary>
    Public Sub ReorganiserXmlV116(ipCheminFichierReference As String, ipCheminFichierXsd As String, _
                                  ipCheminFichierSource As String, ipCheminFichierDest As String, _
                                  Optional ipIntegrerInformationComplementaire As Boolean = False)
        ' The nine default element names are used only when no list has been defined; they are
        ' stored in the field, so later calls on this instance reuse them.
        If _ListeExceptionCollectionXmlV116 Is Nothing Then
            _ListeExceptionCollectionXmlV116 = New Specialized.StringCollection
            _ListeExceptionCollectionXmlV116.Add("administrationFichier")
            _ListeExceptionCollectionXmlV116.Add("listeCaracteristiques")
            _ListeExceptionCollectionXmlV116.Add("descriptionEvenement")
            _ListeExceptionCollectionXmlV116.Add("listeMc")
            _ListeExceptionCollectionXmlV116.Add("listeTransitionMc")
            _ListeExceptionCollectionXmlV116.Add("listeTypeMc")
            _ListeExceptionCollectionXmlV116.Add("listeIhm")
            _ListeExceptionCollectionXmlV116.Add("adresse")
            _ListeExceptionCollectionXmlV116.Add("position")
        End If

        Dim _Gen As XmlConfigMerger

        Try
            ' The logging call is wrapped so a logger failure cannot stop the merge.
            BeldaTia.Loggeur.Notifier("ReorganiserXmlV116 avec la liste {0}", BeldaTia.Utilitaire.VersChaine(_ListeExceptionCollectionXmlV116))
        Catch
        End Try

        _Gen = New XmlConfigMerger(ipCheminFichierReference, ipCheminFichierXsd,
                                  ipCheminFichierSource, ipCheminFichierDest,
                                  _ListeExceptionCollectionXmlV116, ipIntegrerInformationComplementaire)
        ' Merge must run before Save; any exception from the merger reaches the caller, as nothing
        ' here catches it.
        _Gen.Merge()
        _Gen.Save()

    End Sub

    ''' <summary>
    ''' Submits a report file by HTTP POST and returns Nothing when the server answers with a PDF,
    ''' written to ipCheminDestinationPdf; otherwise it returns a message: the server's text, the
    ''' Libelle and CodeRetour of an XML reply, or any exception's message. The returned string
    ''' alone does not tell a server message from a local error.
    ''' </summary>
    Public Function EnvoyerRset(ipChemin As String, ipEnvoyerEnZip As Boolean, ipInclureGraphique As Boolean, ipCle As String, ipCheminDestinationPdf As String) As String
        Try

            Dim _Chrono = New BeldaTia.Chrono
            BeldaTia.Loggeur.Notifier("EnvoyerRset pour le fichier {0}", ipChemin)

            ' Chargement du reporting
            Dim _Xml = XDocument.Load(ipChemin)
            ' Sets the declared encoding that XDocument.Save uses when writing the zipped copy; a
            ' file without a declaration makes this line throw, and the method returns that
            ' exception's message.
            _Xml.Declaration.Encoding = "ISO-8859-1"

            ' The URL template takes two arguments: for a plain XML upload, argument 0 carries the
            ' key between CstQueryKeyPrefix and CstQueryKeySeparator, while a zip upload leaves it
            ' empty since the key travels in Cle.txt inside the archive; argument 1 chooses
            ' between including and ignoring graphics.
            Dim _Url = String.Format(BeldaTia.Url.EnvoyerReportingWCFRest, IIf(ipEnvoyerEnZip, String.Empty, CstQueryKeyPrefix & ipCle & CstQueryKeySeparator), IIf(ipInclureGraphique, CstGraphique_Inclure, CstGraphique_Ignorer).ToString())

            Dim _Data() As Byte
            Dim _TypeDeclaratif As String

            If ipEnvoyerEnZip Then
                ' Création d'un sous-répertoire temporaire
                Dim _CheminSousRep = BeldaTia.Utilitaire.AvecSlash(BeldaTia.Utilitaire.AvecSlash(Path.GetTempPath()) & "R1WIN\" & DateTime.Now.ToString("ddHHmmss"))
                IO.Directory.CreateDirectory(_CheminSousRep)

                ' Création d'un fichier temporaire au format ISO-8859-1
                Dim _CheminFichierTemp = _CheminSousRep & "DADSU_R1WIN_" & DateTime.Now.ToString("ddHHmmss") & ".xml"
                ' The XML is saved, then read and rewritten with
                ' BeldaTia.Utilitaire.EncodageLatin, so the archived file is that re-encoded text.
                _Xml.Save(_CheminFichierTemp)
                Dim _TexteDuFichier = IO.File.ReadAllText(_CheminFichierTemp, BeldaTia.Utilitaire.EncodageLatin)
                IO.File.WriteAllText(_CheminFichierTemp, _TexteDuFichier, BeldaTia.Utilitaire.EncodageLatin)

                ' Fichier clé 
                Dim _CheminFichierCle = _CheminSousRep & "Cle.txt"
                IO.File.WriteAllText(_CheminFichierCle, ipCle)

                Dim _CheminFichierTempZip = IO.Path.GetTempFileName()

                Dim _Compressor = New Ionic.Zip.ZipFile
                ' String.Empty as the archive directory places both files at the root of the zip
                ' under their own file names.
                _Compressor.AddFile(_CheminFichierTemp, String.Empty)
                _Compressor.AddFile(_CheminFichierCle, String.Empty)
                _Compressor.Save(_CheminFichierTempZip)

                ' The zip is read into memory before the temporary zip, key file, XML file and
                ' folder are deleted; Directory.Delete succeeds here because the folder is empty
                ' by then.
                _Data = IO.File.ReadAllBytes(_CheminFichierTempZip)
                IO.File.Delete(_CheminFichierTempZip)
                IO.File.Delete(_CheminFichierCle)
                IO.File.Delete(_CheminFichierTemp)
                IO.Directory.Delete(_CheminSousRep)
                _TypeDeclaratif = "application/zip"
            Else
                ' XDocument.ToString leaves out the declaration, so the body is only the element
                ' tree, encoded as UTF-8 without a byte-order mark.
                _Data = New UTF8Encoding(False).GetBytes(_Xml.ToString())
                _TypeDeclaratif = "application/xml"
            End If

            Dim _BinaryReponse() As Byte = Nothing
            Dim _ContentType As String = Nothing
            EnvoyerFichierAuSite(_Data, _Url, _TypeDeclaratif, _BinaryReponse, _ContentType)

            Dim _Reponse As String
            ' Only an exact 'application/pdf' content type writes the PDF; a value with
            ' parameters, such as a charset, falls to the text branch.
            Select Case _ContentType
                Case "application/pdf"
                    System.IO.File.WriteAllBytes(ipCheminDestinationPdf, _BinaryReponse)
                    _Reponse = Nothing
                Case Else

                    _Reponse = System.Text.Encoding.UTF8.GetString(_BinaryReponse)

                    ' An XML reply is reduced to 'Libelle CodeRetour', so a root with Libelle
                    ' 'Erreur' and a CodeRetour child '12' gives 'Erreur 12', or to the code alone
                    ' when there is no Libelle; otherwise, or when parsing fails, the raw text is
                    ' returned.
                    If Not _Reponse Is Nothing AndAlso _Reponse.StartsWith("<?xml version=") Then

                        Try
                            Dim _XmlReponse As XElement = XElement.Parse(_Reponse)
                            If Not _XmlReponse.Attribute("Libelle") Is Nothing AndAlso Not _XmlReponse.Element("CodeRetour") Is Nothing Then
                                _Reponse = _XmlReponse.Attribute("Libelle").Value & " " & _XmlReponse.Element("CodeRetour").Value
                            ElseIf Not _XmlReponse.Element("CodeRetour") Is Nothing Then
                                _Reponse = _XmlReponse.Element("CodeRetour").Value
                            End If
                        Catch
                            ' Exception de parsing ... mais ca doit sortir le fichier quand même
                        End Try
                    End If
            End Select

            ' The placeholders are filled in argument order: {0} with _Chrono, {1} with _Url.
            BeldaTia.Loggeur.Notifier("Réception du reporting à l'url {1}, OK, state = {0}", _Chrono, _Url)
            Return _Reponse
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Méthode d'appel de récupération des fichiers sur Infra.
    ''' </summary>
    ''' <param name="ipCheminFichierXmlB"></param>
    ''' <returns></returns>
    Public Function GenererAttB(ipCheminFichierXmlB As String, ipComplementXml As String, ipCheminFichierPdfSortie As String) As Integer

        ' Starts as NonRenseigne and is replaced by Export's result or by the WebException mapping
        ' below, then returned as its integer value. Only WebException is caught here; any other
        ' exception reaches the caller.
        Dim _State As AttestationResult = AttestationResult.NonRenseigne

        Try
            Dim _GAttB = New ExportJob(ipCheminFichierXmlB, ipComplementXml, ipCheminFichierPdfSortie)
            _State = _GAttB.Export()

        Catch ex As WebException
            BeldaTia.Loggeur.NotifierErr(ex)

            BeldaTia.Loggeur.Notifier("Status de la webException = {0}", ex.Status)
            ' ServerProtocolViolation maps to ContentLengthManquante; every other WebException
            ' status maps to Autre.
            Select Case ex.Status
                Case Net.WebExceptionStatus.ServerProtocolViolation
                    _State = AttestationResult.ContentLengthManquante

                Case Else
                    _State = AttestationResult.Autre
            End Select
        End Try

        Return Convert.ToInt32(_State)
    End Function

    ''' <summary>
    ''' Méthode d'envoie de fichier
    ''' </summary>
    ''' <param name="ipData">Fichier à envoyer</param>
    ''' <param name="ipUrl">Url de destination</param>
    ''' <param name="ipTypeDeclaratif">Type de contenu de la requete</param>
    ''' <param name="opReponse">Réponse en byte</param>
    ''' <param name="opReponseString">Type de contenu de la réponse</param>
    Private Sub EnvoyerFichierAuSite(ipData() As Byte, ipUrl As String, ipTypeDeclaratif As String, ByRef opReponse() As Byte, ByRef opReponseString As String)
        ' Posts ipData with its content type, reads the whole response into opReponse and returns
        ' the response content type in opReponseString. Errors are not caught: an HTTP error
        ' status makes GetResponse throw a WebException, which EnvoyerRset turns into its returned
        ' message.
        Dim _HttpWebRequest = CType(WebRequest.Create(ipUrl), HttpWebRequest)

        _HttpWebRequest.Method = "POST"
        _HttpWebRequest.ContentType = ipTypeDeclaratif
        ' ContentLength must equal the number of bytes written below; KeepAlive False closes the
        ' connection after this exchange, and the one-hour timeout covers waiting for the request
        ' stream and the response.
        _HttpWebRequest.ContentLength = ipData.Length
        _HttpWebRequest.Timeout = 3600000
        _HttpWebRequest.KeepAlive = False

        ' Write the request to the stream
        Dim _WriteStream As Stream = _HttpWebRequest.GetRequestStream()
        _WriteStream.Write(ipData, 0, ipData.Length)
        _WriteStream.Close()

        ' Get the response
        Dim _Buffer() As Byte = System.Text.Encoding.ASCII.GetBytes(New String(ControlChars.NullChar, 32768))
        Dim _NumBytesRead As Integer

        Dim _HttpResponse = CType(_HttpWebRequest.GetResponse(), HttpWebResponse)
        Dim _ReadStream As Stream = _HttpResponse.GetResponseStream()
        Dim _StreamReader As New StreamReader(_ReadStream)

        Dim _MemStream = New IO.MemoryStream

        Try
            Do
                _NumBytesRead = _ReadStream.Read(_Buffer, _
                                                 0, _Buffer.Length)
                _MemStream.Write(_Buffer, 0, _NumBytesRead)
            Loop While Not _NumBytesRead = 0

            opReponse = _MemStream.ToArray
        Finally
            _MemStream.Dispose()
        End Try

        ' The content type is captured before the response is closed and then handed back through
        ' opReponseString.
        Dim _TypeContenu = _HttpResponse.ContentType
        ' Closing the response frees its connection for the next call.
        _HttpResponse.Close()

        opReponseString = _TypeContenu
    End Sub

    ''' <summary>
    ''' Maps the COM-facing enum to GDI+ formats; CstJpg and any unlisted value both give JPEG.
    ''' </summary>
    Private Function FormatVbVersNetImage(ipFormat As EnumFormatImage) As ImageFormat
        Select Case ipFormat
            Case EnumFormatImage.CstBmp
                Return ImageFormat.Bmp

            Case EnumFormatImage.CstPng
                Return ImageFormat.Png

            Case EnumFormatImage.CstGif
                Return ImageFormat.Gif

            Case Else
                Return ImageFormat.Jpeg

        End Select
    End Function

    ''' <summary>
    ''' Forces an immediate collection of all generations, so unreferenced GDI+ images and other
    ''' finalizable objects are queued for cleanup on demand.
    ''' </summary>
    Public Sub GCCollect()

        GC.Collect()
    End Sub

#End Region

End Class
