/*
 * Logon with user profiles on. The operator's first, wrong password brings a second LogonForm,
 * which the next step handles. The operator then views the reports as a non-administrator and is
 * refused the delete menu. The guest, who lacks the view right, is turned away after logon.
 */
using Xunit;

namespace ReportViewer.Tests
{
	public class LogonTests
	{
		[Fact]
		public void WithUserProfilesTheOperatorLogsOnAndViewsButMayNotDeleteStatistics()
		{
			Install.Database(true);
			Viewer oViewer = Viewer.InOwnDomain()
				.Do("LogonForm", "logon", "operator", "wrong")
				.Do("LogonForm", "logon", "operator", "op pw")
				.Do("SelectReportForm", "cancel")
				.Do(null, "admin")
				.Do(null, "click", "menuToolsDeleteStats")
				.Do(null, "close");
			oViewer.Run();
			Assert.Equal(new[] { "admin False" }, oViewer.Seen);
			Assert.Equal(new[] { "Only an administrator may delete statistics." }, oViewer.Messages);
		}

		[Fact]
		public void AUserWithoutTheRightToViewIsRefused()
		{
			Install.Database(true);
			Viewer oViewer = Viewer.InOwnDomain().Do("LogonForm", "logon", "guest", "guest pw");
			oViewer.Run();
			Assert.Equal(new[] { "You have no right to view the reports." }, oViewer.Messages);
		}
	}
}
