namespace Reportes {
    
    public class infRegistroVacacionesAnuales : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infRegistroVacacionesAnuales() {
        }
        
        public override string ResourceName {
            get {
                return "infRegistroVacacionesAnuales.rpt";
            }
            set {
            }
        }
    }
}
