/*
 * Members start at 1, so the default enum value 0 matches neither named ratio.
 */
namespace MelreTor.ViewModels.Template {
    public enum AspectRatio {
        Ratio_16x9 = 1,
        Ratio_4x3 = 2
    }
}
