''' <summary>
''' Pairs a chart type with a display caption and is hidden from COM; ToString returns the caption,
''' so anything listing items through ToString shows it, and ChartType can be changed after
''' construction.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(False)>
Public Class TypeGraphique
    Private _TypeGraph As Chart.EnumChartType
    Private _Intitule As String

    Public Sub New(ipTypeGraph As Chart.EnumChartType, ipIntitule As String)
        Me._TypeGraph = ipTypeGraph
        Me._Intitule = ipIntitule
    End Sub

    Public Property ChartType() As Chart.EnumChartType
        Get
            Return Me._TypeGraph
        End Get
        Set(ByVal value As Chart.EnumChartType)
            Me._TypeGraph = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me._Intitule

    End Function

End Class
