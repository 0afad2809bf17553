' Formats a bound numeric value as a percentage string for display; converting back throws, so it
' only suits one-way bindings.
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Data
Class RoundingConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If (value IsNot Nothing) Then
            Dim number As Double
            If Double.TryParse(value, number) Then
                ' The % pattern multiplies by 100 and keeps up to two decimals, so 0.5 gives "50%"
                ' and 0.1234 gives "12.34%".
                Return Format(number, "0.##%")
            End If
            Return 0
        End If
        Return 0
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
