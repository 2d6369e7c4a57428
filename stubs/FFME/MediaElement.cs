// A stand-in for Unosquare.FFME.MediaElement (FFmpeg media player, not served), not the real thing:
// it plays through WPF's own MediaElement and reports the state members that WelneVex reads.
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using Unosquare.FFME.Common;

namespace Unosquare.FFME
{
    public class MediaElement : UserControl, INotifyPropertyChanged
    {
        private readonly System.Windows.Controls.MediaElement _player = new System.Windows.Controls.MediaElement
        {
            LoadedBehavior = System.Windows.Controls.MediaState.Manual,
            UnloadedBehavior = System.Windows.Controls.MediaState.Manual
        };
        private readonly DispatcherTimer _positionTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(250) };
        private Uri _source;

        /// <summary>The folder of the FFmpeg libraries; kept only, WPF's player needs none.</summary>
        public static string FFmpegDirectory { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;
        public event RoutedEventHandler MediaOpened;
        public event RoutedEventHandler MediaEnded;
        public event EventHandler<MediaOpeningEventArgs> MediaOpening;

        public MediaElement()
        {
            Content = _player;
            _player.MediaOpened += (s, e) =>
            {
                IsOpening = false;
                IsOpen = true;
                Notify(nameof(NaturalDuration));
                MediaOpened?.Invoke(this, e);
            };
            _player.MediaEnded += (s, e) =>
            {
                HasMediaEnded = true;
                SetState(System.Windows.Controls.MediaState.Stop);
                MediaEnded?.Invoke(this, e);
            };
            _player.MediaFailed += (s, e) =>
            {
                IsOpening = false;
                IsOpen = false;
            };
            _positionTimer.Tick += (s, e) => Notify(nameof(Position));
        }

        public bool ScrubbingEnabled { get { return _player.ScrubbingEnabled; } set { _player.ScrubbingEnabled = value; } }
        /// <summary>
        /// LoadedBehavior and UnloadedBehavior are only stored in this stub, and the inner player
        /// always stays on Manual, whereas FFME acts on them and starts or stops the media by
        /// itself when it opens or the control unloads.
        /// </summary>
        public System.Windows.Controls.MediaState LoadedBehavior { get; set; }
        public System.Windows.Controls.MediaState UnloadedBehavior { get; set; }

        public Uri Source
        {
            get { return _source; }
            set
            {
                _source = value;
                var args = new MediaOpeningEventArgs();
                MediaOpening?.Invoke(this, args);
                // Disabling audio in the opening options only mutes WPF's player here, so HasAudio
                // can still report true, whereas FFME leaves the audio stream out altogether.
                _player.IsMuted = args.Options.IsAudioDisabled;
                IsOpen = false;
                HasMediaEnded = false;
                IsOpening = value != null;
                _player.Source = value;
                // WPF's player opens a file only once it is asked to do something with it.
                if (value != null) { _player.Pause(); }
            }
        }

        private bool _isOpen, _isOpening, _hasMediaEnded;
        private System.Windows.Controls.MediaState _mediaState = System.Windows.Controls.MediaState.Close;

        public bool IsOpen { get { return _isOpen; } private set { _isOpen = value; Notify(nameof(IsOpen)); } }
        public bool IsOpening { get { return _isOpening; } private set { _isOpening = value; Notify(nameof(IsOpening)); } }
        public bool HasMediaEnded { get { return _hasMediaEnded; } private set { _hasMediaEnded = value; Notify(nameof(HasMediaEnded)); } }
        public System.Windows.Controls.MediaState MediaState { get { return _mediaState; } }
        public bool IsPlaying { get { return _mediaState == System.Windows.Controls.MediaState.Play; } }
        public bool IsSeekable { get { return IsOpen && _player.NaturalDuration.HasTimeSpan; } }
        public bool CanPause { get { return IsOpen; } }
        public bool HasAudio { get { return IsOpen && _player.HasAudio; } }
        public Duration NaturalDuration { get { return _player.NaturalDuration; } }
        public TimeSpan Position { get { return _player.Position; } set { _player.Position = value; Notify(nameof(Position)); } }
        public bool IsMuted { get { return _player.IsMuted; } set { _player.IsMuted = value; Notify(nameof(IsMuted)); } }
        public double SpeedRatio { get { return _player.SpeedRatio; } set { _player.SpeedRatio = value; Notify(nameof(SpeedRatio)); } }

        public void Play()
        {
            HasMediaEnded = false;
            _player.Play();
            SetState(System.Windows.Controls.MediaState.Play);
        }

        public void Pause()
        {
            _player.Pause();
            SetState(System.Windows.Controls.MediaState.Pause);
        }

        public void Stop()
        {
            _player.Stop();
            SetState(System.Windows.Controls.MediaState.Stop);
        }

        public void Close()
        {
            _player.Close();
            _source = null;
            IsOpen = false;
            IsOpening = false;
            SetState(System.Windows.Controls.MediaState.Close);
        }

        private void SetState(System.Windows.Controls.MediaState state)
        {
            _mediaState = state;
            if (state == System.Windows.Controls.MediaState.Play) _positionTimer.Start(); else _positionTimer.Stop();
            Notify(nameof(MediaState));
            Notify(nameof(IsPlaying));
            Notify(nameof(Position));
        }

        private void Notify(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}

namespace Unosquare.FFME.Common
{
    public class MediaOptions
    {
        public bool IsAudioDisabled { get; set; }
    }

    public class MediaOpeningEventArgs : EventArgs
    {
        public MediaOptions Options { get; } = new MediaOptions();
    }
}
