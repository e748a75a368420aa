// Plain stand-in for the Crystal Reports viewer (CrystalDecisions.Windows.Forms): it shows the rows
// of its report's data (first table of a DataSet) in a grid; it renders no report layout.
using System.Data;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
    public class CrystalReportViewer : UserControl
    {
        private readonly DataGridView grilla = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        private object fuente;

        public CrystalReportViewer()
        {
            Controls.Add(grilla);
        }

        public bool DisplayGroupTree { get; set; } = true;

        public object ReportSource
        {
            get { return fuente; }
            set
            {
                fuente = value;
                object datos = (value as ReportDocument)?.Datos;
                DataSet ds = datos as DataSet;
                grilla.DataSource = ds != null && ds.Tables.Count > 0 ? ds.Tables[0] : datos;
            }
        }
    }
}
