namespace Reportes {
    /// <summary>
    /// The exchange rates of the company's currencies in a range of dates (RangoMonedaCotizacion);
    /// its rows come from Informes.infRangoMonedaCotizacion.
    /// </summary>
    public class infRangoMonedaCotizacion : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infRangoMonedaCotizacion() {
        }
        
        public override string ResourceName {
            get {
                return "infRangoMonedaCotizacion.rpt";
            }
            set {
            }
        }
    }
}
