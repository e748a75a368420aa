namespace Reportes {
    
    public class infTipoSalario : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infTipoSalario() {
        }
        
        public override string ResourceName {
            get {
                return "infTipoSalario.rpt";
            }
            set {
            }
        }
    }
}
