using DortaTra.ReportingData.DataAccess;
using Telerik.Reporting;

namespace DortaTra.WebServer.Reports
{
    /// <summary>
    /// Report of the user accounts, read through the report data access when it is processed
    /// </summary>
    public class LorledorUsers : Report
    {
        public LorledorUsers()
        {
            DocumentName = "Users";
            Columns.AddRange(new[] { "Username", "Name", "Description", "LevelName", "Enabled", "PasswordEnabled", "PasswordChangeRequired", "PasswordExpires", "AutoLogoutTime" });
            DataSource = new ObjectDataSource
            {
                DataSource = typeof(DortaTraDatabase),
                DataMember = nameof(DortaTraDatabase.GetUsers)
            };
        }
    }
}
