namespace Reportes {
    
    public class infDocumentos : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infDocumentos() {
        }
        
        public override string ResourceName {
            get {
                return "infDocumentos.rpt";
            }
            set {
            }
        }
    }
}
