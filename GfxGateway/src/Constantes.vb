''' <summary>
''' Noms et propriétés personnalisées utilisés par le rendu MSChart.
''' </summary>
Friend Module Constantes
    ''' <summary>Nom de la légende du graphique.</summary>
    Public Const idLegende As String = "Legende"
    ''' <summary>Propriété personnalisée d'un point : part de secteur détachée.</summary>
    Public Const cEstExplose As String = "Exploded=True"
    ''' <summary>Propriété personnalisée des séries de barres rondes empilées.</summary>
    Public Const cSeriesCylindre As String = "DrawingStyle=Cylinder"
End Module
