namespace Reportes {
    
    public class infSueldosJornalesSemestrales : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infSueldosJornalesSemestrales() {
        }
        
        public override string ResourceName {
            get {
                return "infSueldosJornalesSemestrales.rpt";
            }
            set {
            }
        }
    }
}
