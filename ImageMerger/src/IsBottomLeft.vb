' Converts position code 7 to True and every other value to False. With codes numbered row by row
' from 1 at the top left, 7 = 2 × 3 + 1 is the first cell of the third row.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsBottomLeft
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 7
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True converts back to 7; any other value, including False, returns Nothing instead of a
    ''' code.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 7

            Case Else
                Return Nothing
        End Select
    End Function
End Class
