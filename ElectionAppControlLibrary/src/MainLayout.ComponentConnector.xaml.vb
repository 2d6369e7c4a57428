' Connects the MainLayout control's markup to its code. WPF calls Connect once for each numbered
' element while the markup loads, passing that element as target. Each id either stores the
' element in a field, attaches event handlers, or does both. The fields filled here are how the
' rest of the partial class reaches the side menu, the settings expanders and the many StackPanel
' popups. The handlers route clicks, key presses, checkbox toggles and selection changes back into
' methods of this same class. Many ids share one handler, so those handlers cannot assume which
' element raised them.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports CSVLibrary
Imports LoggingLibrary
Imports Microsoft.Win32
Imports PollModels
Imports PollDataStore
Imports PollServiceLibrary
Imports CloudVoteAPIClientLibrary


Partial Public Class MainLayout
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged, System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Connect is the IComponentConnector entry point, and target is the object the markup created
    ''' for connectionId. DebuggerNonUserCode makes the debugger step over this method.
    ''' EditorBrowsable(Never) hides it from IntelliSense member lists. Each id must pair with
    ''' exactly one element in the markup, and the type named in each CType must match that element.
    ''' If either drifts, CType throws InvalidCastException while the control loads, before any of
    ''' the control is usable.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(),
     System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0"),
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub Connect(connectionId As Integer, target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Every branch tests one id, does its work and returns at once, so exactly one branch runs
        ' per call and the order of the If blocks has no effect. Ids 1 and 2 only attach handlers
        ' and keep no field for their targets.
        If connectionId = 1 Then
            AddHandler CType(target, MainLayout).PreviewKeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.MainLayout_PreviewKeyDown)
            Return
        End If
        ' PreviewKeyDown tunnels from the root toward the focused element.
        ' MainLayout_PreviewKeyDown on the control itself therefore sees a key before
        ' Grid_PreviewKeyDown on the inner grid, and both see it before the focused child. If an
        ' earlier handler sets e.Handled, the later ones are skipped.
        If connectionId = 2 Then
            AddHandler CType(target, System.Windows.Controls.Grid).PreviewKeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.Grid_PreviewKeyDown)
            Return
        End If
        ' Ids 3 and 4 are ColumnDefinitions, not visual elements. Keeping them in fields gives
        ' code access to their Width, which is how a Grid column's size is changed at run time.
        ' RighttContentColumn is spelled that way in the field name, and code must use it as
        ' written.
        If connectionId = 3 Then
            Me.LeftMenuColumn = CType(target, System.Windows.Controls.ColumnDefinition)
            Return
        End If
        If connectionId = 4 Then
            Me.RighttContentColumn = CType(target, System.Windows.Controls.ColumnDefinition)
            Return
        End If
        ' Ids 5 to 8 only fill fields (three Grid panels and an Image) and attach no handlers
        ' here.
        If connectionId = 5 Then
            Me.ContainerView = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 6 Then
            Me.PresentorScreenContentArea = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 7 Then
            Me.LeftMenuContent = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 8 Then
            ' SettingsPopup holds an Image element, so only Image members are available through
            ' it.
            Me.SettingsPopup = CType(target, System.Windows.Controls.Image)
            Return
        End If
        ' The three buttons of the expanded left menu are stored and wired. Ids 52 to 54 wire the
        ' collapsed menu's buttons to these same three handlers. Each handler therefore serves
        ' both menu states and should not depend on which of the two buttons was clicked.
        If connectionId = 9 Then
            Me.BtnQuestionList = CType(target, System.Windows.Controls.Button)
            AddHandler BtnQuestionList.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnQuestionlist_click)
            Return
        End If
        If connectionId = 10 Then
            Me.BtnParticipantList = CType(target, System.Windows.Controls.Button)
            AddHandler BtnParticipantList.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnParticipantList_Click)
            Return
        End If
        If connectionId = 11 Then
            Me.BtnReports = CType(target, System.Windows.Controls.Button)
            AddHandler BtnReports.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnReports_Click)
            Return
        End If
        ' SettingsExpanderGroups and the Expander fields that follow (ids 13, 27, 34, 36, 43) let
        ' code open or close settings groups through IsExpanded.
        If connectionId = 12 Then
            Me.SettingsExpanderGroups = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 13 Then
            Me.GeneralSettingsExpander = CType(target, System.Windows.Controls.Expander)
            Return
        End If
        ' From here, most settings checkboxes hook both Checked and Unchecked to
        ' MainSideBarSettings_Updated. The handler runs on every toggle in either direction, so it
        ' must read each box's current IsChecked rather than assume which way it changed.
        If connectionId = 14 Then
            Me.SeperateVotingGridCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler SeperateVotingGridCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler SeperateVotingGridCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 15 Then
            Me.WebProjectorGridCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler WebProjectorGridCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler WebProjectorGridCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 16 Then
            Me.AutoPreviewCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler AutoPreviewCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler AutoPreviewCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' Setting IsChecked from code raises Checked or Unchecked just like a click does. Loading
        ' saved values into these stored boxes will therefore also run MainSideBarSettings_Updated
        ' once for each box whose state actually changes.
        If connectionId = 17 Then
            Me.StayOnTopCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler StayOnTopCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler StayOnTopCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' StayOnTopCheckBoxOperatorPanel is a separate box from StayOnTopCheckBox (id 17), yet
        ' both feed the same handler. Code that tells them apart must compare the event sender
        ' with these two fields.
        If connectionId = 18 Then
            Me.StayOnTopCheckBoxOperatorPanel = CType(target, System.Windows.Controls.CheckBox)
            AddHandler StayOnTopCheckBoxOperatorPanel.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler StayOnTopCheckBoxOperatorPanel.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 19 Then
            Me.MovePolledItemstoBottomCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler MovePolledItemstoBottomCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler MovePolledItemstoBottomCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 20 Then
            Me.ShowSummaryCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler ShowSummaryCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler ShowSummaryCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' Ids 21 and 22 each get their own handler, used for both directions, instead of the
        ' shared settings handler. Their state changes are handled apart from the others.
        If connectionId = 21 Then
            Me.ClearDataConfirmChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler ClearDataConfirmChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.ClearDataConfirmChkBox_Updated)
            AddHandler ClearDataConfirmChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.ClearDataConfirmChkBox_Updated)
            Return
        End If
        If connectionId = 22 Then
            Me.RemoveLeastVoteGetterChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler RemoveLeastVoteGetterChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.RemoveLeastVoteGetterChkBox_Updated)
            AddHandler RemoveLeastVoteGetterChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.RemoveLeastVoteGetterChkBox_Updated)
            Return
        End If
        If connectionId = 23 Then
            Me.ResetTutorialsChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler ResetTutorialsChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.TipsCount_Updated)
            AddHandler ResetTutorialsChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 24 Then
            Me.AnonymityChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler AnonymityChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler AnonymityChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' Id 25 is a Button that keeps no field. It is reachable only through the sender passed to
        ' CustomizeTopicActions_Click.
        If connectionId = 25 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CustomizeTopicActions_Click)
            Return
        End If
        ' The CountdownTimer field holds the CheckBox itself, so it exposes IsChecked and the
        ' other CheckBox members.
        If connectionId = 26 Then
            Me.CountdownTimer = CType(target, System.Windows.Controls.CheckBox)
            AddHandler CountdownTimer.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CountdownTimer.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' The security group's boxes (ids 28 to 32) follow the same two-event, shared-handler
        ' pattern as the general settings above.
        If connectionId = 27 Then
            Me.SecuritySettingsExpander = CType(target, System.Windows.Controls.Expander)
            Return
        End If
        If connectionId = 28 Then
            Me.ConfirmVoteChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler ConfirmVoteChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler ConfirmVoteChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 29 Then
            Me.MonitorCIChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler MonitorCIChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler MonitorCIChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 30 Then
            Me.MonitorConflictChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler MonitorConflictChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler MonitorConflictChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 31 Then
            Me.MonitorThresholdChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler MonitorThresholdChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler MonitorThresholdChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 32 Then
            Me.AllowVoteChangeChkBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler AllowVoteChangeChkBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler AllowVoteChangeChkBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' SelectionChanged expects a SelectionChangedEventHandler, yet it points at the same
        ' MainSideBarSettings_Updated used with RoutedEventHandler for the checkboxes. Visual
        ' Basic's relaxed delegate conversion allows this because SelectionChangedEventArgs
        ' derives from RoutedEventArgs. If that handler's second parameter were narrowed to
        ' SelectionChangedEventArgs, every checkbox hookup above would stop compiling.
        If connectionId = 33 Then
            Me.ChannelChangeCombobox = CType(target, System.Windows.Controls.ComboBox)
            AddHandler ChannelChangeCombobox.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' Id 35 is cast to the project's own VotingRuleControl type, so the field exposes that
        ' control's members, not just those of a plain element.
        If connectionId = 34 Then
            Me.votingRuleExpander = CType(target, System.Windows.Controls.Expander)
            Return
        End If
        If connectionId = 35 Then
            Me.MyVotingRuleControl = CType(target, VotingRuleControl)
            Return
        End If
        ' Ids 37 to 41 are stored but get no handlers in this method. Edits in them raise nothing
        ' from here, and their Text or IsChecked values matter only when other code reads the
        ' fields.
        If connectionId = 36 Then
            Me.AnswerTextSettingsExpander = CType(target, System.Windows.Controls.Expander)
            Return
        End If
        If connectionId = 37 Then
            Me.tbAnswer1Text = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 38 Then
            Me.tbAnswer2Text = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 39 Then
            Me.tbAnswer3Text = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 40 Then
            Me.Enable3rdOptionCheckBox = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If connectionId = 41 Then
            Me.Count3rdAnswerVoteCheckBox = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        ' Id 42 wires SaveSettingsButton_Click without keeping a field for the button.
        If connectionId = 42 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.SaveSettingsButton_Click)
            Return
        End If
        ' HardwareSettingsExpander is stored. Its two action buttons (ids 44 and 45) are wired
        ' only, reaching HardwareActions_Click and BtnReConnect_Click.
        If connectionId = 43 Then
            Me.HardwareSettingsExpander = CType(target, System.Windows.Controls.Expander)
            Return
        End If
        If connectionId = 44 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.HardwareActions_Click)
            Return
        End If
        If connectionId = 45 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnReConnect_Click)
            Return
        End If
        ' Among the buttons from id 42 to id 49, TutorialBtn is the only one kept in a field, so
        ' it is the only one whose properties code can change directly.
        If connectionId = 46 Then
            Me.TutorialBtn = CType(target, System.Windows.Controls.Button)
            AddHandler TutorialBtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TutorialBtn_Click)
            Return
        End If
        ' MobilePollingSettingsMenuFooter is stored as a StackPanel. The exit and done buttons
        ' after it (ids 48 and 49) are wired but not stored.
        If connectionId = 47 Then
            Me.MobilePollingSettingsMenuFooter = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 48 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnExit_Click)
            Return
        End If
        If connectionId = 49 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnDone_Click)
            Return
        End If
        ' LeftMenuContentCollapsed is a second left-menu Grid alongside LeftMenuContent (id 7).
        ' Code that switches the menu between its two forms works with both fields.
        If connectionId = 50 Then
            Me.LeftMenuContentCollapsed = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        ' StackPanel is not a Control and has no MouseDoubleClick member. The handler is therefore
        ' attached through the routed-event AddHandler with Control.MouseDoubleClickEvent, and
        ' ShowLeftSideMenu must take MouseButtonEventArgs.
        If connectionId = 51 Then
            CType(target, System.Windows.Controls.StackPanel).AddHandler(System.Windows.Controls.Control.MouseDoubleClickEvent, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.ShowLeftSideMenu))
            Return
        End If
        ' Buttons 52 to 54 are kept in their own fields, apart from ids 9 to 11. Code that
        ' enables, hides or styles menu buttons has two sets of fields to update.
        If connectionId = 52 Then
            Me.QuestionListButtonCollapsed = CType(target, System.Windows.Controls.Button)
            AddHandler QuestionListButtonCollapsed.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnQuestionlist_click)
            Return
        End If
        If connectionId = 53 Then
            Me.ParticipantListButtonCollapsed = CType(target, System.Windows.Controls.Button)
            AddHandler ParticipantListButtonCollapsed.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnParticipantList_Click)
            Return
        End If
        If connectionId = 54 Then
            Me.ReportsButtonCollapsed = CType(target, System.Windows.Controls.Button)
            AddHandler ReportsButtonCollapsed.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtnReports_Click)
            Return
        End If
        ' Id 55 wires ExpandLeftMenu_Click and keeps no field for its button.
        If connectionId = 55 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ExpandLeftMenu_Click)
            Return
        End If
        ' PopupPanel is the Grid stored at id 56. In the ids that follow, each popup body is
        ' mostly a stored StackPanel, while its confirm and cancel buttons are wired but not
        ' stored. The exceptions are choice buttons that code needs to compare against the sender.
        If connectionId = 56 Then
            Me.PopupPanel = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        ' ModeratorsPopup is cast to the project's ModeratorsControl type rather than a
        ' StackPanel.
        If connectionId = 57 Then
            Me.ModeratorsPopup = CType(target, ModeratorsControl)
            Return
        End If
        If connectionId = 58 Then
            Me.OpenPollingPreloadPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' Ids 59 and 60 give the preload popup its confirm and cancel. OnCancelOpenPolling is
        ' shared with the ad hoc popup's cancel at id 87.
        If connectionId = 59 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OpenVotePreloadHandler)
            Return
        End If
        If connectionId = 60 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OnCancelOpenPolling)
            Return
        End If
        If connectionId = 61 Then
            Me.ImportTopicConfirmation = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' Ids 62 and 63 share TopicImportClickHandler. The handler can tell the json and excel
        ' choices apart only by comparing the sender with the Importjsonbtn and ImportExcelbtn
        ' fields, which is why both buttons are stored.
        If connectionId = 62 Then
            Me.Importjsonbtn = CType(target, System.Windows.Controls.Button)
            AddHandler Importjsonbtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TopicImportClickHandler)
            Return
        End If
        If connectionId = 63 Then
            Me.ImportExcelbtn = CType(target, System.Windows.Controls.Button)
            AddHandler ImportExcelbtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TopicImportClickHandler)
            Return
        End If
        ' OnCancelClosePolling serves as the cancel for ids 65, 73 and 82. A change to that
        ' handler affects the import, export and close-vote popups alike.
        If connectionId = 64 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ImportTopicsHandler)
            Return
        End If
        If connectionId = 65 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OnCancelClosePolling)
            Return
        End If
        If connectionId = 66 Then
            Me.ExportTopicConfirmation = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' Ids 67 and 68 share TopicExportClickHandler. jsonTypebtn and printTypebtn are stored so
        ' the handler can compare the sender with them.
        If connectionId = 67 Then
            Me.jsonTypebtn = CType(target, System.Windows.Controls.Button)
            AddHandler jsonTypebtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TopicExportClickHandler)
            Return
        End If
        If connectionId = 68 Then
            Me.printTypebtn = CType(target, System.Windows.Controls.Button)
            AddHandler printTypebtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TopicExportClickHandler)
            Return
        End If
        ' OrientationPanel is stored, and its portrait and landscape buttons (ids 70 and 71) share
        ' ExportTopicOrientationHandler, distinguished by sender against the two fields.
        If connectionId = 69 Then
            Me.OrientationPanel = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 70 Then
            Me.portraitBtn = CType(target, System.Windows.Controls.Button)
            AddHandler portraitBtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.ExportTopicOrientationHandler)
            Return
        End If
        If connectionId = 71 Then
            Me.landscapeBtn = CType(target, System.Windows.Controls.Button)
            AddHandler landscapeBtn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.ExportTopicOrientationHandler)
            Return
        End If
        ' Id 72 wires ExportTopicsHandler. The export popup's cancel (id 73) is the shared
        ' OnCancelClosePolling.
        If connectionId = 72 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ExportTopicsHandler)
            Return
        End If
        If connectionId = 73 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OnCancelClosePolling)
            Return
        End If
        ' CloseOnlineSession is stored with two TextBlocks, closeSessionText and
        ' closeSessionPrompt, so code can set their Text before the popup is shown.
        If connectionId = 74 Then
            Me.CloseOnlineSession = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 75 Then
            Me.closeSessionText = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 76 Then
            Me.closeSessionPrompt = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 77 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CloseOnlineSessionBtn)
            Return
        End If
        ' Ids 77 and 78 wire the close-session popup's buttons to CloseOnlineSessionBtn and
        ' CancelCloseBtn.
        If connectionId = 78 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelCloseBtn)
            Return
        End If
        ' CloseVoteConfirmation and its title TextBlock CloseVoteTitle are stored so the title can
        ' be set per vote.
        If connectionId = 79 Then
            Me.CloseVoteConfirmation = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 80 Then
            Me.CloseVoteTitle = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        ' Id 81 wires CloseVoteClickHandler. Its cancel (id 82) uses the shared
        ' OnCancelClosePolling.
        If connectionId = 81 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CloseVoteClickHandler)
            Return
        End If
        If connectionId = 82 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OnCancelClosePolling)
            Return
        End If
        ' The ad hoc open-vote popup stores its title TextBlock (id 84) and the VoteTitle TextBox
        ' (id 85). The TextBox gets no input handlers here.
        If connectionId = 83 Then
            Me.OpenPollingAdhocPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 84 Then
            Me.OpenVoteTitle = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 85 Then
            Me.VoteTitle = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        ' Id 86 wires OpenVoteAdhocClickHandler. Its cancel (id 87) shares OnCancelOpenPolling
        ' with id 60.
        If connectionId = 86 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OpenVoteAdhocClickHandler)
            Return
        End If
        If connectionId = 87 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.OnCancelOpenPolling)
            Return
        End If
        ' ConfirmPollEdit is stored, and its two identifier TextBoxes follow at ids 89 and 90.
        If connectionId = 88 Then
            Me.ConfirmPollEdit = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' InitialsText and EditorNameText share identifierBox_keyDown. KeyDown bubbles after the
        ' TextBox has processed the key, and keys the box marks handled for its own editing do not
        ' reach the handler.
        If connectionId = 89 Then
            Me.InitialsText = CType(target, System.Windows.Controls.TextBox)
            AddHandler InitialsText.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.identifierBox_keyDown)
            Return
        End If
        If connectionId = 90 Then
            Me.EditorNameText = CType(target, System.Windows.Controls.TextBox)
            AddHandler EditorNameText.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.identifierBox_keyDown)
            Return
        End If
        ' Ids 91 and 92 wire ConfirmPolledTopicUpdate_handler and EditPoll_Cancel.
        If connectionId = 91 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmPolledTopicUpdate_handler)
            Return
        End If
        If connectionId = 92 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.EditPoll_Cancel)
            Return
        End If
        ' ConfirmSessionPopup offers three choices, all wired but none stored: offline (94),
        ' unified (95) and cancel (96).
        If connectionId = 93 Then
            Me.ConfirmSessionPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 94 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmOfflineSession_Handler)
            Return
        End If
        If connectionId = 95 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmUnifiedSession_Handler)
            Return
        End If
        If connectionId = 96 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmSession_Cancel)
            Return
        End If
        ' NoParticipantListFoundPopup holds the From and To keypad TextBoxes that follow.
        If connectionId = 97 Then
            Me.NoParticipantListFoundPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' Pasting is not a TextBox event. It is the attached DataObject.PastingEvent, so it is
        ' added through the routed-event AddHandler. PreviewTextInput fires before typed text is
        ' inserted. Together, NumericTextBoxPasting and NumberValidationTextBox see both pasted
        ' and typed input before it reaches the box, and either can refuse it.
        If connectionId = 98 Then
            Me.FromKeypadPopupText = CType(target, System.Windows.Controls.TextBox)
            FromKeypadPopupText.AddHandler(System.Windows.DataObject.PastingEvent, New System.Windows.DataObjectPastingEventHandler(AddressOf Me.NumericTextBoxPasting))
            AddHandler FromKeypadPopupText.PreviewTextInput, New System.Windows.Input.TextCompositionEventHandler(AddressOf Me.NumberValidationTextBox)
            Return
        End If
        ' ToKeypadPopupText gets the same pair of handlers as FromKeypadPopupText, so both ends of
        ' the range share the same input rules.
        If connectionId = 99 Then
            Me.ToKeypadPopupText = CType(target, System.Windows.Controls.TextBox)
            ToKeypadPopupText.AddHandler(System.Windows.DataObject.PastingEvent, New System.Windows.DataObjectPastingEventHandler(AddressOf Me.NumericTextBoxPasting))
            AddHandler ToKeypadPopupText.PreviewTextInput, New System.Windows.Input.TextCompositionEventHandler(AddressOf Me.NumberValidationTextBox)
            Return
        End If
        ' Id 100 wires NoParticipantFoundBtn_Click for this popup.
        If connectionId = 100 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.NoParticipantFoundBtn_Click)
            Return
        End If
        ' The demo popup stores its message TextBlock and its combo box with no handlers. Only
        ' SelectDemoPL_Btn and ImportDemoParticipantList_Btn (ids 104 and 105) are wired, and both
        ' are also stored.
        If connectionId = 101 Then
            Me.DemoNoParticipantListFoundPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 102 Then
            Me.ParticipantListErrorMessage = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 103 Then
            Me.DemoParticipantList_Combo = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 104 Then
            Me.SelectDemoPL_Btn = CType(target, System.Windows.Controls.Button)
            AddHandler SelectDemoPL_Btn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.SelectDemoPL_Btn_Click)
            Return
        End If
        If connectionId = 105 Then
            Me.ImportDemoParticipantList_Btn = CType(target, System.Windows.Controls.Button)
            AddHandler ImportDemoParticipantList_Btn.Click, New System.Windows.RoutedEventHandler(AddressOf Me.ImportDemoParticipantList_Btn_Click)
            Return
        End If
        ' RestoreStateConfirmationPopup holds two checkboxes. Both send Checked and Unchecked to
        ' SessionSettingsCheckBox_Updated, which must read their current IsChecked.
        If connectionId = 106 Then
            Me.RestoreStateConfirmationPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 107 Then
            Me.RestoreParticipantCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler RestoreParticipantCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.SessionSettingsCheckBox_Updated)
            AddHandler RestoreParticipantCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.SessionSettingsCheckBox_Updated)
            Return
        End If
        If connectionId = 108 Then
            Me.RestoreTopicListCheckBox = CType(target, System.Windows.Controls.CheckBox)
            AddHandler RestoreTopicListCheckBox.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.SessionSettingsCheckBox_Updated)
            AddHandler RestoreTopicListCheckBox.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.SessionSettingsCheckBox_Updated)
            Return
        End If
        ' Unlike its cancel at id 110, the restore button is kept in a field. Code can change its
        ' state, for example while the two checkboxes above change.
        If connectionId = 109 Then
            Me.RestoreSessionState = CType(target, System.Windows.Controls.Button)
            AddHandler RestoreSessionState.Click, New System.Windows.RoutedEventHandler(AddressOf Me.RestoreState_Click)
            Return
        End If
        If connectionId = 110 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelRestoreState_Click)
            Return
        End If
        ' ClearBlockParticipantsPopup has dedicated confirm and cancel handlers (ids 112 and 113)
        ' instead of the shared CancelPopup_Click.
        If connectionId = 111 Then
            Me.ClearBlockParticipantsPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 112 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmClearBlockParticipantsPopup_Click)
            Return
        End If
        If connectionId = 113 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelClearBlockParticipantsPopup_Click)
            Return
        End If
        ' DeleteTopicPopup is stored, and its buttons follow at ids 115 and 116.
        If connectionId = 114 Then
            Me.DeleteTopicPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 115 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmDeleteTopic_Click)
            Return
        End If
        ' CancelPopup_Click is shared by twelve cancel buttons: ids 116, 120, 126, 128, 131, 149,
        ' 152, 155, 163, 168, 173 and 182. It cannot rely on which popup is open unless it
        ' inspects the sender or the popup fields.
        If connectionId = 116 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' DeleteMultipleTopicPopup stores DeleteTopicsText so code can set the message, such as
        ' how many topics are selected.
        If connectionId = 117 Then
            Me.DeleteMultipleTopicPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 118 Then
            Me.DeleteTopicsText = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 119 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmDeleteSelectedTopic_Click)
            Return
        End If
        If connectionId = 120 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' EditMultipleTopicPopup stores EditTopicsText. Its cancel (id 124) uses its own
        ' CancelEditQuestionPopup_Click, not the shared cancel.
        If connectionId = 121 Then
            Me.EditMultipleTopicPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 122 Then
            Me.EditTopicsText = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If connectionId = 123 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmEditSelectedTopic_Click)
            Return
        End If
        If connectionId = 124 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelEditQuestionPopup_Click)
            Return
        End If
        ' ClosePollingFirstPopUp and SyncParticipantFirstPopUp (ids 125 and 127) each have only a
        ' cancel button wired here.
        If connectionId = 125 Then
            Me.ClosePollingFirstPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 126 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        If connectionId = 127 Then
            Me.SyncParticipantFirstPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 128 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' ClearResponsesPopup confirms through ConfirmResetPollingSession_Click at id 130.
        If connectionId = 129 Then
            Me.ClearResponsesPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 130 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmResetPollingSession_Click)
            Return
        End If
        If connectionId = 131 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' Three resume popups (ids 132, 135 and 138) wire their buttons to the same
        ' ResumeSessionHandler and ResumeSessionCancelHandler. Those handlers must work out the
        ' session kind from state or from the sender, not from which handler ran.
        If connectionId = 132 Then
            Me.ResumeOfflineSessionConfirmationPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 133 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionHandler)
            Return
        End If
        If connectionId = 134 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionCancelHandler)
            Return
        End If
        If connectionId = 135 Then
            Me.ResumeHybridSessionConfirmationPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 136 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionHandler)
            Return
        End If
        If connectionId = 137 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionCancelHandler)
            Return
        End If
        If connectionId = 138 Then
            Me.ResumeOnlineSessionConfirmationPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 139 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionHandler)
            Return
        End If
        If connectionId = 140 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ResumeSessionCancelHandler)
            Return
        End If
        If connectionId = 141 Then
            Me.DiscardSessionConfirmationPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 142 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmDiscardHandler)
            Return
        End If
        If connectionId = 143 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelDiscardHandler)
            Return
        End If
        ' DeleteCategoryPopUp also uses dedicated confirm and cancel handlers (ids 145 and 146).
        If connectionId = 144 Then
            Me.DeleteCategoryPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 145 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmDeleteCategory_Click)
            Return
        End If
        If connectionId = 146 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelDeleteCategory_Click)
            Return
        End If
        ' ClearTopicsPopup and ClearParticipantsPopup (id 150) each pair a dedicated confirm with
        ' the shared CancelPopup_Click.
        If connectionId = 147 Then
            Me.ClearTopicsPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 148 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmClearTopics_Click)
            Return
        End If
        If connectionId = 149 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        If connectionId = 150 Then
            Me.ClearParticipantsPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 151 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmClearParticipants_Click)
            Return
        End If
        If connectionId = 152 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' DeleteParticipantPopup confirms through ConfirmDeleteParticipant_Click at id 154.
        If connectionId = 153 Then
            Me.DeleteParticipantPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 154 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ConfirmDeleteParticipant_Click)
            Return
        End If
        If connectionId = 155 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' AddTopicPopup is cast to the project's AddEditTopicPopup type.
        If connectionId = 156 Then
            Me.AddTopicPopup = CType(target, AddEditTopicPopup)
            Return
        End If
        ' EditTopicActionsPopup is stored. Its five checkboxes (ids 158 to 162) are not. They all
        ' run MainSideBarSettings_Updated in both directions and can be reached only through that
        ' handler's sender.
        If connectionId = 157 Then
            Me.EditTopicActionsPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 158 Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 159 Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 160 Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 161 Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        If connectionId = 162 Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.MainSideBarSettings_Updated)
            Return
        End If
        ' Id 163 is this popup's cancel, the shared CancelPopup_Click.
        If connectionId = 163 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' EthernetInfoPopUp stores its BaseId and BaseIp TextBoxes. Unlike ids 98 and 99, they get
        ' no input handlers here.
        If connectionId = 164 Then
            Me.EthernetInfoPopUp = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 165 Then
            Me.BaseId = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 166 Then
            Me.BaseIp = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        ' Id 167 wires SetEtherNetBases_Click, which can read the two fields above.
        If connectionId = 167 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.SetEtherNetBases_Click)
            Return
        End If
        If connectionId = 168 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' CreateGroupPopup stores the GroupName box, which has a KeyDown handler, and the
        ' CreateGroupError TextBlock, so code can show a message there.
        If connectionId = 169 Then
            Me.CreateGroupPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 170 Then
            Me.GroupName = CType(target, System.Windows.Controls.TextBox)
            AddHandler GroupName.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.GroupNameTextBox_KeyDown)
            Return
        End If
        If connectionId = 171 Then
            Me.CreateGroupError = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        ' AddGroupButton is stored as well as wired to AddParticipantGroup_Click, so code can
        ' change its state from outside the click.
        If connectionId = 172 Then
            Me.AddGroupButton = CType(target, System.Windows.Controls.Button)
            AddHandler AddGroupButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.AddParticipantGroup_Click)
            Return
        End If
        If connectionId = 173 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        ' The field and its type share the name AddEditCategoryPopup. After Me. the name means the
        ' field, and inside CType it means the type. AddOnlineParticipantPopup at id 176 works the
        ' same way.
        If connectionId = 174 Then
            Me.AddEditCategoryPopup = CType(target, AddEditCategoryPopup)
            Return
        End If
        ' GlobalListColumnsManager is cast to the project's ManageGlobalList type.
        If connectionId = 175 Then
            Me.GlobalListColumnsManager = CType(target, ManageGlobalList)
            Return
        End If
        If connectionId = 176 Then
            Me.AddOnlineParticipantPopup = CType(target, AddOnlineParticipantPopup)
            Return
        End If
        ' BlockParticipantsPopup and SelectOnlineCategory are stored as StackPanels. The category
        ' selectors follow at ids 179 and 180.
        If connectionId = 177 Then
            Me.BlockParticipantsPopup = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 178 Then
            Me.SelectOnlineCategory = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        ' OnlineCategoryCombobox has its own SelectionChanged handler, separate from the settings
        ' combo at id 33.
        If connectionId = 179 Then
            Me.OnlineCategoryCombobox = CType(target, System.Windows.Controls.ComboBox)
            AddHandler OnlineCategoryCombobox.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.OnlineCategoryCombobox_SelectionChanged)
            Return
        End If
        ' CategoriesCombobox is an Extended WPF Toolkit CheckComboBox. Its ItemSelectionChanged is
        ' raised for each item checked or unchecked, and the args carry that item and its
        ' IsSelected.
        If connectionId = 180 Then
            Me.CategoriesCombobox = CType(target, Xceed.Wpf.Toolkit.CheckComboBox)
            AddHandler CategoriesCombobox.ItemSelectionChanged, New Xceed.Wpf.Toolkit.Primitives.ItemSelectionChangedEventHandler(AddressOf Me.CategoriesCombobox_ItemSelectionChanged)
            Return
        End If
        ' Ids 181 to 183 wire save, cancel and clear for the block-participants popup.
        ' ClearPopup_Click is used only here.
        If connectionId = 181 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.SaveBlockedCategories_Click)
            Return
        End If
        If connectionId = 182 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.CancelPopup_Click)
            Return
        End If
        If connectionId = 183 Then
            AddHandler CType(target, System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.ClearPopup_Click)
            Return
        End If
        ' This line is reached only when connectionId matches none of ids 1 to 183. The flag is
        ' set on this fall-through path and never by a matched id.
        Me._contentLoaded = True
    End Sub
End Class
