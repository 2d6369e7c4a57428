' Defines a status-bar control whose displayed text, visibility flags, brushes and font size are
' exposed as WPF dependency properties, so a host can bind or style each one. Each property is
' registered once as a shared field and paired with a CLR wrapper that only forwards to GetValue
' and SetValue. No change callbacks or coercion are registered, so setting a value has no side
' effect in this class beyond storing it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class VotingStatusBar:Inherits UserControl

    ''' <summary>
    ''' The registered name must match the wrapper property name exactly, since XAML and bindings
    ''' resolve the property by that string; without metadata the default is Nothing.
    ''' </summary>
    Public Shared ReadOnly VotingRuleProperty As DependencyProperty = DependencyProperty.Register(
        "VotingRule",
        GetType(String),
        GetType(VotingStatusBar))

    Public Shared ReadOnly PollStatusProperty As DependencyProperty = DependencyProperty.Register(
        "PollStatus",
        GetType(String),
        GetType(VotingStatusBar))

Public Shared ReadOnly VotingStatusProperty As DependencyProperty = DependencyProperty.Register(
        "VotingStatus",
        GetType(String),
        GetType(VotingStatusBar))
    
    Public Shared ReadOnly ResultTypeProperty As DependencyProperty = DependencyProperty.Register(
        "ResultType",
        GetType(String),
        GetType(VotingStatusBar))
    
    Public Shared ReadOnly PageInfoProperty As DependencyProperty = DependencyProperty.Register(
        "PageInfo",
        GetType(String),
        GetType(VotingStatusBar))

    ''' <summary>
    ''' Defaults to True, so the page info is shown unless a host sets this to False.
    ''' </summary>
    Public Shared ReadOnly ShowPageInfoProperty As DependencyProperty = DependencyProperty.Register(
        "ShowPageInfo",
        GetType(Boolean),
        GetType(VotingStatusBar),
        New PropertyMetadata(True))
    
    ''' <summary>
    ''' No metadata, so this starts as False.
    ''' </summary>
    Public Shared ReadOnly IsBlockONProperty As DependencyProperty = DependencyProperty.Register(
        "IsBlockON",
        GetType(Boolean),
        GetType(VotingStatusBar))

    ''' <summary>
    ''' Like ShowPageInfo, defaults to True rather than the Boolean default of False.
    ''' </summary>
    Public Shared ReadOnly IsHighContrastProperty As DependencyProperty = DependencyProperty.Register(
        "IsHighContrast",
        GetType(Boolean),
        GetType(VotingStatusBar),
        New PropertyMetadata(True))

    ''' <summary>
    ''' Brushes start as Nothing because no default is given here.
    ''' </summary>
    Public Shared ReadOnly BackColorProperty As DependencyProperty = DependencyProperty.Register(
        "BackColor",
        GetType(Media.Brush),
        GetType(VotingStatusBar))

Public Shared ReadOnly ForeColorProperty As DependencyProperty = DependencyProperty.Register(
        "ForeColor",
        GetType(Media.Brush),
        GetType(VotingStatusBar))

''' <summary>
''' Starts at 0, the Integer default, until a host assigns a size.
''' </summary>
Public Shared ReadOnly NewFontSizeProperty As DependencyProperty = DependencyProperty.Register(
        "NewFontSize",
        GetType(Integer),
        GetType(VotingStatusBar))



''' <summary>
''' XAML and bindings call SetValue and GetValue directly and skip these wrappers, so any logic
''' added to a getter or setter would not run for bound values.
''' </summary>
Public Property VotingRule As String
        Get
            ' GetValue returns Object; the implicit narrowing to String here depends on Option
            ' Strict being off.
            Return GetValue(VotingRuleProperty)
        End Get
        Set(value As String)
            SetValue(VotingRuleProperty, value)
        End Set
    End Property
    
    
    Public Property PollStatus As String
        Get
            Return GetValue(PollStatusProperty)
        End Get
        Set(value As String)
            SetValue(PollStatusProperty, value)
        End Set
    End Property
    Public Property VotingStatus As String
        Get
            Return GetValue(VotingStatusProperty)
        End Get
        Set(value As String)
            SetValue(VotingStatusProperty, value)
        End Set
    End Property
 Public Property ResultType As String
        Get
            Return GetValue(ResultTypeProperty)
        End Get
        Set(value As String)
            SetValue(ResultTypeProperty, value)
        End Set
    End Property

    Public Property PageInfo As String
        Get
            Return GetValue(PageInfoProperty)
        End Get
        Set(value As String)
            SetValue(PageInfoProperty, value)
        End Set
    End Property

    
    Public Property ShowPageInfo As Boolean
        Get
            ' An unset value returns the registered default True, not False.
            Return GetValue(ShowPageInfoProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowPageInfoProperty, value)
        End Set
    End Property

    Public Property IsBlockON As Boolean
        Get
            Return GetValue(IsBlockONProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsBlockONProperty, value)
        End Set
    End Property


    
    Public Property IsHighContrast As Boolean
        Get
            Return GetValue(IsHighContrastProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsHighContrastProperty, value)
        End Set
    End Property
    
    Public Property BackColor As Media.Brush
        Get
            Return GetValue(BackColorProperty)
        End Get
        Set(value As Media.Brush)
            SetValue(BackColorProperty, value)
        End Set
    End Property

    Public Property ForeColor As Media.Brush
        Get
            Return GetValue(ForeColorProperty)
        End Get
        Set(value As Media.Brush)
            SetValue(ForeColorProperty, value)
        End Set
    End Property
    Public Property NewFontSize As Integer
        Get
            ' The boxed Integer is unboxed implicitly; it reads 0 until set.
            Return GetValue(NewFontSizeProperty)
        End Get
        Set(value As Integer)
            SetValue(NewFontSizeProperty, value)
        End Set
    End Property

End Class
