using System;
using System.Windows;
using System.Windows.Controls;

namespace WelneVex
{
    /// <summary>
    /// The media player that the program hosts: it shows the chosen player (FFmpeg by default, or
    /// the Windows Media player) and passes the program's calls on to it.
    /// </summary>
    public class MediaPlayerMain : UserControl
    {
        private IMediaPlayer _player;
        private bool _usesWindowsMediaPlayer;

        /// <summary>Raised when the media plays to its end.</summary>
        public event Action MediaEnded;
        public event Action MediaOpened;

        public MediaPlayerMain()
        {
            SetPlayer(false);
        }

        public double StartingHeight { get { return Height; } set { Height = value; } }
        public double StartingWidth { get { return Width; } set { Width = value; } }
        public Thickness StartingMargin { get { return Margin; } set { Margin = value; } }
        public int ZIndex { get { return Panel.GetZIndex(this); } set { Panel.SetZIndex(this, value); } }

        public string MediaSource
        {
            get { return _player.MediaSource; }
            set { _player.MediaSource = value; }
        }

        public MediaStateEnum MediaState
        {
            get { return _player.MediaState; }
        }

        /// <summary>
        /// True chooses the Windows Media player, False the FFmpeg player. A new choice replaces the
        /// player and drops what it had loaded.
        /// </summary>
        public void SelectMediaPlayer(bool useWindowsMediaPlayer)
        {
            if (useWindowsMediaPlayer != _usesWindowsMediaPlayer)
            {
                _player.ResetMediaState();
                SetPlayer(useWindowsMediaPlayer);
            }
        }

        public void Play()
        {
            _player.PlayCommand.Execute(null);
        }

        public void Pause()
        {
            _player.PauseCommand.Execute(null);
        }

        public void Stop()
        {
            _player.StopCommand.Execute(null);
        }

        public double GetCurrentTime()
        {
            return _player.GetCurrentTime();
        }

        public uint GetDurationInSeconds()
        {
            return _player.GetDurationInSeconds();
        }

        public void EnableVideo(bool enable)
        {
            _player.EnableVideo(enable);
        }

        public void ResetMediaState()
        {
            _player.ResetMediaState();
        }

        public void HideControls()
        {
            _player.HideControls();
        }

        private void SetPlayer(bool useWindowsMediaPlayer)
        {
            if (_player != null)
            {
                _player.MediaEnded -= OnMediaEnded;
                _player.MediaOpened -= OnMediaOpened;
            }
            _player = WelneVexControlManager.CreateMediaPlayer(useWindowsMediaPlayer);
            _usesWindowsMediaPlayer = useWindowsMediaPlayer;
            _player.MediaEnded += OnMediaEnded;
            _player.MediaOpened += OnMediaOpened;
            Content = _player;
        }

        private void OnMediaEnded()
        {
            MediaEnded?.Invoke();
        }

        private void OnMediaOpened()
        {
            MediaOpened?.Invoke();
        }
    }
}
