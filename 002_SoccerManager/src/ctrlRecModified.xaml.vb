Imports System.Windows.Controls

''' <summary>
''' All drawing lives in the XAML canvas; this class only loads it.
''' </summary>
Public Class ctrlRecModified
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
