namespace Reportes {
    
    public class impFacturaOficio : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public impFacturaOficio() {
        }
        
        public override string ResourceName {
            get {
                return "impFacturaOficio.rpt";
            }
            set {
            }
        }
    }
}
