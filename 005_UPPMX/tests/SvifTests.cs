using svifNS;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace UPPMX.Tests
{
    public class SvifTests
    {
        public SvifTests()
        {
            // Each test starts on an empty product key.
            Fixture.Reset(false);
        }

        [Fact]
        public void SettingsAreKeptAcrossANewRead()
        {
            svif.WriteSetting("Name", "value");
            svif.WriteSetting("Number", 0.1421);
            svif.SetUserNamedString("AuGdone", "1");

            Assert.Equal("value", svif.ReadSetting("Name"));
            Assert.Equal(0.1421, svif.ReadSettingD("Number"));
            Assert.Equal("1", svif.GetUserNamedString("AuGdone"));
            Assert.Equal("", svif.GetUserNamedString("Name"));
        }

        [Fact]
        public void UnsetOrNonNumericValuesReadAsEmptyOrZero()
        {
            Assert.Equal("", svif.ReadSetting("Missing"));
            Assert.Equal(0, svif.ReadSettingD("Missing"));
            Assert.Equal("", svif.GetUserNamedString("Missing"));
            Assert.False(svif.fCamIsOn());
            svif.WriteSetting("Text", "abc");
            Assert.Equal(0, svif.ReadSettingD("Text"));
        }
    }
}
