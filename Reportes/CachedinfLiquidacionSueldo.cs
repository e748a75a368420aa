namespace Reportes
{
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfLiquidacionSueldo : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport
    {
        public CachedinfLiquidacionSueldo()
        {
        }

        public virtual bool IsCacheable
        {
            get { return true; }
            set { }
        }

        public virtual bool ShareDBLogonInfo
        {
            get { return false; }
            set { }
        }

        public virtual global::System.TimeSpan CacheTimeOut
        {
            get { return global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT; }
            set { }
        }

        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument returnValue = null;
            infLiquidacionSueldo rptH = new infLiquidacionSueldo();
            rptH.Site = this.Site;
            returnValue = rptH;
            return returnValue;
        }

        public virtual string GetCustomizedCacheKey(CrystalDecisions.Shared.RequestContext request)
        {
            string key = null;
            key = null;
            return key;
        }
    }
}
