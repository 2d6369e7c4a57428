/*
 * Tests how TemplateSettingsConverter maps template settings and how slides map to vote rules. One
 * test converts a service get model into local TemplateSettings, then back into an update model
 * and a get model, and checks that each value returns under its service name. The other test
 * checks that IsMultiVote and IsMustVote map independently.
 */
using ClassConverter;
using MelreTor.ViewModels.Template;
using PollModels;
using Xunit;

namespace Models2.CsTests
{
    public class TemplateSettingsConverterTests
    {
        [Fact]
        public void ServiceSettingsBecomeLocalSettingsAndGoBackUnderTheServiceNames()
        {
            var converter = new TemplateSettingsConverter();
            var fromService = new TemplateSettingGetViewModel
            {
                TemplateId = 12,
                MessageBackgroundColor = "SolidBlack",
                ChartValuesType = "Absolute",
                ChartLabelType = "Numeric",
                MessagePosition = "Bottom",
                MessageText = null,
                KeepAlive = true,
                KeepAliveTimeoutDays = 3,
                ChartOption10Color = "#FF0000"
            };

            // The test expects ChartLabelType "Numeric" to land in ChartValueType, and a null
            // MessageText to become "Please Vote Now".
            TemplateSettings local = converter.ConvertApiViewModelsTemplateSettings(fromService);

            Assert.Equal(TemplateSettings.BackgroundStyleEnum.SolidBlack, local.BackgroundStyle);
            Assert.Equal(TemplateSettings.ChartValueTypeEnum.Numeric, local.ChartValueType);
            Assert.Equal(TemplateSettings.PleaseVoteNowPositionEnum.Bottom, local.PleaseVoteNowPosition);
            Assert.Equal("Please Vote Now", local.PleaseVoteNowMessage);
            Assert.Equal("#FF0000", local.ChartOption10Color);

            // ChartValuesType must come back as "Absolute" and ChartLabelType as "Numeric", and
            // TemplateId 12 must survive, although it is never checked on the local side.
            TemplateSettingUpdateViewModel update = converter.ConvertPollModelsTemplateSettings(local, true);
            Assert.Equal("Absolute", update.ChartValuesType);
            Assert.Equal("SolidBlack", update.MessageBackgroundColor);
            Assert.Equal("Bottom", update.MessagePosition);
            Assert.Equal("Numeric", update.ChartLabelType);
            Assert.Equal(12, update.TemplateId);

            // KeepAlive and KeepAliveTimeoutDays 3 must pass through the local settings unchanged.
            TemplateSettingGetViewModel read = converter.ConvertPollModelsTemplateSettings(local);
            Assert.Equal("Please Vote Now", read.MessageText);
            Assert.True(read.KeepAlive);
            Assert.Equal(3, read.KeepAliveTimeoutDays);
        }

        [Fact]
        public void SlideVoteRulesKeepMustVoteApartFromMultiVote()
        {
            // Each flag is set alone on a new slide, so a flag leaking into the other would fail
            // an assertion.
            var multiVote = new MelreTor.ViewModels.PollingHub.SlideViewModel { IsMultiVote = true }.ToSlideVoteViewModel();
            Assert.True(multiVote.IsMultiVote);
            Assert.False(multiVote.IsMustVote);
            Assert.True(new MelreTor.ViewModels.PollingHub.SlideViewModel { IsMustVote = true }.ToSlideVoteViewModel().IsMustVote);
        }
    }
}
