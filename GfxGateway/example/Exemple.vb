''' <summary>
''' Fait la part d'un programme hôte : crée un GfxGateway.Chart, remplit une grille avec les valeurs
''' données, enregistre le graphique en BMP et affiche le résultat.
''' Usage : Exemple.exe fichier.bmp valeur1 valeur2 …
''' </summary>
Module Exemple
    Function Main(ByVal ipArguments() As String) As Integer
        If ipArguments.Length < 2 Then
            Console.WriteLine("Usage : Exemple.exe fichier.bmp valeur1 valeur2 …")
            Return 2
        End If
        Dim _Chart As New GfxGateway.Chart
        _Chart.chartType = GfxGateway.Chart.EnumChartType.Bar2d
        _Chart.ColumnCount = 1
        _Chart.RowCount = ipArguments.Length - 1
        _Chart.Column = 1
        _Chart.ColumnLabel = "Valeurs"
        For i = 1 To ipArguments.Length - 1
            _Chart.Row = i
            _Chart.RowLabel = "L" & i
            _Chart.Data = Double.Parse(ipArguments(i), Globalization.CultureInfo.InvariantCulture)
        Next
        _Chart.ShowLegend = True
        _Chart.AffichageIntitule = GfxGateway.Chart.EnumAffichageIntitule.Exterieur
        Dim _Ok = _Chart.SauverImage(ipArguments(0), 400, 300)
        Console.WriteLine("SauverImage({0}) = {1}", ipArguments(0), _Ok)
        Return If(_Ok, 0, 1)
    End Function
End Module
