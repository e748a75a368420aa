namespace Reportes {
    
    public class infProfesion : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infProfesion() {
        }
        
        public override string ResourceName {
            get {
                return "infProfesion.rpt";
            }
            set {
            }
        }
    }
}
