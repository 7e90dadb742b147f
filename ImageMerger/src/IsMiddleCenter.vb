' Converter for position code 5, the centre of the row-by-row 1–9 grid (5 = 1 × 3 + 1 + 1, middle
' row, middle column). Convert answers True only for 5.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsMiddleCenter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 5
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True converts back to 5. False and anything else return Nothing, leaving it to other
    ''' converters to supply a code.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 5

            Case Else
                Return Nothing
        End Select
    End Function
End Class
