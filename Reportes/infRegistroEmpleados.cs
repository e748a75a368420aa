namespace Reportes {
    
    public class infRegistroEmpleados : CrystalDecisions.CrystalReports.Engine.ReportClass {
        
        public infRegistroEmpleados() {
        }
        
        public override string ResourceName {
            get {
                return "infRegistroEmpleados.rpt";
            }
            set {
            }
        }
    }
}
