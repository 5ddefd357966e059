<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class MSChartInteractif
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MSChartInteractif))
        Me.BasePanneau1 = New lcpui.Base.BasePanneau
        Me.Annuler_BaseLabel = New lcpui.Base.BaseLabel
        Me.Panneau2 = New lcpui.Panneau
        Me.Chart_Panel1 = New System.Windows.Forms.Panel
        Me.Panneau1 = New lcpui.Panneau
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.Legende_SaisieCheckBox1 = New lcpui.Interface.SaisieCheckBox
        Me.Affichage3D_SaisieCheckBox1 = New lcpui.Interface.SaisieCheckBox
        Me.Transparence_SaisieCheckBox1 = New lcpui.Interface.SaisieCheckBox
        Me.RotationGauche_BaseLabel = New lcpui.Base.BaseLabel
        Me.RotationDroite_BaseLabel = New lcpui.Base.BaseLabel
        Me.RotationHaut_BaseLabel = New lcpui.Base.BaseLabel
        Me.RotationBas_BaseLabel = New lcpui.Base.BaseLabel
        Me.TypeGraph_ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Valider_BaseLabel = New lcpui.Base.BaseLabel
        Me.Epaisseur_TrackBar1 = New System.Windows.Forms.TrackBar
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.BasePanneau1.SuspendLayout()
        Me.Panneau2.SuspendLayout()
        Me.Panneau1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.Epaisseur_TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BasePanneau1
        '
        Me.BasePanneau1.BackColor = System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.BasePanneau1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.BasePanneau1.BackgroundImage = CType(resources.GetObject("BasePanneau1.BackgroundImage"), System.Drawing.Image)
        Me.BasePanneau1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BasePanneau1.Controls.Add(Me.Annuler_BaseLabel)
        Me.BasePanneau1.Controls.Add(Me.Panneau2)
        Me.BasePanneau1.Controls.Add(Me.Panneau1)
        Me.BasePanneau1.Controls.Add(Me.Valider_BaseLabel)
        Me.BasePanneau1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasePanneau1.Location = New System.Drawing.Point(0, 0)
        Me.BasePanneau1.Name = "BasePanneau1"
        Me.BasePanneau1.Size = New System.Drawing.Size(747, 441)
        Me.BasePanneau1.TabIndex = 2
        Me.BasePanneau1.ThemeDesc = "InterfaceGpt"
        '
        'Annuler_BaseLabel
        '
        Me.Annuler_BaseLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Annuler_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Annuler_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Annuler_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Annuler_BaseLabel.BackgroundImage = CType(resources.GetObject("BaseLabel9.BackgroundImage"), System.Drawing.Image)
        Me.Annuler_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Annuler_BaseLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Annuler_BaseLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Annuler_BaseLabel.Image = Nothing
        Me.Annuler_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Annuler_BaseLabel.Location = New System.Drawing.Point(506, 409)
        Me.Annuler_BaseLabel.Name = "BaseLabel9"
        Me.Annuler_BaseLabel.Size = New System.Drawing.Size(111, 24)
        Me.Annuler_BaseLabel.TabIndex = 5
        Me.Annuler_BaseLabel.TabStop = False
        Me.Annuler_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Annuler_BaseLabel.Texte = "Annuler"
        Me.Annuler_BaseLabel.ThemeDesc = "InterfaceGpt"
        Me.Annuler_BaseLabel.Visible = False
        '
        'Panneau2
        '
        Me.Panneau2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panneau2.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panneau2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panneau2.BordureBasse = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(201, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.Panneau2.BordureHaute = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panneau2.Controls.Add(Me.Chart_Panel1)
        Me.Panneau2.Location = New System.Drawing.Point(197, 12)
        Me.Panneau2.Name = "Panneau2"
        Me.Panneau2.Size = New System.Drawing.Size(538, 391)
        Me.Panneau2.TabIndex = 4
        Me.Panneau2.ThemeDesc = "InterfaceGpt"
        Me.Panneau2.Titre = "Graphique"
        '
        'Chart_Panel1
        '
        Me.Chart_Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Chart_Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Chart_Panel1.Name = "Chart_Panel1"
        Me.Chart_Panel1.Size = New System.Drawing.Size(536, 364)
        Me.Chart_Panel1.TabIndex = 5
        '
        'Panneau1
        '
        Me.Panneau1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panneau1.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panneau1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panneau1.BordureBasse = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(201, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.Panneau1.BordureHaute = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panneau1.Controls.Add(Me.FlowLayoutPanel1)
        Me.Panneau1.Location = New System.Drawing.Point(12, 12)
        Me.Panneau1.Name = "Panneau1"
        Me.Panneau1.Size = New System.Drawing.Size(179, 391)
        Me.Panneau1.TabIndex = 3
        Me.Panneau1.ThemeDesc = "InterfaceGpt"
        Me.Panneau1.Titre = "Propriétés"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.Legende_SaisieCheckBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Affichage3D_SaisieCheckBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Transparence_SaisieCheckBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.RotationGauche_BaseLabel)
        Me.FlowLayoutPanel1.Controls.Add(Me.RotationDroite_BaseLabel)
        Me.FlowLayoutPanel1.Controls.Add(Me.RotationHaut_BaseLabel)
        Me.FlowLayoutPanel1.Controls.Add(Me.RotationBas_BaseLabel)
        Me.FlowLayoutPanel1.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanel1.Controls.Add(Me.TypeGraph_ComboBox1)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(-1, 25)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(179, 364)
        Me.FlowLayoutPanel1.TabIndex = 2
        '
        'Legende_SaisieCheckBox1
        '
        Me.Legende_SaisieCheckBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Legende_SaisieCheckBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Legende_SaisieCheckBox1.Intitule = "Légende"
        Me.Legende_SaisieCheckBox1.IntituleFont = New System.Drawing.Font("Arial", 8.25!)
        Me.Legende_SaisieCheckBox1.LargeurZoneEdition = 25
        Me.Legende_SaisieCheckBox1.Location = New System.Drawing.Point(0, 0)
        Me.Legende_SaisieCheckBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.Legende_SaisieCheckBox1.Name = "Legende_SaisieCheckBox1"
        Me.Legende_SaisieCheckBox1.Size = New System.Drawing.Size(179, 22)
        Me.Legende_SaisieCheckBox1.TabIndex = 3
        Me.Legende_SaisieCheckBox1.ThemeDesc = "InterfaceGpt.Saisie"
        Me.Legende_SaisieCheckBox1.Valeur = "Désactivé"
        '
        'Affichage3D_SaisieCheckBox1
        '
        Me.Affichage3D_SaisieCheckBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Affichage3D_SaisieCheckBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Affichage3D_SaisieCheckBox1.Intitule = "3D"
        Me.Affichage3D_SaisieCheckBox1.IntituleFont = New System.Drawing.Font("Arial", 8.25!)
        Me.Affichage3D_SaisieCheckBox1.LargeurZoneEdition = 25
        Me.Affichage3D_SaisieCheckBox1.Location = New System.Drawing.Point(0, 22)
        Me.Affichage3D_SaisieCheckBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.Affichage3D_SaisieCheckBox1.Name = "Affichage3D_SaisieCheckBox1"
        Me.Affichage3D_SaisieCheckBox1.Size = New System.Drawing.Size(179, 22)
        Me.Affichage3D_SaisieCheckBox1.TabIndex = 1
        Me.Affichage3D_SaisieCheckBox1.ThemeDesc = "InterfaceGpt.Saisie"
        Me.Affichage3D_SaisieCheckBox1.Valeur = "Désactivé"
        '
        'Transparence_SaisieCheckBox1
        '
        Me.Transparence_SaisieCheckBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Transparence_SaisieCheckBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Transparence_SaisieCheckBox1.Intitule = "Affichage"
        Me.Transparence_SaisieCheckBox1.IntituleFont = New System.Drawing.Font("Arial", 8.25!)
        Me.Transparence_SaisieCheckBox1.LargeurZoneEdition = 25
        Me.Transparence_SaisieCheckBox1.Location = New System.Drawing.Point(0, 44)
        Me.Transparence_SaisieCheckBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.Transparence_SaisieCheckBox1.Name = "Affichage_SaisieCheckBox1"
        Me.Transparence_SaisieCheckBox1.Size = New System.Drawing.Size(179, 22)
        Me.Transparence_SaisieCheckBox1.TabIndex = 15
        Me.Transparence_SaisieCheckBox1.ThemeDesc = "InterfaceGpt.Saisie"
        Me.Transparence_SaisieCheckBox1.Valeur = "Désactivé"
        '
        'RotationGauche_BaseLabel
        '
        Me.RotationGauche_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationGauche_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationGauche_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.RotationGauche_BaseLabel.BackgroundImage = CType(resources.GetObject("RotationGauche_BaseLabel.BackgroundImage"), System.Drawing.Image)
        Me.RotationGauche_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RotationGauche_BaseLabel.Image = Nothing
        Me.RotationGauche_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RotationGauche_BaseLabel.Location = New System.Drawing.Point(3, 69)
        Me.RotationGauche_BaseLabel.Name = "RotationGauche_BaseLabel"
        Me.RotationGauche_BaseLabel.RayonCoinBasDroit = 8
        Me.RotationGauche_BaseLabel.RayonCoinBasGauche = 8
        Me.RotationGauche_BaseLabel.RayonCoinHautDroit = 8
        Me.RotationGauche_BaseLabel.RayonCoinHautGauche = 8
        Me.RotationGauche_BaseLabel.Size = New System.Drawing.Size(30, 24)
        Me.RotationGauche_BaseLabel.TabIndex = 11
        Me.RotationGauche_BaseLabel.TabStop = False
        Me.RotationGauche_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RotationGauche_BaseLabel.Texte = "<="
        Me.RotationGauche_BaseLabel.TypeDegrade = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
        Me.RotationGauche_BaseLabel.Visible = False
        '
        'RotationDroite_BaseLabel
        '
        Me.RotationDroite_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationDroite_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationDroite_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.RotationDroite_BaseLabel.BackgroundImage = CType(resources.GetObject("BaseLabel1.BackgroundImage"), System.Drawing.Image)
        Me.RotationDroite_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RotationDroite_BaseLabel.Image = Nothing
        Me.RotationDroite_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RotationDroite_BaseLabel.Location = New System.Drawing.Point(39, 69)
        Me.RotationDroite_BaseLabel.Name = "RotationDroite_BaseLabel"
        Me.RotationDroite_BaseLabel.RayonCoinBasDroit = 8
        Me.RotationDroite_BaseLabel.RayonCoinBasGauche = 8
        Me.RotationDroite_BaseLabel.RayonCoinHautDroit = 8
        Me.RotationDroite_BaseLabel.RayonCoinHautGauche = 8
        Me.RotationDroite_BaseLabel.Size = New System.Drawing.Size(27, 24)
        Me.RotationDroite_BaseLabel.TabIndex = 10
        Me.RotationDroite_BaseLabel.TabStop = False
        Me.RotationDroite_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RotationDroite_BaseLabel.Texte = "Haut"
        Me.RotationDroite_BaseLabel.TypeDegrade = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
        Me.RotationDroite_BaseLabel.Visible = False
        '
        'RotationHaut_BaseLabel
        '
        Me.RotationHaut_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationHaut_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationHaut_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.RotationHaut_BaseLabel.BackgroundImage = CType(resources.GetObject("RotationHaut_BaseLabel.BackgroundImage"), System.Drawing.Image)
        Me.RotationHaut_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RotationHaut_BaseLabel.Image = Nothing
        Me.RotationHaut_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RotationHaut_BaseLabel.Location = New System.Drawing.Point(72, 69)
        Me.RotationHaut_BaseLabel.Name = "RotationHaut_BaseLabel"
        Me.RotationHaut_BaseLabel.RayonCoinHautDroit = 12
        Me.RotationHaut_BaseLabel.RayonCoinHautGauche = 12
        Me.RotationHaut_BaseLabel.Size = New System.Drawing.Size(37, 24)
        Me.RotationHaut_BaseLabel.TabIndex = 9
        Me.RotationHaut_BaseLabel.TabStop = False
        Me.RotationHaut_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RotationHaut_BaseLabel.Texte = "=>"
        Me.RotationHaut_BaseLabel.Visible = False
        '
        'RotationBas_BaseLabel
        '
        Me.RotationBas_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationBas_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.RotationBas_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.RotationBas_BaseLabel.BackgroundImage = CType(resources.GetObject("RotationBas_BaseLabel.BackgroundImage"), System.Drawing.Image)
        Me.RotationBas_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RotationBas_BaseLabel.Image = Nothing
        Me.RotationBas_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RotationBas_BaseLabel.Location = New System.Drawing.Point(115, 69)
        Me.RotationBas_BaseLabel.Name = "RotationBas_BaseLabel"
        Me.RotationBas_BaseLabel.RayonCoinBasDroit = 12
        Me.RotationBas_BaseLabel.RayonCoinBasGauche = 12
        Me.RotationBas_BaseLabel.Size = New System.Drawing.Size(35, 24)
        Me.RotationBas_BaseLabel.TabIndex = 12
        Me.RotationBas_BaseLabel.TabStop = False
        Me.RotationBas_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RotationBas_BaseLabel.Texte = "=<"
        Me.RotationBas_BaseLabel.Visible = False
        '
        'TypeGraph_ComboBox1
        '
        Me.TypeGraph_ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeGraph_ComboBox1.FormattingEnabled = True
        Me.TypeGraph_ComboBox1.Location = New System.Drawing.Point(3, 142)
        Me.TypeGraph_ComboBox1.Name = "TypeGraph_ComboBox1"
        Me.TypeGraph_ComboBox1.Size = New System.Drawing.Size(172, 21)
        Me.TypeGraph_ComboBox1.TabIndex = 14
        '
        'Valider_BaseLabel
        '
        Me.Valider_BaseLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Valider_BaseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Valider_BaseLabel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Valider_BaseLabel.BackColor3 = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Valider_BaseLabel.BackgroundImage = CType(resources.GetObject("Valider_BaseLabel.BackgroundImage"), System.Drawing.Image)
        Me.Valider_BaseLabel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Valider_BaseLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Valider_BaseLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Valider_BaseLabel.Image = Nothing
        Me.Valider_BaseLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Valider_BaseLabel.Location = New System.Drawing.Point(623, 409)
        Me.Valider_BaseLabel.Name = "Valider_BaseLabel"
        Me.Valider_BaseLabel.Size = New System.Drawing.Size(111, 24)
        Me.Valider_BaseLabel.TabIndex = 0
        Me.Valider_BaseLabel.TabStop = False
        Me.Valider_BaseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Valider_BaseLabel.Texte = "Valider et fermer"
        Me.Valider_BaseLabel.ThemeDesc = "InterfaceGpt"
        '
        'Epaisseur_TrackBar1
        '
        Me.Epaisseur_TrackBar1.Location = New System.Drawing.Point(62, 0)
        Me.Epaisseur_TrackBar1.Margin = New System.Windows.Forms.Padding(0)
        Me.Epaisseur_TrackBar1.Minimum = 1
        Me.Epaisseur_TrackBar1.Name = "Epaisseur_TrackBar1"
        Me.Epaisseur_TrackBar1.Size = New System.Drawing.Size(110, 45)
        Me.Epaisseur_TrackBar1.TabIndex = 16
        Me.Epaisseur_TrackBar1.Value = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Epaisseur_TrackBar1)
        Me.Panel1.Location = New System.Drawing.Point(3, 99)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(172, 37)
        Me.Panel1.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 37)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Epaisseu" & _
            "r"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MSChartInteractif
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(747, 441)
        Me.Controls.Add(Me.BasePanneau1)
        Me.Name = "MSChartInteractif"
        Me.Text = "Propriétés"
        Me.BasePanneau1.ResumeLayout(False)
        Me.Panneau2.ResumeLayout(False)
        Me.Panneau1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.Epaisseur_TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BasePanneau1 As lcpui.Base.BasePanneau
    Friend WithEvents Panneau2 As lcpui.Panneau
    Friend WithEvents Chart_Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panneau1 As lcpui.Panneau
    Friend WithEvents Affichage3D_SaisieCheckBox1 As lcpui.Interface.SaisieCheckBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Valider_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents Annuler_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents Legende_SaisieCheckBox1 As lcpui.Interface.SaisieCheckBox
    Friend WithEvents RotationDroite_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents RotationGauche_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents RotationHaut_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents RotationBas_BaseLabel As lcpui.Base.BaseLabel
    Friend WithEvents TypeGraph_ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Transparence_SaisieCheckBox1 As lcpui.Interface.SaisieCheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Epaisseur_TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
