' Binding converter between position code 8 and a checked state: Convert yields True only for 8
' and False for any other value, including Nothing. The nine position converters number cells row
' by row (top 1–3, middle 4–6, bottom 7–9), so 8 is the bottom row, middle column.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

<ValueConversion(GetType(Integer), GetType(Boolean))> _
Public NotInheritable Class IsBottomCenter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 8
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only True maps back to 8; False gives Nothing rather than another code.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case True
                Return 8

            Case Else
                Return Nothing
        End Select
    End Function
End Class
