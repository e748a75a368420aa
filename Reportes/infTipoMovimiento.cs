namespace Reportes {
    
    public class infTipoMovimiento : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infTipoMovimiento() {
        }
        
        public override string ResourceName {
            get {
                return "infTipoMovimiento.rpt";
            }
            set {
            }
        }
    }
}
