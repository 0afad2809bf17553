' Stand-in for CheckListBox of Xceed.Wpf.Toolkit (the Extended WPF Toolkit), which no registry serves.
' A ListBox whose items each show a CheckBox; the checked items are its SelectedItems. SelectedValue is the
' ValueMemberPath values of the checked items, in list order, joined with ","; setting it checks the items
' whose value is in the string. ItemSelectionChanged is raised for each item checked or unchecked.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Namespace Xceed.Wpf.Toolkit
    Public Class CheckListBox
        Inherits ListBox

        Private Const Delimiter As String = ","

        Public Event ItemSelectionChanged As EventHandler(Of Primitives.ItemSelectionChangedEventArgs)

        Public Sub New()
            SelectionMode = SelectionMode.Multiple
        End Sub

        ''' <summary>Property of an item whose value goes into SelectedValue.</summary>
        Public Property ValueMemberPath As String

        ''' <summary>Kept as given; the stand-in keeps the checked state in the list's selection only.</summary>
        Public Property SelectedMemberPath As String

        Public Shadows Property SelectedValue As String
            Get
                Dim values As New List(Of String)
                For Each item As Object In Items
                    If SelectedItems.Contains(item) Then values.Add(ValueOf(item))
                Next
                Return String.Join(Delimiter, values)
            End Get
            Set(value As String)
                Dim wanted As New HashSet(Of String)
                If Not String.IsNullOrEmpty(value) Then
                    For Each part As String In value.Split(Delimiter.ToCharArray())
                        wanted.Add(part.Trim())
                    Next
                End If
                For Each item As Object In Items
                    Dim check As Boolean = wanted.Contains(ValueOf(item))
                    If check AndAlso Not SelectedItems.Contains(item) Then
                        SelectedItems.Add(item)
                    ElseIf Not check AndAlso SelectedItems.Contains(item) Then
                        SelectedItems.Remove(item)
                    End If
                Next
            End Set
        End Property

        Private Function ValueOf(item As Object) As String
            If item Is Nothing Then Return ""
            If String.IsNullOrEmpty(ValueMemberPath) Then Return item.ToString()
            Dim member As PropertyDescriptor = TypeDescriptor.GetProperties(item).Find(ValueMemberPath, True)
            Dim memberValue As Object = If(member Is Nothing, Nothing, member.GetValue(item))
            Return If(memberValue Is Nothing, "", memberValue.ToString())
        End Function

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New CheckListBoxItem
        End Function

        Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
            Return TypeOf item Is CheckListBoxItem
        End Function

        Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            For Each item As Object In e.RemovedItems
                RaiseEvent ItemSelectionChanged(Me, New Primitives.ItemSelectionChangedEventArgs(item, False))
            Next
            For Each item As Object In e.AddedItems
                RaiseEvent ItemSelectionChanged(Me, New Primitives.ItemSelectionChangedEventArgs(item, True))
            Next
        End Sub

        ''' <summary>A list item drawn as a CheckBox whose tick is the item's selection.</summary>
        Private Class CheckListBoxItem
            Inherits ListBoxItem

            Private Shared ReadOnly CheckTemplate As ControlTemplate = MakeTemplate()

            Public Sub New()
                Template = CheckTemplate
            End Sub

            Private Shared Function MakeTemplate() As ControlTemplate
                Dim check As New FrameworkElementFactory(GetType(CheckBox))
                check.SetValue(FrameworkElement.MarginProperty, New Thickness(2))
                check.SetBinding(CheckBox.IsCheckedProperty, New Data.Binding("IsSelected") With {
                    .RelativeSource = Data.RelativeSource.TemplatedParent, .Mode = Data.BindingMode.TwoWay})
                check.AppendChild(New FrameworkElementFactory(GetType(ContentPresenter)))
                Return New ControlTemplate(GetType(ListBoxItem)) With {.VisualTree = check}
            End Function
        End Class
    End Class
End Namespace

Namespace Xceed.Wpf.Toolkit.Primitives
    Public Class ItemSelectionChangedEventArgs
        Inherits EventArgs

        Public Sub New(item As Object, isSelected As Boolean)
            Me.Item = item
            Me.IsSelected = isSelected
        End Sub

        Public ReadOnly Property Item As Object
        Public ReadOnly Property IsSelected As Boolean
    End Class
End Namespace
