namespace Reportes
{
    
    
    [global::System.Drawing.ToolboxBitmapAttribute(typeof(global::CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedinfProfesion : global::System.ComponentModel.Component, global::CrystalDecisions.ReportSource.ICachedReport
    {
        
        public CachedinfProfesion()
        {
        }
        
        /// <summary>
        /// The getter always reports true and the setter discards any assigned value, so callers
        /// cannot turn caching off through this property.
        /// </summary>
        public virtual bool IsCacheable
        {
            get
            {
                bool temp = true;
                return temp;
            }
            set
            {
            }
        }
        
        /// <summary>
        /// The getter is fixed at false and the empty setter ignores assignments, so changing the
        /// value has no effect.
        /// </summary>
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                bool temp = false;
                return temp;
            }
            set
            {
            }
        }
        
        /// <summary>
        /// The timeout is the Crystal Reports default constant; the setter discards assigned
        /// values.
        /// </summary>
        public virtual global::System.TimeSpan CacheTimeOut
        {
            get
            {
                global::System.TimeSpan temp = global::CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT;
                return temp;
            }
            set
            {
            }
        }
        
        /// <summary>
        /// A new infProfesion instance is built on every call, and it gets this component's Site so
        /// that the report lives in the same container as its wrapper.
        /// </summary>
        public virtual global::CrystalDecisions.CrystalReports.Engine.ReportDocument CreateReport()
        {
            global::CrystalDecisions.CrystalReports.Engine.ReportDocument temp;
            infProfesion rpt = new infProfesion();
            rpt.Site = this.Site;
            temp = rpt;
            return temp;
        }
        
        /// <summary>
        /// The key is null for every request.
        /// </summary>
        public virtual string GetCustomizedCacheKey(global::CrystalDecisions.Shared.RequestContext request)
        {
            string temp;
            string key = null;
            temp = key;
            return temp;
        }
    }
}
