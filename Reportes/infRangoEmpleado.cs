namespace Reportes {
    
    public class infRangoEmpleado : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infRangoEmpleado() {
        }
        
        public override string ResourceName {
            get {
                return "infRangoEmpleado.rpt";
            }
            set {
            }
        }
    }
}
