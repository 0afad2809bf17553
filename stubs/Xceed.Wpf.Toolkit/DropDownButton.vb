' Stand-in for DropDownButton of Xceed.Wpf.Toolkit (the Extended WPF Toolkit), which no registry serves.
' A button showing Content; a click opens DropDownContent in a popup below it, a click outside closes it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Namespace Xceed.Wpf.Toolkit
    Public Class DropDownButton
        Inherits Button

        Public Shared ReadOnly DropDownContentProperty As DependencyProperty =
            DependencyProperty.Register("DropDownContent", GetType(Object), GetType(DropDownButton),
                                        New PropertyMetadata(Nothing, AddressOf OnDropDownContentChanged))

        Private ReadOnly myPopup As New Popup With {.Placement = PlacementMode.Bottom, .StaysOpen = False}

        Public Sub New()
            myPopup.PlacementTarget = Me
            Dim presenter As New ContentPresenter
            presenter.SetBinding(ContentPresenter.ContentProperty, New Data.Binding("DropDownContent") With {.Source = Me})
            myPopup.Child = presenter
            ' While the popup is open the button ignores the mouse, so the click that closes the popup
            ' does not open it again.
            AddHandler myPopup.Opened, Sub() IsHitTestVisible = False
            AddHandler myPopup.Closed, Sub() IsHitTestVisible = True
        End Sub

        Public Property DropDownContent As Object
            Get
                Return GetValue(DropDownContentProperty)
            End Get
            Set(value As Object)
                SetValue(DropDownContentProperty, value)
            End Set
        End Property

        Private Shared Sub OnDropDownContentChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            ' The drop-down content belongs to the button's logical tree, so it inherits from the button.
            Dim button As DropDownButton = DirectCast(d, DropDownButton)
            If e.OldValue IsNot Nothing Then button.RemoveLogicalChild(e.OldValue)
            If e.NewValue IsNot Nothing Then button.AddLogicalChild(e.NewValue)
        End Sub

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            myPopup.IsOpen = Not myPopup.IsOpen
        End Sub
    End Class
End Namespace
