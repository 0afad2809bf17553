' Stand-in for ColorPickerDialog of the ColorPicker sample assembly (Microsoft.Samples.CustomControls), which
' no registry serves. A small dialog window built in code: red, green and blue sliders, a preview, OK and Cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Microsoft.Samples.CustomControls
    Public Class ColorPickerDialog
        Inherits Window

        Private ReadOnly mySliders(2) As Slider
        Private ReadOnly myPreview As New Border With {.Height = 40, .Margin = New Thickness(0, 6, 0, 6),
            .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1)}

        Public Sub New()
            Title = "Select Color"
            SizeToContent = SizeToContent.WidthAndHeight
            ResizeMode = ResizeMode.NoResize
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            ShowInTaskbar = False

            Dim layout As New StackPanel With {.Margin = New Thickness(10), .Width = 260}
            Dim names() As String = {"Red", "Green", "Blue"}
            For i As Integer = 0 To 2
                Dim row As New DockPanel With {.Margin = New Thickness(0, 2, 0, 2)}
                Dim label As New TextBlock With {.Text = names(i), .Width = 45, .VerticalAlignment = VerticalAlignment.Center}
                Dim number As New TextBlock With {.Width = 30, .TextAlignment = TextAlignment.Right,
                    .VerticalAlignment = VerticalAlignment.Center}
                mySliders(i) = New Slider With {.Minimum = 0, .Maximum = 255, .IsSnapToTickEnabled = True, .TickFrequency = 1,
                    .VerticalAlignment = VerticalAlignment.Center}
                number.SetBinding(TextBlock.TextProperty, New Data.Binding("Value") With {.Source = mySliders(i)})
                AddHandler mySliders(i).ValueChanged, Sub() myPreview.Background = New SolidColorBrush(SelectedColor)
                DockPanel.SetDock(label, Dock.Left)
                DockPanel.SetDock(number, Dock.Right)
                row.Children.Add(label)
                row.Children.Add(number)
                row.Children.Add(mySliders(i))
                layout.Children.Add(row)
            Next
            layout.Children.Add(myPreview)

            Dim okButton As New Button With {.Content = "OK", .IsDefault = True, .Width = 75, .Margin = New Thickness(2)}
            AddHandler okButton.Click, Sub() DialogResult = True
            Dim cancelButton As New Button With {.Content = "Cancel", .IsCancel = True, .Width = 75, .Margin = New Thickness(2)}
            Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
            buttons.Children.Add(okButton)
            buttons.Children.Add(cancelButton)
            layout.Children.Add(buttons)

            Content = layout
            StartingColor = Colors.Black
        End Sub

        ''' <summary>The colour the sliders start at.</summary>
        Public WriteOnly Property StartingColor As Color
            Set(value As Color)
                mySliders(0).Value = value.R
                mySliders(1).Value = value.G
                mySliders(2).Value = value.B
                myPreview.Background = New SolidColorBrush(SelectedColor)
            End Set
        End Property

        ''' <summary>The colour the sliders show (opaque).</summary>
        Public ReadOnly Property SelectedColor As Color
            Get
                ' The sliders cover only red, green and blue, so this colour is always opaque and
                ' the alpha given to StartingColor is dropped, unlike the sample's picker, which
                ' also keeps an alpha channel.
                Return Color.FromRgb(CByte(mySliders(0).Value), CByte(mySliders(1).Value), CByte(mySliders(2).Value))
            End Get
        End Property
    End Class
End Namespace
