// Stand-in for the maker's Windows Forms controls library lcpui, which is not available here.
// It holds only the members GfxGateway calls, as plain Windows Forms controls.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;
using System.Windows.Forms;

namespace lcpui
{
    /// <summary>A panel with a caption and a two-coloured border.</summary>
    public class Panneau : Panel
    {
        private const int HauteurTitre = 20;
        private string _Titre = string.Empty;

        public string ThemeDesc { get; set; }
        public Color BordureBasse { get; set; }
        public Color BordureHaute { get; set; }

        public string Titre
        {
            get { return _Titre; }
            set { _Titre = value ?? string.Empty; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (var haute = new Pen(BordureHaute))
            using (var basse = new Pen(BordureBasse))
            {
                e.Graphics.DrawLine(haute, 0, 0, Width - 1, 0);
                e.Graphics.DrawLine(haute, 0, 0, 0, Height - 1);
                e.Graphics.DrawLine(basse, 0, Height - 1, Width - 1, Height - 1);
                e.Graphics.DrawLine(basse, Width - 1, 0, Width - 1, Height - 1);
            }
            TextRenderer.DrawText(e.Graphics, Titre, Font, new Rectangle(4, 2, Width - 8, HauteurTitre), ForeColor, TextFormatFlags.Left);
        }
    }

    /// <summary>
    /// A small non-modal window showing a wait message. It runs its own message loop on its own
    /// thread, since the host may work without pumping messages while it is shown.
    /// </summary>
    public static class Attente
    {
        private static Form _Fenetre;
        private static Thread _Fil;

        /// <summary>Returns once the message is drawn.</summary>
        public static void Demarrer(IWin32Window ipProprietaire, string ipMessage)
        {
            Arreter();
            var fenetre = new Form
            {
                FormBorderStyle = FormBorderStyle.FixedToolWindow,
                StartPosition = FormStartPosition.CenterScreen,
                ShowInTaskbar = false,
                ControlBox = false,
                Size = new Size(320, 90),
                Text = string.Empty
            };
            var message = new Label { Text = ipMessage, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
            fenetre.Controls.Add(message);
            var affiche = new ManualResetEvent(false);
            // Set once the paint that draws the message is over and its drawing sent to the screen.
            message.Paint += (s, e) => message.BeginInvoke((Action)(() => affiche.Set()));
            _Fil = new Thread(() =>
            {
                if (ipProprietaire != null) fenetre.Show(ipProprietaire); else fenetre.Show();
                Application.Run(fenetre);
                // Hands the window's removal on to the display before Arreter returns.
                Application.DoEvents();
            }) { IsBackground = true };
            _Fil.SetApartmentState(ApartmentState.STA);
            _Fenetre = fenetre;
            _Fil.Start();
            affiche.WaitOne(5000);
        }

        /// <summary>Returns once the window is gone.</summary>
        public static void Arreter()
        {
            if (_Fenetre != null)
            {
                _Fenetre.Invoke((Action)_Fenetre.Close);
                _Fil.Join();
                _Fenetre.Dispose();
                _Fenetre = null;
            }
        }
    }
}

namespace lcpui.Base
{
    /// <summary>A panel with a two-colour gradient background that raises Load once shown.</summary>
    public class BasePanneau : Panel
    {
        private bool _Charge;

        public event EventHandler Load;

        public string ThemeDesc { get; set; }
        public Color BackColor2 { get; set; }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            if (BackgroundImage == null && Width > 0 && Height > 0)
            {
                using (var pinceau = new LinearGradientBrush(ClientRectangle, BackColor, BackColor2, LinearGradientMode.Vertical))
                {
                    e.Graphics.FillRectangle(pinceau, ClientRectangle);
                }
            }
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            SignalerChargement();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            SignalerChargement();
        }

        /// <summary>Raises Load once, the first time the panel is shown with a handle.</summary>
        private void SignalerChargement()
        {
            if (Visible && IsHandleCreated && !_Charge)
            {
                _Charge = true;
                Load?.Invoke(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>A label drawn as a button with a gradient; it acts through Click.</summary>
    public class BaseLabel : Label
    {
        public string ThemeDesc { get; set; }
        public Color BackColor2 { get; set; }
        public Color BackColor3 { get; set; }
        public LinearGradientMode TypeDegrade { get; set; }
        public int RayonCoinHautGauche { get; set; }
        public int RayonCoinHautDroit { get; set; }
        public int RayonCoinBasGauche { get; set; }
        public int RayonCoinBasDroit { get; set; }

        public string Texte
        {
            get { return Text; }
            set { Text = value; }
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            if (Width > 0 && Height > 0)
            {
                using (var pinceau = new LinearGradientBrush(ClientRectangle, BackColor2, BackColor3, TypeDegrade))
                {
                    e.Graphics.FillRectangle(pinceau, ClientRectangle);
                }
            }
        }
    }
}

namespace lcpui.Interface
{
    /// <summary>A labelled check box whose value reads "Activé" or "Désactivé".</summary>
    public class SaisieCheckBox : UserControl
    {
        public const string CstActive = "Activé";
        public const string CstDesactive = "Désactivé";

        private readonly Label _Intitule = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
        private readonly CheckBox _Case = new CheckBox { Dock = DockStyle.Right, Width = 25 };

        public event EventHandler ActionChangementValeur;

        public SaisieCheckBox()
        {
            Controls.Add(_Intitule);
            Controls.Add(_Case);
            // Raised on the user's toggle only, not when Valeur is set in code.
            _Case.Click += (s, e) => ActionChangementValeur?.Invoke(this, EventArgs.Empty);
        }

        public string ThemeDesc { get; set; }

        public string Intitule
        {
            get { return _Intitule.Text; }
            set { _Intitule.Text = value; }
        }

        public Font IntituleFont
        {
            get { return _Intitule.Font; }
            set { _Intitule.Font = value; }
        }

        public int LargeurZoneEdition
        {
            get { return _Case.Width; }
            set { _Case.Width = value; }
        }

        /// <summary>Reads "Activé" or "Désactivé"; takes those texts or a Boolean.</summary>
        public object Valeur
        {
            get { return _Case.Checked ? CstActive : CstDesactive; }
            set { _Case.Checked = value is bool ? (bool)value : CstActive.Equals(value); }
        }
    }
}
