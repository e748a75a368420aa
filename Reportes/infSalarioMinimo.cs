namespace Reportes {
    
    public class infSalarioMinimo : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infSalarioMinimo() {
        }
        
        public override string ResourceName {
            get {
                return "infSalarioMinimo.rpt";
            }
            set {
            }
        }
    }
}
