/*
 * Hosts an FFME media element in a WPF user control and exposes it through play, pause, stop and
 * close commands and a set of view-bound visibility and enablement properties. The constructor
 * sets the architecture-specific FFmpeg folder, builds a table of updater lambdas and a table of
 * media property names that trigger them, and then wires events once the XAML elements exist. A
 * change to IsOpen, IsOpening, MediaState or HasMediaEnded reruns every updater and raises
 * PropertyChanged for each view property. A separate MediaStateEnum field records the last
 * requested state, and a play request made while the source is still opening waits for
 * MediaOpened. A background timer fades the controls and hides the cursor after three seconds
 * without mouse movement.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Threading;
using Unosquare.FFME;
using Unosquare.FFME.Common;
using CloudVotePathsLocator;
using static CloudVotePathsLocator.PathsLocator;

namespace WelneVex
{
    public partial class FFmpegMediaControl : UserControl, INotifyPropertyChanged, IMediaPlayer
    {
        /// <summary>
        /// Maps each view-bound property name to a lambda that recomputes it from the media
        /// element; the same keys are the names raised in PropertyChanged.
        /// </summary>
        private readonly Dictionary<string, Action> PropertyUpdaters;
        /// <summary>
        /// Maps a media element property name to the updater keys it should rerun.
        /// </summary>
        private readonly Dictionary<string, string[]> PropertyTriggers;

        private LoggingLibrary.Logging loger = new LoggingLibrary.Logging("WelneVex");


        #region Methods

        public FFmpegMediaControl()
        {
            // Runs before InitializeComponent, so the static FFmpeg directory is assigned before
            // the XAML creates the media element.
            SetupFFmpegDirectory();

            #region Setup Bindings

            PropertyUpdaters = new Dictionary<string, Action>
            {
                { nameof(SeekBarVisibility), () =>
                {
                    SeekBarVisibility = Media.IsSeekable ? Visibility.Visible : Visibility.Hidden;
                } },

                { nameof(IsMediaOpenVisibility), () =>
                {
                  IsMediaOpenVisibility = Media.IsOpen ? Visibility.Visible : Visibility.Hidden;
                } },
                { nameof(IsAudioControlEnabled), () =>
                {
                    IsAudioControlEnabled = Media.HasAudio;
                } },
                { nameof(IsSpeedRatioEnabled), () =>
                {
                    IsSpeedRatioEnabled = Media.IsOpen && Media.IsSeekable;
                } },
                { nameof(AudioControlVisibility), () =>
                {
                    AudioControlVisibility = Media.HasAudio ? Visibility.Visible : Visibility.Hidden;
                } },
                { nameof(PauseButtonVisibility), () =>
                {
                    // Collapsed removes the button from layout, whereas Hidden, used by the seek
                    // and stop properties, keeps its space.
                    PauseButtonVisibility = Media.CanPause && Media.IsPlaying ? Visibility.Visible : Visibility.Collapsed;
                } },
                { nameof(PlayButtonVisibility), () =>
                {
                    // After the media ends this is collapsed even though it is not playing, which
                    // leaves Stop as the visible action.
                    PlayButtonVisibility = Media.IsOpen && !Media.IsPlaying && !Media.HasMediaEnded ? Visibility.Visible : Visibility.Collapsed;
                } },
                { nameof(StopButtonVisibility), () =>
                {
                    // A non-seekable stream shows Stop only once it has ended; a seekable one
                    // shows it in any state other than Stop.
                    StopButtonVisibility = Media.IsOpen && (Media.HasMediaEnded || (Media.IsSeekable && Media.MediaState != System.Windows.Controls.MediaState.Stop)) ? Visibility.Visible : Visibility.Hidden;
                } }
            };

            // Each of the four triggers lists every updater, so any one of these changes
            // recomputes all eight view properties.
            PropertyTriggers = new Dictionary<string, string[]>
            {
                { nameof(Media.IsOpen), PropertyUpdaters.Keys.ToArray() },
                { nameof(Media.IsOpening), PropertyUpdaters.Keys.ToArray() },
                { nameof(Media.MediaState), PropertyUpdaters.Keys.ToArray() },
                { nameof(Media.HasMediaEnded), PropertyUpdaters.Keys.ToArray() }
            };

            #endregion
            // The event setup below uses named XAML elements (Media, Controls), so it must follow
            // InitializeComponent.
            InitializeComponent();
            InitializeMediaEvents();
            InitializeInputEvents();

            Media.MediaEnded += OnMediaEnded;
            Media.MediaOpened += OnMediaOpened;
        }

        private void SetupFFmpegDirectory()
        {
            try
            {
                var ffmpegFolder = PathsLocator.GetFolderPath(LocationNames.FFmpeg);
                if (System.IO.Directory.Exists(ffmpegFolder))
                {
                    var is64bit = Environment.Is64BitProcess;
                    if (is64bit)
                    {
                        // The subfolder is appended by plain concatenation, so the located folder
                        // must end with a separator; for example "D:\ff\" becomes "D:\ff\x64\".
                        Unosquare.FFME.MediaElement.FFmpegDirectory = ffmpegFolder + @"x64\";
                    }
                    else
                    {
                        Unosquare.FFME.MediaElement.FFmpegDirectory = ffmpegFolder + @"x86\";
                    }
                }
                else
                {
                    // This is caught by the catch below. A missing folder is only logged,
                    // FFmpegDirectory is left as it was, and construction continues.
                    throw new Exception("FFmpeg is not installed");
                }
            }
            catch (Exception ex)
            {
                loger.LogException("FFmpeg-SetupFFmpegDirectory", ex);
            }
        }

        
        private void OnMediaOpened(object sender, RoutedEventArgs e)
        {
            try
            {
                MediaOpened?.Invoke();
                // Completes a play request that PlayCommand deferred because the source was still
                // opening.
                if (IsWaitingToPlay)
                {
                    IsWaitingToPlay = false;
                    PlayCommand.Execute(null);
                }

            }
            catch (Exception ex)
            {
                loger.LogException("FFmpeg-OnMediaOpened", ex);
            }
        }

        private void OnMediaEnded(object sender, RoutedEventArgs e) 
        {
            try
            {
                // The media element's own state is not changed here; only the tracked state moves
                // to Stopped before listeners hear of the end.
                _MediaState = MediaStateEnum.Stopped;
                MediaEnded?.Invoke();
            }
            catch (Exception ex)
            {
                loger.LogException("FFmpeg-OnMediaEnded", ex);
            }
        }
        /// <summary>
        /// Closes the media and then clears the backing field directly, so the MediaSource setter,
        /// which builds a Uri, is not run with an empty string.
        /// </summary>
        public void ResetMediaState() { 
            CloseCommand.Execute(null);
            this._MediaSource = string.Empty;
            MediaState = MediaStateEnum.Unloaded;
        }
        /// <summary>
        /// Stays true until CheckForAudioDevice runs; the MediaOpening handler reads it to decide
        /// whether audio is disabled.
        /// </summary>
        private bool IsAudioDeviceAvailable = true;
        [DllImport("winmm.dll", SetLastError = true, ExactSpelling = true)]
        static extern uint waveOutGetNumDevs();
        private void CheckForAudioDevice()
        {
            try
            {
                var val = waveOutGetNumDevs();    // Возвращает количество доступных аудиоустройств
                // Zero wave-out devices means the next opened media is decoded without audio.
                IsAudioDeviceAvailable = val > 0;

            }
            catch (Exception ex)
            {
                IsAudioDeviceAvailable = false;
                loger.LogException("FFmpeg-OnMediaEnded", ex);
            }
        }

        #endregion

        #region IPlayer Members

        /// <summary>
        /// Set only by the commands, the media-ended handler and ResetMediaState, never read back
        /// from the media element, so it can differ from the element's real state.
        /// </summary>
        private MediaStateEnum _MediaState;
        public MediaStateEnum MediaState
        {
            get { return _MediaState; }
            set { _MediaState = value; }
        }

        private string _MediaSource;
        public string MediaSource
        {
            get { return _MediaSource; }
            set
            {
                _MediaSource = value;
                // The device check runs before Source is assigned, so the MediaOpening handler
                // sees an up-to-date flag; new Uri throws on null or relative strings.
                CheckForAudioDevice();
                Media.Source = new Uri(value);
            }
        }

        public double GetCurrentTime()
        {
            try
            {
                // Any failure reading the position is reported as 0 seconds.
                return Media.Position.TotalSeconds;
            }
            catch (Exception)
            {
                return 0;
            }

        }

        public uint GetDurationInSeconds()
        {
            // The cast truncates toward zero, so 125.9 seconds is reported as 125.
            return (uint)Media.NaturalDuration.TimeSpan.TotalSeconds;
        }
        public event PropertyChangedEventHandler PropertyChanged;
        public event Action MediaEnded;
        public event Action MediaOpened;


        /// <summary>
        /// These auto-properties raise no notification themselves; the view hears of changes only
        /// through Media_PropertyChanged.
        /// </summary>
        public bool IsAudioControlEnabled { get; set; } = true;

        public bool IsSpeedRatioEnabled { get; set; } = true;

        /// <summary>
        /// For example, a MediaState change looks up its trigger list, runs all eight updaters and
        /// raises eight PropertyChanged events, one per view property; names without a trigger
        /// entry are ignored.
        /// </summary>
        private void Media_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (PropertyTriggers.ContainsKey(e.PropertyName) == false)
                return;

            foreach (var triggerName in PropertyTriggers[e.PropertyName])
            {
                if (PropertyUpdaters.ContainsKey(triggerName) == false)
                    continue;

                // The updater must run before the notification, so a binding that reads the
                // property gets the new value.
                PropertyUpdaters[triggerName]?.Invoke();
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(triggerName));
            }
        }
        private void InitializeMediaEvents()
        {
            Media.PropertyChanged += Media_PropertyChanged;
            Media.MediaOpening += (s, e) =>
            {
                // When no audio device was found, audio decoding is turned off for this open so
                // playback does not depend on sound hardware.
                e.Options.IsAudioDisabled = !IsAudioDeviceAvailable; // Отключение аудио по причине отсутствия звукового оборудования
            };

        }

        /// <summary>
        /// The time of the last real mouse movement, compared by the hide timer against a
        /// three-second threshold.
        /// </summary>
        DateTime LastMouseMoveTime;
        Point LastMousePosition;
        private void InitializeInputEvents()
        {
            LastMouseMoveTime = DateTime.UtcNow;
            this.MouseMove += (s, e) =>
            {
                var mousePosition = e.GetPosition(mediaControl);
                // MouseMove can fire without a change in coordinates; only an actual change resets
                // the idle clock.
                var hasMoved = mousePosition.X != LastMousePosition.X || mousePosition.Y != LastMousePosition.Y;

                if (hasMoved)
                    LastMouseMoveTime = DateTime.UtcNow;

                LastMousePosition = mousePosition;
            };

            this.MouseLeave += (s, e) =>
            {
                // Backdating by ten seconds exceeds the three-second threshold, so the next tick
                // hides the controls if the other conditions hold.
                LastMouseMoveTime = DateTime.UtcNow.Subtract(TimeSpan.FromSeconds(10));
            };
            // Ticks every 150 ms at background priority, so the hide or show reacts within about
            // that interval.
            var mouseHideTimer = new DispatcherTimer(DispatcherPriority.Background)
            {
                Interval = TimeSpan.FromMilliseconds(150),
                IsEnabled = true
            };

            mouseHideTimer.Tick += (s, e) =>
            {
                var timeSpan = DateTime.UtcNow.Subtract(LastMouseMoveTime);
                // Hides only when the mouse has been idle for at least 3000 ms, media is open, the
                // pointer is not over the controls and the sound menu is closed; otherwise it
                // shows them.
                if (timeSpan.TotalMilliseconds >= (3 * 1000) && Media.IsOpen && Controls.IsMouseOver == false && SoundMenuPopup.IsOpen == false)
                {
                    // The opacity checks keep the storyboard from restarting on every tick once
                    // the fade has reached its end value.
                    if (Controls.Opacity != 0)
                    {
                        Cursor = Cursors.None;
                        var resource = Player.FindResource("HideControlOpacity") as Storyboard;
                        Storyboard.SetTarget(resource, Controls);
                        resource.Begin();
                    }
                }
                else
                {
                    if (Controls.Opacity != 1)
                    {
                        Cursor = Cursors.Arrow;
                        var resource = Player.FindResource("ShowControlOpacity") as Storyboard;
                        Storyboard.SetTarget(resource, Controls);
                        resource.Begin();
                    }
                }
            };

            mouseHideTimer.Start();
        }
        public void HideControls()
        {
            // PlayCommand sets the controls back to Visible, so this lasts only until the next
            // play request.
            Controls.Visibility = Visibility.Collapsed;
        }
        public void EnableVideo(bool enable)
        {
            Media.Visibility = enable ? Visibility.Visible : Visibility.Hidden;
        }

        #endregion

        #region View-Bound Properties

        public Visibility SeekBarVisibility { get; set; }
        public Visibility IsMediaOpenVisibility { get; set; }
        public Visibility AudioControlVisibility { get; set; }
        public Visibility PauseButtonVisibility { get; set; } = Visibility.Collapsed;
        public Visibility PlayButtonVisibility { get; set; }
        public Visibility StopButtonVisibility { get; set; }

        #endregion

        #region View Commands

        /// <summary>
        /// Each command is created on first access and reused afterwards.
        /// </summary>
        private DelegateCommand m_PlayCommand, m_PauseCommand, m_StopCommand, m_CloseCommand;

        public DelegateCommand PauseCommand
        {
            get
            {
                if (m_PauseCommand == null)
                {
                    m_PauseCommand = new DelegateCommand((o) =>
                    {
                        _MediaState = MediaStateEnum.Paused;
                        Media.Pause();
                    });
                }
                return m_PauseCommand;
            }
        }

        /// <summary>
        /// Set when a play request arrives before the media is open; OnMediaOpened clears it and
        /// replays the command.
        /// </summary>
        private bool IsWaitingToPlay = false;
        public DelegateCommand PlayCommand
        {
            get
            {
                if (m_PlayCommand == null)
                {
                    m_PlayCommand = new DelegateCommand((o) =>
                    {
                        try
                        {
                            Controls.Visibility = Visibility.Visible;
                            // Defers when the element is opening, or when a source is set but not
                            // open yet; otherwise it plays at once.
                            if (Media.IsOpening || (string.IsNullOrEmpty(MediaSource) == false && Media.IsOpen == false))
                            {
                                IsWaitingToPlay = true;
                            }
                            else
                            {
                                _MediaState = MediaStateEnum.Playing;
                                Media.Play();
                            }
                            // Logged on both paths, including a deferred request that has not
                            // started playing yet.
                            loger.LogInformation("FFmpeg.PlayCommand", "Playing media using FFmpeg Media Player");
                        }
                        catch (Exception ex)
                        {
                            loger.LogException("FFmpeg-PlayCommand", ex);
                        }

                    });
                }
                return m_PlayCommand;
            }
        }

        public DelegateCommand StopCommand
        {
            get
            {
                if (m_StopCommand == null)
                {
                    m_StopCommand = new DelegateCommand((o) =>
                    {
                        try
                        {
                            _MediaState = MediaStateEnum.Stopped;
                            Media.Stop();
                        }
                        catch (Exception ex)
                        {
                            loger.LogException("FFmpeg-StopCommand", ex);
                        }
                    });
                }
                return m_StopCommand;
            }
        }

        public DelegateCommand CloseCommand
        {
            get
            {
                if (m_CloseCommand == null)
                {
                    m_CloseCommand = new DelegateCommand((o) =>
                    {
                        try
                        {
                            // Unloaded marks that no source is open; ResetMediaState also relies
                            // on this command to close the element.
                            _MediaState = MediaStateEnum.Unloaded;

                            Media.Close();
                        }
                        catch (Exception ex)
                        {
                            loger.LogException("FFmpeg-CloseCommand", ex);
                        }
                    });
                }
                return m_CloseCommand;
            }
        }

        #endregion
    }
}
