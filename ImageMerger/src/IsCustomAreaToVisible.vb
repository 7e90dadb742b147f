' Maps the integer 1 to Visibility.Visible and every other value, including Nothing, to Collapsed,
' which hides the element and gives up its layout space.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' Converts Int to Visibility
<ValueConversion(GetType(Integer), GetType(Visibility))> _
Public NotInheritable Class IsCustomAreaToVisible
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case 1
                Return Visibility.Visible
            Case Else
                Return Visibility.Collapsed
        End Select
    End Function

    ''' <summary>
    ''' Visible converts back to 1. Collapsed and Hidden both give -1, a value that Convert in turn
    ''' maps to Collapsed, so a round trip keeps the element hidden.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case Visibility.Visible
                Return 1

            Case Else
                Return -1

        End Select
    End Function
End Class
