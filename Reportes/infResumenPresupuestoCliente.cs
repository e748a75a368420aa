namespace Reportes {
    
    public class infResumenPresupuestoCliente : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infResumenPresupuestoCliente() {
        }
        
        public override string ResourceName {
            get {
                return "infResumenPresupuestoCliente.rpt";
            }
            set {
            }
        }
    }
}
