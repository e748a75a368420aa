namespace Reportes {
    
    public class infConceptoSalari : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infConceptoSalari() {
        }
        
        public override string ResourceName {
            get {
                return "infConceptoSalari.rpt";
            }
            set {
            }
        }
    }
}
