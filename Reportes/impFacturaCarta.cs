namespace Reportes {
    
    public class impFacturaCarta : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public impFacturaCarta() {
        }
        
        public override string ResourceName {
            get {
                return "impFacturaCarta.rpt";
            }
            set {
            }
        }
    }
}
