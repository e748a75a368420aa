namespace Reportes {
    
    public class infEscalaVacaciones : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infEscalaVacaciones() {
        }
        
        public override string ResourceName {
            get {
                return "infEscalaVacaciones.rpt";
            }
            set {
            }
        }
    }
}
