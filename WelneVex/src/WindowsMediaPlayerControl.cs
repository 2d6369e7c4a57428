/*
 * Plays media through a WPF MediaElement that is this control's content, behind the IMediaPlayer
 * interface. The four commands are built on first use. Each one stores a MediaState value and then
 * calls the matching element method. The element's ended and opened events are passed on as the
 * interface's events. MediaState is only what this class last stored, not a reading of the
 * element, and HideControls is empty.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace WelneVex
{
    /// <summary>
    /// The Windows Media player: WPF's MediaElement, which plays through the Windows media components.
    /// </summary>
    public class WindowsMediaPlayerControl : UserControl, IMediaPlayer
    {
        /// <summary>
        /// With Manual loading nothing plays until PlayCommand calls Play, and Stop on unload halts
        /// playback when the control leaves the visual tree.
        /// </summary>
        private readonly MediaElement _media = new MediaElement
        {
            LoadedBehavior = System.Windows.Controls.MediaState.Manual,
            UnloadedBehavior = System.Windows.Controls.MediaState.Stop
        };
        private string _mediaSource = string.Empty;
        private DelegateCommand _playCommand, _pauseCommand, _stopCommand, _closeCommand;

        public event Action MediaEnded;
        public event Action MediaOpened;

        public WindowsMediaPlayerControl()
        {
            Content = _media;
            _media.MediaEnded += (s, e) =>
            {
                // Stopped is stored before listeners run, so a handler that reads MediaState sees
                // the finished state.
                MediaState = MediaStateEnum.Stopped;
                MediaEnded?.Invoke();
            };
            _media.MediaOpened += (s, e) => MediaOpened?.Invoke();
        }

        public MediaStateEnum MediaState { get; set; }

        public string MediaSource
        {
            get { return _mediaSource; }
            set
            {
                _mediaSource = value;
                // new Uri needs an absolute path or URI; an empty or relative string throws, after
                // the field above has already been set.
                _media.Source = new Uri(value);
            }
        }

        public double GetCurrentTime()
        {
            return _media.Position.TotalSeconds;
        }

        public uint GetDurationInSeconds()
        {
            // NaturalDuration has no TimeSpan until the media has opened, and reading it earlier
            // throws; the cast drops the fraction, so 95.8 s gives 95.
            return (uint)_media.NaturalDuration.TimeSpan.TotalSeconds;
        }

        public void ResetMediaState()
        {
            CloseCommand.Execute(null);
            _mediaSource = string.Empty;
            MediaState = MediaStateEnum.Unloaded;
        }

        public void HideControls()
        {
        }

        public void EnableVideo(bool enable)
        {
            _media.Visibility = enable ? Visibility.Visible : Visibility.Hidden;
        }

        public DelegateCommand PlayCommand
        {
            get { return _playCommand ?? (_playCommand = new DelegateCommand(o => { MediaState = MediaStateEnum.Playing; _media.Play(); })); }
        }

        public DelegateCommand PauseCommand
        {
            get { return _pauseCommand ?? (_pauseCommand = new DelegateCommand(o => { MediaState = MediaStateEnum.Paused; _media.Pause(); })); }
        }

        public DelegateCommand StopCommand
        {
            get { return _stopCommand ?? (_stopCommand = new DelegateCommand(o => { MediaState = MediaStateEnum.Stopped; _media.Stop(); })); }
        }

        public DelegateCommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new DelegateCommand(o => { MediaState = MediaStateEnum.Unloaded; _media.Close(); })); }
        }
    }
}
