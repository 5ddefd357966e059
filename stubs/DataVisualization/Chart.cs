// Stand-in for MSChart's Chart control (System.Windows.Forms.DataVisualization), which Mono cannot draw.
// A plain 2D drawing of the series in the control's paint: back colours, columns and bars (stacked and
// 100 %), lines, steps, areas, points, pie/funnel/pyramid slices of one series, point labels, the
// legend, the axis titles and the axis labels (turned by their angle). No 3D and no smart-label placement.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control
    {
        private const int Marge = 8;

        public Chart()
        {
            BackColor = Color.White;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public LegendCollection Legends { get; } = new LegendCollection();
        public ChartColorPalette Palette { get; set; }
        public Color[] PaletteCustomColors { get; set; } = new Color[0];
        /// <summary>
        /// IsSoftShadows is stored but never read; MSChart uses it to blur the shadow of elements
        /// that have a shadow offset.
        /// </summary>
        public bool IsSoftShadows { get; set; }

        /// <summary>
        /// Palette is never read, so with no custom colours every series, slice and legend box is
        /// SteelBlue, whereas MSChart falls back to its named palette (BrightPastel by default) and
        /// gives each series its own colour.
        /// </summary>
        private Color Couleur(int index)
        {
            return PaletteCustomColors.Length == 0 ? Color.SteelBlue : PaletteCustomColors[index % PaletteCustomColors.Length];
        }

        private static bool EstSecteurs(SeriesChartType type)
        {
            return type == SeriesChartType.Pie || type == SeriesChartType.Funnel || type == SeriesChartType.Pyramid;
        }

        private static bool EstBarreHorizontale(SeriesChartType type)
        {
            return type == SeriesChartType.StackedBar || type == SeriesChartType.StackedBar100;
        }

        private static bool EstEmpile(SeriesChartType type)
        {
            return type == SeriesChartType.StackedBar || type == SeriesChartType.StackedBar100
                || type == SeriesChartType.StackedColumn || type == SeriesChartType.StackedColumn100;
        }

        private static bool Est100(SeriesChartType type)
        {
            return type == SeriesChartType.StackedBar100 || type == SeriesChartType.StackedColumn100;
        }

        private static string TexteLabel(DataPoint point)
        {
            if (point.GetCustomProperty("PieLabelStyle") == "Disabled") return null;
            if (!string.IsNullOrEmpty(point.Label)) return point.Label;
            return point.IsValueShownAsLabel ? point.YValues[0].ToString("G4") : null;
        }

        private static DashStyle Tirets(ChartDashStyle style)
        {
            switch (style)
            {
                case ChartDashStyle.Dash: return DashStyle.Dash;
                case ChartDashStyle.DashDot: return DashStyle.DashDot;
                case ChartDashStyle.DashDotDot: return DashStyle.DashDotDot;
                case ChartDashStyle.Dot: return DashStyle.Dot;
                default: return DashStyle.Solid;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.Clear(BackColor.A == 0 ? Color.White : BackColor);
            if (ChartAreas.Count == 0) return;

            // Only the first chart area is drawn, and every enabled series goes into it; MSChart
            // draws every chart area, each with the series assigned to it.
            ChartArea zone = ChartAreas[0];
            List<Series> series = Series.Where(s => s.Enabled).ToList();
            Rectangle reste = Rectangle.Inflate(ClientRectangle, -Marge, -Marge);
            reste = DessinerLegende(g, series, reste);

            Rectangle trace = reste;
            if (!string.IsNullOrEmpty(zone.AxisY.Title)) trace = new Rectangle(trace.X + Font.Height + 4, trace.Y, trace.Width - Font.Height - 4, trace.Height);
            if (!string.IsNullOrEmpty(zone.AxisX.Title)) trace.Height -= Font.Height + 4;
            if (trace.Width <= 0 || trace.Height <= 0) return;
            DessinerTitres(g, zone, trace, reste);

            if (series.Count > 0 && EstSecteurs(series[0].ChartType))
            {
                if (zone.BackColor.A > 0) using (var fond = new SolidBrush(zone.BackColor)) g.FillRectangle(fond, trace);
                DessinerSecteurs(g, series[0], trace);
            }
            else
            {
                Rectangle graphe = new Rectangle(trace.X + 40, trace.Y, trace.Width - 40, trace.Height - HauteurLibellesX(g, zone, series) - 6);
                if (graphe.Width <= 0 || graphe.Height <= 0) return;
                if (zone.BackColor.A > 0) using (var fond = new SolidBrush(zone.BackColor)) g.FillRectangle(fond, graphe);
                DessinerAxesEtSeries(g, zone, series, graphe);
            }
        }

        private Rectangle DessinerLegende(Graphics g, List<Series> series, Rectangle reste)
        {
            // Only the first enabled legend is drawn, while MSChart draws every enabled legend.
            Legend legende = Legends.FirstOrDefault(l => l.Enabled);
            if (legende == null) return reste;

            var entrees = new List<KeyValuePair<string, Color>>();
            if (series.Count > 0 && EstSecteurs(series[0].ChartType))
            {
                for (int i = 0; i < series[0].Points.Count; i++)
                {
                    DataPoint p = series[0].Points[i];
                    entrees.Add(new KeyValuePair<string, Color>(string.IsNullOrEmpty(p.LegendText) ? p.AxisLabel : p.LegendText, Couleur(i)));
                }
            }
            else
            {
                for (int i = 0; i < series.Count; i++)
                {
                    if (series[i].IsVisibleInLegend)
                        entrees.Add(new KeyValuePair<string, Color>(string.IsNullOrEmpty(series[i].LegendText) ? series[i].Name : series[i].LegendText, Couleur(Series.IndexOf(series[i]))));
                }
            }
            if (entrees.Count == 0) return reste;

            int seuil = legende.TextWrapThreshold > 0 ? legende.TextWrapThreshold : int.MaxValue;
            var textes = entrees.Select(en => Couper(en.Key ?? string.Empty, seuil)).ToList();
            var tailles = textes.Select(t => Size.Ceiling(g.MeasureString(t, Font))).ToList();
            int carre = Font.Height;
            bool enLigne = legende.LegendStyle == LegendStyle.Row;
            int largeur = enLigne ? tailles.Sum(t => t.Width + carre + 12) : tailles.Max(t => t.Width) + carre + 12;
            int hauteur = enLigne ? tailles.Max(t => t.Height) + 4 : tailles.Sum(t => t.Height + 4);
            largeur = Math.Min(largeur, reste.Width);
            hauteur = Math.Min(hauteur, reste.Height);

            bool vertical = legende.Docking == Docking.Left || legende.Docking == Docking.Right;
            int longueur = vertical ? reste.Height : reste.Width;
            int taille = vertical ? hauteur : largeur;
            int decalage = legende.Alignment == StringAlignment.Near ? 0 : legende.Alignment == StringAlignment.Center ? (longueur - taille) / 2 : longueur - taille;
            Rectangle cadre;
            switch (legende.Docking)
            {
                case Docking.Left:
                    cadre = new Rectangle(reste.X, reste.Y + decalage, largeur, hauteur);
                    reste = new Rectangle(reste.X + largeur + Marge, reste.Y, reste.Width - largeur - Marge, reste.Height);
                    break;
                case Docking.Top:
                    cadre = new Rectangle(reste.X + decalage, reste.Y, largeur, hauteur);
                    reste = new Rectangle(reste.X, reste.Y + hauteur + Marge, reste.Width, reste.Height - hauteur - Marge);
                    break;
                case Docking.Bottom:
                    cadre = new Rectangle(reste.X + decalage, reste.Bottom - hauteur, largeur, hauteur);
                    reste = new Rectangle(reste.X, reste.Y, reste.Width, reste.Height - hauteur - Marge);
                    break;
                default:
                    cadre = new Rectangle(reste.Right - largeur, reste.Y + decalage, largeur, hauteur);
                    reste = new Rectangle(reste.X, reste.Y, reste.Width - largeur - Marge, reste.Height);
                    break;
            }

            if (legende.BackColor.A > 0) using (var fond = new SolidBrush(legende.BackColor)) g.FillRectangle(fond, cadre);
            int x = cadre.X + 2, y = cadre.Y + 2;
            for (int i = 0; i < entrees.Count; i++)
            {
                using (var pinceau = new SolidBrush(entrees[i].Value)) g.FillRectangle(pinceau, x, y, carre, carre);
                g.DrawString(textes[i], Font, Brushes.Black, x + carre + 4, y);
                if (enLigne) x += tailles[i].Width + carre + 12; else y += tailles[i].Height + 4;
            }
            return reste;
        }

        private static string Couper(string texte, int seuil)
        {
            var lignes = new List<string>();
            string ligne = string.Empty;
            foreach (string mot in texte.Split(' '))
            {
                if (ligne.Length > 0 && ligne.Length + 1 + mot.Length > seuil)
                {
                    lignes.Add(ligne);
                    ligne = mot;
                }
                else
                {
                    ligne = ligne.Length == 0 ? mot : ligne + " " + mot;
                }
            }
            lignes.Add(ligne);
            return string.Join("\n", lignes);
        }

        private void DessinerTitres(Graphics g, ChartArea zone, Rectangle trace, Rectangle reste)
        {
            if (!string.IsNullOrEmpty(zone.AxisX.Title))
            {
                var format = new StringFormat { Alignment = zone.AxisX.TitleAlignment };
                g.DrawString(zone.AxisX.Title, Font, Brushes.Black, new RectangleF(trace.X, trace.Bottom + 2, trace.Width, Font.Height + 2), format);
            }
            if (!string.IsNullOrEmpty(zone.AxisY.Title))
            {
                // Drawn turned a quarter left; Far puts the title at the top of the axis.
                var format = new StringFormat { Alignment = zone.AxisY.TitleAlignment };
                GraphicsState etat = g.Save();
                g.TranslateTransform(reste.X, trace.Bottom);
                g.RotateTransform(-90);
                g.DrawString(zone.AxisY.Title, Font, Brushes.Black, new RectangleF(0, 0, trace.Height, Font.Height + 2), format);
                g.Restore(etat);
            }
        }

        private void DessinerSecteurs(Graphics g, Series serie, Rectangle trace)
        {
            List<DataPoint> points = serie.Points;
            double total = points.Sum(p => Math.Abs(p.YValues[0]));
            if (total <= 0) return;
            if (serie.ChartType == SeriesChartType.Pie)
            {
                int diametre = Math.Min(trace.Width, trace.Height) - 2 * Marge;
                if (diametre <= 0) return;
                var cercle = new RectangleF(trace.X + (trace.Width - diametre) / 2f, trace.Y + (trace.Height - diametre) / 2f, diametre, diametre);
                float debut = -90;
                for (int i = 0; i < points.Count; i++)
                {
                    float angle = (float)(360 * Math.Abs(points[i].YValues[0]) / total);
                    RectangleF part = cercle;
                    double milieu = (debut + angle / 2) * Math.PI / 180;
                    if (points[i].GetCustomProperty("Exploded") == "True")
                    {
                        part.Offset((float)(Math.Cos(milieu) * Marge), (float)(Math.Sin(milieu) * Marge));
                    }
                    using (var pinceau = new SolidBrush(Couleur(i))) g.FillPie(pinceau, part.X, part.Y, part.Width, part.Height, debut, angle);
                    string texte = TexteLabel(points[i]);
                    if (texte != null)
                    {
                        float rayon = points[i].GetCustomProperty("PieLabelStyle") == "Outside" ? diametre * 0.6f : diametre * 0.3f;
                        PointF centre = new PointF(part.X + part.Width / 2 + (float)Math.Cos(milieu) * rayon, part.Y + part.Height / 2 + (float)Math.Sin(milieu) * rayon);
                        DessinerTexteCentre(g, texte, centre);
                    }
                    debut += angle;
                }
                return;
            }

            // Funnel and pyramid: one band per point, heights by value, narrowing to the tip.
            float y = trace.Y;
            bool pyramide = serie.ChartType == SeriesChartType.Pyramid;
            for (int i = 0; i < points.Count; i++)
            {
                float hauteur = (float)(trace.Height * Math.Abs(points[i].YValues[0]) / total);
                float haut = (y - trace.Y) / trace.Height, bas = (y + hauteur - trace.Y) / trace.Height;
                float largeurHaut = pyramide ? haut : 1 - haut * 0.8f, largeurBas = pyramide ? bas : 1 - bas * 0.8f;
                float cx = trace.X + trace.Width / 2f;
                var forme = new[]
                {
                    new PointF(cx - largeurHaut * trace.Width / 2, y), new PointF(cx + largeurHaut * trace.Width / 2, y),
                    new PointF(cx + largeurBas * trace.Width / 2, y + hauteur), new PointF(cx - largeurBas * trace.Width / 2, y + hauteur)
                };
                using (var pinceau = new SolidBrush(Couleur(i))) g.FillPolygon(pinceau, forme);
                string texte = TexteLabel(points[i]);
                if (texte != null) DessinerTexteCentre(g, texte, new PointF(cx, y + hauteur / 2));
                y += hauteur;
            }
        }

        private void DessinerTexteCentre(Graphics g, string texte, PointF centre)
        {
            SizeF taille = g.MeasureString(texte, Font);
            g.DrawString(texte, Font, Brushes.Black, centre.X - taille.Width / 2, centre.Y - taille.Height / 2);
        }

        // Height taken below the plot by the category labels, turned or not.
        private int HauteurLibellesX(Graphics g, ChartArea zone, List<Series> series)
        {
            double angle = zone.AxisX.LabelStyle.Angle * Math.PI / 180;
            float largeur = series.SelectMany(s => s.Points).Select(p => g.MeasureString(p.AxisLabel ?? string.Empty, Font).Width).DefaultIfEmpty(0).Max();
            return (int)Math.Ceiling(Math.Abs(Math.Sin(angle)) * largeur + Math.Abs(Math.Cos(angle)) * Font.Height);
        }

        // An axis label turned by its axis's label angle about the point where it meets the axis: it
        // hangs below a horizontal axis (centred when not turned) and ends left of a vertical one.
        private void DessinerLibelle(Graphics g, string texte, Axis axe, PointF ancre, bool axeVertical)
        {
            SizeF taille = g.MeasureString(texte, Font);
            int angle = axe.LabelStyle.Angle;
            GraphicsState etat = g.Save();
            g.TranslateTransform(ancre.X, ancre.Y);
            g.RotateTransform(angle);
            float x = axeVertical || angle < 0 ? -taille.Width : angle > 0 ? 0 : -taille.Width / 2;
            float y = axeVertical || angle != 0 ? -taille.Height / 2 : 0;
            g.DrawString(texte, Font, Brushes.Black, x, y);
            g.Restore(etat);
        }

        private void DessinerAxesEtSeries(Graphics g, ChartArea zone, List<Series> series, Rectangle graphe)
        {
            int categories = series.Count == 0 ? 0 : series.Max(s => s.Points.Count);
            bool horizontal = series.Count > 0 && EstBarreHorizontale(series[0].ChartType);

            // Cumulated values of the stacked series, per category, for the scale and the 100 % kinds.
            var totaux = new double[categories];
            // Stacked values are summed as absolute values, so a negative point stacks upward;
            // MSChart stacks negative values below zero.
            foreach (Series s in series.Where(s => EstEmpile(s.ChartType)))
                for (int i = 0; i < s.Points.Count; i++) totaux[i] += Math.Abs(s.Points[i].YValues[0]);

            double min = 0, max = 0;
            foreach (Series s in series)
            {
                if (Est100(s.ChartType)) { max = Math.Max(max, 100); continue; }
                if (EstEmpile(s.ChartType)) { if (totaux.Length > 0) max = Math.Max(max, totaux.Max()); continue; }
                foreach (DataPoint p in s.Points) { min = Math.Min(min, p.YValues[0]); max = Math.Max(max, p.YValues[0]); }
            }
            if (!double.IsNaN(zone.AxisY.Minimum)) min = zone.AxisY.Minimum;
            if (max > 0) max *= 1.1;
            if (!double.IsNaN(zone.AxisY.Maximum)) max = zone.AxisY.Maximum;
            if (max <= min) max = min + 1;

            // Only FastPoint series with a non-zero X value are placed by X, and every other kind
            // goes by point index; MSChart also places line, area and point series by their X
            // values.
            bool xy = series.Any(s => s.ChartType == SeriesChartType.FastPoint && s.Points.Any(p => p.XValue != 0));
            double xMin = 0, xMax = Math.Max(categories, 1);
            if (xy)
            {
                var xs = series.SelectMany(s => s.Points).Select(p => p.XValue).ToList();
                xMin = xs.Min(); xMax = xs.Max();
            }
            if (!double.IsNaN(zone.AxisX.Minimum)) xMin = zone.AxisX.Minimum;
            if (!double.IsNaN(zone.AxisX.Maximum)) xMax = zone.AxisX.Maximum;
            if (xMax <= xMin) xMax = xMin + 1;

            // Value axis: lengthwise position of a value.
            Func<double, float> valeurVersPixel = v => horizontal
                ? (float)(graphe.X + (v - min) / (max - min) * graphe.Width)
                : (float)(graphe.Bottom - (v - min) / (max - min) * graphe.Height);
            float largeurCategorie = (horizontal ? graphe.Height : graphe.Width) / (float)Math.Max(categories, 1);
            Func<int, float> categorieVersPixel = i => horizontal ? graphe.Y + largeurCategorie * (i + 0.5f) : graphe.X + largeurCategorie * (i + 0.5f);
            Func<DataPoint, int, float> xVersPixel = (p, i) => xy
                ? (float)(graphe.X + (p.XValue - xMin) / (xMax - xMin) * graphe.Width)
                : categorieVersPixel(i);

            // Axes, value scale and category labels.
            g.DrawLine(Pens.Black, graphe.X, graphe.Y, graphe.X, graphe.Bottom);
            g.DrawLine(Pens.Black, graphe.X, graphe.Bottom, graphe.Right, graphe.Bottom);
            // The value axis gets five evenly spaced labels from min to max and no grid lines,
            // unlike MSChart, which picks rounded intervals and draws major grid lines by default.
            for (int k = 0; k <= 4; k++)
            {
                double v = min + (max - min) * k / 4;
                string texte = v.ToString("G4");
                if (horizontal) DessinerLibelle(g, texte, zone.AxisY, new PointF(valeurVersPixel(v), graphe.Bottom + 2), false);
                else DessinerLibelle(g, texte, zone.AxisY, new PointF(graphe.X - 2, valeurVersPixel(v)), true);
            }
            int pas = zone.AxisX.Interval > 0 ? (int)zone.AxisX.Interval : 1;
            if (series.Count > 0 && !xy)
            {
                for (int i = 0; i < categories; i += pas)
                {
                    DataPoint p = series.First(s => s.Points.Count > i).Points[i];
                    string texte = p.AxisLabel ?? string.Empty;
                    if (horizontal) DessinerLibelle(g, texte, zone.AxisX, new PointF(graphe.X - 2, categorieVersPixel(i)), true);
                    else DessinerLibelle(g, texte, zone.AxisX, new PointF(categorieVersPixel(i), graphe.Bottom + 2), false);
                }
            }

            var cumuls = new Dictionary<SeriesChartType, double[]>();
            List<Series> colonnes = series.Where(s => s.ChartType == SeriesChartType.Column).ToList();
            foreach (Series s in series)
            {
                Color couleur = Couleur(Series.IndexOf(s));
                using (var pinceau = new SolidBrush(couleur))
                using (var crayon = new Pen(couleur, Math.Max(1, s.BorderWidth)) { DashStyle = Tirets(s.BorderDashStyle) })
                {
                    var positions = new List<PointF>();
                    for (int i = 0; i < s.Points.Count; i++)
                    {
                        DataPoint p = s.Points[i];
                        double y = p.YValues[0];
                        RectangleF? rectangle = null;
                        if (s.ChartType == SeriesChartType.Column)
                        {
                            float largeur = largeurCategorie * 0.8f / colonnes.Count;
                            float x = categorieVersPixel(i) - largeurCategorie * 0.4f + largeur * colonnes.IndexOf(s);
                            float haut = valeurVersPixel(Math.Max(y, Math.Max(min, 0))), bas = valeurVersPixel(Math.Min(y, Math.Max(min, 0)));
                            rectangle = new RectangleF(x, Math.Min(haut, bas), largeur, Math.Abs(bas - haut));
                        }
                        else if (EstEmpile(s.ChartType))
                        {
                            if (!cumuls.ContainsKey(s.ChartType)) cumuls[s.ChartType] = new double[categories];
                            double valeur = Math.Abs(y);
                            if (Est100(s.ChartType)) valeur = totaux[i] == 0 ? 0 : valeur * 100 / totaux[i];
                            float debut = valeurVersPixel(cumuls[s.ChartType][i]), fin = valeurVersPixel(cumuls[s.ChartType][i] + valeur);
                            cumuls[s.ChartType][i] += valeur;
                            float epaisseur = largeurCategorie * 0.6f, centre = categorieVersPixel(i);
                            rectangle = horizontal
                                ? new RectangleF(Math.Min(debut, fin), centre - epaisseur / 2, Math.Abs(fin - debut), epaisseur)
                                : new RectangleF(centre - epaisseur / 2, Math.Min(debut, fin), epaisseur, Math.Abs(fin - debut));
                        }
                        if (rectangle.HasValue)
                        {
                            g.FillRectangle(pinceau, rectangle.Value);
                            string texte = TexteLabel(p);
                            if (texte != null)
                            {
                                RectangleF r = rectangle.Value;
                                // For columns and bars this reads PieLabelStyle, where MSChart
                                // reads BarLabelStyle to put the label outside.
                                bool dehors = p.GetCustomProperty("PieLabelStyle") == "Outside";
                                DessinerTexteCentre(g, texte, horizontal ? new PointF(r.Right - (dehors ? -12 : r.Width / 2), r.Y + r.Height / 2)
                                                                          : new PointF(r.X + r.Width / 2, dehors ? r.Y - Font.Height / 2f : r.Y + r.Height / 2));
                            }
                        }
                        else
                        {
                            positions.Add(new PointF(xVersPixel(p, i), valeurVersPixel(y)));
                        }
                    }
                    if (positions.Count == 0) continue;

                    switch (s.ChartType)
                    {
                        case SeriesChartType.Area:
                            var surface = new List<PointF> { new PointF(positions[0].X, valeurVersPixel(Math.Max(min, 0))) };
                            surface.AddRange(positions);
                            surface.Add(new PointF(positions[positions.Count - 1].X, valeurVersPixel(Math.Max(min, 0))));
                            g.FillPolygon(pinceau, surface.ToArray());
                            break;
                        case SeriesChartType.StepLine:
                            var marches = new List<PointF>();
                            for (int i = 0; i < positions.Count; i++)
                            {
                                if (i > 0) marches.Add(new PointF(positions[i].X, positions[i - 1].Y));
                                marches.Add(positions[i]);
                            }
                            if (marches.Count > 1) g.DrawLines(crayon, marches.ToArray());
                            break;
                        case SeriesChartType.FastPoint:
                            foreach (PointF pt in positions) g.FillEllipse(pinceau, pt.X - 4, pt.Y - 4, 8, 8);
                            break;
                        default:
                            if (positions.Count > 1) g.DrawLines(crayon, positions.ToArray());
                            break;
                    }
                    for (int i = 0; i < positions.Count; i++)
                    {
                        string texte = TexteLabel(s.Points[i]);
                        if (texte != null) DessinerTexteCentre(g, texte, new PointF(positions[i].X, positions[i].Y - Font.Height));
                    }
                }
            }
        }
    }
}
