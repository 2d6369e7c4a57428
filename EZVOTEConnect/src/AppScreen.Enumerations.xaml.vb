' Declares the nested types of the partial AppScreen window class: a deployment kind, a
' parameterless delegate type, two private enums for a slide deck's data source and a slide show's
' mode, and a polling mode. They hold only named constants and one signature, with no behavior of
' their own.
Imports System.Windows
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Xml.Serialization
Imports System.ComponentModel.DataAnnotations.Schema
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports EZVOTEConnect.TwoButtonPrompt
Imports HardwarePollingManager.ELO_USB_ANSI_Poll_Monitor_Indicator_Light_Driver
Imports HardwarePollingManager.ELO_USB_ANSI_Poll_Mat_Manager
Imports System.Deployment.Application
Imports System.Reflection.Emit
Imports ElectionAppModels
Imports System.Windows.Forms
Imports PollModels
Imports ARModels.Models.Election.Settings.ElectionSettings
Imports ARModels.Controllers.ElectionSettings
Imports LockboxManager.LockboxManager
Imports System.Threading.Tasks.Task
Imports CloudVoteAPIViewModels.ViewModels.Billing
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Http.Json
Imports Newtonsoft.Json
Imports System.Net.Http.Formatting
Imports CommonComponents
Imports CloudVoteAPIViewModels.ViewModels
Imports ARModels.Controllers.ElectionEvents
Imports TriviaGameAppControlLibrary
Imports QRCoder
Imports EZVOTEConnect.SlideShowPollingControl
Imports EZVOTEConnect.ProjectionGraphicHelper
Imports DorravoCoreAPI.ViewModels.ParticipantManagement
Imports DorravoCoreAPI.ViewModels.ParticipantList
Imports PollHubProxyForWPF
Imports DorravoCoreAPI.ViewModels.Polling
Imports CloudVoteAPIViewModels.ViewModels.ElectionEvents
Imports System.Windows.Media.Media3D
Imports System.Net.Sockets

Namespace MelvoZa
''' <summary>
''' Interaction logic for AppScreen.xaml. 
''' </summary>
Partial Public Class AppScreen
    Inherits Window

    ''' <summary>
    ''' Full is 0, so a field of this type left unassigned reads as Full.
    ''' </summary>
    Public Enum DeploymentTypeEnumeration
        Full
        Demo
        Test
    End Enum

    ''' <summary>
    ''' Any handler for an event of this type must be a Sub taking no arguments, so the notification
    ''' itself carries no data.
    ''' </summary>
    Public Delegate Sub OnlineSessionStartedEventHandler()

    ''' <summary>
    ''' Structures a SlideDeck's slides list variable to specify the source of it's slide data
    ''' </summary>
    Private Enum SlideDeckSourceTypeEnumeration
        ''' <summary>
        ''' Members are numbered from 0 in declaration order, so Join, placed after NoSlideDeck, is
        ''' 4; inserting a member above any entry renumbers every entry below it.
        ''' </summary>
        Undefined
        Template
        Import
        NoSlideDeck
        Join
    End Enum

    ''' <summary>
    ''' Undefined is 0, so an unassigned variable of this type holds it until Online or Offline is
    ''' set.
    ''' </summary>
    Private Enum SlideShowTypeEnumeration
        Undefined
        Online
        Offline
    End Enum

    ''' <summary>
    ''' None is 0 and therefore the default value of this type.
    ''' </summary>
    Public Enum PollingType

        None
        Adhoc
        SpeakerQueue
        Preload

    End Enum

End Class
End Namespace
