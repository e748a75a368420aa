namespace Reportes {
    
    public class infNiveles : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infNiveles() {
        }
        
        public override string ResourceName {
            get {
                return "infNiveles.rpt";
            }
            set {
            }
        }
    }
}
