' Stand-in for ChildWindow of WPFToolkit.Extended (the Extended WPF Toolkit), which no registry serves.
' A panel inside the window: hidden until Show, hidden again by Close or its caption's close button; it shows
' Caption in a bar above its content. While a modal one is shown, its sibling elements are disabled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Microsoft.Windows.Controls
    ''' <summary>
    ''' A panel inside the window that Show and Close make visible or collapsed. It has none of the
    ''' toolkit's DialogResult or Closed event. Modality applies only to siblings in the same parent
    ''' Panel.
    ''' </summary>
    Public Class ChildWindow
        Inherits HostedContentControl

        Public Shared ReadOnly CaptionProperty As DependencyProperty =
            DependencyProperty.Register("Caption", GetType(String), GetType(ChildWindow), New PropertyMetadata(""))
        Public Shared ReadOnly IsModalProperty As DependencyProperty =
            DependencyProperty.Register("IsModal", GetType(Boolean), GetType(ChildWindow), New PropertyMetadata(False))

        Private ReadOnly myHost As New Border With {.BorderThickness = New Thickness(1),
            .BorderBrush = SystemColors.ActiveBorderBrush, .Background = SystemColors.WindowBrush}
        Private ReadOnly myDisabledSiblings As New List(Of UIElement)

        Public Sub New()
            Visibility = Visibility.Collapsed
            HorizontalAlignment = HorizontalAlignment.Center
            VerticalAlignment = VerticalAlignment.Center

            Dim captionText As New TextBlock With {.Margin = New Thickness(4, 2, 4, 2), .FontWeight = FontWeights.Bold,
                .VerticalAlignment = VerticalAlignment.Center}
            captionText.SetBinding(TextBlock.TextProperty, New Data.Binding("Caption") With {.Source = Me})
            Dim closeButton As New Button With {.Content = "X", .Padding = New Thickness(5, 0, 5, 0), .Margin = New Thickness(2)}
            AddHandler closeButton.Click, Sub() Close()
            Dim captionBar As New DockPanel With {.Background = SystemColors.ActiveCaptionBrush}
            DockPanel.SetDock(closeButton, Dock.Right)
            captionBar.Children.Add(closeButton)
            captionBar.Children.Add(captionText)

            Dim presenter As New ContentPresenter
            presenter.SetBinding(ContentPresenter.ContentProperty, New Data.Binding("Content") With {.Source = Me})
            Dim layout As New DockPanel
            DockPanel.SetDock(captionBar, Dock.Top)
            layout.Children.Add(captionBar)
            layout.Children.Add(presenter)
            myHost.Child = layout

            SetHost(myHost)
        End Sub

        Public Property Caption As String
            Get
                Return CStr(GetValue(CaptionProperty))
            End Get
            Set(value As String)
                SetValue(CaptionProperty, value)
            End Set
        End Property

        Public Property IsModal As Boolean
            Get
                Return CBool(GetValue(IsModalProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsModalProperty, value)
            End Set
        End Property

        Public Sub Show()
            If Visibility = Visibility.Visible Then Return
            Dim owner As Panel = TryCast(VisualTreeHelper.GetParent(Me), Panel)
            ' Siblings that are already disabled are not recorded here, so Close leaves them
            ' disabled.
            If IsModal AndAlso owner IsNot Nothing Then
                For Each sibling As UIElement In owner.Children
                    If sibling IsNot Me AndAlso sibling.IsEnabled Then
                        sibling.IsEnabled = False
                        myDisabledSiblings.Add(sibling)
                    End If
                Next
            End If
            Visibility = Visibility.Visible
        End Sub

        Public Sub Close()
            For Each sibling As UIElement In myDisabledSiblings
                sibling.IsEnabled = True
            Next
            myDisabledSiblings.Clear()
            Visibility = Visibility.Collapsed
        End Sub
    End Class
End Namespace
