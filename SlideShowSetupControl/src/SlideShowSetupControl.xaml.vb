' A WPF user control whose combo boxes let a user choose slide show settings, and which shows
' settings changed elsewhere in those same combo boxes. Outbound, each SelectionChanged handler
' maps the selected string to an enumeration and calls a Raise method on GeneralSettings,
' PollingResultsSettings or PollingInfoSettings. Inbound, the constructor subscribes to the
' property-set events of those three objects; each handler stores the value in a private field and
' sets the matching combo box's Text and SelectedValue. A programmatic selection change raises
' that combo's SelectionChanged handler, so an inbound value can be raised outward again. Most
' handlers report errors to ExceptionHandler.HandleException as "Class.Method".
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports SlideShowSetupControl.Enums
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Reflection

Partial Public Class SlideShowSetupControl
    Inherits UserControl
    Implements INotifyPropertyChanged

    ' Local variables to store slide show specific settings
    ' DO NOT HAVE A GET AND SET DIRECTLY ON THEM

    Private _ControlBarState As Boolean = False
    ''' <summary>
    ''' Registered without metadata, so the property's default is False, the default of Boolean.
    ''' </summary>
    Public Shared EnableControlBarProperty As DependencyProperty = DependencyProperty.Register("EnableControlBar", GetType(Boolean), GetType(SlideShowSetupControl))
    ''' <summary>
    ''' Also the fallback that the PleaseVoteNowMessage setter restores when it is given Nothing.
    ''' </summary>
    Private _PleaseVoteNowMessage As String = "Please Vote Now"
    ''' <summary>
    ''' When False, cbxChartType_SelectionChanged raises nothing for any chart type selection.
    ''' </summary>
    Public ShowChart As Boolean = True
    Private _foregroundColor As Color = Colors.Gold
    Private _backgroundColor As Color = Colors.Gray
    Private _showDropShadow As Boolean = False
    Private _backgroundStyle As BackgroundStyleEnumeration = BackgroundStyleEnumeration.Transparent
    Private _chartType As ChartTypeEnumeration = ChartTypeEnumeration.None
    Private _chartValueType As ChartValueTypeEnumeration = ChartValueTypeEnumeration.Percent
    Private _chartLabelType As ChartLabelTypeEnumeration = ChartLabelTypeEnumeration.Alpha
    Private _userView As UserViewEnumeration = UserViewEnumeration.Basic
    ''' <summary>
    ''' Starts empty; the constructor selects "Default" in cbxColorScheme, and an inbound
    ''' "ColorScheme" update replaces this value.
    ''' </summary>
    Private _colorScheme As String = String.Empty
    Private _numberofAnswer As NumberOfAnswersEnumeration = NumberOfAnswersEnumeration.TwoAnswers
    Private _pleaseVoteNowPosition As PleaseVoteNowPosition = PleaseVoteNowPosition.Top

#Region "Public and sync variables section"
    ''' <summary>
    ''' Field initializers run before the constructor body, so these objects already exist when New
    ''' subscribes to their events.
    ''' </summary>
    Public GeneralSettings As New GeneralSettings()
    Public SlideSettings As New SlideSettings()
    Public PollingInfoSettings As New PollingInfoSettings()
    Public PollingResultsSettings As New PollingResultsSettings()
    Public TextMessageSettings As New TextMessageSettings()
    ''' <summary>
    ''' Receives this control; FiltersButton_Click calls its RaisesSetFiltersEvent.
    ''' </summary>
    Public FiltersSettingsObj As New FiltersSettings(Me)

    <System.ComponentModel.Browsable(True)>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

    ''' <summary>
    ''' InitializeComponent must run first so the named combo boxes exist. The handlers are attached
    ''' before "Default" is selected, so anything that selection raises through GeneralSettings
    ''' already reaches this control. cbxColorScheme keeps GeneralSettings as its DataContext even
    ''' after the control becomes its own DataContext on the last line.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler GeneralSettings.GeneralSettingsPropertySet, AddressOf OnGeneralSettingsPropertyChanged
        AddHandler PollingResultsSettings.PollingResultsSettingsPropertySet, AddressOf OnPollingResultsSettingsPropertyChanged
        AddHandler PollingInfoSettings.PollingInfoSettingsPropertySet, AddressOf OnPollingInfoSettingsPropertyChanged
        cbxColorScheme.DataContext = GeneralSettings
        cbxColorScheme.SelectedValue = "Default"
        Me.DataContext = Me
    End Sub

#Region "Public Properties Section"

    ''' <summary>
    ''' PropertyChanged fires only when the value is set through this wrapper. A binding or a direct
    ''' SetValue writes the dependency property without going through this setter.
    ''' </summary>
    Public Property EnableControlBar As Boolean
        Get
            Return DirectCast(GetValue(EnableControlBarProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(EnableControlBarProperty, value)
            NotifyPropertyChanged("EnableControlBar")
        End Set
    End Property


    ''' <summary>
    ''' Friend and registered without metadata, so it defaults to False like EnableControlBar.
    ''' </summary>
    Friend Shared ShowFiltersButtonProperty As DependencyProperty = DependencyProperty.Register("ShowFiltersButton", GetType(Boolean), GetType(SlideShowSetupControl))
    Friend Property ShowFiltersButton As Boolean
        Get
            Return GetValue(ShowFiltersButtonProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowFiltersButtonProperty, value)
            NotifyPropertyChanged("ShowFiltersButton")
        End Set
    End Property

    ''' <summary>
    ''' The new state is passed to PollingInfoSettings before PropertyChanged is raised, so settings
    ''' listeners hear of it before binding listeners do.
    ''' </summary>
    Public Property ControlBarState As Boolean
        Get
            Return _ControlBarState
        End Get
        Set(ByVal value As Boolean)
            _ControlBarState = value
            PollingInfoSettings.RaiseOnControlBarVisibilityChange(value)
            NotifyPropertyChanged("ControlBarState")
        End Set
    End Property

    Public Property PleaseVoteNowMessage() As String
        Get
            Return _PleaseVoteNowMessage
        End Get
        Set(ByVal value As String)
            ' Only Nothing falls back to the default text; an empty string is stored and forwarded
            ' as it is.
            If value Is Nothing Then
                _PleaseVoteNowMessage = "Please Vote Now"
            Else
                _PleaseVoteNowMessage = value
            End If

            ' Forwarded on every set, even when the text is unchanged.
            GeneralSettings.RaiseVotingOpenMessageChanged(_PleaseVoteNowMessage)
            NotifyPropertyChanged("PleaseVoteNowMessage")
        End Set
    End Property

    Private Sub NotifyPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' A cleared list or a Nothing DataContext leaves SelectedItem Nothing, and that case is
    ''' skipped. Otherwise the item is cast to Color, so the list must hold Color values.
    ''' </summary>
    Private Sub cbxForeground_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) Handles cbxForeground.SelectionChanged
        If cbxForeground.SelectedItem IsNot Nothing Then
            GeneralSettings.RaiseForegroundColorSelected(CType(cbxForeground.SelectedItem, Color))
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the property name. Names not listed are ignored, and a value that cannot be
    ''' converted throws into the Catch below, leaving the combo box as it was.
    ''' </summary>
    Private Sub OnGeneralSettingsPropertyChanged(propertyName As String, propertyValue As Object)
        Try
            Select Case propertyName
                Case "ColorScheme"
                    _colorScheme = propertyValue
                    SetCbxColorSchemeValue(_colorScheme)
                Case "ForegroundColor"
                    _foregroundColor = DirectCast(propertyValue, Color)
                    SetCbxForegroundValue(_foregroundColor)
                Case "BackgroundStyle"
                    ' The enum's ToString gives its member name, for example
                    ' BackgroundStyleEnumeration.DarkGlass gives "DarkGlass", one of the strings
                    ' that cbxBackground_SelectionChanged tests.
                    _backgroundStyle = propertyValue
                    SetCbxBackgroundValue(_backgroundStyle.ToString())
                Case "ShowDropShadow"
                    ' Only cached; no combo box shows this setting.
                    _showDropShadow = propertyValue
                Case "PleaseVoteNowPosition"
                    ' Enum.Parse takes a member name, for example "Bottom" gives
                    ' PleaseVoteNowPosition.Bottom. An unknown name throws ArgumentException,
                    ' which the Catch handles.
                    _pleaseVoteNowPosition = System.Enum.Parse(GetType(PleaseVoteNowPosition), propertyValue)
                    SetCbxPleaseVoteNowPositionValue(_pleaseVoteNowPosition.ToString())
                Case "PleaseVoteNowMessage"
                    ' Goes through the property setter, so Nothing becomes the default text,
                    ' GeneralSettings is told of the message again, and PropertyChanged fires.
                    PleaseVoteNowMessage = propertyValue
            End Select
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the general handler: store the value, then select its enum name in the
    ''' matching combo box, for example ChartTypeEnumeration.Bar selects "Bar".
    ''' </summary>
    Private Sub OnPollingResultsSettingsPropertyChanged(propertyName As String, propertyValue As Object)
        Try
            Select Case propertyName
                Case "ChartType"
                    _chartType = propertyValue
                    SetCbxChartTypeValue(_chartType.ToString)
                Case "ChartValueType"
                    _chartValueType = propertyValue
                    SetCbxChartValuesType(_chartValueType.ToString)

                Case "ChartLabelType"
                    _chartLabelType = propertyValue
                    SetcbxLabelType(_chartLabelType.ToString)

            End Select
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the sibling handlers, this Catch discards any exception, such as a failed Enum.Parse,
    ''' without reporting it.
    ''' </summary>
    Private Sub OnPollingInfoSettingsPropertyChanged(propertyName As String, propertyValue As Object)
        Try
            Select Case propertyName
                Case "NumberOfAnswers"
                    _numberofAnswer = System.Enum.Parse(GetType(NumberOfAnswersEnumeration), propertyValue)
                    SetCbxNumbersofAnswerValue(_numberofAnswer)
            End Select


        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Each SetCbx helper sets Text and then SelectedValue. When the selection changes, the
    ''' SelectedValue assignment raises that combo's SelectionChanged handler, which raises the
    ''' value back out through the settings objects.
    ''' </summary>
    Private Sub SetCbxColorSchemeValue(targetValue As String)
        Try

            cbxColorScheme.Text = targetValue
            cbxColorScheme.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxForegroundValue(targetValue As Color)
        Try
            ' Color.ToString gives the ARGB hex form, for example Colors.Gold becomes "#FFFFD700".
            cbxForeground.Text = targetValue.ToString
            ' Uses SelectedItem rather than SelectedValue because the foreground items are Color
            ' values themselves, as cbxForeground_SelectionChanged expects.
            cbxForeground.SelectedItem = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxChartTypeValue(targetValue As String)
        Try
            cbxChartType.Text = targetValue
            cbxChartType.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetcbxLabelType(targetValue As String)
        Try
            cbxLabelType.Text = targetValue
            cbxLabelType.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' The parameter is a String, so the enum value passed in by
    ''' OnPollingInfoSettingsPropertyChanged is converted implicitly.
    ''' </summary>
    Private Sub SetCbxNumbersofAnswerValue(targetValue As String)
        Try
            cbxNumbersofAnswer.Text = targetValue
            cbxNumbersofAnswer.SelectedValue = targetValue

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxPleaseVoteNowPositionValue(targetValue As String)
        Try

            cbxPleaseVoteNowPosition.Text = targetValue
            cbxPleaseVoteNowPosition.SelectedValue = targetValue

        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxChartValuesType(targetValue As String)
        Try
            cbxChartValues.Text = targetValue
            cbxChartValues.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxChartLabelType(targetValue As String)
        Try
            cbxChartValues.Text = targetValue
            cbxChartValues.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    Private Sub SetCbxBackgroundValue(targetValue As String)
        Try
            cbxBackground.Text = targetValue
            cbxBackground.SelectedValue = targetValue
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

#End Region
#Region "Public Method Section"

    ''' <summary>
    ''' The requested view is stored even if it matches no case below; in that case no grid
    ''' visibility changes. Hidden, unlike Collapsed, keeps each inactive grid's layout space.
    ''' </summary>
    Public Sub SetUserView(ByVal targetUserView As UserViewEnumeration)
        Try

            _userView = targetUserView
            Select Case _userView
                Case UserViewEnumeration.Basic
                    BasicViewGrid.Visibility = Visibility.Visible
                    ProViewGrid.Visibility = Visibility.Hidden
                    AdvancedViewGrid.Visibility = Visibility.Hidden
                Case UserViewEnumeration.Pro
                    BasicViewGrid.Visibility = Visibility.Hidden
                    ProViewGrid.Visibility = Visibility.Visible
                    AdvancedViewGrid.Visibility = Visibility.Hidden

                Case UserViewEnumeration.Advanced
                    BasicViewGrid.Visibility = Visibility.Hidden
                    ProViewGrid.Visibility = Visibility.Hidden
                    AdvancedViewGrid.Visibility = Visibility.Visible

            End Select
        Catch ex As Exception

            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Only ever shows the on-the-fly answer control; nothing in this class hides it again.
    ''' </summary>
    Public Sub EnableOnFlyAnswerControl()
        OnFlyAnswersControl.Visibility = Visibility.Visible
    End Sub

#End Region

#Region "Other Handler Section"
    Private Sub cbxColorScheme_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxColorScheme.SelectionChanged
        Try
            ' FirstOrDefault returns Nothing when no scheme has the selected name, which clears
            ' the foreground list below.
            Dim foreGroundColorItems = GeneralSettings.ColorSchemes.FirstOrDefault(Function(x) x.Name.Equals(cbxColorScheme.SelectedValue))
            ' The first time a scheme loads, cbxForeground has no DataContext yet, so Gold is
            ' selected at that point; later scheme changes only swap the list.
            If foreGroundColorItems IsNot Nothing Then
                If cbxForeground.DataContext Is Nothing Then
                    cbxForeground.DataContext = foreGroundColorItems
                    cbxForeground.SelectedItem = Colors.Gold
                Else
                    cbxForeground.DataContext = foreGroundColorItems
                End If

            Else
                cbxForeground.DataContext = Nothing
            End If
            ' The selected value is forwarded even when no scheme matched it and the foreground
            ' list was cleared.
            GeneralSettings.RaiseColorSchemeSelected(cbxColorScheme.SelectedValue)
            ' Each scheme change ends with the first color of the new list selected, after the
            ' Gold selection above. This raises cbxForeground_SelectionChanged, which passes that
            ' color to GeneralSettings.
            cbxForeground.SelectedIndex = 0
        Catch ex As Exception
            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selected values other than the four listed, including Nothing, raise nothing.
    ''' </summary>
    Private Sub cbxChartType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxChartType.SelectionChanged
        Try
            If ShowChart Then
                Select Case cbxChartType.SelectedValue
                    Case "Pie"
                        PollingResultsSettings.RaiseOnChartTypeSelected(ChartTypeEnumeration.Pie)
                    Case "Bar"
                        PollingResultsSettings.RaiseOnChartTypeSelected(ChartTypeEnumeration.Bar)
                    Case "Column"
                        PollingResultsSettings.RaiseOnChartTypeSelected(ChartTypeEnumeration.Column)
                    Case "None"
                        PollingResultsSettings.RaiseOnChartTypeSelected(ChartTypeEnumeration.None)
                End Select
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Wired to cbxChartValues; only "Percent" and "Absolute" are mapped.
    ''' </summary>
    Private Sub cbxChartValueType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxChartValues.SelectionChanged
        Try
            Select Case cbxChartValues.SelectedValue
                Case "Percent"
                    PollingResultsSettings.RaiseOnChartValueTypeSelected(ChartValueTypeEnumeration.Percent)
                Case "Absolute"
                    PollingResultsSettings.RaiseOnChartValueTypeSelected(ChartValueTypeEnumeration.Absolute)

            End Select

        Catch ex As Exception
            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches the names produced by BackgroundStyleEnumeration.ToString in
    ''' OnGeneralSettingsPropertyChanged; any other value raises nothing.
    ''' </summary>
    Private Sub cbxBackground_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxBackground.SelectionChanged
        Try
            Select Case cbxBackground.SelectedValue
                Case "Transparent"
                    GeneralSettings.RaiseBackgroundStyleSelected(BackgroundStyleEnumeration.Transparent)
                Case "LightGlass"
                    GeneralSettings.RaiseBackgroundStyleSelected(BackgroundStyleEnumeration.LightGlass)
                Case "DarkGlass"
                    GeneralSettings.RaiseBackgroundStyleSelected(BackgroundStyleEnumeration.DarkGlass)
                Case "SolidBlack"
                    GeneralSettings.RaiseBackgroundStyleSelected(BackgroundStyleEnumeration.SolidBlack)
                Case "SolidWhite"
                    GeneralSettings.RaiseBackgroundStyleSelected(BackgroundStyleEnumeration.SolidWhite)
            End Select
        Catch ex As Exception
            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try

    End Sub

    Private Sub cbxNumbersofAnswer_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxNumbersofAnswer.SelectionChanged
        ' No Try here. Convert.ToInt32 turns Nothing into 0, and a non-numeric string throws
        ' FormatException straight out of this handler.
        PollingInfoSettings.RaiseOnNumberOfAnswersSelected(Convert.ToInt32(cbxNumbersofAnswer.SelectedValue))

    End Sub

    ''' <summary>
    ''' Every value other than "Bottom", including Nothing, raises Top, so this handler always
    ''' raises a position.
    ''' </summary>
    Private Sub cbxPleaseVotePosition_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxPleaseVoteNowPosition.SelectionChanged
        Select Case cbxPleaseVoteNowPosition.SelectedValue
            Case "Top"
                GeneralSettings.RaisePleaseVoteNowPositionSelected(PleaseVoteNowPosition.Top)
            Case "Bottom"
                GeneralSettings.RaisePleaseVoteNowPositionSelected(PleaseVoteNowPosition.Bottom)
            Case Else
                GeneralSettings.RaisePleaseVoteNowPositionSelected(PleaseVoteNowPosition.Top)
        End Select
    End Sub

    ''' <summary>
    ''' Only "Alpha" and "Numeric" are mapped; other values are ignored.
    ''' </summary>
    Private Sub cbxLabelType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxLabelType.SelectionChanged
        Try
            Select Case cbxLabelType.SelectedValue
                Case "Alpha"
                    PollingResultsSettings.RaiseOnChartLabelTypeSelected(ChartLabelTypeEnumeration.Alpha)
                Case "Numeric"
                    PollingResultsSettings.RaiseOnChartLabelTypeSelected(ChartLabelTypeEnumeration.Numeric)
            End Select

        Catch ex As Exception
            ExceptionHandler.HandleException(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name, ex)

        End Try


    End Sub

    ''' <summary>
    ''' Any exception from raising the on-the-fly answer setting is discarded; the unchecked handler
    ''' below does the same.
    ''' </summary>
    Private Sub CheckBox_Checked()
        Try
            PollingInfoSettings.RaiseOnFlyAnswerSelect(True)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub CheckBox_Unchecked()
        Try
            PollingInfoSettings.RaiseOnFlyAnswerSelect(False)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaves the handling of the filters request to FiltersSettingsObj, which was built with this
    ''' control.
    ''' </summary>
    Private Sub FiltersButton_Click(sender As Object, e As Windows.RoutedEventArgs)
        FiltersSettingsObj.RaisesSetFiltersEvent()
    End Sub

#End Region

End Class

Namespace Enums
    ''' <summary>
    ''' The members take the implicit values 0 to 3, so Values2 is 1 and Values4 is 3; a member's
    ''' number is not the count in its name.
    ''' </summary>
    Public Enum NumberOfAnswerValuesEnumeration
        Values0
        Values2
        Values3
        Values4
    End Enum

End Namespace
