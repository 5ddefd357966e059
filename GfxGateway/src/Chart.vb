' Collects a chart as a grid of columns (Colonne) and rows (Ligne), together with style and axis
' settings, and renders it to a BMP file through an IRenduChart renderer. The host sets RowCount
' and ColumnCount to build the grid, then moves a one-based focus with Column and Row, and writes
' the focused cell through ColumnLabel, RowLabel, Data, DataX, DataLabel and EstExplose.
' SauverImage calls CreateBitMap, which pushes every stored setting to the renderer, optionally
' transposes the grid, builds the chart control and draws it to a bitmap. One renderer instance is
' created lazily by whichever member needs it first and is then reused, so palette and interactive
' settings made before a render carry into it.
Imports BeldaTia

''' <summary>
''' These three GUIDs must stay identical to ClassId, InterfaceId and EventsId below.
''' </summary>
<Microsoft.VisualBasic.ComClass("2694ae54-24e3-44ae-8e88-a977f423d18f", "2bcc61cd-9726-44b0-8426-b4ee7e496f97", "18c19360-10a7-4c1d-8bd5-880a5a525fe1")> _
Public Class Chart

#Region "COM GUIDs"
    Public Const ClassId As String = "2694ae54-24e3-44ae-8e88-a977f423d18f"
    Public Const InterfaceId As String = "2bcc61cd-9726-44b0-8426-b4ee7e496f97"
    Public Const EventsId As String = "18c19360-10a7-4c1d-8bd5-880a5a525fe1"
#End Region

#Region "Variables"
    ''' <summary>
    ''' The renderer is created on first use by GetRenderer, CreateBitMap, ActiverModeInteractif,
    ''' ListeCouleurVb6 or ReinitialiserListeCouleur, and it is never replaced afterwards.
    ''' </summary>
    Dim mpRenduChart As IRenduChart
    Dim mpAffichageIntitule As EnumAffichageIntitule
    Dim mpPositionLegende As EnumPositionLegende
    Dim mpChartType As EnumChartType
    Dim mpColumnCount As Integer
    ''' <summary>
    ''' Each Colonne is one series holding one Ligne per row. The ColumnCount setter replaces the
    ''' whole list.
    ''' </summary>
    Dim mpListeColonnes As New List(Of Colonne)
    ''' <summary>
    ''' These are zero-based indexes derived from the one-based Column and Row setters. While both
    ''' are still 0, cell writes go to the first row of the first column.
    ''' </summary>
    Dim mpColFocusIndex As Integer = 0
    Dim mpLignFocusIndex As Integer = 0
    Dim mpRowCount As Integer
    Dim mpNumLigne As Integer
    Dim mpNumColonne As Integer
    Dim mpColumnLabel As String
    Dim mpRowLabel As String
    Dim mpData As Double
    Dim mpEstExplose As Boolean
    ''' <summary>
    ''' Only the BackColor setter derives mpCouleurFond from this value, and rendering reads
    ''' mpCouleurFond.
    ''' </summary>
    Dim mpBackColor As Integer = 16777215
    Dim mpCouleurFond As Drawing.Color
    Dim mpTransparence As Integer = 255


    ''' <summary>
    ''' In CreateBitMap this value is both the threshold and the replacement thickness for line-like
    ''' chart types.
    ''' </summary>
    Dim mpEpaisseurTraitMinRenduLigne As Integer = 3
    Dim mpEpaisseurTrait As Integer = 1
    Dim mpTypeTrait As EnumTypeTrait = EnumTypeTrait.Trait

    Dim mpInclinaison3D As Integer = 30
    Dim mpBackColorGraph As Drawing.Color = Drawing.Color.Empty
    ''' <summary>
    ''' When True, CreateBitMap renders a transposed copy of the grid. Pie types set it to True and
    ''' it stays True after the render.
    ''' </summary>
    Dim mpLigneColInverse As Boolean = False
    Dim mpShowLegend As Boolean


    ''' <summary>
    ''' These other charts are passed to the renderer with this one. LierChartFusion keeps out
    ''' duplicates and this instance itself.
    ''' </summary>
    Dim mpListeChartFusion As New List(Of Chart)

    ''' <summary>
    ''' The axis bounds stay NaN until they are assigned and are forwarded to the renderer
    ''' unchanged.
    ''' </summary>
    Dim mpAxeXMin As Single = Single.NaN
    Dim mpAxeXMax As Single = Single.NaN
    Dim mpAxeXLibelle As String = String.Empty
    Dim mpAxeYMin As Single = Single.NaN
    Dim mpAxeYMax As Single = Single.NaN
    Dim mpAxeYLibelle As String = String.Empty

    Dim mpLimiteRetourChariotLegende As Integer = 25

    ''' <summary>
    ''' This is Nullable so that the renderer receives an X interval only after DefinirIntervalleX
    ''' has been called. No member clears it again.
    ''' </summary>
    Dim mpXIntervalSurcharge As Nullable(Of Integer)
    ''' <summary>
    ''' Holds one angle per axis. A later DefinirAngleAxeLibelle call for the same axis overwrites
    ''' the earlier one.
    ''' </summary>
    Dim mpAxeLibelleAngle As New Dictionary(Of EnumAxe, Integer)
#End Region

#Region "Constructeur"
    Public Sub New()
        MyBase.New()
        Tools.AddPrivateBinPath()
    End Sub
#End Region

#Region "Enum"
    Public Enum EnumAxe
        AxeX1
        AxeY1
        AxeX2
        AxeY2
    End Enum

    Public Enum EnumAffichageIntitule
        Non
        Interieur
        Exterieur
    End Enum

    ''' <summary>
    ''' The H and V names partly alias the base values. BasH = 3 equals Bas, and HautDroiteV through
    ''' HautV equal HautDroite through Haut (0 to 7), except BasV = 15. For example, DroiteH is 9,
    ''' but DroiteV is 1, the same as Droite.
    ''' </summary>
    Public Enum EnumPositionLegende
        HautDroite = 0
        Droite
        BasDroite
        Bas
        BasGauche
        Gauche
        HautGauche
        Haut

        HautDroiteH = 8
        DroiteH
        BasDroiteH
        BasH = 3
        BasGaucheH = 11
        GaucheH
        HautGaucheH
        HautH

        HautDroiteV = 0
        DroiteV
        BasDroiteV
        BasV = 15
        BasGaucheV = 4
        GaucheV
        HautGaucheV
        HautV
    End Enum

    ''' <summary>
    ''' The values are explicit and visible to the host. Pie2dVb6 is 14, XY2d is 16 and Pie3dVb6 is
    ''' 18, so 15 and 17 are unused. The round bars then run from 19 to 22 and the stacked vertical
    ''' bars from 23 to 26.
    ''' </summary>
    Public Enum EnumChartType
        Bar3d = 0
        Bar2d
        Line3d
        Line2d
        Area3d
        Area2d
        Step3d
        Step2d
        Combination3d
        Combination2d
        Entonnoir3d
        Entonnoir2d
        Pyramide3d
        Pyramide2d
        Pie2dVb6
        XY2d = 16
        Pie3dVb6 = 18

        '' Barre ronde
        BarreRondEmpileHorizontal3d
        BarreRondEmpileHorizontal2d
        BarreRondEmpileHorizontal3d100
        BarreRondEmpileHorizontal2d100
        '' Barre classic
        BarreEmpileVertical3d
        BarreEmpileVertical2d
        BarreEmpileVertical3d100
        BarreEmpileVertical2d100
    End Enum

    Public Enum EnumTypeTrait
        Sans
        Tiret
        TiretPoint
        TiretPointPoint
        Point
        Trait
    End Enum
#End Region

#Region "Method"
    ''' <summary>
    ''' Returns the shared renderer and creates it the same way as the other lazy members do.
    ''' </summary>
    Friend Function GetRenderer() As IRenduChart
        If mpRenduChart Is Nothing Then mpRenduChart = New MsChartRenderer
        Return mpRenduChart
    End Function

    Public Sub Nop()

    End Sub
    ''' <summary>
    ''' Transposes the grid: a 2-column by 3-row input gives 3 columns of 2 rows. Row names come
    ''' from the first column only, and only Nom, Valeur, ValeurX, ValeurEtiquette and EstExplose are carried over. Returns
    ''' Nothing for an empty list.
    ''' </summary>
    Private Function CloneListeColonnes(ByVal ipListeColonnes As List(Of Colonne)) As List(Of Colonne)
        Dim mpListeColonnesClone As List(Of Colonne) = Nothing
        If ipListeColonnes.Count > 0 Then
            mpListeColonnesClone = New List(Of Colonne)
            ' The row count comes from the first column. Every other column must have at least as
            ' many rows, or the inner indexing throws. Grids built by ColumnCount and RowCount
            ' always have equal row counts.
            For i = 0 To ipListeColonnes(0).ListeLigne.Count - 1
                Dim mpColClone As New Colonne
                mpColClone.Nom = ipListeColonnes(0).ListeLigne(i).Nom
                mpListeColonnesClone.Add(mpColClone)
                For x = 0 To ipListeColonnes.Count - 1
                    Dim mpLigneClone As New Ligne
                    mpLigneClone.Nom = ipListeColonnes(x).Nom
                    mpLigneClone.Valeur = ipListeColonnes(x).ListeLigne(i).Valeur
                    mpLigneClone.ValeurX = ipListeColonnes(x).ListeLigne(i).ValeurX
                    mpLigneClone.ValeurEtiquette = ipListeColonnes(x).ListeLigne(i).ValeurEtiquette
                    mpLigneClone.EstExplose = ipListeColonnes(x).ListeLigne(i).EstExplose
                    mpColClone.ListeLigne.Add(mpLigneClone)
                Next

            Next
        End If
        Return mpListeColonnesClone
    End Function
    ''' <summary>
    ''' Returns Nothing when the width or height is zero. Any exception, including one from the
    ''' renderer or the Bitmap constructor, is logged and also yields Nothing.
    ''' </summary>
    Private Function CreateBitMap(ByVal ipLargeur As Integer, ByVal ipHauteur As Integer) As System.Drawing.Bitmap
        Try
            If mpRenduChart Is Nothing Then
                mpRenduChart = New MsChartRenderer
            End If
            ' Pie types force transposition and a thickness of 1. Both stay set after this call.
            ' Pie types are not in the line list below, so their thickness stays at 1.
            If Me.chartType = EnumChartType.Pie2dVb6 Or Me.chartType = EnumChartType.Pie3dVb6 Then
                mpLigneColInverse = True
                mpEpaisseurTrait = 1
            End If

            ' Line, step and Combination2d types are raised to the minimum thickness only when
            ' at or below it; with the defaults, 1 becomes 3.
            If mpEpaisseurTrait <= mpEpaisseurTraitMinRenduLigne AndAlso (mpChartType = EnumChartType.Line2d OrElse mpChartType = EnumChartType.Line3d OrElse mpChartType = EnumChartType.Step2d OrElse mpChartType = EnumChartType.Step3d OrElse mpChartType = EnumChartType.Combination2d) Then
                mpEpaisseurTrait = mpEpaisseurTraitMinRenduLigne
            End If

            ' A transposed copy is rendered; the grid stays as the host filled it.
            Dim mpListeColonnesRendu As List(Of Colonne) = mpListeColonnes
            If mpLigneColInverse = True Then
                mpListeColonnesRendu = CloneListeColonnes(mpListeColonnes)
            End If

            ' All settings must be pushed before CreerChart, because the control is built from the
            ' renderer's state at that moment.
            mpRenduChart.AffichageLegende = Me.ShowLegend
            mpRenduChart.BackColor = Me.mpCouleurFond
            mpRenduChart.BackColorGraph = Me.mpBackColorGraph

            mpRenduChart.AffichageIntitule = Me.mpAffichageIntitule
            mpRenduChart.PositionLegende = Me.mpPositionLegende
            mpRenduChart.LimiteRetourChariotLegende = mpLimiteRetourChariotLegende

            mpRenduChart.Transparence = mpTransparence
            mpRenduChart.EpaisseurTrait = mpEpaisseurTrait
            mpRenduChart.TypeTrait = mpTypeTrait
            mpRenduChart.InclinaisonInitiale = mpInclinaison3D

            mpRenduChart.AxeXMin = mpAxeXMin
            mpRenduChart.AxeXMax = mpAxeXMax
            mpRenduChart.AxeXLibelle = mpAxeXLibelle

            mpRenduChart.AxeYMin = mpAxeYMin
            mpRenduChart.AxeYMax = mpAxeYMax
            mpRenduChart.AxeYLibelle = mpAxeYLibelle

            If Me.mpXIntervalSurcharge.HasValue = True Then
                mpRenduChart.DefinirIntervalleX(mpXIntervalSurcharge)
            End If
            For Each mpAngle In mpAxeLibelleAngle
                mpRenduChart.DefinirAngleAxeLibelle(mpAngle.Key, mpAngle.Value)
            Next

            ' The control is sized after it is created. DrawToBitmap then captures the rectangle
            ' from (0, 0) to (width, height).
            Dim mpControl As System.Windows.Forms.Control = mpRenduChart.CreerChart(mpChartType, mpListeColonnesRendu, mpListeChartFusion)
            mpControl.Width = ipLargeur
            mpControl.Height = ipHauteur
            Dim mpBmapp As Drawing.Bitmap
            ' A negative size makes the Bitmap constructor throw, which ends up in the Catch
            ' below.
            If ipLargeur <> 0 AndAlso ipHauteur <> 0 Then
                mpBmapp = New Drawing.Bitmap(ipLargeur, ipHauteur)
                mpControl.DrawToBitmap(mpBmapp, New Drawing.Rectangle(0, 0, ipLargeur, ipHauteur))
            Else
                mpBmapp = Nothing
            End If
            Return mpBmapp
        Catch ex As Exception
            Loggeur.NotifierErr(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Always writes BMP format, whatever the file extension. Returns True only when a bitmap was
    ''' produced and saved.
    ''' </summary>
    Public Function SauverImage(ByVal NomFichier1 As String, ByVal Largeur1 As Integer, ByVal Hauteur1 As Integer) As Boolean
        Try
            Dim mpBmp As Drawing.Bitmap = CreateBitMap(Largeur1, Hauteur1)
            If mpBmp Is Nothing = False Then
                mpBmp.Save(NomFichier1, System.Drawing.Imaging.ImageFormat.Bmp)
                mpBmp.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Loggeur.NotifierErr(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Return Nothing converts to False for a Boolean, so this always reports False.
    ''' </summary>
    Public Function ActiverModeInteractif() As Boolean
        If mpRenduChart Is Nothing Then
            mpRenduChart = New MsChartRenderer
        End If
        mpRenduChart.ActiverModeInteractif()
        Return Nothing
    End Function
    ''' <summary>
    ''' The palette is exposed as OLE color integers and converted with ColorTranslator in both
    ''' directions, so any alpha in the renderer's colors is lost on read.
    ''' </summary>
    Public Property ListeCouleurVb6(ByVal ipIndex As Integer) As Integer
        Get
            If mpRenduChart Is Nothing Then
                mpRenduChart = New MsChartRenderer
            End If
            Return System.Drawing.ColorTranslator.ToOle(mpRenduChart(ipIndex))
        End Get
        Set(ByVal ipValeur As Integer)
            If mpRenduChart Is Nothing Then
                mpRenduChart = New MsChartRenderer
            End If
            mpRenduChart(ipIndex) = System.Drawing.ColorTranslator.FromOle(ipValeur)
        End Set
    End Property
    ''' <summary>
    ''' Creates the renderer first if needed, so that the reset applies to the same instance that
    ''' will render.
    ''' </summary>
    Public Sub ReinitialiserListeCouleur()
        If mpRenduChart Is Nothing Then
            mpRenduChart = New MsChartRenderer
        End If
        mpRenduChart.ReinitialiserListeCouleur()
    End Sub
    ''' <summary>
    ''' Contains compares references because Chart does not override Equals. Adding the same chart
    ''' twice, or adding this chart, does nothing.
    ''' </summary>
    Public Sub LierChartFusion(ByVal ipChart As Chart)
        If mpListeChartFusion.Contains(ipChart) = False AndAlso ipChart Is Me = False Then
            mpListeChartFusion.Add(ipChart)
        End If
    End Sub
    ''' <summary>
    ''' Clear empties the old list object before the field is pointed at a new list.
    ''' </summary>
    Public Sub SupprimerLiaisonChartFusion()
        If mpListeChartFusion Is Nothing = False Then
            mpListeChartFusion.Clear()
        End If
        mpListeChartFusion = New List(Of Chart)
    End Sub


    ''' <summary>
    ''' Once this is set, the value is sent on every render. No member resets it to unset.
    ''' </summary>
    Public Sub DefinirIntervalleX(ByVal ipValeur As Integer)
        mpXIntervalSurcharge = ipValeur
    End Sub
    Public Sub DefinirAngleAxeLibelle(ByVal ipAxe As EnumAxe, ByVal ipValeur As Integer)
        If Me.mpAxeLibelleAngle.ContainsKey(ipAxe) = False Then
            mpAxeLibelleAngle.Add(ipAxe, ipValeur)
        Else
            mpAxeLibelleAngle(ipAxe) = ipValeur
        End If
    End Sub

#End Region

#Region "Property"
    Public Property AffichageIntitule() As EnumAffichageIntitule
        Get
            Return mpAffichageIntitule
        End Get
        Set(ByVal Value As EnumAffichageIntitule)
            mpAffichageIntitule = Value
        End Set
    End Property


    Public Property PositionLegende() As EnumPositionLegende
        Get
            Return mpPositionLegende
        End Get
        Set(ByVal Value As EnumPositionLegende)
            mpPositionLegende = Value
        End Set
    End Property


    Public Property chartType() As EnumChartType
        Get
            Return mpChartType
        End Get
        Set(ByVal Value As EnumChartType)
            mpChartType = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this discards every existing column and its data. Each new column gets mpRowCount
    ''' empty rows, so setting RowCount = 3 and then ColumnCount = 2 gives a 2 by 3 grid.
    ''' </summary>
    Public Property ColumnCount() As Integer
        Get
            Return mpColumnCount
        End Get
        Set(ByVal Value As Integer)
            mpListeColonnes = New List(Of Colonne)
            For i = 1 To Value
                mpListeColonnes.Add(New Colonne(mpRowCount))
            Next
            mpColumnCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds every existing column with mpRowCount new empty rows, which clears all names and
    ''' values. Both setters reset data, so fill cells only after both have been set.
    ''' </summary>
    Public Property RowCount() As Integer
        Get
            Return mpRowCount
        End Get
        Set(ByVal Value As Integer)
            mpRowCount = Value
            For i = 0 To mpListeColonnes.Count - 1
                mpListeColonnes.Item(i).ListeLigne.Clear()
                For x = 1 To mpRowCount
                    mpListeColonnes.Item(i).ListeLigne.Add(New Ligne)
                Next

            Next
        End Set
    End Property

    ''' <summary>
    ''' Row is one-based, so Row = 1 selects index 0. There is no bounds check here; an out-of-range
    ''' value throws on the next cell write.
    ''' </summary>
    Public Property Row() As Integer
        Get
            Return mpNumLigne
        End Get
        Set(ByVal Value As Integer)
            mpNumLigne = Value
            mpLignFocusIndex = mpNumLigne - 1
        End Set
    End Property

    Public Property Column() As Integer
        Get
            Return mpNumColonne
        End Get
        Set(ByVal Value As Integer)
            mpNumColonne = Value
            mpColFocusIndex = Value - 1
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the last value assigned, not the name of the currently focused column.
    ''' </summary>
    Public Property ColumnLabel() As String
        Get
            Return mpColumnLabel
        End Get
        Set(ByVal Value As String)
            mpColumnLabel = Value
            mpListeColonnes(mpColFocusIndex).Nom = Value
        End Set
    End Property

    ''' <summary>
    ''' Names only the focused column's row. When transposing, CloneListeColonnes reads row names
    ''' from the first column only.
    ''' </summary>
    Public Property RowLabel() As String
        Get
            Return mpRowLabel
        End Get
        Set(ByVal Value As String)
            mpRowLabel = Value
            mpListeColonnes(mpColFocusIndex).ListeLigne(mpLignFocusIndex).Nom = mpRowLabel
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the last value written, not the value of the focused cell.
    ''' </summary>
    Public Property Data() As Double
        Get
            Return mpData
        End Get
        Set(ByVal Value As Double)
            mpData = Value
            mpListeColonnes(mpColFocusIndex).ListeLigne(mpLignFocusIndex).Valeur = mpData
        End Set
    End Property

    Public WriteOnly Property DataX() As Double
        Set(ByVal Value As Double)
            Me.mpListeColonnes.Item(mpColFocusIndex).ListeLigne.Item(mpLignFocusIndex).ValeurX = Value
        End Set
    End Property

    Public WriteOnly Property DataLabel() As String
        Set(ByVal Value As String)
            Me.mpListeColonnes.Item(mpColFocusIndex).ListeLigne.Item(mpLignFocusIndex).ValeurEtiquette = Value
        End Set
    End Property
    Property EstExplose() As Boolean
        Get
            Return mpEstExplose
        End Get
        Set(ByVal Value As Boolean)
            mpEstExplose = Value
            mpListeColonnes(mpColFocusIndex).ListeLigne(mpLignFocusIndex).EstExplose = mpEstExplose
        End Set
    End Property


    ''' <summary>
    ''' The value is first read as ARGB. Any value from 0 to 16777215 has alpha 0, so it is re-read
    ''' as an OLE color. Negative values with a top byte of FF stay as ARGB. The getter returns the
    ''' raw integer.
    ''' </summary>
    Public Property BackColor() As Integer
        Get
            Return mpBackColor
        End Get
        Set(ByVal Value As Integer)
            mpBackColor = Value
            mpCouleurFond = Drawing.Color.FromArgb(mpBackColor)
            If mpCouleurFond.A <> 255 Then
                mpCouleurFond = System.Drawing.ColorTranslator.FromOle(Value)
            End If
        End Set
    End Property

    Public Property Transparence() As Integer
        Get
            Return mpTransparence
        End Get
        Set(ByVal Value As Integer)
            mpTransparence = Value
        End Set
    End Property

    Public Property EpaisseurTraitMinRenduLigne() As Integer
        Get
            Return mpEpaisseurTraitMinRenduLigne
        End Get
        Set(ByVal Value As Integer)
            mpEpaisseurTraitMinRenduLigne = Value
        End Set
    End Property


    Public Property EpaisseurTrait() As Integer
        Get
            Return mpEpaisseurTrait
        End Get
        Set(ByVal Value As Integer)
            mpEpaisseurTrait = Value
        End Set
    End Property

    Public Property TypeTrait() As EnumTypeTrait
        Get
            Return mpTypeTrait
        End Get
        Set(ByVal Value As EnumTypeTrait)
            mpTypeTrait = Value
        End Set
    End Property

    Public Property Inclinaison3D() As Integer
        Get
            Return mpInclinaison3D
        End Get
        Set(ByVal Value As Integer)
            mpInclinaison3D = Value
        End Set
    End Property

    ''' <summary>
    ''' A color that is not fully opaque, including Color.Empty, is rebuilt from its ARGB integer
    ''' through FromOle. The stored color can therefore differ from the one assigned, and the
    ''' Color.Empty default survives only if this setter is never called.
    ''' </summary>
    Public Property BackColorGraph() As Drawing.Color
        Get
            Return mpBackColorGraph
        End Get
        Set(ByVal Value As Drawing.Color)
            If Value.A <> 255 Then
                mpBackColorGraph = System.Drawing.ColorTranslator.FromOle(Value.ToArgb)
            Else
                mpBackColorGraph = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Pie chart types set this to True in CreateBitMap, whatever was assigned here.
    ''' </summary>
    Public Property LigneColInverse() As Boolean
        Get
            Return mpLigneColInverse
        End Get
        Set(ByVal Value As Boolean)
            mpLigneColInverse = Value
        End Set
    End Property

    Public Property ShowLegend() As Boolean
        Get
            Return mpShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mpShowLegend = Value
        End Set
    End Property

    Public Property AxeXMin() As Single
        Get
            Return mpAxeXMin
        End Get
        Set(ByVal Value As Single)
            mpAxeXMin = Value
        End Set
    End Property

    Public Property AxeXMax() As Single
        Get
            Return mpAxeXMax
        End Get
        Set(ByVal Value As Single)
            mpAxeXMax = Value
        End Set
    End Property

    Public Property AxeXLibelle() As String
        Get
            Return mpAxeXLibelle
        End Get
        Set(ByVal Value As String)
            mpAxeXLibelle = Value
        End Set
    End Property


    Public Property AxeYMin() As Single
        Get
            Return mpAxeYMin
        End Get
        Set(ByVal Value As Single)
            mpAxeYMin = Value
        End Set
    End Property

    Public Property AxeYMax() As Single
        Get
            Return mpAxeYMax
        End Get
        Set(ByVal Value As Single)
            mpAxeYMax = Value
        End Set
    End Property

    Public Property AxeYLibelle() As String
        Get
            Return mpAxeYLibelle
        End Get
        Set(ByVal Value As String)
            mpAxeYLibelle = Value
        End Set
    End Property

    Public Property LimiteRetourChariotLegende() As Integer
        Get
            Return mpLimiteRetourChariotLegende
        End Get
        Set(ByVal Value As Integer)
            mpLimiteRetourChariotLegende = Value
        End Set
    End Property

#End Region

End Class
