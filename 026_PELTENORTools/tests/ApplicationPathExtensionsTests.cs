using System.IO;
using PELTENOR.Tools.IO;
using Xunit;

namespace PELTENOR.Tools.Tests
{
    public class ApplicationPathExtensionsTests
    {
        [Fact]
        public void ToAbsolutePath_ResolvesAPopupFileAgainstTheApplicationsFolder()
        {
            // As 004's InputHandlerPopup calls it: the field's popup file against the application's file name.
            string application = Path.Combine(Path.GetTempPath(), "Plant", "LINE1.QWT");

            string popup = "SHIFTS.QPT".ToAbsolutePath(application);

            Assert.Equal(Path.Combine(Path.GetTempPath(), "Plant", "SHIFTS.QPT"), popup);
        }
    }
}
