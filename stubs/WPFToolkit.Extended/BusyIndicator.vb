' Stand-in for BusyIndicator of WPFToolkit.Extended (the Extended WPF Toolkit), which no registry serves.
' It keeps its content shown; while IsBusy is True it lays a "Please wait..." note over it and disables it.
Imports System.Windows
Imports System.Windows.Controls

Namespace Microsoft.Windows.Controls
    ''' <summary>
    ''' Unlike the toolkit's overlay, IsBusy only shows a plain text note and disables the content
    ''' at once; BusyContent and the DisplayAfter delay are not offered.
    ''' </summary>
    Public Class BusyIndicator
        Inherits HostedContentControl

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
            SetHost(myHost)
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
    End Class
End Namespace
