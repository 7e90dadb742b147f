' Converter for position code 1, the first cell of the row-by-row grid (top row, left column).
' Convert returns True only for 1, and False for any other value or Nothing.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsTopLeft
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 1
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True converts back to 1. Every other value, False included, returns Nothing and no code.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 1

            Case Else
                Return Nothing
        End Select
    End Function
End Class
