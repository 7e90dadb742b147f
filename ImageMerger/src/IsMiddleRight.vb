' Checked-state converter for code 6, which closes the middle row (codes 4–6) in the row-by-row
' grid, at its right column. Convert returns False for every other value, including Nothing.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsMiddleRight
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 6
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True maps back to 6, and any other value returns Nothing rather than a position code.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 6

            Case Else
                Return Nothing
        End Select
    End Function
End Class
