Partial Friend NotInheritable Class MsChartRenderer

    ''' <summary>
    ''' Retient le type de série que CreerChart donne à chaque nouvelle série et l'applique aux
    ''' séries déjà présentes.
    ''' </summary>
    Private Sub FormaterChartType(ByVal ipTypeSerie As System.Windows.Forms.DataVisualization.Charting.SeriesChartType)
        _TypeSerie = ipTypeSerie
        For Each s As System.Windows.Forms.DataVisualization.Charting.Series In Me._Chart.Series
            s.ChartType = ipTypeSerie
            s.CustomProperties = _CustomProperty
        Next
        Me._Chart.Invalidate()
    End Sub

    ''' <summary>
    ''' Affiche ou cache l'intitulé du point selon AffichageIntitule : aucun, à l'intérieur ou à
    ''' l'extérieur.
    ''' </summary>
    Private Sub FormaterProprieteDataPoints(ByVal ipPoint As System.Windows.Forms.DataVisualization.Charting.DataPoint)
        Select Case _AffichageIntitule
            Case Chart.EnumAffichageIntitule.Interieur
                ipPoint.IsValueShownAsLabel = True
                ipPoint.SetCustomProperty("PieLabelStyle", "Inside")
            Case Chart.EnumAffichageIntitule.Exterieur
                ipPoint.IsValueShownAsLabel = True
                ipPoint.SetCustomProperty("PieLabelStyle", "Outside")
            Case Else
                ipPoint.IsValueShownAsLabel = False
                ipPoint.SetCustomProperty("PieLabelStyle", "Disabled")
        End Select
    End Sub

End Class
