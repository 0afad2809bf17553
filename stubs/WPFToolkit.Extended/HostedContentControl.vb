' Part of the stand-in for WPFToolkit.Extended (the Extended WPF Toolkit), which no registry serves: what
' BusyIndicator and ChildWindow share. Each is drawn as one element it builds around its content.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Microsoft.Windows.Controls
    Public MustInherit Class HostedContentControl
        Inherits ContentControl

        Private myHost As FrameworkElement

        ''' <summary>
        ''' The element drawn for this control, in place of a template.
        ''' </summary>
        Protected Sub SetHost(ByVal host As FrameworkElement)
            myHost = host
            Template = New ControlTemplate(Me.GetType())
            AddVisualChild(host)
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return If(myHost Is Nothing, 0, 1)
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
