namespace Reportes {
    
    public class InfFeriados : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public InfFeriados() {
        }
        
        public override string ResourceName {
            get {
                return "InfFeriados.rpt";
            }
            set {
            }
        }
    }
}
