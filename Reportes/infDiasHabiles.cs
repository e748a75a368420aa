namespace Reportes {
    
    public class infDiasHabiles : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infDiasHabiles() {
        }
        
        public override string ResourceName {
            get {
                return "infDiasHabiles.rpt";
            }
            set {
            }
        }
    }
}
