<System.Runtime.InteropServices.ComVisibleAttribute(False)>
Public Class TypeGraphique
    Private _TypeGraph1 As Chart.EnumChartType
    Private _Intitule1 As String

    Public Sub New(ipTypeGraph1 As Chart.EnumChartType, Intitule1 As String)
        Me._TypeGraph1 = ipTypeGraph1
        Me._Intitule1 = Intitule1
    End Sub

    Public Property ChartType() As Chart.EnumChartType
        Get
            Return Me._TypeGraph1
        End Get
        Set(ByVal value As Chart.EnumChartType)
            Me._TypeGraph1 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the label, not the chart type, so list and combo boxes bound to these objects show
    ''' the label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me._Intitule1

    End Function

End Class
