using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.ReportSource;
using CrystalDecisions.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class ReportesTests
{
    [Fact]
    public void Cada_Cached_crea_su_informe()
    {
        var cacheados = typeof(Reportes.infLegajo).Assembly.GetTypes().Where(t => typeof(ICachedReport).IsAssignableFrom(t)).ToList();
        Assert.Equal(24, cacheados.Count);
        foreach (var t in cacheados)
        {
            var informe = Assert.IsAssignableFrom<ReportClass>(((ICachedReport)Activator.CreateInstance(t)).CreateReport());
            Assert.Equal(informe.GetType().Name + ".rpt", informe.ResourceName);
        }
    }

    [Fact]
    public void El_visor_muestra_las_filas_dadas_al_informe()
    {
        var datos = new DataSet();
        var tabla = datos.Tables.Add("LEGAJO");
        tabla.Columns.Add("APELLIDO");
        tabla.Rows.Add("Benítez");
        tabla.Rows.Add("Cáceres");
        var informe = new Reportes.infLegajo();
        informe.SetDataSource(datos);

        using (var ventana = new Form())
        {
            var visor = new CrystalReportViewer { Dock = DockStyle.Fill };
            ventana.Controls.Add(visor);
            visor.ReportSource = informe;
            ventana.Show();
            var grilla = (DataGridView)visor.Controls[0];
            Assert.Equal(2, grilla.Rows.Count);
            Assert.Equal("Cáceres", grilla.Rows[1].Cells[0].Value);
        }
    }
}
