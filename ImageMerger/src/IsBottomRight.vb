' Checked-state converter for code 9, the last of the nine row-by-row codes (bottom row, third
' column). Convert returns True only for 9 and False for anything else.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsBottomRight
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 9
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The reverse direction is one-way in effect: True gives 9, while False or any other value
    ''' gives Nothing, so no other code is produced.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 9

            Case Else
                Return Nothing
        End Select
    End Function
End Class
