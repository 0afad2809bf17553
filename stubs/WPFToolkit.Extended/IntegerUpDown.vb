' Stand-in for IntegerUpDown of WPFToolkit.Extended (the Extended WPF Toolkit), which no registry serves.
' A TextBox holding a whole number: Value (Nothing when empty) is clamped to Minimum..Maximum and kept in step
' with Text; the Up and Down arrow keys step it by one. ValueChanged is raised when Value changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Microsoft.Windows.Controls
    ''' <summary>
    ''' Unlike the toolkit's IntegerUpDown, which is a templated control with its own text box and
    ''' spinner buttons, this stub derives from TextBox and draws no buttons.
    ''' </summary>
    Public Class IntegerUpDown
        Inherits TextBox

        Public Shared ReadOnly ValueProperty As DependencyProperty =
            DependencyProperty.Register("Value", GetType(Integer?), GetType(IntegerUpDown),
                                        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                                      AddressOf OnValueChanged, AddressOf CoerceValueToRange))
        Public Shared ReadOnly MinimumProperty As DependencyProperty =
            DependencyProperty.Register("Minimum", GetType(Integer), GetType(IntegerUpDown),
                                        New PropertyMetadata(Integer.MinValue, AddressOf OnRangeChanged))
        Public Shared ReadOnly MaximumProperty As DependencyProperty =
            DependencyProperty.Register("Maximum", GetType(Integer), GetType(IntegerUpDown),
                                        New PropertyMetadata(Integer.MaxValue, AddressOf OnRangeChanged))
        Public Shared ReadOnly ValueChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
                                             GetType(RoutedPropertyChangedEventHandler(Of Object)), GetType(IntegerUpDown))

        Private myTextFromValue As Boolean

        Public Property Value As Integer?
            Get
                Return CType(GetValue(ValueProperty), Integer?)
            End Get
            Set(value As Integer?)
                SetValue(ValueProperty, value)
            End Set
        End Property

        Public Property Minimum As Integer
            Get
                Return CInt(GetValue(MinimumProperty))
            End Get
            Set(value As Integer)
                SetValue(MinimumProperty, value)
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return CInt(GetValue(MaximumProperty))
            End Get
            Set(value As Integer)
                SetValue(MaximumProperty, value)
            End Set
        End Property

        Public Custom Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)
            AddHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                [AddHandler](ValueChangedEvent, handler)
            End AddHandler
            RemoveHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                [RemoveHandler](ValueChangedEvent, handler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
                Me.RaiseEvent(e)
            End RaiseEvent
        End Event

        Private Shared Function CoerceValueToRange(d As DependencyObject, baseValue As Object) As Object
            If baseValue Is Nothing Then Return Nothing
            Dim upDown As IntegerUpDown = DirectCast(d, IntegerUpDown)
            Return CType(Math.Max(upDown.Minimum, Math.Min(upDown.Maximum, CInt(baseValue))), Integer?)
        End Function

        Private Shared Sub OnRangeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            d.CoerceValue(ValueProperty)
        End Sub

        Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim upDown As IntegerUpDown = DirectCast(d, IntegerUpDown)
            ' While the user types, the text stays as typed; it is rewritten when focus leaves.
            If Not upDown.IsKeyboardFocusWithin Then upDown.ShowValue()
            upDown.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Object)(e.OldValue, e.NewValue, ValueChangedEvent))
        End Sub

        Private Sub ShowValue()
            Dim current As Integer? = Value
            Dim shown As String = If(current.HasValue, current.Value.ToString(), "")
            If Text <> shown Then
                myTextFromValue = True
                Text = shown
                myTextFromValue = False
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            If myTextFromValue Then Return
            Dim number As Integer
            If String.IsNullOrWhiteSpace(Text) Then
                Value = Nothing
            ElseIf Integer.TryParse(Text.Trim(), number) Then
                Value = number
            End If
            If Not IsKeyboardFocusWithin Then ShowValue()
        End Sub

        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnLostKeyboardFocus(e)
            ShowValue()
        End Sub

        ''' <summary>
        ''' Stepping is fixed at one and reached only by the Up and Down keys here, whereas the
        ''' toolkit's IntegerUpDown steps by its Increment property.
        ''' </summary>
        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            If e.Key = Key.Up OrElse e.Key = Key.Down Then
                Dim current As Integer? = Value
                If Not current.HasValue Then
                    Value = If(Minimum = Integer.MinValue, 0, Minimum)
                ElseIf e.Key = Key.Up AndAlso current.Value < Maximum Then
                    Value = current.Value + 1
                ElseIf e.Key = Key.Down AndAlso current.Value > Minimum Then
                    Value = current.Value - 1
                End If
                ShowValue()
                SelectAll()
                e.Handled = True
            End If
        End Sub
    End Class
End Namespace
