// Stand-in for MSChart (System.Windows.Forms.DataVisualization.Charting), a renderer that Mono lacks:
// the members GfxGateway calls, with MSChart's enum values. The drawing is in Chart.cs.
using System.Collections.Generic;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType
    {
        FastPoint = 1,
        Line = 3,
        StepLine = 5,
        StackedBar = 8,
        StackedBar100 = 9,
        Column = 10,
        StackedColumn = 11,
        StackedColumn100 = 12,
        Area = 13,
        Pie = 17,
        Funnel = 33,
        Pyramid = 34
    }

    public enum ChartColorPalette
    {
        None = 0
    }

    [Flags]
    public enum LabelAutoFitStyles
    {
        None = 0,
        IncreaseFont = 1,
        DecreaseFont = 2,
        StaggeredLabels = 4,
        LabelsAngleStep30 = 8,
        LabelsAngleStep45 = 16,
        LabelsAngleStep90 = 32,
        WordWrap = 64
    }

    public enum LabelOutsidePlotAreaStyle
    {
        Yes = 0,
        No = 1,
        Partial = 2
    }

    public enum LabelCalloutStyle
    {
        Underlined = 0,
        Box = 1,
        None = 2
    }

    public enum LegendStyle
    {
        Column = 0,
        Row = 1,
        Table = 2
    }

    public enum Docking
    {
        Top = 0,
        Right = 1,
        Bottom = 2,
        Left = 3
    }

    public enum ChartDashStyle
    {
        NotSet = 0,
        Dash = 1,
        DashDot = 2,
        DashDotDot = 3,
        Dot = 4,
        Solid = 5
    }

    public class ChartArea3DStyle
    {
        public bool Enable3D { get; set; }
        public int Inclination { get; set; } = 30;
        public int Rotation { get; set; } = 30;
        public bool IsClustered { get; set; }
    }

    public class Axis
    {
        public double Interval { get; set; }
        public double Minimum { get; set; } = double.NaN;
        public double Maximum { get; set; } = double.NaN;
        public string Title { get; set; } = string.Empty;
        public StringAlignment TitleAlignment { get; set; } = StringAlignment.Center;
        public bool IsLabelAutoFit { get; set; } = true;
        /// <summary>
        /// Left at None in this stub; MSChart starts this property with IncreaseFont, DecreaseFont,
        /// StaggeredLabels, LabelsAngleStep30 and WordWrap set.
        /// </summary>
        public LabelAutoFitStyles LabelAutoFitStyle { get; set; }
        public LabelStyle LabelStyle { get; } = new LabelStyle();
    }

    public class LabelStyle
    {
        // Degrees, clockwise.
        public int Angle { get; set; }
    }

    public class ChartArea
    {
        public Color BackColor { get; set; }
        public ChartArea3DStyle Area3DStyle { get; } = new ChartArea3DStyle();
        // X, Y, X2 and Y2; the secondary axes are not drawn.
        public Axis[] Axes { get; } = { new Axis(), new Axis(), new Axis(), new Axis() };
        public Axis AxisX => Axes[0];
        public Axis AxisY => Axes[1];
    }

    public class SmartLabelStyle
    {
        public bool IsMarkerOverlappingAllowed { get; set; }
        public bool IsOverlappedHidden { get; set; }
        public LabelOutsidePlotAreaStyle AllowOutsidePlotArea { get; set; }
        public LabelCalloutStyle CalloutStyle { get; set; }
        public Color CalloutLineColor { get; set; }
        public Color CalloutBackColor { get; set; }
    }

    public class DataPoint
    {
        public string Name { get; set; } = string.Empty;
        public string AxisLabel { get; set; } = string.Empty;
        public double XValue { get; set; }
        public double[] YValues { get; set; } = new double[1];
        public string LegendText { get; set; } = string.Empty;
        public string Label { get; set; } = string.Empty;
        public bool IsValueShownAsLabel { get; set; }

        /// <summary>"Name1=Value1, Name2=Value2".</summary>
        public string CustomProperties { get; set; } = string.Empty;

        public string GetCustomProperty(string name)
        {
            foreach (string paire in (CustomProperties ?? string.Empty).Split(','))
            {
                string[] morceaux = paire.Split('=');
                if (morceaux.Length == 2 && morceaux[0].Trim() == name) return morceaux[1].Trim();
            }
            return null;
        }

        public void SetCustomProperty(string name, string propertyValue)
        {
            var paires = new List<string>();
            foreach (string paire in (CustomProperties ?? string.Empty).Split(','))
            {
                if (paire.Trim().Length > 0 && paire.Split('=')[0].Trim() != name) paires.Add(paire.Trim());
            }
            paires.Add(name + "=" + propertyValue);
            CustomProperties = string.Join(", ", paires);
        }

        public DataPoint Clone()
        {
            var copie = (DataPoint)MemberwiseClone();
            copie.YValues = (double[])YValues.Clone();
            return copie;
        }
    }

    public class DataPointCollection : List<DataPoint>
    {
        public DataPoint Add(double yValue)
        {
            var point = new DataPoint();
            point.YValues[0] = yValue;
            base.Add(point);
            return point;
        }

        public new DataPoint Add(DataPoint point)
        {
            base.Add(point);
            return point;
        }
    }

    public class Series
    {
        public Series() { }
        public Series(string name) { Name = name; }

        public string Name { get; set; } = string.Empty;
        public DataPointCollection Points { get; } = new DataPointCollection();
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Column;
        public string CustomProperties { get; set; } = string.Empty;
        public int BorderWidth { get; set; } = 1;
        public ChartDashStyle BorderDashStyle { get; set; } = ChartDashStyle.Solid;
        public SmartLabelStyle SmartLabelStyle { get; } = new SmartLabelStyle();
        public Color ShadowColor { get; set; }
        public bool IsVisibleInLegend { get; set; } = true;
        public string AxisLabel { get; set; } = string.Empty;
        public string LegendText { get; set; } = string.Empty;
        public string LegendToolTip { get; set; } = string.Empty;
        public string Legend { get; set; } = string.Empty;
        public bool IsValueShownAsLabel { get; set; }
        public string Label { get; set; } = string.Empty;
        public bool Enabled { get; set; } = true;
    }

    public class Legend
    {
        public Legend(string name) { Name = name; }

        public string Name { get; set; }
        public bool Enabled { get; set; } = true;
        public Color BackColor { get; set; }
        public int TextWrapThreshold { get; set; } = 25;
        /// <summary>
        /// Column in this stub, whereas a new MSChart legend defaults to Table.
        /// </summary>
        public LegendStyle LegendStyle { get; set; } = LegendStyle.Column;
        public StringAlignment Alignment { get; set; } = StringAlignment.Near;
        public Docking Docking { get; set; } = Docking.Right;
    }

    public class ChartAreaCollection : List<ChartArea>
    {
    }

    public class SeriesCollection : List<Series>
    {
        /// <summary>
        /// A name already in the collection is added again here, so two series can share it;
        /// MSChart's collection throws ArgumentException for a duplicate name.
        /// </summary>
        public new void Add(Series series)
        {
            if (string.IsNullOrEmpty(series.Name)) series.Name = NextUniqueName();
            base.Add(series);
        }

        public Series Add(string name)
        {
            var series = new Series(name);
            Add(series);
            return series;
        }

        public bool IsUniqueName(string name)
        {
            return !Exists(s => s.Name == name);
        }

        public string NextUniqueName()
        {
            int i = 1;
            while (!IsUniqueName("Series" + i)) i++;
            return "Series" + i;
        }
    }

    public class LegendCollection : List<Legend>
    {
        /// <summary>
        /// The name is not checked against the legends already present, unlike MSChart, which
        /// throws ArgumentException for a duplicate legend name.
        /// </summary>
        public Legend Add(string name)
        {
            var legend = new Legend(name);
            base.Add(legend);
            return legend;
        }
    }
}
