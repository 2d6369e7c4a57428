' Describes a visual and sound theme as a set of file paths for data binding. Each asset has a
' file-name property with a default and a Source property that joins ThemeFolderPath with that
' name. Most Source getters rebuild their value on every read, so what a Source setter stores
' lasts only until the next read, and the setter's real effect is its PropertyChanged. Setting
' ThemeFolderPath is the central step because it announces every derived path. SoundsEnabled
' re-announces the sound paths, most of which read as an empty string while sounds are off.
Imports System.ComponentModel

Public Class Theme
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public, so the ThemeFolderPath and SoundsEnabled setters, and outside code, can announce
    ''' derived paths that have no assignment of their own. The name passed must match a property
    ''' exactly for bindings to react.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub


    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property
    ''' <summary>
    ''' A plain label defaulting to "Standard"; nothing here ties it to ThemeFolderPath.
    ''' </summary>
    Private _Name As String = "Standard"


    ''' <summary>
    ''' Setting this makes every path below point at a theme folder. The value is used as a prefix
    ''' with no separator added.
    ''' </summary>
    Public Property ThemeFolderPath() As String
        Get
            Return _ThemeFolderPath
        End Get
        Set(ByVal value As String)
            _ThemeFolderPath = value
            OnPropertyChanged("ThemeFolderPath")
            ' Paths are joined by plain concatenation, so the folder must end in a directory
            ' separator. For example, "Dark\" gives "Dark\GameBackground.jpg", while "Dark" gives
            ' "DarkGameBackground.jpg".
            GameBackgroundImageSource = ThemeFolderPath & "GameBackground.jpg"
            ' Assigning through the Source setters raises their PropertyChanged. The hard-coded
            ' names written here are discarded on the next read, when each getter joins the folder
            ' with its current file-name property.
            GameBackgroundVideoSource = ThemeFolderPath & "GameBackground.wmv"
            WinnersBackgroundVideoSource = ThemeFolderPath & "WinnersBackground.wmv"
            SlideScoresRevealingSoundSource = ThemeFolderPath & SlideScoresRevealingSoundFileName
            SlideScoresRevealedSoundSource = ThemeFolderPath & SlideScoresRevealedSoundFileName
            ' The remaining derived paths get no assignment, only a notification, so bindings
            ' re-read them through their getters with the new folder.
            OnPropertyChanged("MousePointerCursor")
            OnPropertyChanged("LeaderboardRevealingSoundSource")
            OnPropertyChanged("LeaderboardRevealedSoundSource")
            OnPropertyChanged("Winners1SoundSource")
            OnPropertyChanged("Winners2SoundSource")
            OnPropertyChanged("SlideRevealingSoundSource")
            OnPropertyChanged("CountdownSoundSource")
            OnPropertyChanged("ResultsRevealingSoundSource")
        End Set
    End Property
    ''' <summary>
    ''' Empty by default, so before a folder is set each Source is just the bare file name, such as
    ''' "Countdown.wav".
    ''' </summary>
    Private _ThemeFolderPath As String = String.Empty


    Public Property MousePointerFileName() As String
        Get
            Return _MousePointerFileName
        End Get
        Set(ByVal value As String)
            ' A change here announces only MousePointerFileName. Bindings on MousePointerCursor
            ' pick up the new name when ThemeFolderPath is set again, because that setter
            ' announces the cursor path.
            _MousePointerFileName = value
            OnPropertyChanged("MousePointerFileName")
        End Set
    End Property
    Private _MousePointerFileName As String = "MousePointer.cur"


    Public Property MousePointerCursor() As String
        Get
            ' The getter overwrites the backing field on every read, so a value given to the
            ' setter is seen only through the PropertyChanged it raises.
            _MousePointerCursor = ThemeFolderPath & MousePointerFileName
            Return _MousePointerCursor
        End Get
        Set(ByVal value As String)
            _MousePointerCursor = value
            OnPropertyChanged("MousePointerCursor")
        End Set
    End Property
    Private _MousePointerCursor As String

    Public Property GameBackgroundImageFileName() As String
        Get
            Return _GameBackgroundImageFileName
        End Get
        Set(ByVal value As String)
            ' A new image name reaches GameBackgroundImageSource only on its next read; this
            ' setter raises no notice for that Source.
            _GameBackgroundImageFileName = value
            OnPropertyChanged("GameBackgroundImageFileName")
        End Set
    End Property
    Private _GameBackgroundImageFileName As String = "GameBackground.jpg"


    Public Property GameBackgroundImageSource() As String
        Get
            ' Built from GameBackgroundImageFileName, whose default matches the name
            ' ThemeFolderPath writes, so both give the same path until the file name is changed.
            _GameBackgroundImageSource = ThemeFolderPath & GameBackgroundImageFileName
            Return _GameBackgroundImageSource
        End Get
        Set(ByVal value As String)
            _GameBackgroundImageSource = value
            OnPropertyChanged("GameBackgroundImageSource")
        End Set
    End Property
    Private _GameBackgroundImageSource As String


    Public Property GameBackgroundVideoFileName() As String
        Get
            Return _GameBackgroundVideoFileName
        End Get
        Set(ByVal value As String)
            _GameBackgroundVideoFileName = value
            OnPropertyChanged("GameBackgroundVideoFileName")
        End Set
    End Property
    Private _GameBackgroundVideoFileName As String = "GameBackground.wmv"


    Public Property GameBackgroundVideoSource() As String
        Get
            ' Rebuilt from the folder and GameBackgroundVideoFileName on each read. With the
            ' folder "Dark\" this is "Dark\GameBackground.wmv".
            _GameBackgroundVideoSource = ThemeFolderPath & GameBackgroundVideoFileName
            Return _GameBackgroundVideoSource
        End Get
        Set(ByVal value As String)
            _GameBackgroundVideoSource = value
            OnPropertyChanged("GameBackgroundVideoSource")
        End Set
    End Property
    Private _GameBackgroundVideoSource As String


    Public Property WinnersBackgroundVideoFileName() As String
        Get
            Return _WinnersBackgroundVideoFileName
        End Get
        Set(ByVal value As String)
            _WinnersBackgroundVideoFileName = value
            OnPropertyChanged("WinnersBackgroundVideoFileName")
        End Set
    End Property
    Private _WinnersBackgroundVideoFileName As String = "WinnersBackground.wmv"


    Public Property WinnersBackgroundVideoSource() As String
        Get
            ' Same scheme for the winners video; a value set directly does not survive the next
            ' read.
            _WinnersBackgroundVideoSource = ThemeFolderPath & WinnersBackgroundVideoFileName
            Return _WinnersBackgroundVideoSource
        End Get
        Set(ByVal value As String)
            _WinnersBackgroundVideoSource = value
            OnPropertyChanged("WinnersBackgroundVideoSource")
        End Set
    End Property
    Private _WinnersBackgroundVideoSource As String


    Public Property SoundsEnabled As Boolean
        Get
            Return _SoundsEnabled
        End Get
        Set(value As Boolean)
            ' Re-announces the seven sound paths that depend on this flag, so bound players switch
            ' between the file path and an empty string. SlideRevealingSoundSource and
            ' ResultsRevealingSoundSource ignore the flag and are not announced here.
            _SoundsEnabled = value
            OnPropertyChanged("SoundsEnabled")
            OnPropertyChanged("SlideScoresRevealingSoundSource")
            OnPropertyChanged("SlideScoresRevealedSoundSource")
            OnPropertyChanged("LeaderboardRevealingSoundSource")
            OnPropertyChanged("LeaderboardRevealedSoundSource")
            OnPropertyChanged("Winners1SoundSource")
            OnPropertyChanged("Winners2SoundSource")
            OnPropertyChanged("CountdownSoundSource")
        End Set
    End Property
    ''' <summary>
    ''' On by default, so the gated sound paths resolve to files until this is cleared.
    ''' </summary>
    Private _SoundsEnabled As Boolean = True


    Public Property SlideScoresRevealingSoundFileName() As String
        Get
            Return _SlideScoresRevealingSoundFileName
        End Get
        Set(ByVal value As String)
            ' Announces only the name. Bindings on SlideScoresRevealingSoundSource are refreshed
            ' by the ThemeFolderPath and SoundsEnabled setters.
            _SlideScoresRevealingSoundFileName = value
            OnPropertyChanged("SlideScoresRevealingSoundFileName")
        End Set
    End Property
    Private _SlideScoresRevealingSoundFileName As String = "ScoresRevealing.wav"


    Public Property SlideScoresRevealingSoundSource() As String
        Get
            ' With sounds off this returns an empty string whatever the folder. With sounds on and
            ' the folder "Dark\" it returns "Dark\ScoresRevealing.wav".
            If SoundsEnabled Then
                _SlideScoresRevealingSoundSource = ThemeFolderPath & SlideScoresRevealingSoundFileName
            Else
                _SlideScoresRevealingSoundSource = ""
            End If
            Return _SlideScoresRevealingSoundSource
        End Get
        Set(ByVal value As String)
            ' Whatever is stored here is replaced on the getter's next read, which also follows
            ' when ThemeFolderPath assigns this property.
            _SlideScoresRevealingSoundSource = value
            OnPropertyChanged("SlideScoresRevealingSoundSource")
        End Set
    End Property
    Private _SlideScoresRevealingSoundSource As String


    Public Property SlideScoresRevealedSoundFileName() As String
        Get
            Return _SlideScoresRevealedSoundFileName
        End Get
        Set(ByVal value As String)
            _SlideScoresRevealedSoundFileName = value
            OnPropertyChanged("SlideScoresRevealedSoundFileName")
        End Set
    End Property
    Private _SlideScoresRevealedSoundFileName As String = "ScoresRevealed.wav"


    Public Property SlideScoresRevealedSoundSource() As String
        Get
            ' Gated like the revealing sound: an empty string when SoundsEnabled is False,
            ' otherwise the folder plus ScoresRevealed.wav by default.
            If SoundsEnabled Then
                _SlideScoresRevealedSoundSource = ThemeFolderPath & SlideScoresRevealedSoundFileName
            Else
                _SlideScoresRevealedSoundSource = ""
            End If
            Return _SlideScoresRevealedSoundSource
        End Get
        Set(ByVal value As String)
            _SlideScoresRevealedSoundSource = value
            OnPropertyChanged("SlideScoresRevealedSoundSource")
        End Set
    End Property
    Private _SlideScoresRevealedSoundSource As String


    Public Property LeaderboardRevealingSoundFileName() As String
        Get
            Return _LeaderboardRevealingSoundFileName
        End Get
        Set(ByVal value As String)
            ' As with the other sound names, changing this raises no notice for
            ' LeaderboardRevealingSoundSource; the ThemeFolderPath and SoundsEnabled setters do.
            _LeaderboardRevealingSoundFileName = value
            OnPropertyChanged("LeaderboardRevealingSoundFileName")
        End Set
    End Property
    Private _LeaderboardRevealingSoundFileName As String = "LeaderboardRevealing.wav"


    Public Property LeaderboardRevealingSoundSource() As String
        Get
            ' Same gate as the slide-score sounds. The result is recomputed on each read rather
            ' than cached.
            If SoundsEnabled Then
                _LeaderboardRevealingSoundSource = ThemeFolderPath & LeaderboardRevealingSoundFileName
            Else
                _LeaderboardRevealingSoundSource = ""
            End If
            Return _LeaderboardRevealingSoundSource
        End Get
        Set(ByVal value As String)
            _LeaderboardRevealingSoundSource = value
            OnPropertyChanged("LeaderboardRevealingSoundSource")
        End Set
    End Property
    Private _LeaderboardRevealingSoundSource As String


    Public Property LeaderboardRevealedSoundFileName() As String
        Get
            Return _LeaderboardRevealedSoundFileName
        End Get
        Set(ByVal value As String)
            _LeaderboardRevealedSoundFileName = value
            OnPropertyChanged("LeaderboardRevealedSoundFileName")
        End Set
    End Property
    Private _LeaderboardRevealedSoundFileName As String = "LeaderboardRevealed.wav"


    Public Property LeaderboardRevealedSoundSource() As String
        Get
            ' Empty while sounds are off. With the folder "Dark\" and the default name it gives
            ' "Dark\LeaderboardRevealed.wav".
            If SoundsEnabled Then
                _LeaderboardRevealedSoundSource = ThemeFolderPath & LeaderboardRevealedSoundFileName
            Else
                _LeaderboardRevealedSoundSource = ""
            End If
            Return _LeaderboardRevealedSoundSource
        End Get
        Set(ByVal value As String)
            _LeaderboardRevealedSoundSource = value
            OnPropertyChanged("LeaderboardRevealedSoundSource")
        End Set
    End Property
    Private _LeaderboardRevealedSoundSource As String


    Public Property Winners1SoundFileName() As String
        Get
            Return _Winners1SoundFileName
        End Get
        Set(ByVal value As String)
            _Winners1SoundFileName = value
            OnPropertyChanged("Winners1SoundFileName")
        End Set
    End Property
    Private _Winners1SoundFileName As String = "Winners1.wav"


    Public Property Winners1SoundSource() As String
        Get
            ' Winners1 and Winners2 use the same gate, so both go silent together when
            ' SoundsEnabled is cleared.
            If SoundsEnabled Then
                _Winners1SoundSource = ThemeFolderPath & Winners1SoundFileName
            Else
                _Winners1SoundSource = ""
            End If
            Return _Winners1SoundSource
        End Get
        Set(ByVal value As String)
            _Winners1SoundSource = value
            OnPropertyChanged("Winners1SoundSource")
        End Set
    End Property
    Private _Winners1SoundSource As String


    Public Property Winners2SoundFileName() As String
        Get
            Return _Winners2SoundFileName
        End Get
        Set(ByVal value As String)
            _Winners2SoundFileName = value
            OnPropertyChanged("Winners2SoundFileName")
        End Set
    End Property
    Private _Winners2SoundFileName As String = "Winners2.wav"


    Public Property Winners2SoundSource() As String
        Get
            If SoundsEnabled Then
                ' With the default name Winners2.wav, the folder "Dark\" gives "Dark\Winners2.wav"
                ' while sounds are on.
                _Winners2SoundSource = ThemeFolderPath & Winners2SoundFileName
            Else
                _Winners2SoundSource = ""
            End If
            Return _Winners2SoundSource
        End Get
        Set(ByVal value As String)
            _Winners2SoundSource = value
            OnPropertyChanged("Winners2SoundSource")
        End Set
    End Property
    Private _Winners2SoundSource As String


    Public Property SlideRevealingSoundFile() As String
        Get
            Return _SlideRevealingSoundFile
        End Get
        Set(ByVal value As String)
            _SlideRevealingSoundFile = value
            OnPropertyChanged("SlideRevealingSoundFile")
        End Set
    End Property
    Private _SlideRevealingSoundFile As String = "SlideRevealing.wav"


    Public Property SlideRevealingSoundSource() As String
        Get
            ' Not gated by SoundsEnabled: this returns the folder plus the file name even while
            ' sounds are off, and the SoundsEnabled setter does not announce it.
            _SlideRevealingSoundSource = ThemeFolderPath & SlideRevealingSoundFile
            Return _SlideRevealingSoundSource
        End Get
        Set(ByVal value As String)
            ' A value set here is announced, then replaced on the next read by the folder plus
            ' SlideRevealingSoundFile.
            _SlideRevealingSoundSource = value
            OnPropertyChanged("SlideRevealingSoundSource")
        End Set
    End Property
    Private _SlideRevealingSoundSource As String


    Public Property CountdownSoundFile() As String
        Get
            Return _CountdownSoundFile
        End Get
        Set(ByVal value As String)
            _CountdownSoundFile = value
            OnPropertyChanged("CountdownSoundFile")
        End Set
    End Property
    Private _CountdownSoundFile As String = "Countdown.wav"


    Public Property CountdownSoundSource() As String
        Get
            If SoundsEnabled Then
                ' Gated: with sounds off, a bound player receives an empty string instead of the
                ' path to Countdown.wav in the folder.
                _CountdownSoundSource = ThemeFolderPath & CountdownSoundFile
            Else
                _CountdownSoundSource = ""
            End If
            Return _CountdownSoundSource
        End Get
        Set(ByVal value As String)
            _CountdownSoundSource = value
            OnPropertyChanged("CountdownSoundSource")
        End Set
    End Property
    Private _CountdownSoundSource As String


    Public Property ResultsRevealingSoundFile() As String
        Get
            Return _ResultsRevealingSoundFile
        End Get
        Set(ByVal value As String)
            _ResultsRevealingSoundFile = value
            OnPropertyChanged("ResultsRevealingSoundFile")
        End Set
    End Property
    Private _ResultsRevealingSoundFile As String = "ResultsRevealing.wav"


    Public Property ResultsRevealingSoundSource() As String
        Get
            ' Like SlideRevealingSoundSource, this ignores SoundsEnabled and is announced only by
            ' the ThemeFolderPath setter.
            _ResultsRevealingSoundSource = ThemeFolderPath & ResultsRevealingSoundFile
            Return _ResultsRevealingSoundSource
        End Get
        Set(ByVal value As String)
            _ResultsRevealingSoundSource = value
            OnPropertyChanged("ResultsRevealingSoundSource")
        End Set
    End Property
    Private _ResultsRevealingSoundSource As String

    ''' <summary>
    ''' Unlike the Source properties above, the two Active values are plain storage. They are not
    ''' built from ThemeFolderPath, not emptied by SoundsEnabled, and are Nothing until a caller
    ''' assigns them.
    ''' </summary>
    Public Property ActiveScoresRevealingSoundSource() As String
        Get
            Return _ActiveScoresRevealingSoundSource
        End Get
        Set(ByVal value As String)
            _ActiveScoresRevealingSoundSource = value
            OnPropertyChanged("ActiveScoresRevealingSoundSource")
        End Set
    End Property
    Private _ActiveScoresRevealingSoundSource As String

    Public Property ActiveScoresRevealedSoundSource() As String
        Get
            Return _ActiveScoresRevealedSoundSource
        End Get
        Set(ByVal value As String)
            _ActiveScoresRevealedSoundSource = value
            OnPropertyChanged("ActiveScoresRevealedSoundSource")
        End Set
    End Property
    Private _ActiveScoresRevealedSoundSource As String

    Dim MyHelper As New Helper
End Class
