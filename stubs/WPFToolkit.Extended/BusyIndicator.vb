' Stand-in for BusyIndicator of WPFToolkit.Extended (the Extended WPF Toolkit), which no registry serves.
' It keeps its content shown; while IsBusy is True it lays a "Please wait..." note over it and disables it.
Imports System.Windows
Imports System.Windows.Controls

Namespace Microsoft.Windows.Controls
    Public Class BusyIndicator
        Inherits ContentControl

        Public Shared ReadOnly IsBusyProperty As DependencyProperty =
            DependencyProperty.Register("IsBusy", GetType(Boolean), GetType(BusyIndicator),
                                        New PropertyMetadata(False, AddressOf OnIsBusyChanged))

        Private ReadOnly myHost As New Grid
        Private ReadOnly myPresenter As New ContentPresenter
        Private ReadOnly myBusyNote As New TextBlock With {.Text = "Please wait...", .Visibility = Visibility.Collapsed,
            .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Top}

        Public Sub New()
            myPresenter.SetBinding(ContentPresenter.ContentProperty, New Data.Binding("Content") With {.Source = Me})
            myHost.Children.Add(myPresenter)
            myHost.Children.Add(myBusyNote)
            Template = New ControlTemplate(GetType(BusyIndicator))
            AddVisualChild(myHost)
        End Sub

        Public Property IsBusy As Boolean
            Get
                Return CBool(GetValue(IsBusyProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsBusyProperty, value)
            End Set
        End Property

        Private Shared Sub OnIsBusyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim busy As BusyIndicator = DirectCast(d, BusyIndicator)
            busy.myBusyNote.Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)
            busy.myPresenter.IsEnabled = Not CBool(e.NewValue)
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Media.Visual
            Return myHost
        End Function

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            myHost.Measure(constraint)
            Return myHost.DesiredSize
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            myHost.Arrange(New Rect(arrangeBounds))
            Return arrangeBounds
        End Function
    End Class
End Namespace
