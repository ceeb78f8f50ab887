/*
 * Checks that csSettings gives the English progress text for "Instal_removing" when the UI culture
 * is en-US. The culture belongs to the thread, so it is restored in finally to keep other tests on
 * this thread unaffected.
 */
using System.Globalization;
using System.Threading;
using Xunit;

namespace UninstallHPSA.Tests
{
    public class LocalizeTests
    {
        [Fact]
        public void InstallerLocalizeGivesTheProgressTextForEnglish()
        {
            CultureInfo before = Thread.CurrentThread.CurrentUICulture;
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US");
            try
            {
                Assert.Equal("Configuring/Removing IXVEVO Support Assistant... Please wait...", new csSettings().getResourceTranslation("Instal_removing"));
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = before;
            }
        }
    }
}
