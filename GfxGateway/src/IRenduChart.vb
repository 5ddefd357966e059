' Declares the contract of a chart renderer that is kept out of COM. It groups display settings
' (colors, legend, 3D view with tilt and rotation, line style, transparency, axis bounds and
' labels) with one call that builds a Windows Forms control from a list of columns and optional
' charts to merge.
Imports System.Runtime.InteropServices
<ComVisible(False)> _
Public Interface IRenduChart

    Property BackColor() As Color
    Property BackColorGraph() As Color
    ReadOnly Property Control() As System.Windows.Forms.Control

    Property AffichageLegende() As Boolean
    Property LimiteRetourChariotLegende() As Integer
    Property Affichage3d() As Boolean
    Property ChartType() As Chart.EnumChartType

    ''' <summary>
    ''' Builds the chart of the given type from the columns and any charts listed for merging, and
    ''' returns the Windows Forms control that displays it.
    ''' </summary>
    Function CreerChart(ByVal ChartType As Chart.EnumChartType, ByVal Valeur1 As List(Of Colonne), ByVal ipListeChartFusion As List(Of Chart)) As System.Windows.Forms.Control
    Sub ActiverModeInteractif()

    Property Inclinaison() As Integer
    Property InclinaisonInitiale() As Integer
    Property Rotation() As Integer 'Rotation autour de l'axe X (Rotation horizontal)

    Property EpaisseurTrait() As Integer
    Property TypeTrait() As Chart.EnumTypeTrait
    Property AffichageIntitule() As Chart.EnumAffichageIntitule
    Property PositionLegende() As Chart.EnumPositionLegende
    Property Transparence() As Integer

    'Gestion des couleurs
    Sub ReinitialiserListeCouleur()
    ''' <summary>
    ''' Declared Default, so callers can index the renderer itself, as renderer(2), to read or set a
    ''' palette color.
    ''' </summary>
    Default Property ListeCouleur(ByVal index As Integer) As Color

    'gestion des domaines
    Property AxeXMin() As Single
    Property AxeXMax() As Single
    Property AxeXLibelle() As String
    Property AxeYMin() As Single
    Property AxeYMax() As Single
    Property AxeYLibelle() As String

    Sub DefinirIntervalleX(ByVal ipValeur As Integer)
    Sub DefinirAngleAxeLibelle(ByVal ipAxe As Chart.EnumAxe, ByVal ipValeur As Integer)
End Interface
