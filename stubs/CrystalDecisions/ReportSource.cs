// Stand-in for the CrystalDecisions.ReportSource namespace: Dorveno and MelraVel import it; this marker is the only type it needs.
namespace CrystalDecisions.ReportSource
{
    /// <summary>Marks what a CrystalReportViewer can show (the stand-in's ReportDocument).</summary>
    public interface IReportSource { }
}
