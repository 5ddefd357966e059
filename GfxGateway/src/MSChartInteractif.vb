' A dialog that hosts a chart renderer handed in by the caller and lets the user adjust it live.
' The constructor docks the renderer's control into a panel, sets each option control from the
' renderer's current state, and fills the chart type list. Each control handler then writes its
' change straight to the renderer, with no pending copy. Closing the form detaches the control
' again, so the renderer outlives the dialog.
Imports GfxGateway.Chart

Public Class MSChartInteractif
    Private WithEvents _RenduChart As IRenduChart

    Public Sub New(ByVal ipRenduChart1 As IRenduChart)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _RenduChart = ipRenduChart1
        ' The renderer's own control is placed inside this form's panel and fills it, so the chart
        ' is shown here while the caller keeps the renderer.
        Chart_Panel1.Controls.Add(_RenduChart.Control)
        _RenduChart.Control.Dock = DockStyle.Fill
        ' The option controls start from the renderer's current settings. These assignments may
        ' raise the controls' change events, which write the values back.
        Affichage3D_SaisieCheckBox1.Valeur = Me._RenduChart.Affichage3d
        Legende_SaisieCheckBox1.Valeur = Me._RenduChart.AffichageLegende
        ' Only the exact value 255 counts as opaque; any other value, such as 200, shows the box
        ' as checked.
        Transparence_SaisieCheckBox1.Valeur = _RenduChart.Transparence <> 255
        Epaisseur_TrackBar1.Value = _RenduChart.EpaisseurTrait
        ' Each entry pairs a chart type value with a display label: ChartType is the value member
        ' and Intitule is the text shown.
        TypeGraph_ComboBox1.ValueMember = "ChartType"
        TypeGraph_ComboBox1.DisplayMember = "Intitule"
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Bar2d, "Bar2d"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Line2d, "BarreLineaire"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Area2d, "ZoneActive"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Step2d, "Step"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Pie2dVb6, "Tarte"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Entonnoir2d, "Entonnoir"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.Pyramide2d, "Pyramide"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.XY2d, "XY"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.BarreRondEmpileHorizontal2d, "BarreRondEmpileHorizontal"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.BarreRondEmpileHorizontal2d100, "BarreRondEmpileHorizontal100"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.BarreEmpileVertical2d, "BarreEmpileeVerticale"))
        TypeGraph_ComboBox1.Items.Add(New TypeGraphique(EnumChartType.BarreEmpileVertical2d100, "BarreEmpileeVerticale100"))

        ' This runs after every entry has been added, so an entry matching the renderer's current
        ' type can be found.
        TypeGraph_ComboBox1.SelectedValue = _RenduChart.ChartType
    End Sub

    Private Sub Affichage3D_SaisieCheckBox1_ActionChangementValeur(ByVal sender As Object, ByVal e As System.EventArgs) Handles Affichage3D_SaisieCheckBox1.ActionChangementValeur
        ' The renderer gets True only when the checkbox value equals the text "Activé".
        Me._RenduChart.Affichage3d = Affichage3D_SaisieCheckBox1.Valeur = "Activé"
    End Sub

    ''' <summary>
    ''' Both buttons only close the form. Changes were already applied to the renderer as they were
    ''' made, so nothing is reverted here.
    ''' </summary>
    Private Sub Valider_BaseLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Valider_BaseLabel.Click
        Me.Close()
    End Sub

    Private Sub Legende_SaisieCheckBox1_ActionChangementValeur(ByVal sender As Object, ByVal e As System.EventArgs) Handles Legende_SaisieCheckBox1.ActionChangementValeur
        Me._RenduChart.AffichageLegende = Legende_SaisieCheckBox1.Valeur = "Activé"
    End Sub

    Private Sub Annuler_BaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Annuler_BaseLabel.Click
        Me.Close()
    End Sub
    Private Sub RotationHaut_BaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotationHaut_BaseLabel.Click
        ' Each click moves the tilt by 15. The check runs before the step, so from -75 the tilt
        ' can reach -90 but go no further.
        If Me._RenduChart.Inclinaison >= -75 Then
            Me._RenduChart.Inclinaison -= 15
        End If
    End Sub
    Private Sub RotationBas_BaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotationBas_BaseLabel.Click
        ' The upper limit works the same way: from 75 a click gives 90, and then the check blocks
        ' any more steps.
        If Me._RenduChart.Inclinaison <= 75 Then
            Me._RenduChart.Inclinaison += 15
        End If
    End Sub
    Private Sub RotationGauche_BaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotationGauche_BaseLabel.Click
        ' Rotation moves in steps of 15 and can reach -180. Stepping down from -165 gives -180,
        ' and the check then blocks further steps.
        If Me._RenduChart.Rotation >= -165 Then
            Me._RenduChart.Rotation -= 15
        End If
    End Sub
    Private Sub RotationDroite_BaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotationDroite_BaseLabel.Click
        ' The same check caps rotation at 180.
        If Me._RenduChart.Rotation <= 165 Then
            Me._RenduChart.Rotation += 15
        End If
    End Sub

    Private Sub BaseLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me._RenduChart.ChartType -= 1
    End Sub

    Private Sub RenduChart_Panel(ByVal sender As Object, ByVal e As System.EventArgs) Handles BasePanneau1.Load

    End Sub

    Private Sub MSChartInteractif_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The control is undocked and removed from this panel so the caller's renderer can be
        ' hosted elsewhere after the form closes.
        Me._RenduChart.Control.Dock = Windows.Forms.DockStyle.None
        Me.Chart_Panel1.Controls.Remove(Me._RenduChart.Control)
    End Sub

    Private Sub TypeGraph_ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeGraph_ComboBox1.SelectedIndexChanged

        ' SelectedItem is read through late binding to get the entry's ChartType.
        Me._RenduChart.ChartType = TypeGraph_ComboBox1.SelectedItem.ChartType
        ' The checkbox's 3D choice is applied again after each type change, so the renderer keeps
        ' matching the checkbox.
        Me._RenduChart.Affichage3d = Affichage3D_SaisieCheckBox1.Valeur = "Activé"

    End Sub

    Private Sub Transparence_SaisieCheckBox1_ActionChangementValeur(ByVal sender As Object, ByVal e As System.EventArgs) Handles Transparence_SaisieCheckBox1.ActionChangementValeur
        ' Checked sets the transparency value to 200 and unchecked sets it to 255, which matches
        ' the test in the constructor.
        If Transparence_SaisieCheckBox1.Valeur = "Activé" Then
            Me._RenduChart.Transparence = 200
        Else
            Me._RenduChart.Transparence = 255
        End If
    End Sub

    Private Sub FlowLayoutPanel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FlowLayoutPanel1.Paint

    End Sub

    Private Sub Epaisseur_TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Epaisseur_TrackBar1.Scroll

    End Sub

    Private Sub Epaisseur_TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Epaisseur_TrackBar1.ValueChanged
        ' Runs for changes made in code as well as user drags. Mono also raises it inside
        ' InitializeComponent, before the chart is known.
        If Me._RenduChart Is Nothing Then Exit Sub
        ' The slider value is passed on unchanged; its Minimum and Maximum set the range the
        ' renderer receives.
        Me._RenduChart.EpaisseurTrait = Epaisseur_TrackBar1.Value

    End Sub

End Class
