namespace Reportes {
    
    public class infSueldosJornales : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infSueldosJornales() {
        }
        
        public override string ResourceName {
            get {
                return "infSueldosJornales.rpt";
            }
            set {
            }
        }
    }
}
