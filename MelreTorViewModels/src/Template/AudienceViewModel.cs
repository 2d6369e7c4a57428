/*
 * Holds the audience chart options as thirty-five flat integer properties: a background style, a
 * graph type, one foreground colour and ten numbered data-point colours. It has no behaviour, and
 * AudienceViewUpdateViewModel derives from it without adding fields, so both carry the same shape.
 */
namespace MelreTor.ViewModels.Template
{
    /// <summary>
    /// The chart options of a template's audience view. Styles and graph types travel as their
    /// enumeration numbers, colours as separate red, green and blue channels.
    /// </summary>
    public class AudienceViewModel
    {
        public int BackgroundStyle { get; set; }
        public int GraphType { get; set; }
        /// <summary>
        /// The chart's general foreground colour. Nothing here limits the channel values, so code
        /// that reads them cannot assume they are already in any range.
        /// </summary>
        public int ForegroundRed { get; set; }
        public int ForegroundGreen { get; set; }
        public int ForegroundBlue { get; set; }
        /// <summary>
        /// Data points 1 to 10 each repeat the same red, green and blue trio. There is no list, so
        /// an eleventh series would need three more properties.
        /// </summary>
        public int DataPoint1ForegroundRed { get; set; }
        public int DataPoint1ForegroundGreen { get; set; }
        public int DataPoint1ForegroundBlue { get; set; }
        public int DataPoint2ForegroundRed { get; set; }
        public int DataPoint2ForegroundGreen { get; set; }
        public int DataPoint2ForegroundBlue { get; set; }
        public int DataPoint3ForegroundRed { get; set; }
        public int DataPoint3ForegroundGreen { get; set; }
        public int DataPoint3ForegroundBlue { get; set; }
        public int DataPoint4ForegroundRed { get; set; }
        public int DataPoint4ForegroundGreen { get; set; }
        public int DataPoint4ForegroundBlue { get; set; }
        public int DataPoint5ForegroundRed { get; set; }
        public int DataPoint5ForegroundGreen { get; set; }
        public int DataPoint5ForegroundBlue { get; set; }
        public int DataPoint6ForegroundRed { get; set; }
        public int DataPoint6ForegroundGreen { get; set; }
        public int DataPoint6ForegroundBlue { get; set; }
        public int DataPoint7ForegroundRed { get; set; }
        public int DataPoint7ForegroundGreen { get; set; }
        public int DataPoint7ForegroundBlue { get; set; }
        public int DataPoint8ForegroundRed { get; set; }
        public int DataPoint8ForegroundGreen { get; set; }
        public int DataPoint8ForegroundBlue { get; set; }
        public int DataPoint9ForegroundRed { get; set; }
        public int DataPoint9ForegroundGreen { get; set; }
        public int DataPoint9ForegroundBlue { get; set; }
        public int DataPoint10ForegroundRed { get; set; }
        public int DataPoint10ForegroundGreen { get; set; }
        public int DataPoint10ForegroundBlue { get; set; }
    }
}
