' Stand-in for BarSeries, ColumnSeries and PieSeries of System.Windows.Controls.DataVisualization.Toolkit (the
' WPF Toolkit's charting), which no registry serves. Each holds its data settings for the Chart stand-in;
' being a FrameworkElement inside the chart, ItemsSource="{Binding}" binds against the chart's DataContext.
Imports System.Windows
Imports System.Windows.Data

Namespace System.Windows.Controls.DataVisualization.Charting
    Public MustInherit Class DataSeries
        Inherits FrameworkElement

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(DataSeries), New PropertyMetadata(Nothing))
        Public Shared ReadOnly TitleProperty As DependencyProperty =
            DependencyProperty.Register("Title", GetType(Object), GetType(DataSeries), New PropertyMetadata(Nothing))

        Public Property ItemsSource As IEnumerable
            Get
                Return CType(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property Title As Object
            Get
                Return GetValue(TitleProperty)
            End Get
            Set(value As Object)
                SetValue(TitleProperty, value)
            End Set
        End Property

        Public Property IndependentValuePath As String
        Public Property DependentValuePath As String

        ' Plain properties, not dependency properties, so that "{Binding X}" in XAML hands over the Binding itself.
        Public Property IndependentValueBinding As Binding
        Public Property DependentValueBinding As Binding
    End Class

    Public Class BarSeries
        Inherits DataSeries
    End Class

    Public Class ColumnSeries
        Inherits DataSeries
    End Class

    Public Class PieSeries
        Inherits DataSeries
    End Class
End Namespace
