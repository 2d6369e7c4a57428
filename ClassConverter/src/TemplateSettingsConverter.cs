/*
 * Converts poll template settings between the PollModels.TemplateSettings entity and the MelreTor
 * template view models, in both directions. Colors, font size, IDs, flags and similar scalar
 * fields are copied as they are. The four enum-typed settings go through private pairs of helpers:
 * one turns the enum into a string, the other turns a string back into an enum. The helpers never
 * throw; a value that matches no case falls to a fixed default, so malformed input is quietly
 * normalized rather than rejected. Those defaults differ between the two directions, so a round
 * trip can change a value.
 */
using PollModels;

namespace ClassConverter
{
    /// <summary>
    /// Has no fields; every result depends only on the argument passed in.
    /// </summary>
    public class TemplateSettingsConverter
    {
        /// <summary>
        /// Builds the read view model with every mapped field, including RemoveVote, KeepAlive,
        /// KeepAliveTimeoutDays and the last-modified date. The four enums become strings through
        /// the Get...String helpers. templateSettings must not be null, since its members are read
        /// directly.
        /// </summary>
        public MelreTor.ViewModels.Template.TemplateSettingGetViewModel ConvertPollModelsTemplateSettings(
        PollModels.TemplateSettings templateSettings)
        {
            return new MelreTor.ViewModels.Template.TemplateSettingGetViewModel
                {
                    MessageBackgroundColor = GetBackgroundStyleString(templateSettings.BackgroundStyle),
                    ChartLabelType = GetChartLabelTypeString(templateSettings.ChartLabelType),
                    ChartOption10Color = templateSettings.ChartOption10Color,
                    ChartOption9Color = templateSettings.ChartOption9Color,
                    ChartOption8Color = templateSettings.ChartOption8Color,
                    ChartOption7Color = templateSettings.ChartOption7Color,
                    ChartOption6Color = templateSettings.ChartOption6Color,
                    ChartOption5Color = templateSettings.ChartOption5Color,
                    ChartOption4Color = templateSettings.ChartOption4Color,
                    ChartOption3Color = templateSettings.ChartOption3Color,
                    ChartOption2Color = templateSettings.ChartOption2Color,
                    ChartOption1Color = templateSettings.ChartOption1Color,
                    ChartValueDecimalPlaces = templateSettings.ChartValueDecimalPlaces,
                    ChartValuesType = GetChartValueTypeString(templateSettings.ChartValueType),
                    DefaultChartType = templateSettings.DefaultChartType,
                    LastModifiedDate = templateSettings.LastModifiedDateTime,
                    MessageFontColor = templateSettings.MessageFontColor,
                    MessageFontSize = templateSettings.MessageFontSize,
                    MessagePosition = GetPleaseVoteNowPositionString(templateSettings.PleaseVoteNowPosition),
                    ShowChart = templateSettings.ShowChart,
                    TemplateId = templateSettings.TemplateId,
                    TemplateName = templateSettings.TemplateName,
                    TemplateSettingId = templateSettings.TemplateSettingId,
                    RemoveVote = templateSettings.RemoveVote,
                    KeepAlive = templateSettings.KeepAlive,
                    KeepAliveTimeoutDays = templateSettings.KeepAliveTimeoutDays,
                    MessageText = templateSettings.PleaseVoteNowMessage
                };
        }

        /// <summary>
        /// The extra bool selects this overload, which returns a TemplateSettingUpdateViewModel.
        /// With updateViewModel false, the result is a freshly constructed view model with nothing
        /// copied, so its properties keep whatever defaults that type gives them.
        /// </summary>
        public MelreTor.ViewModels.Template.TemplateSettingUpdateViewModel ConvertPollModelsTemplateSettings(
        PollModels.TemplateSettings templateSettings, bool updateViewModel)
        {
            var newTemplateSettings =
                new MelreTor.ViewModels.Template.TemplateSettingUpdateViewModel();


            // templateSettings is read only inside this branch, so a null argument throws only
            // when updateViewModel is true.
            if (updateViewModel)
            {
                // Unlike the read conversion, this branch does not assign RemoveVote, KeepAlive,
                // KeepAliveTimeoutDays or the last-modified date.
                newTemplateSettings.MessageBackgroundColor = GetBackgroundStyleString(templateSettings.BackgroundStyle);
                newTemplateSettings.ChartLabelType = GetChartLabelTypeString(templateSettings.ChartLabelType);
                newTemplateSettings.ChartOption10Color = templateSettings.ChartOption10Color;
                newTemplateSettings.ChartOption9Color = templateSettings.ChartOption9Color;
                newTemplateSettings.ChartOption8Color = templateSettings.ChartOption8Color;
                newTemplateSettings.ChartOption7Color = templateSettings.ChartOption7Color;
                newTemplateSettings.ChartOption6Color = templateSettings.ChartOption6Color;
                newTemplateSettings.ChartOption5Color = templateSettings.ChartOption5Color;
                newTemplateSettings.ChartOption4Color = templateSettings.ChartOption4Color;
                newTemplateSettings.ChartOption3Color = templateSettings.ChartOption3Color;
                newTemplateSettings.ChartOption2Color = templateSettings.ChartOption2Color;
                newTemplateSettings.ChartOption1Color = templateSettings.ChartOption1Color;
                newTemplateSettings.ChartValuesType = GetChartValueTypeString(templateSettings.ChartValueType);
                newTemplateSettings.ChartValueDecimalPlaces = templateSettings.ChartValueDecimalPlaces;
                newTemplateSettings.DefaultChartType = templateSettings.DefaultChartType;
                newTemplateSettings.MessageFontColor = templateSettings.MessageFontColor;
                newTemplateSettings.MessageFontSize = templateSettings.MessageFontSize;
                newTemplateSettings.MessagePosition = GetPleaseVoteNowPositionString(templateSettings.PleaseVoteNowPosition);
                newTemplateSettings.ShowChart = templateSettings.ShowChart;
                newTemplateSettings.TemplateId = templateSettings.TemplateId;
                newTemplateSettings.TemplateName = templateSettings.TemplateName;
                newTemplateSettings.TemplateSettingId = templateSettings.TemplateSettingId;
                newTemplateSettings.MessageText = templateSettings.PleaseVoteNowMessage;
            }



            return newTemplateSettings;
        }

        /// <summary>
        /// Rebuilds the entity from the read view model. The Get...Enum helpers parse the strings
        /// and accept only exact, case-sensitive names; anything else, including null, maps to that
        /// helper's default.
        /// </summary>
        public PollModels.TemplateSettings ConvertApiViewModelsTemplateSettings(
          MelreTor.ViewModels.Template.TemplateSettingGetViewModel templateSettings)
        {
            // A null or empty MessageText is replaced by the literal "Please Vote Now". For
            // example, "" yields "Please Vote Now", while a single space is kept as it is, because
            // only null and empty are checked.
            return new PollModels.TemplateSettings
            {
                BackgroundStyle = GetBackgroundStyleEnum(templateSettings.MessageBackgroundColor),
                ChartLabelType = GetChartLabelTypeEnum(templateSettings.ChartLabelType),
                ChartOption10Color = templateSettings.ChartOption10Color,
                ChartOption9Color = templateSettings.ChartOption9Color,
                ChartOption8Color = templateSettings.ChartOption8Color,
                ChartOption7Color = templateSettings.ChartOption7Color,
                ChartOption6Color = templateSettings.ChartOption6Color,
                ChartOption5Color = templateSettings.ChartOption5Color,
                ChartOption4Color = templateSettings.ChartOption4Color,
                ChartOption3Color = templateSettings.ChartOption3Color,
                ChartOption2Color = templateSettings.ChartOption2Color,
                ChartOption1Color = templateSettings.ChartOption1Color,
                ChartValueType = GetChartValueTypeEnum(templateSettings.ChartValuesType),
                ChartValueDecimalPlaces = templateSettings.ChartValueDecimalPlaces,
                DefaultChartType = templateSettings.DefaultChartType,
                MessageFontColor = templateSettings.MessageFontColor,
                MessageFontSize = templateSettings.MessageFontSize,
                PleaseVoteNowPosition = GetPleaseVoteNowPositionEnum(templateSettings.MessagePosition),
                ShowChart = templateSettings.ShowChart,
                TemplateId = templateSettings.TemplateId,
                TemplateName = templateSettings.TemplateName,
                TemplateSettingId = templateSettings.TemplateSettingId,
                RemoveVote = templateSettings.RemoveVote,
                KeepAlive = templateSettings.KeepAlive,
                KeepAliveTimeoutDays = templateSettings.KeepAliveTimeoutDays,
                PleaseVoteNowMessage = string.IsNullOrEmpty(templateSettings.MessageText) ? "Please Vote Now" : templateSettings.MessageText,
                LastModifiedDateTime = templateSettings.LastModifiedDate
            };
        }

        /// <summary>
        /// Parses a background style name. Switch matching on strings is ordinal and
        /// case-sensitive, so "darkglass" does not match DarkGlass; unmatched or null input becomes
        /// LightGlass.
        /// </summary>
        private TemplateSettings.BackgroundStyleEnum
           GetBackgroundStyleEnum(string backgroundStyle)
        {
            switch (backgroundStyle)
            {
                case "Transparent":
                    return TemplateSettings.BackgroundStyleEnum.Transparent;

                case "LightGlass":
                    return TemplateSettings.BackgroundStyleEnum.LightGlass;

                case "DarkGlass":
                    return TemplateSettings.BackgroundStyleEnum.DarkGlass;

                case "SolidBlack":
                    return TemplateSettings.BackgroundStyleEnum.SolidBlack;

                case "SolidWhite":
                    return TemplateSettings.BackgroundStyleEnum.SolidWhite;

                // This fallback is LightGlass, whereas GetBackgroundStyleString falls back to
                // "DarkGlass". An unknown string therefore becomes LightGlass here and goes back
                // out as "LightGlass".
                default:
                    return TemplateSettings.BackgroundStyleEnum.LightGlass;
            }
        }


        /// <summary>
        /// Formats a background enum as its name. The variable starts as "DarkGlass" and the
        /// default branch also writes "DarkGlass". Any value outside the five named members, such
        /// as a cast integer, therefore comes out as "DarkGlass".
        /// </summary>
        private string GetBackgroundStyleString(TemplateSettings.BackgroundStyleEnum backgroundStyle)
        {
            var backgroundStyleString = "DarkGlass";

            switch (backgroundStyle)
            {
                case TemplateSettings.BackgroundStyleEnum.Transparent:
                    backgroundStyleString = "Transparent";
                    break;
                case TemplateSettings.BackgroundStyleEnum.LightGlass:
                    backgroundStyleString = "LightGlass";
                    break;
                case TemplateSettings.BackgroundStyleEnum.DarkGlass:
                    backgroundStyleString = "DarkGlass";
                    break;
                case TemplateSettings.BackgroundStyleEnum.SolidBlack:
                    backgroundStyleString = "SolidBlack";
                    break;
                case TemplateSettings.BackgroundStyleEnum.SolidWhite:
                    backgroundStyleString = "SolidWhite";
                    break;
                default:
                    backgroundStyleString = "DarkGlass";
                    break;
            }

            return backgroundStyleString;
        }



        /// <summary>
        /// An unmatched or null label type becomes Alpha.
        /// </summary>
        private TemplateSettings.ChartLabelTypeEnum GetChartLabelTypeEnum(string chartLabelType)
        {
            switch (chartLabelType)
            {
                case "Alpha":
                    return TemplateSettings.ChartLabelTypeEnum.Alpha;

                case "Numeric":
                    return TemplateSettings.ChartLabelTypeEnum.Numeric;

                default:
                    return TemplateSettings.ChartLabelTypeEnum.Alpha;
            }
        }

        private string GetChartLabelTypeString(TemplateSettings.ChartLabelTypeEnum chartLabelType)
        {
            switch (chartLabelType)
            {
                case TemplateSettings.ChartLabelTypeEnum.Alpha:
                    return "Alpha";

                case TemplateSettings.ChartLabelTypeEnum.Numeric:
                    return "Numeric";

                // An enum value outside Alpha and Numeric, for example a cast integer, yields
                // "Numeric", the opposite of GetChartLabelTypeEnum's Alpha fallback. Parsing that
                // string back then gives Numeric, not the original value.
                default:
                    return "Numeric";
            }
        }


        /// <summary>
        /// The strings differ from the enum names: "Absolute" maps to Numeric and "Percent" to
        /// Percentage. Unmatched input, including null or the enum name "Numeric" itself, gives
        /// Percentage, and None is never produced here.
        /// </summary>
        private TemplateSettings.ChartValueTypeEnum GetChartValueTypeEnum(string chartValueType)
        {
            switch (chartValueType)
            {
                case "Absolute":
                    return TemplateSettings.ChartValueTypeEnum.Numeric;

                case "Percent":
                    return TemplateSettings.ChartValueTypeEnum.Percentage;

                default:
                    return TemplateSettings.ChartValueTypeEnum.Percentage;
            }
        }

        /// <summary>
        /// The service only knows "Percent" and "Absolute", so None and any other value go out as
        /// "Percent". A None setting therefore comes back as Percentage after a round trip.
        /// </summary>
        private string GetChartValueTypeString(TemplateSettings.ChartValueTypeEnum chartValueType)
        {
            switch (chartValueType)
            {
                // None has no string of its own on the service side.
                case TemplateSettings.ChartValueTypeEnum.None:
                    return "Percent";

                case TemplateSettings.ChartValueTypeEnum.Percentage:
                    return "Percent";

                case TemplateSettings.ChartValueTypeEnum.Numeric:
                    return "Absolute";

                default:
                    return "Percent";
            }
        }

        /// <summary>
        /// An unmatched or null position becomes Top, and None is never returned. Combined with
        /// GetPleaseVoteNowPositionString, a None setting reads back as Top.
        /// </summary>
        private TemplateSettings.PleaseVoteNowPositionEnum GetPleaseVoteNowPositionEnum(
            string pleaseVoteNowPosition)
        {
            switch (pleaseVoteNowPosition)
            {
                case "Top":
                    return TemplateSettings.PleaseVoteNowPositionEnum.Top;

                case "Bottom":
                    return TemplateSettings.PleaseVoteNowPositionEnum.Bottom;

                default:
                    return TemplateSettings.PleaseVoteNowPositionEnum.Top;
            }
        }

        private string GetPleaseVoteNowPositionString(
            TemplateSettings.PleaseVoteNowPositionEnum pleaseVoteNowPosition)
        {
            switch (pleaseVoteNowPosition)
            {
                // None shares the "Top" string, as does any value outside the named members.
                case TemplateSettings.PleaseVoteNowPositionEnum.None:
                    return "Top";

                case TemplateSettings.PleaseVoteNowPositionEnum.Top:
                    return "Top";

                case TemplateSettings.PleaseVoteNowPositionEnum.Bottom:
                    return "Bottom";

                default:
                    return "Top";
            }
        }
    }
}
