' Stand-in for the third-party AMS.TextBox controls, which cannot be downloaded.
' Written for this project from how its forms use NumericTextBox and
' AlphanumericTextBox; it is not the original library and has only the members
' those forms need.

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace AMS.TextBox

    ''' <summary>A text box that accepts only typed input forming a valid number.</summary>
    Public Class NumericTextBox
        Inherits System.Windows.Forms.TextBox

        Public Property AllowNegative As Boolean = True
        Public Property DigitsInGroup As Integer = 0
        Public Property Flags As Integer = 0
        Public Property MaxDecimalPlaces As Integer = 4
        ''' <summary>Largest number of digits before the decimal separator; 0 or less means no limit.</summary>
        Public Property MaxWholeDigits As Integer = 9
        Public Property Prefix As String = ""
        Public Property RangeMax As Double = Double.MaxValue
        Public Property RangeMin As Double = Double.MinValue

        ''' <summary>The text as a number in the current culture; 0 when the text is empty or not a number.</summary>
        Public Property [Double]() As Double
            Get
                Dim value As Double
                If System.Double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, value) Then
                    Return value
                End If
                Return 0
            End Get
            Set(value As Double)
                Text = value.ToString(CultureInfo.CurrentCulture)
            End Set
        End Property

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return

            Dim proposed As String = Text.Remove(SelectionStart, SelectionLength) _
                                         .Insert(SelectionStart, e.KeyChar.ToString())
            If Not IsValidInput(proposed) Then e.Handled = True
        End Sub

        ' True when text is a number, or the start of one, that the settings allow.
        Private Function IsValidInput(text As String) As Boolean
            Dim format As NumberFormatInfo = NumberFormatInfo.CurrentInfo
            Dim pattern As String = "^"
            If AllowNegative Then pattern &= "(" & Regex.Escape(format.NegativeSign) & ")?"
            pattern &= If(MaxWholeDigits > 0, "[0-9]{0," & MaxWholeDigits & "}", "[0-9]*")
            If MaxDecimalPlaces > 0 Then
                pattern &= "(" & Regex.Escape(format.NumberDecimalSeparator) & "[0-9]{0," & MaxDecimalPlaces & "})?"
            End If
            pattern &= "$"
            Return Regex.IsMatch(text, pattern)
        End Function

    End Class

    ''' <summary>A text box that refuses typed characters listed in InvalidChars.</summary>
    Public Class AlphanumericTextBox
        Inherits System.Windows.Forms.TextBox

        Public Property Flags As Integer = 0
        Public Property InvalidChars As Char() = New Char() {}

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse InvalidChars Is Nothing Then Return
            If Array.IndexOf(InvalidChars, e.KeyChar) >= 0 Then e.Handled = True
        End Sub

    End Class

End Namespace
