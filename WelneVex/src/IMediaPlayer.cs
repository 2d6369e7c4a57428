using System;

namespace WelneVex
{
    /// <summary>
    /// A media player that MediaPlayerMain can host: the FFmpeg player or the Windows Media player.
    /// </summary>
    public interface IMediaPlayer
    {
        MediaStateEnum MediaState { get; set; }
        string MediaSource { get; set; }
        double GetCurrentTime();
        uint GetDurationInSeconds();
        event Action MediaEnded;
        event Action MediaOpened;
        void ResetMediaState();
        void HideControls();
        void EnableVideo(bool enable);
        DelegateCommand PlayCommand { get; }
        DelegateCommand PauseCommand { get; }
        DelegateCommand StopCommand { get; }
        DelegateCommand CloseCommand { get; }
    }

    /// <summary>
    /// The state of a player. The values match SlideShowViewerControl's Enums.MediaStateEnum, which
    /// takes this state over by number.
    /// </summary>
    public enum MediaStateEnum
    {
        None,
        Stopped,
        Playing,
        Paused,
        Unloaded
    }
}
