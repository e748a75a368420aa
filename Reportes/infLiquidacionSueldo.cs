namespace Reportes {
    
    public class infLiquidacionSueldo : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infLiquidacionSueldo() {
        }
        
        public override string ResourceName {
            get {
                return "infLiquidacionSueldo.rpt";
            }
            set {
            }
        }
    }
}
