namespace Reportes {
    
    public class infTipoLiquidacion : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infTipoLiquidacion() {
        }
        
        public override string ResourceName {
            get {
                return "infTipoLiquidacion.rpt";
            }
            set {
            }
        }
    }
}
