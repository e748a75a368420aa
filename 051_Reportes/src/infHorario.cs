using System;
using System.Drawing;
using CrystalDecisions.Shared;
using CrystalDecisions.CrystalReports.Engine;

namespace Reportes
{
	[ToolboxBitmapAttribute(typeof(ExportOptions),"report.bmp"), Serializable()]
	public partial class infHorario : ReportDocument
	{
		
	}
}
