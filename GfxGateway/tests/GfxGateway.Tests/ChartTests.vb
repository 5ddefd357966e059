Imports GfxGateway
Imports DV = System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Each test creates its own temporary folder for the bitmaps it saves, and Dispose deletes that
''' folder.
''' </summary>
Public Class ChartTests
    Implements IDisposable

    Private ReadOnly _Dossier As String = Path.Combine(Path.GetTempPath(), "gfx_chart_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' These are the first two colours of the default palette. Test ListeCouleurVb6 confirms that
    ''' index 0 gives _Couleur0, and index 17 wraps around to _Couleur1.
    ''' </summary>
    Private Shared ReadOnly _Couleur0 As Color = Color.FromArgb(224, 64, 10)
    Private Shared ReadOnly _Couleur1 As Color = Color.FromArgb(65, 140, 240)

    Public Sub New()
        Directory.CreateDirectory(_Dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dossier, True)
    End Sub

    ''' <summary>Un graphique rempli cellule par cellule, comme le fait un hôte.</summary>
    Private Shared Function CreerChart(ByVal ipType As Chart.EnumChartType, ByVal ipValeurs As Double(,)) As Chart
        ' Columns become series and rows become points, so {{3,7,5},{4,2,6}} gives two series of
        ' three points. The counts are set before Column and Row address a cell, and DataX gives X
        ' values of 10, 20 and 30.
        Dim _Chart As New Chart
        _Chart.chartType = ipType
        _Chart.ColumnCount = ipValeurs.GetLength(0)
        _Chart.RowCount = ipValeurs.GetLength(1)
        For c = 1 To _Chart.ColumnCount
            _Chart.Column = c
            _Chart.ColumnLabel = "Serie" & c
            For r = 1 To _Chart.RowCount
                _Chart.Row = r
                _Chart.RowLabel = "L" & r
                _Chart.Data = ipValeurs(c - 1, r - 1)
                _Chart.DataX = r * 10
            Next
        Next
        Return _Chart
    End Function

    ''' <summary>
    ''' The saved file is loaded into a new Bitmap and the loaded image is disposed. This releases
    ''' the lock that Image.FromFile keeps on the file, so Dispose can delete the folder.
    ''' </summary>
    Private Function Sauver(ByVal ipChart As Chart, ByVal ipNom As String) As Bitmap
        Dim _Chemin = Path.Combine(_Dossier, ipNom & ".bmp")
        Assert.True(ipChart.SauverImage(_Chemin, 400, 300))
        Using _Image = Image.FromFile(_Chemin)
            Return New Bitmap(_Image)
        End Using
    End Function

    ''' <summary>
    ''' Contient samples every second pixel in both directions and accepts a colour whose channels
    ''' each differ by less than 6 from the target.
    ''' </summary>
    Private Shared Function Contient(ByVal ipImage As Bitmap, ByVal ipCouleur As Color) As Boolean
        For x = 0 To ipImage.Width - 1 Step 2
            For y = 0 To ipImage.Height - 1 Step 2
                Dim p = ipImage.GetPixel(x, y)
                If Math.Abs(CInt(p.R) - ipCouleur.R) < 6 AndAlso Math.Abs(CInt(p.G) - ipCouleur.G) < 6 AndAlso Math.Abs(CInt(p.B) - ipCouleur.B) < 6 Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' The MSChart control behind the renderer is returned so that tests can inspect the series,
    ''' axes and legends it was actually given.
    ''' </summary>
    Private Shared Function Rendu(ByVal ipChart As Chart) As DV.Chart
        Return DirectCast(ipChart.GetRenderer().Control, DV.Chart)
    End Function

    <Theory>
    <InlineData(Chart.EnumChartType.Bar2d)>
    <InlineData(Chart.EnumChartType.Bar3d)>
    <InlineData(Chart.EnumChartType.Line2d)>
    <InlineData(Chart.EnumChartType.Area2d)>
    <InlineData(Chart.EnumChartType.Step3d)>
    <InlineData(Chart.EnumChartType.Combination2d)>
    <InlineData(Chart.EnumChartType.Pie3dVb6)>
    <InlineData(Chart.EnumChartType.Entonnoir2d)>
    <InlineData(Chart.EnumChartType.Pyramide3d)>
    <InlineData(Chart.EnumChartType.XY2d)>
    <InlineData(Chart.EnumChartType.BarreRondEmpileHorizontal2d)>
    <InlineData(Chart.EnumChartType.BarreRondEmpileHorizontal3d100)>
    <InlineData(Chart.EnumChartType.BarreEmpileVertical2d)>
    <InlineData(Chart.EnumChartType.BarreEmpileVertical2d100)>
    Public Sub SauverImage_DessineChaqueFamilleDeGraphique(ByVal ipType As Chart.EnumChartType)
        ' Every chart family must draw both series colours. The final assertion shows that a width
        ' of 0 makes SauverImage return False.
        Dim _Chart = CreerChart(ipType, {{3, 7, 5}, {4, 2, 6}})
        _Chart.ShowLegend = True
        _Chart.AffichageIntitule = Chart.EnumAffichageIntitule.Interieur

        Dim _Image = Sauver(_Chart, ipType.ToString())

        Assert.True(Contient(_Image, _Couleur0))
        Assert.True(Contient(_Image, _Couleur1))
        Assert.False(_Chart.SauverImage(Path.Combine(_Dossier, "vide.bmp"), 0, 300))
    End Sub

    <Fact>
    Public Sub SauverImage_AppliqueFondsTransparenceEtAxes()
        Dim _Chart = CreerChart(Chart.EnumChartType.Bar2d, {{3, 7, 5}})
        ' BackColor takes an OLE colour, and 255 there is pure red. The assertion at pixel (1,1)
        ' expects that red fully opaque.
        _Chart.BackColor = 255                                  ' OLE : rouge
        _Chart.BackColorGraph = Color.FromArgb(255, 0, 255, 0)  ' ARGB : vert
        _Chart.Transparence = 128
        _Chart.AxeYMin = 0
        _Chart.AxeYMax = 20
        _Chart.AxeXLibelle = "Abscisses"
        _Chart.DefinirIntervalleX(2)
        _Chart.DefinirAngleAxeLibelle(Chart.EnumAxe.AxeX1, -45)
        _Chart.DefinirAngleAxeLibelle(Chart.EnumAxe.AxeY1, 30)

        Dim _Image = Sauver(_Chart, "fonds")

        Assert.Equal(Color.FromArgb(255, 255, 0, 0).ToArgb(), _Image.GetPixel(1, 1).ToArgb())
        Assert.True(Contient(_Image, Color.FromArgb(0, 255, 0)))
        ' Transparence 128 blends the first series colour about half-and-half over the green:
        ' 224→112, (64+255)/2≈159, 10→5.
        Assert.True(Contient(_Image, Color.FromArgb(112, 159, 5)))    ' la série à moitié transparente sur le vert
        Dim _Zone = Rendu(_Chart).ChartAreas(0)
        Assert.Equal(20.0, _Zone.AxisY.Maximum)
        Assert.Equal(2.0, _Zone.AxisX.Interval)
        Assert.Equal("Abscisses", _Zone.AxisX.Title)
        Assert.Equal(-45, _Zone.AxisX.LabelStyle.Angle)
        Assert.Equal(30, _Zone.AxisY.LabelStyle.Angle)
    End Sub

    <Fact>
    Public Sub SauverImage_TarteTransposeLaGrille()
        ' A pie transposes the grid. The 2 columns × 3 rows become 3 series of 2 points each,
        ' labelled by the row labels. Cell (column 2, row 3), holding the value 6, becomes point 1
        ' of series 2, which is where EstExplose and DataLabel show up.
        Dim _Chart = CreerChart(Chart.EnumChartType.Pie2dVb6, {{1, 2, 3}, {4, 5, 6}})
        _Chart.Column = 2
        _Chart.Row = 3
        _Chart.EstExplose = True
        _Chart.DataLabel = "six"
        _Chart.AffichageIntitule = Chart.EnumAffichageIntitule.Interieur

        Sauver(_Chart, "tarte")

        Dim _Series = Rendu(_Chart).Series
        Assert.Equal(3, _Series.Count)
        Assert.Equal({"L1", "L2", "L3"}, _Series.Select(Function(s) s.LegendText).ToArray())
        Assert.Equal({3.0, 6.0}, _Series(2).Points.Select(Function(p) p.YValues(0)).ToArray())
        Assert.Equal("True", _Series(2).Points(1).GetCustomProperty("Exploded"))
        Assert.Equal("six", _Series(2).Points(1).Label)
        Assert.True(_Chart.LigneColInverse)
        ' Une cellule posée après le rendu adresse la grille de l'hôte, que le rendu suivant transpose encore.
        _Chart.Column = 2
        _Chart.Row = 1
        _Chart.Data = 60
        Sauver(_Chart, "tarte2")
        Assert.Equal(3, Rendu(_Chart).Series.Count)
        Assert.Equal({1.0, 60.0}, Rendu(_Chart).Series(0).Points.Select(Function(p) p.YValues(0)).ToArray())
    End Sub

    <Fact>
    Public Sub LierChartFusion_AjouteLesSeriesDuGrapheLieApresLesSiennes()
        Dim _Fils = CreerChart(Chart.EnumChartType.Line2d, {{1, 2}, {3, 4}})
        Sauver(_Fils, "fils")
        Dim _Pere = CreerChart(Chart.EnumChartType.Bar2d, {{5, 6}})
        ' Linking the same chart twice and linking the chart to itself add nothing. The result is
        ' one own series followed by the two linked series, which keep their Line type and get
        ' distinct names despite equal legend texts.
        _Pere.LierChartFusion(_Fils)
        _Pere.LierChartFusion(_Fils)
        _Pere.LierChartFusion(_Pere)

        Sauver(_Pere, "fusion")

        Dim _Series = Rendu(_Pere).Series
        Assert.Equal({"Serie1", "Serie1", "Serie2"}, _Series.Select(Function(s) s.LegendText).ToArray())
        Assert.Equal(_Series.Count, _Series.Select(Function(s) s.Name).Distinct().Count())
        Assert.Equal(DV.SeriesChartType.Line, _Series(2).ChartType)
        Assert.Equal({3.0, 4.0}, _Series(2).Points.Select(Function(p) p.YValues(0)).ToArray())

        ' Once the link is removed, the next render shows only the chart's own series.
        _Pere.SupprimerLiaisonChartFusion()
        Sauver(_Pere, "sansfusion")
        Assert.Single(Rendu(_Pere).Series)
    End Sub

    <Fact>
    Public Sub ListeCouleurVb6_LitEcritEnOleEtBoucleSurLaPalette()
        Dim _Chart = CreerChart(Chart.EnumChartType.Bar2d, {{3}, {4}})

        Assert.Equal(ColorTranslator.ToOle(_Couleur0), _Chart.ListeCouleurVb6(0))
        Assert.Equal(ColorTranslator.ToOle(_Couleur1), _Chart.ListeCouleurVb6(17))
        ' Writing index 16 changes index 0, so the palette wraps at 16 entries. &HFF00 is green in
        ' OLE, and the render then shows green instead of _Couleur0.
        _Chart.ListeCouleurVb6(16) = &HFF00                         ' vert en OLE
        Assert.Equal(&HFF00, _Chart.ListeCouleurVb6(0))
        Dim _Image = Sauver(_Chart, "palette")
        Assert.True(Contient(_Image, Color.FromArgb(0, 255, 0)))
        Assert.False(Contient(_Image, _Couleur0))

        _Chart.ReinitialiserListeCouleur()
        Assert.Equal(ColorTranslator.ToOle(_Couleur0), _Chart.ListeCouleurVb6(0))
    End Sub

    <Fact>
    Public Sub EpaisseurTrait_RespecteLeMinimumDesLignesEtLesTartes()
        Dim _Ligne = CreerChart(Chart.EnumChartType.Line2d, {{1, 2}})
        _Ligne.TypeTrait = Chart.EnumTypeTrait.Tiret
        Sauver(_Ligne, "ligne")
        ' A line chart left at the default thickness reads 3 after rendering, and the series
        ' border uses that value.
        Assert.Equal(3, _Ligne.EpaisseurTrait)
        Assert.Equal(3, Rendu(_Ligne).Series(0).BorderWidth)
        Assert.Equal(DV.ChartDashStyle.Dash, Rendu(_Ligne).Series(0).BorderDashStyle)

        Dim _Epaisse = CreerChart(Chart.EnumChartType.Step2d, {{1, 2}})
        _Epaisse.EpaisseurTrait = 6
        Dim _Combinaison = CreerChart(Chart.EnumChartType.Combination2d, {{1, 2}})
        _Combinaison.EpaisseurTrait = 8
        Dim _Barres = CreerChart(Chart.EnumChartType.Bar2d, {{1, 2}})
        Dim _Tarte = CreerChart(Chart.EnumChartType.Pie2dVb6, {{1, 2}})
        _Tarte.EpaisseurTrait = 5
        For Each _c In {_Epaisse, _Combinaison, _Barres, _Tarte}
            Sauver(_c, Guid.NewGuid().ToString("N"))
        Next
        Assert.Equal(6, _Epaisse.EpaisseurTrait)
        Assert.Equal(8, _Combinaison.EpaisseurTrait)
        Assert.Equal(8, Rendu(_Combinaison).Series(0).BorderWidth)
        ' A bar chart stays at 1, and the thickness of 5 set on the pie reads 1 after rendering.
        ' Step2d at 6 and Combination2d at 8 keep their values.
        Assert.Equal(1, _Barres.EpaisseurTrait)
        Assert.Equal(1, _Tarte.EpaisseurTrait)
    End Sub

    <Fact>
    Public Sub PositionLegende_PlaceEtOrienteLaLegende()
        Dim _Chart = CreerChart(Chart.EnumChartType.Bar2d, {{1, 2}})
        _Chart.ShowLegend = True
        _Chart.LimiteRetourChariotLegende = 7
        ' Each tuple maps a position to the expected docking, alignment and legend style.
        Dim _Cas = {
            Tuple.Create(Chart.EnumPositionLegende.Bas, DV.Docking.Bottom, StringAlignment.Center, DV.LegendStyle.Row),
            Tuple.Create(Chart.EnumPositionLegende.HautDroite, DV.Docking.Right, StringAlignment.Near, DV.LegendStyle.Column),
            Tuple.Create(Chart.EnumPositionLegende.BasGaucheH, DV.Docking.Bottom, StringAlignment.Near, DV.LegendStyle.Row),
            Tuple.Create(Chart.EnumPositionLegende.BasV, DV.Docking.Bottom, StringAlignment.Center, DV.LegendStyle.Column),
            Tuple.Create(Chart.EnumPositionLegende.GaucheH, DV.Docking.Left, StringAlignment.Center, DV.LegendStyle.Row)}
        For Each _c In _Cas
            _Chart.PositionLegende = _c.Item1
            Sauver(_Chart, _c.Item1.ToString())
            ' Single checks that a re-render replaces the legend rather than adding a second one.
            ' The wrap limit of 7 carries over to every position.
            Dim _Legende = Rendu(_Chart).Legends.Single()
            Assert.Equal(_c.Item2, _Legende.Docking)
            Assert.Equal(_c.Item3, _Legende.Alignment)
            Assert.Equal(_c.Item4, _Legende.LegendStyle)
            Assert.Equal(7, _Legende.TextWrapThreshold)
            Assert.True(_Legende.Enabled)
        Next
    End Sub

    <Fact>
    Public Sub Grille_RowCountGardeLesNomsEtColumnCountRemetAZero()
        Dim _Chart = CreerChart(Chart.EnumChartType.Bar2d, {{1, 2}, {3, 4}})
        ' Growing the row count keeps the series labels but resets every value, so all three
        ' points read 0.
        _Chart.RowCount = 3
        Sauver(_Chart, "lignes")
        Dim _Series = Rendu(_Chart).Series
        Assert.Equal({"Serie1", "Serie2"}, _Series.Select(Function(s) s.LegendText).ToArray())
        Assert.Equal({0.0, 0.0, 0.0}, _Series(0).Points.Select(Function(p) p.YValues(0)).ToArray())

        _Chart.ColumnCount = 1
        Sauver(_Chart, "colonnes")
        ' Shrinking the column count clears the remaining label. Column is still 2 from the fill
        ' loop, past the single column left, so writing Data throws.
        Assert.Equal({""}, Rendu(_Chart).Series.Select(Function(s) s.LegendText).ToArray())
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() _Chart.Data = 1)
    End Sub
    ''' <summary>
    ''' The protected OnClick is invoked through reflection so that the control raises Click as if
    ''' it had been clicked.
    ''' </summary>
    Private Shared Sub Cliquer(ByVal ipControle As Windows.Forms.Control)
        GetType(Windows.Forms.Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ipControle, {EventArgs.Empty})
    End Sub

    ''' <summary>Coche ou décoche la case d'une saisie comme le ferait l'utilisateur.</summary>
    Private Shared Sub Basculer(ByVal ipSaisie As Windows.Forms.Control)
        ' Each input control must hold exactly one CheckBox, otherwise Single throws.
        Cliquer(ipSaisie.Controls.OfType(Of Windows.Forms.CheckBox)().Single())
    End Sub

    <Fact>
    Public Sub FenetreInteractive_SesControlesModifientLeGraphique()
        Dim _Chart = CreerChart(Chart.EnumChartType.Bar2d, {{3, 7}, {4, 2}})
        ' The value 100 is set before the window opens, so the test can check that opening the
        ' window leaves it unchanged.
        _Chart.Transparence = 100
        Sauver(_Chart, "fenetre")
        Dim _Rendu = _Chart.GetRenderer()

        Using _Fenetre As New MSChartInteractif(_Rendu)
            _Fenetre.Show()
            ' The window moves the renderer's control into its own panel. After the window is
            ' disposed, the control has no parent again.
            Assert.Same(_Fenetre.Chart_Panel1, _Rendu.Control.Parent)
            ' L'ouverture ne change rien ; seul l'utilisateur bascule les cases.
            Assert.Equal(100, _Rendu.Transparence)
            Basculer(_Fenetre.Legende_SaisieCheckBox1)
            Basculer(_Fenetre.Affichage3D_SaisieCheckBox1)
            Basculer(_Fenetre.Transparence_SaisieCheckBox1)
            _Fenetre.Epaisseur_TrackBar1.Value = 4
            Assert.True(_Rendu.AffichageLegende)
            ' The first toggle of the transparency box takes Transparence from 100 to 255. The
            ' second toggle, further down, gives 200.
            Assert.Equal(255, _Rendu.Transparence)
            Assert.Equal(4, _Rendu.EpaisseurTrait)

            _Fenetre.TypeGraph_ComboBox1.SelectedIndex = 1
            Assert.Equal(Chart.EnumChartType.Line2d, _Rendu.ChartType)
            ' Index 1 of the type combo selects Line2d. The 3D flag is still on from the earlier
            ' toggle, and the render switches the series to Line.
            Assert.True(_Rendu.Affichage3d)
            Assert.Equal(DV.SeriesChartType.Line, Rendu(_Chart).Series(0).ChartType)

            Dim _Inclinaison = _Rendu.Inclinaison
            Cliquer(_Fenetre.RotationBas_BaseLabel)
            Cliquer(_Fenetre.RotationGauche_BaseLabel)
            ' RotationBas adds 15 to the inclination and RotationGauche moves the rotation from 0
            ' to 15.
            Assert.Equal(_Inclinaison + 15, _Rendu.Inclinaison)
            Assert.Equal(15, _Rendu.Rotation)

            Basculer(_Fenetre.Transparence_SaisieCheckBox1)
            Assert.Equal(200, _Rendu.Transparence)
            Cliquer(_Fenetre.Valider_BaseLabel)
        End Using
        Assert.Null(_Rendu.Control.Parent)
    End Sub
End Class
