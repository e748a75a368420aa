namespace Reportes {
    
    public class infEmpleado : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infEmpleado() {
        }
        
        public override string ResourceName {
            get {
                return "infEmpleado.rpt";
            }
            set {
            }
        }
    }
}
