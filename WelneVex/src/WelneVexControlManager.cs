namespace WelneVex
{
    /// <summary>
    /// Makes the player that the media-player setting chooses.
    /// </summary>
    public static class WelneVexControlManager
    {
        public static IMediaPlayer CreateMediaPlayer(bool useWindowsMediaPlayer)
        {
            if (useWindowsMediaPlayer)
            {
                return new WindowsMediaPlayerControl();
            }
            return new FFmpegMediaControl();
        }
    }
}
