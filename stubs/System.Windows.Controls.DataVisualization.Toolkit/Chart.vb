' Stand-in for Chart of System.Windows.Controls.DataVisualization.Toolkit (the WPF Toolkit's charting), which
' no registry serves. It draws no chart: it holds its series (its XAML content), passes its DataContext on
' to them, and shows its Title with the titles of its series below it.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace System.Windows.Controls.DataVisualization.Charting
    ''' <summary>
    ''' Keeps its series as logical children so that the chart's DataContext reaches their bindings.
    ''' It draws only a bold Title with one line per series Title below it, and rebuilds those lines
    ''' on each change to Series. Unlike the toolkit's Chart, it draws no plot area, axes or legend.
    ''' </summary>
    <ContentProperty("Series")>
    Public Class Chart
        Inherits Control

        Public Shared ReadOnly TitleProperty As DependencyProperty =
            DependencyProperty.Register("Title", GetType(Object), GetType(Chart), New PropertyMetadata(Nothing))
        ''' <summary>
        ''' LegendTitle is stored but never displayed in this stub, because no legend is built.
        ''' </summary>
        Public Shared ReadOnly LegendTitleProperty As DependencyProperty =
            DependencyProperty.Register("LegendTitle", GetType(Object), GetType(Chart), New PropertyMetadata(Nothing))

        Private ReadOnly mySeries As New ObservableCollection(Of DataSeries)
        Private ReadOnly myHost As New StackPanel
        Private ReadOnly mySeriesTitles As New StackPanel

        Public Sub New()
            Dim titleText As New TextBlock With {.FontWeight = FontWeights.Bold, .FontSize = 14,
                .HorizontalAlignment = HorizontalAlignment.Center, .Margin = New Thickness(4)}
            titleText.SetBinding(TextBlock.TextProperty, New Data.Binding("Title") With {.Source = Me})
            myHost.Children.Add(titleText)
            myHost.Children.Add(mySeriesTitles)
            AddHandler mySeries.CollectionChanged, AddressOf OnSeriesChanged
            Template = New ControlTemplate(GetType(Chart))
            AddVisualChild(myHost)
        End Sub

        Public Property Title As Object
            Get
                Return GetValue(TitleProperty)
            End Get
            Set(value As Object)
                SetValue(TitleProperty, value)
            End Set
        End Property

        Public Property LegendTitle As Object
            Get
                Return GetValue(LegendTitleProperty)
            End Get
            Set(value As Object)
                SetValue(LegendTitleProperty, value)
            End Set
        End Property

        Public ReadOnly Property Series As Collection(Of DataSeries)
            Get
                Return mySeries
            End Get
        End Property

        Private Sub OnSeriesChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' The series are logical children of the chart, so its DataContext reaches their bindings.
            If e.OldItems IsNot Nothing Then
                For Each old As DataSeries In e.OldItems
                    RemoveLogicalChild(old)
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each added As DataSeries In e.NewItems
                    AddLogicalChild(added)
                Next
            End If
            mySeriesTitles.Children.Clear()
            For Each one As DataSeries In mySeries
                Dim seriesTitle As New TextBlock With {.HorizontalAlignment = HorizontalAlignment.Center}
                seriesTitle.SetBinding(TextBlock.TextProperty, New Data.Binding("Title") With {.Source = one})
                mySeriesTitles.Children.Add(seriesTitle)
            Next
        End Sub

        Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
            Get
                Return mySeries.GetEnumerator()
            End Get
        End Property

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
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
