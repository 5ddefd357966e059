' Draws charts for the IRenduChart contract on a single Windows Forms chart control, keeping
' display settings in fields until CreerChart builds a fresh area, one legend and one series per
' column. Most setters apply a change at once to whatever series, legends or area already exist,
' and CreerChart re-runs several of them after building so stored values reach the new objects.
' ChartType, Affichage3d, Inclinaison and Rotation all work on ChartAreas(0), so they need the
' area that CreerChart adds first. At the end of a build, series from child charts drawn by this
' same class are copied in with cloned points.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Implémentation de <see cref="IRenduChart"/> avec la bibliothèque MSCHART.
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Partial Friend NotInheritable Class MsChartRenderer
    Implements IRenduChart

    ''' <summary>
    ''' The one chart control this renderer owns; CreerChart rebuilds its contents in place and
    ''' returns this same instance, which Control also exposes.
    ''' </summary>
    Private WithEvents _Chart As System.Windows.Forms.DataVisualization.Charting.Chart
    Private _AffichageLegende As Boolean
    Private _EpaisseurTrait As Integer
    ''' <summary>
    ''' Passed straight to each series' BorderDashStyle, so the value converts to the library's dash
    ''' style by its underlying number.
    ''' </summary>
    Private _TypeTrait As Chart.EnumTypeTrait
    ''' <summary>
    ''' Alpha applied to every palette color, kept within 0 to 255 by the Transparence setter; 255
    ''' is fully opaque.
    ''' </summary>
    Private _Transparence As Integer
    Private _CouleurDeFondGraph As Color
    Private _InclinaisonInitiale As Integer
    Private _AffichageIntitule As Chart.EnumAffichageIntitule
    Private _LimiteRetourChariotLegende As Integer
    Private _positionLegende As Chart.EnumPositionLegende
    ''' <summary>
    ''' Library series type given to each series that CreerChart builds from a column.
    ''' </summary>
    Private _TypeSerie As System.Windows.Forms.DataVisualization.Charting.SeriesChartType
    Private _typeGraph As Chart.EnumChartType
    ''' <summary>
    ''' Custom property string copied onto each new series; ChartType resets it, and only the
    ''' stacked horizontal bar kinds fill it.
    ''' </summary>
    Private _CustomProperty As String
    ''' <summary>
    ''' Axis bounds start as NaN, which the chart library reads as automatic scaling, so an unset
    ''' bound lets that end of the axis fit the data.
    ''' </summary>
    Private _AxeXMin As Single
    Private _AxeXMax As Single
    Private _AxeXLibelle As String
    Private _AxeYMin As Single
    Private _AxeYMax As Single
    Private _AxeYLibelle As String
    ''' <summary>
    ''' Nothing means CreerChart leaves the X interval as the new area has it; any stored value is
    ''' applied as described in DefinirIntervalleX.
    ''' </summary>
    Private _LimiteIntervalleX As Integer?
    ''' <summary>
    ''' Label angle per axis, filled by DefinirAngleAxeLibelle and applied to the matching axis of
    ''' the area when CreerChart runs; an axis missing from the map keeps the library's default
    ''' angle.
    ''' </summary>
    Private _LibelleXAngle As System.Collections.Generic.Dictionary(Of Chart.EnumAxe, Integer)

    ''' <summary>
    ''' Créer la classe d'implémentation.
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        MyBase.New()
        ' The control is created once here and reused by every CreerChart call, so the returned
        ' control stays the same object across rebuilds.
        Me._Chart = New System.Windows.Forms.DataVisualization.Charting.Chart()

        ' Defaults used until callers change them: border width one, the Trait style, opaque alpha
        ' 255, no graph background and the legend at top right.
        _EpaisseurTrait = 1
        _TypeTrait = Chart.EnumTypeTrait.Trait
        _Transparence = 255
        _CouleurDeFondGraph = Color.Empty
        _InclinaisonInitiale = 0
        _positionLegende = Chart.EnumPositionLegende.HautDroite
        _AxeXMin = Single.NaN
        _AxeXMax = Single.NaN
        _AxeXLibelle = String.Empty
        _AxeYMin = Single.NaN
        _AxeYMax = Single.NaN
        _AxeYLibelle = String.Empty
        _LibelleXAngle = New System.Collections.Generic.Dictionary(Of Chart.EnumAxe, Integer)()

        Tools.AddPrivateBinPath()
        ' Installing the palette here gives Transparence and ListeCouleur an array to work on
        ' before any chart is built.
        ReinitialiserListeCouleur()
    End Sub



    ''' <summary>
    ''' Affiche ou cache la légende.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AffichageLegende() As Boolean Implements IRenduChart.AffichageLegende
        Get
            Return _AffichageLegende
        End Get
        Set(ByVal Value As Boolean)

            ' The stored flag is also read by CreerChart for each new series and re-applied after
            ' the build, so setting it before or after building gives the same result.
            _AffichageLegende = Value
            If Not Me._Chart Is Nothing Then
                ' Both the per-series legend entries and the legends themselves are toggled, so
                ' hiding removes the whole legend box rather than leaving it empty.
                For Each s As System.Windows.Forms.DataVisualization.Charting.Series In Me._Chart.Series
                    s.IsVisibleInLegend = Value
                Next
                For Each l As System.Windows.Forms.DataVisualization.Charting.Legend In Me._Chart.Legends
                    l.Enabled = Value
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Epaisseur du trait des bordures d'une série d'un graph.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EpaisseurTrait() As Integer Implements IRenduChart.EpaisseurTrait
        Get
            Return _EpaisseurTrait
        End Get
        Set(ByVal Value As Integer)
            ' With no series yet the value is only stored, and CreerChart reads it for each new
            ' series; otherwise existing series change and Invalidate asks the control to repaint
            ' without a rebuild.
            _EpaisseurTrait = Value
            If Not Me._Chart Is Nothing AndAlso Me._Chart.Series.Count > 0 Then
                For Each s As System.Windows.Forms.DataVisualization.Charting.Series In Me._Chart.Series
                    s.BorderWidth = Me._EpaisseurTrait
                Next
                Me._Chart.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Type des bordures des séries du graph.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TypeTrait() As Chart.EnumTypeTrait Implements IRenduChart.TypeTrait
        Get
            Return _TypeTrait
        End Get
        Set(ByVal Value As Chart.EnumTypeTrait)
            ' Same pattern as EpaisseurTrait: existing series change at once, later ones take the
            ' stored value in CreerChart.
            _TypeTrait = Value
            If Not Me._Chart Is Nothing AndAlso Me._Chart.Series.Count > 0 Then
                For Each s As System.Windows.Forms.DataVisualization.Charting.Series In Me._Chart.Series
                    s.BorderDashStyle = _TypeTrait
                Next
                Me._Chart.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Transparence des couleurs du graph.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Transparence() As Integer Implements IRenduChart.Transparence
        Get
            Return _Transparence
        End Get
        Set(ByVal Value As Integer)
            ' Abs then Mod keeps the alpha in 0 to 255: for example -300 becomes 300 Mod 256 = 44,
            ' and 511 becomes 255.
            _Transparence = System.Math.Abs(Value) Mod 256
            Dim idx As Integer
            Dim c As Color
            ' Each palette color is rebuilt with the new alpha and its own red, green and blue, so
            ' hues stay the same and only opacity changes.
            For idx = 0 To Me._Chart.PaletteCustomColors.Length - 1
                c = Me._Chart.PaletteCustomColors(idx)
                Me._Chart.PaletteCustomColors(idx) = Color.FromArgb(_Transparence, c.R, c.G, c.B)
                Me._Chart.Invalidate()
            Next idx
        End Set
    End Property

    ''' <summary>
    ''' Couleur de fond du graph.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackColorGraph() As Color Implements IRenduChart.BackColorGraph
        Get
            Return _CouleurDeFondGraph
        End Get
        Set(ByVal Value As Color)
            ' The value is kept even when no area exists yet; CreerChart gives it to the new area
            ' and ChartType re-applies it, except for pie, funnel and pyramid kinds, which use
            ' BackColor instead.
            _CouleurDeFondGraph = Value
            If Not Me._Chart Is Nothing AndAlso Me._Chart.ChartAreas.Count > 0 Then
                Me._Chart.ChartAreas(0).BackColor = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Couleur de fond des légendes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackColor() As Color Implements IRenduChart.BackColor
        Get
            ' No field backs this property: the color lives on the control, so it survives
            ' CreerChart, which re-runs the setter to give the new legend the same background.
            Return Me._Chart.BackColor
        End Get
        Set(ByVal Value As Color)
            Me._Chart.BackColor = Value
            For Each legend As System.Windows.Forms.DataVisualization.Charting.Legend In Me._Chart.Legends
                legend.BackColor = Value
            Next
        End Set
    End Property


    ''' <summary>
    ''' Creation du graph
    ''' </summary>
    ''' <param name="pTypeGraph">Type du graphique</param>
    ''' <param name="pColonnes">Colonnes + champs à utiliser pour le graph</param>
    ''' <returns>le Chart créé</returns>
    ''' <remarks></remarks>
    Public Function CreerChart(ByVal pTypeGraph As GfxGateway.Chart.EnumChartType, ByVal pColonnes As System.Collections.Generic.List(Of GfxGateway.Colonne), ByVal pGraphesFils As System.Collections.Generic.List(Of GfxGateway.Chart)) As System.Windows.Forms.Control Implements GfxGateway.IRenduChart.CreerChart

        ' Any exception is logged and the result becomes Nothing; by then areas, series and
        ' legends may already have been cleared, so the control can be left partly built.
        Try
            Dim zone As New System.Windows.Forms.DataVisualization.Charting.ChartArea
            ' Clearing areas, series and legends first makes each call a full rebuild rather than
            ' an addition to the previous chart.
            Me._Chart.ChartAreas.Clear()
            Dim dpCourant As System.Windows.Forms.DataVisualization.Charting.DataPoint
            Me._Chart.Series.Clear()
            Me._Chart.Legends.Clear()
            zone.Area3DStyle.IsClustered = True
            zone.BackColor = _CouleurDeFondGraph
            ' A positive limit such as 5 puts an X label every 5 units; zero or a negative value
            ' becomes 0, which the library treats as an automatic interval.
            If _LimiteIntervalleX.HasValue Then
                If _LimiteIntervalleX.Value > 0 Then
                    zone.AxisX.Interval = _LimiteIntervalleX.Value
                Else
                    zone.AxisX.Interval = 0
                End If
            End If

            ' The area must be added before ChartType is set, because that setter and Affichage3d
            ' read ChartAreas(0) and would fail on an empty collection.
            Me._Chart.ChartAreas.Add(zone)
            ChartType = pTypeGraph
            ' One legend, named by Constantes.idLegende, serves every series; each series built
            ' below and each copied child series points to it by that name.
            Me._Chart.Legends.Add(Constantes.idLegende)

            Dim ser As System.Windows.Forms.DataVisualization.Charting.Series
            ' One series per column, and each line of the column becomes one data point, so a
            ' column with three lines gives a series of three points.
            For Each col As GfxGateway.Colonne In pColonnes

                ser = New System.Windows.Forms.DataVisualization.Charting.Series()

                ser.IsVisibleInLegend = Me.AffichageLegende
                ser.AxisLabel = col.Nom
                ser.LegendText = col.Nom

                ser.Legend = Constantes.idLegende

                ' The series type and custom property read here were just set by the ChartType
                ' assignment above for this build.
                ser.ChartType = _TypeSerie

                ser.CustomProperties = _CustomProperty


                ser.BorderWidth = EpaisseurTrait

                ser.BorderDashStyle = TypeTrait
                ' Smart labels may not sit on markers, overlapping labels are still shown rather
                ' than hidden, labels may spill partly outside the plot area, and they are drawn
                ' as boxed callouts.
                ser.SmartLabelStyle.IsMarkerOverlappingAllowed = False
                ser.SmartLabelStyle.IsOverlappedHidden = False
                ser.SmartLabelStyle.AllowOutsidePlotArea = DataVisualization.Charting.LabelOutsidePlotAreaStyle.Partial
                ser.SmartLabelStyle.CalloutStyle = DataVisualization.Charting.LabelCalloutStyle.Box
                ser.SmartLabelStyle.CalloutLineColor = Color.Aqua
                ser.SmartLabelStyle.CalloutBackColor = Color.Green
                ser.ShadowColor = Color.FromArgb(127, 0, 0, 0)
                Me._Chart.IsSoftShadows = True

                'Add datapoint
                For Each l As GfxGateway.Ligne In col.ListeLigne
                    ' Points.Add with one value sets Y and returns the new point, which is then
                    ' named and labelled; the line name serves as point name, axis label and
                    ' legend text.
                    dpCourant = ser.Points.Add(l.Valeur) 'On renseigne la valeur du Y
                    dpCourant.Name = l.Nom
                    dpCourant.AxisLabel = l.Nom
                    ' An X value is set only when the line carries one; otherwise the point keeps
                    ' the X that the library gives it.
                    If l.ValeurX.HasValue Then

                        If Not l.ValeurX Is Nothing Then dpCourant.XValue = l.ValeurX.Value
                    End If
                    dpCourant.LegendText = l.Nom
                    dpCourant.Label = l.ValeurEtiquette
                    ' Any non-zero EstExplose marks the point with the Constantes.cEstExplose
                    ' custom property; zero writes an empty string so no earlier property stays on
                    ' the point.
                    If l.EstExplose <> 0 Then
                        dpCourant.CustomProperties = Constantes.cEstExplose
                    Else
                        dpCourant.CustomProperties = String.Empty
                    End If
                    ' Label formatting runs per point here, and again for all points whenever
                    ' AffichageIntitule changes.
                    Me.FormaterProprieteDataPoints(dpCourant)
                Next l

                ' The series joins the chart only after all its points are in place.
                Me._Chart.Series.Add(ser)


            Next col
            ' Bounds and titles go on after the series are added; a NaN bound left from the
            ' constructor means automatic scaling for that end of the axis.
            zone.AxisX.Minimum = _AxeXMin
            zone.AxisX.Maximum = _AxeXMax

            zone.AxisX.Title = Me._AxeXLibelle
            zone.AxisX.TitleAlignment = System.Drawing.StringAlignment.Far
            zone.AxisX.IsLabelAutoFit = True

            zone.AxisY.Minimum = _AxeYMin
            zone.AxisY.Maximum = _AxeYMax

            zone.AxisY.Title = Me._AxeYLibelle
            zone.AxisY.TitleAlignment = StringAlignment.Far
            ' ChartArea.Axes lists X, Y, X2 and Y2 in the order of Chart.EnumAxe.
            For Each angle In _LibelleXAngle
                zone.Axes(angle.Key).LabelStyle.Angle = angle.Value
            Next

            ' The stored initial tilt passes through the Inclinaison setter, so it is clamped to
            ' -90..90 on the way; 120 would become 90.
            Inclinaison = InclinaisonInitiale

            ' These self-assignments push each stored value onto the legend and series just
            ' created, which did not exist when the value was first set.
            AffichageLegende = AffichageLegende
            AffichageIntitule = AffichageIntitule
            PositionLegende = PositionLegende
            LimiteRetourChariotLegende = LimiteRetourChariotLegende
            BackColor = BackColor

            ' Child charts are merged in after this chart's own series; a child whose renderer is
            ' of another type is skipped.
            If Not pGraphesFils Is Nothing Then
                Dim serieaAjouter As System.Windows.Forms.DataVisualization.Charting.Series
                For Each subchart As GfxGateway.Chart In pGraphesFils
                    Dim impl As MsChartRenderer
                    If TypeOf subchart.GetRenderer() Is MsChartRenderer Then
                        impl = DirectCast(subchart.GetRenderer(), MsChartRenderer)
                    Else
                        Continue For
                    End If
                    Dim source As System.Windows.Forms.DataVisualization.Charting.Chart
                    ' The child's private chart field can be read directly because both objects
                    ' are of this same class.
                    source = impl._Chart
                    If Not source.Series Is Nothing Then
                        Dim nomSerie As String
                        BeldaTia.Loggeur.Notifier("Mise à jour des {0} series du graphe", source.Series.Count)
                        For Each serie As System.Windows.Forms.DataVisualization.Charting.Series In source.Series
                            nomSerie = serie.Name
                            ' Series names must be unique within a chart, so a child series whose
                            ' name is already taken here gets a name generated by the collection
                            ' instead.
                            If Not Me._Chart.Series.IsUniqueName(nomSerie) Then
                                nomSerie = Me._Chart.Series.NextUniqueName()
                            End If
                            serieaAjouter = Me._Chart.Series.Add(nomSerie)
                            ' Copied series are attached to this chart's legend and keep the
                            ' child's type, custom properties, border, legend, label and enabled
                            ' settings.
                            serieaAjouter.Legend = Constantes.idLegende
                            serieaAjouter.LegendText = serie.LegendText
                            serieaAjouter.LegendToolTip = serie.LegendToolTip
                            serieaAjouter.ChartType = serie.ChartType
                            serieaAjouter.CustomProperties = serie.CustomProperties
                            serieaAjouter.BorderWidth = serie.BorderWidth
                            serieaAjouter.BorderDashStyle = serie.BorderDashStyle
                            serieaAjouter.IsVisibleInLegend = serie.IsVisibleInLegend
                            serieaAjouter.IsValueShownAsLabel = serie.IsValueShownAsLabel
                            serieaAjouter.Label = serie.Label
                            serieaAjouter.Enabled = serie.Enabled
                            ' Points are cloned because a data point belongs to one series; the
                            ' child chart keeps its own points untouched.
                            For Each dp As System.Windows.Forms.DataVisualization.Charting.DataPoint In serie.Points
                                serieaAjouter.Points.Add(dp.Clone)
                            Next dp
                        Next serie
                    End If


                Next subchart
            End If

            Return Me._Chart
        Catch ex As Exception
            BeldaTia.Loggeur.NotifierErr(ex)
            Return Nothing
        End Try
    End Function

    Public Sub ActiverModeInteractif() Implements IRenduChart.ActiverModeInteractif
        ' The interactive form is built around this renderer; ShowDialog blocks until the user
        ' closes it, and the form is disposed afterwards because a form shown modally is not
        ' disposed on close.
        Dim msInteractif As New GfxGateway.MSChartInteractif(Me)
        msInteractif.StartPosition = FormStartPosition.CenterScreen

        msInteractif.ShowDialog()
        msInteractif.Dispose()

    End Sub


    Public ReadOnly Property Control() As System.Windows.Forms.Control Implements IRenduChart.Control
        Get
            Return Me._Chart
        End Get
    End Property

    ''' <summary>
    ''' Affiche le graphique en 3d, ou non
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Affichage3d() As Boolean Implements IRenduChart.Affichage3d
        Get
            ' Reading needs an area, which the chart has only once CreerChart has added it.
            Return Me._Chart.ChartAreas(0).Area3DStyle.Enable3D
        End Get
        Set(ByVal Value As Boolean)
            If Me._Chart Is Nothing Then
                Exit Property
            End If
            ' 3D mode gets label fitting that can shrink, tilt and wrap labels; 2D mode
            ' additionally allows growing the font and staggering labels.
            Me._Chart.ChartAreas(0).Area3DStyle.Enable3D = Value
            If Value Then
                Me._Chart.ChartAreas(0).AxisX.LabelAutoFitStyle = DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep45 Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep90 Or DataVisualization.Charting.LabelAutoFitStyles.WordWrap
            Else
                Me._Chart.ChartAreas(0).AxisX.LabelAutoFitStyle = DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont Or DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont Or DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep45 Or DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep90 Or DataVisualization.Charting.LabelAutoFitStyles.WordWrap
            End If
        End Set
    End Property

    Public Property Inclinaison() As Integer Implements IRenduChart.Inclinaison
        Get
            Return Me._Chart.ChartAreas(0).Area3DStyle.Inclination
        End Get
        Set(ByVal Value As Integer)
            ' Tilt is clamped to -90..90 before going onto the first area; for example 120 is
            ' stored as 90 and -100 as -90.
            If Value > 90 Then Value = 90
            If Value < -90 Then Value = -90
            Me._Chart.ChartAreas(0).Area3DStyle.Inclination = Value
        End Set
    End Property

    Public Property Rotation() As Integer Implements IRenduChart.Rotation
        Get
            Return Me._Chart.ChartAreas(0).Area3DStyle.Rotation
        End Get
        Set(ByVal Value As Integer)
            ' Rotation is clamped to -180..180: 200 becomes 180 and -270 becomes -180.
            If Value > 180 Then Value = 180
            If Value < -180 Then Value = -180
            Me._Chart.ChartAreas(0).Area3DStyle.Rotation = Value
        End Set
    End Property

    ''' <summary>
    ''' Inclinaison du graph 3D.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InclinaisonInitiale() As Integer Implements IRenduChart.InclinaisonInitiale
        Get
            Return _InclinaisonInitiale
        End Get
        Set(ByVal Value As Integer)
            ' Only stored; CreerChart applies it through Inclinaison, so a new value takes effect
            ' at the next build.
            _InclinaisonInitiale = Value
        End Set
    End Property

    ''' <summary>
    ''' Gestion de l'affichage de l'intitulé.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AffichageIntitule() As Chart.EnumAffichageIntitule Implements IRenduChart.AffichageIntitule
        Get
            Return _AffichageIntitule
        End Get

        Set(ByVal Value As Chart.EnumAffichageIntitule)


            ' Existing points are re-formatted so the new label mode reaches them at once;
            ' CreerChart also re-runs this setter after adding its points.
            _AffichageIntitule = Value
            For Each s As DataVisualization.Charting.Series In Me._Chart.Series
                For Each dp As DataVisualization.Charting.DataPoint In s.Points
                    Me.FormaterProprieteDataPoints(dp)
                Next dp
            Next s
        End Set
    End Property

    ''' <summary>
    ''' Limite du nombre de caractère à partir duquel le texte revient à la ligne.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LimiteRetourChariotLegende() As Integer Implements IRenduChart.LimiteRetourChariotLegende
        Get
            Return _LimiteRetourChariotLegende
        End Get
        Set(ByVal Value As Integer)
            ' Sets the wrap threshold on every current legend; CreerChart re-applies the stored
            ' value to the legend it creates.
            _LimiteRetourChariotLegende = Value
            For Each legend As System.Windows.Forms.DataVisualization.Charting.Legend In Me._Chart.Legends
                legend.TextWrapThreshold = Value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Position de la légende.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PositionLegende() As Chart.EnumPositionLegende Implements IRenduChart.PositionLegende
        Get
            Return _positionLegende
        End Get
        Set(ByVal Value As Chart.EnumPositionLegende)
            ' Legends that do not exist yet get the position when CreerChart re-runs this setter.
            _positionLegende = Value

            For Each legend As System.Windows.Forms.DataVisualization.Charting.Legend In Me._Chart.Legends
                ' Each position sets layout, alignment along the docked edge, and the edge; names
                ' ending in H, and Bas, lay entries out in a row, the others in a column.
                ' HautDroite docks right with Near alignment, placing the legend at the top of the
                ' right edge, and BasV is the column form of Bas.
                Select Case Value
                    Case Chart.EnumPositionLegende.Bas
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.BasDroite
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column
                        legend.Alignment = StringAlignment.Far
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.BasGauche
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column
                        legend.Alignment = StringAlignment.Near
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.Droite
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Right
                    Case Chart.EnumPositionLegende.Gauche
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Left

                    Case Chart.EnumPositionLegende.Haut
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Top

                    Case Chart.EnumPositionLegende.HautDroite

                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Alignment = StringAlignment.Near

                        legend.Docking = DataVisualization.Charting.Docking.Right

                    Case Chart.EnumPositionLegende.HautGauche
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Docking = DataVisualization.Charting.Docking.Top
                        legend.Alignment = StringAlignment.Near
                    Case Chart.EnumPositionLegende.BasV

                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Column

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.BasDroiteH

                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Far
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.BasGaucheH
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Near
                        legend.Docking = DataVisualization.Charting.Docking.Bottom
                    Case Chart.EnumPositionLegende.DroiteH
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Right
                    Case Chart.EnumPositionLegende.GaucheH
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Left
                    Case Chart.EnumPositionLegende.HautH
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Center
                        legend.Docking = DataVisualization.Charting.Docking.Top
                    Case Chart.EnumPositionLegende.HautDroiteH

                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Alignment = StringAlignment.Near


                        legend.Docking = DataVisualization.Charting.Docking.Right

                    Case Chart.EnumPositionLegende.HautGaucheH
                        legend.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row

                        legend.Docking = DataVisualization.Charting.Docking.Top
                        legend.Alignment = StringAlignment.Near

                End Select
            Next

        End Set
    End Property

    ''' <summary>
    ''' Type du graphique
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ChartType() As Chart.EnumChartType Implements IRenduChart.ChartType
        Get
            Return _typeGraph
        End Get
        Set(ByVal Value As Chart.EnumChartType)
            _typeGraph = Value
            ' The value is cleared here so that only the stacked bar types below set cSeriesCylindre.
            ' Every other type builds its series with no custom property string.
            _CustomProperty = Nothing
            Dim ca As System.Windows.Forms.DataVisualization.Charting.ChartArea
            ' The first area is needed here, so ChartType can be set only after CreerChart has
            ' added it; the area background is reset to BackColorGraph before any case overrides
            ' it.
            ca = Me._Chart.ChartAreas(0)
            ca.BackColor = Me.BackColorGraph
            Dim s As System.Windows.Forms.DataVisualization.Charting.SeriesChartType
            ' Each chart kind maps to a library series type plus a 3D flag set through
            ' Affichage3d; the combination kinds draw as lines, and any unlisted kind falls back
            ' to columns.
            Select Case Value
                Case Chart.EnumChartType.Bar2d
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column
                    Affichage3d = False
                Case Chart.EnumChartType.Bar3d
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column
                    Affichage3d = True
                Case Chart.EnumChartType.Area2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area
                Case Chart.EnumChartType.Combination2d
                    Affichage3d = False

                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line


                Case Chart.EnumChartType.Line2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line

                Case Chart.EnumChartType.Step2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine
                Case Chart.EnumChartType.XY2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint
                Case Chart.EnumChartType.Area3d
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area
                    Affichage3d = True

                Case Chart.EnumChartType.Combination3d

                    Affichage3d = True


                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line

                Case Chart.EnumChartType.Line3d
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
                    Affichage3d = True

                Case Chart.EnumChartType.Step3d
                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine
                Case Chart.EnumChartType.Pie2dVb6
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
                    ' Pie, funnel and pyramid kinds give the area the control's BackColor, so the
                    ' area matches the control's background instead of BackColorGraph.
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.Pie3dVb6
                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.Entonnoir2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.Entonnoir3d
                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.Pyramide2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.Pyramide3d
                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid
                    ca.BackColor = Me.BackColor
                Case Chart.EnumChartType.BarreRondEmpileHorizontal2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar
                    _CustomProperty = Constantes.cSeriesCylindre
                Case Chart.EnumChartType.BarreRondEmpileHorizontal3d
                    Affichage3d = True

                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar
                    _CustomProperty = Constantes.cSeriesCylindre

                Case Chart.EnumChartType.BarreRondEmpileHorizontal2d100
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
                    _CustomProperty = Constantes.cSeriesCylindre
                Case Chart.EnumChartType.BarreRondEmpileHorizontal3d100
                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100
                    _CustomProperty = Constantes.cSeriesCylindre
                Case Chart.EnumChartType.BarreEmpileVertical3d
                    Affichage3d = True

                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn
                Case Chart.EnumChartType.BarreEmpileVertical2d
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn
                Case Chart.EnumChartType.BarreEmpileVertical3d100


                    Affichage3d = True
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100
                Case Chart.EnumChartType.BarreEmpileVertical2d100
                    Affichage3d = False
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100

                Case Else
                    s = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column

            End Select

            ' The chosen series type is handed on to FormaterChartType as the last step.
            Me.FormaterChartType(s)
        End Set
    End Property

    ''' <summary>
    ''' Récupère ou positionne une couleur
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>La liste des couleurs est réinitialisable via la méthode <see cref="ReinitialiserListeCouleur()"/>.</remarks>
    Public Property ListeCouleur(ByVal index As Integer) As Color Implements IRenduChart.ListeCouleur
        Get
            ' The index wraps around the palette length: with the sixteen colors set by
            ' ReinitialiserListeCouleur, index 17 reads entry 1.
            index = index Mod Me._Chart.PaletteCustomColors.Length
            Return Me._Chart.PaletteCustomColors(index)
        End Get
        Set(ByVal couleur As Color)
            ' Writes wrap the same way as reads, so index 16 replaces entry 0 of a sixteen-color
            ' palette.
            index = index Mod Me._Chart.PaletteCustomColors.Length
            Me._Chart.PaletteCustomColors(index) = couleur
        End Set
    End Property

    ''' <summary>
    ''' Réinitialise les couleurs utilisé par le graphique.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReinitialiserListeCouleur() Implements IRenduChart.ReinitialiserListeCouleur
        ' Sixteen fixed colors, all fully opaque, replace any built-in palette; setting Palette to
        ' None makes the chart draw from PaletteCustomColors alone.
        Dim couleurs2005 As Color() = New Color() {Color.FromArgb(224, 64, 10), Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(5, 100, 146), Color.FromArgb(5, 255, 146), Color.FromArgb(26, 59, 105), Color.FromArgb(255, 227, 130), Color.Green, Color.FromArgb(202, 107, 75), Color.Yellow, Color.Violet, Color.Cyan, Color.FromArgb(241, 185, 168), Color.FromArgb(224, 131, 10), Color.Red, Color.FromArgb(120, 147, 190)}
        Me._Chart.Palette = DataVisualization.Charting.ChartColorPalette.None
        Me._Chart.PaletteCustomColors = couleurs2005
    End Sub

    ''' <summary>
    ''' The axis bounds and titles are only stored; CreerChart copies them onto the area it builds,
    ''' so a change shows only after the next rebuild.
    ''' </summary>
    Public Property AxeXMin() As Single Implements IRenduChart.AxeXMin
        Get
            Return _AxeXMin
        End Get
        Set(ByVal Value As Single)
            _AxeXMin = Value
        End Set
    End Property
    Public Property AxeXMax() As Single Implements IRenduChart.AxeXMax
        Get
            Return _AxeXMax
        End Get
        Set(ByVal Value As Single)
            _AxeXMax = Value
        End Set
    End Property
    Public Property AxeXLibelle() As String Implements IRenduChart.AxeXLibelle
        Get
            Return _AxeXLibelle
        End Get
        Set(ByVal Value As String)
            _AxeXLibelle = Value
        End Set
    End Property

    Public Property AxeYMin() As Single Implements IRenduChart.AxeYMin
        Get
            Return _AxeYMin
        End Get
        Set(ByVal Value As Single)
            _AxeYMin = Value
        End Set
    End Property
    Public Property AxeYMax() As Single Implements IRenduChart.AxeYMax
        Get
            Return _AxeYMax
        End Get
        Set(ByVal Value As Single)
            _AxeYMax = Value
        End Set
    End Property
    Public Property AxeYLibelle() As String Implements IRenduChart.AxeYLibelle
        Get
            Return _AxeYLibelle
        End Get
        Set(ByVal Value As String)
            _AxeYLibelle = Value
        End Set
    End Property

    Public Sub DefinirIntervalleX(ByVal pInterval As Integer) Implements GfxGateway.IRenduChart.DefinirIntervalleX
        ' Stored for the next CreerChart: a positive value becomes the X interval, while zero or a
        ' negative value selects the automatic interval.
        _LimiteIntervalleX = pInterval
    End Sub


    Public Sub DefinirAngleAxeLibelle(ByVal axe As GfxGateway.Chart.EnumAxe, ByVal pAngle As Integer) Implements GfxGateway.IRenduChart.DefinirAngleAxeLibelle
        ' Adds or overwrites the angle for this axis, so calling twice for the same axis keeps the
        ' last angle; it takes effect at the next CreerChart.
        If Not _LibelleXAngle.ContainsKey(axe) Then
            _LibelleXAngle.Add(axe, pAngle)
        Else
            _LibelleXAngle(axe) = pAngle
        End If
    End Sub
End Class
