using System.Xml.Linq;
using DevExpress.DashboardCommon;
using DevExpress.Persistent.Base;

namespace DevExpress.ExpressApp.Dashboards
{
    /// <summary>
    /// Provides extension methods to simplify interaction with <see cref="IDashboardData"/> objects.
    /// </summary>
    public static class DashboardDataExtensions
    {
        private static string GetTitle(XDocument dashboardXml)
        {
            // A temporary dashboard is loaded only to read its title and is disposed afterwards.
            using (Dashboard dashboard = new Dashboard())
            {
                dashboard.LoadFromXDocument(dashboardXml);
                return dashboard.Title.Text;
            }
        }
        private static XDocument ParseContent(string content)
        {
            // Null or empty content gives null rather than an empty document; malformed XML
            // throws.
            return string.IsNullOrEmpty(content) ? null : XDocument.Parse(content);
        }
        private static XDocument CreateEmptyDocument()
        {
            using (Dashboard dashboard = new Dashboard())
            {
                return dashboard.SaveToXDocument();
            }
        }
        /// <summary>
        /// Loads a dashboard from an <see cref="IDashboardData"/> object.
        /// </summary>
        /// <param name="dashboardData">An <see cref="IDashboardData"/> object. </param>
        /// <returns>A dashboard loaded from the dashboard data object.</returns>
        public static Dashboard LoadDashboard(this IDashboardData dashboardData)
        {
            // Empty content yields a new blank dashboard; the caller owns and must dispose it.
            Dashboard dashboard = new Dashboard();
            XDocument dashboardXml = ParseContent(dashboardData.Content);
            if (dashboardXml != null)
            {
                dashboard.LoadFromXDocument(dashboardXml);
            }
            return dashboard;
        }
        /// <summary>
        /// Loads an XML document from a <see cref="IDashboardData"/> object.
        /// </summary>
        /// <param name="dashboardData">An <see cref="IDashboardData"/> object. </param>
        /// <returns>An XML document loaded from the dashboard data object.</returns>
        public static XDocument LoadDocument(this IDashboardData dashboardData)
        {
            XDocument dashboardXml = ParseContent(dashboardData.Content);
            if (dashboardXml == null)
            {
                // Empty content produces the XML of a blank dashboard, so the result is never
                // null.
                dashboardXml = CreateEmptyDocument();
            }
            return dashboardXml;
        }
        /// <summary>
        /// Saves a dashboard to a <see cref="IDashboardData"/> object.
        /// </summary>
        /// <param name="dashboardData">An <see cref="IDashboardData"/> object.</param>
        /// <param name="dashboard">A dashboard to be saved to the <see cref="IDashboardData"/> object.</param>
        public static void SaveDashboard(this IDashboardData dashboardData, Dashboard dashboard)
        {
            // Passes the dashboard's own title, which is stored only when SynchronizeTitle is set.
            dashboardData.SaveDocument(dashboard.SaveToXDocument(), dashboard.Title.Text);
        }
        /// <summary>
        /// Saves an XML document to a <see cref="IDashboardData"/> object.
        /// </summary>
        /// <param name="dashboardData">An <see cref="IDashboardData"/> object.</param>
        /// <param name="dashboardXml">An XML document to be saved to the <see cref="IDashboardData"/> object.</param>
        public static void SaveDocument(this IDashboardData dashboardData, XDocument dashboardXml)
        {
            // Parses the title from the XML only when synchronizing; otherwise keeps the current
            // title.
            string title = dashboardData.SynchronizeTitle ? GetTitle(dashboardXml) : dashboardData.Title;
            dashboardData.SaveDocument(dashboardXml, title);
        }
        /// <summary>
        /// Saves an XML document and specifies the title of the document to a <see cref="IDashboardData"/> object.
        /// </summary>
        /// <param name="dashboardData">An <see cref="IDashboardData"/> object.</param>
        /// <param name="dashboardXml">An XML document to be saved to the <see cref="IDashboardData"/> object.</param>
        /// <param name="title">A document name to be saved to the <see cref="IDashboardData"/> object.</param>
        public static void SaveDocument(this IDashboardData dashboardData, XDocument dashboardXml, string title)
        {
            // Content is always replaced; the title changes only when SynchronizeTitle is true.
            dashboardData.Content = dashboardXml.ToString();
            if (dashboardData.SynchronizeTitle)
            {
                dashboardData.Title = title;
            }
        }
    }
}
