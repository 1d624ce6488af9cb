' Code-behind for a WPF control that moves six controls (Start, Pause, Resume, Stop, SpeedSlider,
' ProgressSlider) between idle, running and paused enabled-states and exposes four dependency
' properties that bind two-way by default. The Click handlers set each state directly.
' AnimComplete and Progress can also be driven from bindings: the shared callback forwards their
' changed values to the CLR setters, which update the controls. SpeedSlider writes its value into
' Speed.
Imports System.Windows
Imports System.Windows.Media.Animation

Partial Public Class AnimControl
    ''' <summary>
    ''' The shared callback has no branch for BeginStrb, so a change to it only updates the property
    ''' value and nothing in this class reacts.
    ''' </summary>
    Public Shared BeginStrbProperty As DependencyProperty =
        DependencyProperty.Register("BeginStrb", GetType(System.String), GetType(AnimControl),
                                    New FrameworkPropertyMetadata("bst", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                                  New PropertyChangedCallback(
                                                                      AddressOf AnimPropertyChanged)))

    ''' <summary>
    ''' The default is written 1.0, not 1, since registration checks it against the Double type.
    ''' </summary>
    Public Shared SpeedProperty As DependencyProperty =
    DependencyProperty.Register("Speed", GetType(System.Double), GetType(AnimControl),
                                New FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                              New PropertyChangedCallback(
                                                                      AddressOf AnimPropertyChanged)))

    ''' <summary>
    ''' The property system raises the callback only on a real change, so a bound True that arrives
    ''' while the value is already True does not reset the controls.
    ''' </summary>
    Public Shared AnimCompleteProperty As DependencyProperty =
    DependencyProperty.Register("AnimComplete", GetType(System.Boolean), GetType(AnimControl),
                                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                              New PropertyChangedCallback(
                                                                      AddressOf AnimPropertyChanged)))

    ''' <summary>
    ''' The default is 1.0, while Stop_Click and completion move ProgressSlider to 0.
    ''' </summary>
    Public Shared ProgressProperty As DependencyProperty =
    DependencyProperty.Register("Progress", GetType(System.Double), GetType(AnimControl),
                                New FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                              New PropertyChangedCallback(
                                                                      AddressOf AnimPropertyChanged)))

    ''' <summary>
    ''' The starting enabled-state matches the idle state that Stop_Click and completion set.
    ''' </summary>
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Start.IsEnabled = True
        Pause.IsEnabled = False
        [Resume].IsEnabled = False
        [Stop].IsEnabled = False
        SpeedSlider.IsEnabled = True
        ProgressSlider.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Running state: Speed is locked because SpeedSlider is disabled, and ProgressSlider becomes
    ''' usable.
    ''' </summary>
    Private Sub Start_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Start.Click
        Start.IsEnabled = False
        Pause.IsEnabled = True
        [Resume].IsEnabled = False
        [Stop].IsEnabled = True
        SpeedSlider.IsEnabled = False
        ProgressSlider.IsEnabled = True

    End Sub

    Private Sub Pause_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Pause.Click
        Start.IsEnabled = False
        Pause.IsEnabled = False
        [Resume].IsEnabled = True
        [Stop].IsEnabled = True
        SpeedSlider.IsEnabled = False
        ProgressSlider.IsEnabled = False
        ' Clearing the flag here means a later True is a change, so it raises the callback and
        ' triggers the reset.
        AnimComplete = False
    End Sub

    ''' <summary>
    ''' This sets exactly the running state that Start_Click sets.
    ''' </summary>
    Private Sub Resume_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles [Resume].Click
        Start.IsEnabled = False
        Pause.IsEnabled = True
        [Resume].IsEnabled = False
        [Stop].IsEnabled = True
        SpeedSlider.IsEnabled = False
        ProgressSlider.IsEnabled = True
    End Sub

    Private Sub Stop_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles [Stop].Click
        Start.IsEnabled = True
        Pause.IsEnabled = False
        [Resume].IsEnabled = False
        [Stop].IsEnabled = False
        SpeedSlider.IsEnabled = True
        ProgressSlider.IsEnabled = False
        ' Only the slider is zeroed; the Progress property keeps its last value.
        ProgressSlider.Value = 0

    End Sub

    Public Property BeginStrb As String
        Get
            ' GetValue returns Object, and the getters rely on VB's implicit conversion to the
            ' declared type.
            Return GetValue(BeginStrbProperty)
        End Get
        Set(value As String)
            SetValue(BeginStrbProperty, value)
        End Set
    End Property

    Public Property Speed As Double
        Get
            Return GetValue(SpeedProperty)
        End Get
        Set(value As Double)
            SetValue(SpeedProperty, value)

        End Set
    End Property

    Public Property AnimComplete As Boolean
        Get
            Return GetValue(AnimCompleteProperty)
        End Get
        Set(value As Boolean)
            ' When this setter is called directly, SetValue fires the callback, which calls this
            ' setter again. That nested SetValue stores an equal value, so no further callback
            ' follows, and the reset block runs once in each call.
            SetValue(AnimCompleteProperty, value)
            ' Completion returns the controls to the same idle state that Stop_Click sets. A value
            ' set by binding or SetValue reaches here through AnimPropertyChanged.
            If value Then
                Start.IsEnabled = True
                Pause.IsEnabled = False
                [Resume].IsEnabled = False
                [Stop].IsEnabled = False
                SpeedSlider.IsEnabled = True
                ProgressSlider.IsEnabled = False
                ProgressSlider.Value = 0

            End If
        End Set
    End Property

    Public Property Progress As Double
        Get
            Return GetValue(ProgressProperty)
        End Get
        Set(value As Double)
            SetValue(ProgressProperty, value)
            ' Like the completion reset, a bound value reaches here through the callback.
            ProgressSlider.Value = value
        End Set
    End Property

    ''' <summary>
    ''' All four properties share this callback; AnimComplete and Progress pass a changed value
    ''' on to their setters, so bound values update the controls too.
    ''' </summary>
    Private Shared Sub AnimPropertyChanged(d As DependencyObject,
                                           e As DependencyPropertyChangedEventArgs)
        If e.Property Is AnimCompleteProperty Then CType(d, AnimControl).AnimComplete = e.NewValue
        ' Progress set from a binding reaches the setter here and moves ProgressSlider to match.
        If e.Property Is ProgressProperty Then CType(d, AnimControl).Progress = e.NewValue
    End Sub
    Private Sub SpeedSlider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SpeedSlider.ValueChanged

        ' The slider can only change Speed while it is enabled, which is the idle state. Speed has
        ' no branch in the callback, so the new value only flows out through the binding.
        Speed = SpeedSlider.Value

    End Sub
End Class
