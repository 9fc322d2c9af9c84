' Stand-in for Peter Blum's date package (DateTextBox and its compare validator): only the members this application calls.
Imports System.Globalization

Namespace PeterBlum.PetersDatePackage
    ' A text box holding a date written with xDateTimeFormatInfo (its ShortDatePattern; "d MMM yyyy" and
    ' "d MMMM yyyy" with its month names are read too).
    Public Class BaseDateTextBox
        Inherits TextBox
        Private _dtfi As DateTimeFormatInfo
        Public Property xDateTimeFormatInfo As DateTimeFormatInfo
            Get
                Return If(_dtfi, CultureInfo.CurrentCulture.DateTimeFormat)
            End Get
            Set(ByVal value As DateTimeFormatInfo)
                _dtfi = value
            End Set
        End Property
        ' The date in Text, or Nothing when empty or not a date.
        Protected Function ParseText() As Date?
            Dim d As Date, f As DateTimeFormatInfo = xDateTimeFormatInfo
            If DateTime.TryParseExact(Trim(Text), {f.ShortDatePattern, "d MMM yyyy", "d MMMM yyyy", "d/M/yyyy"}, f, DateTimeStyles.AllowWhiteSpaces, d) OrElse
               DateTime.TryParse(Trim(Text), f, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            Return Nothing
        End Function
    End Class

    Public Class DateTextBox
        Inherits BaseDateTextBox
        ' The entered date (Date.MinValue when empty); setting Date.MinValue empties the box.
        Public Property xDate As Date
            Get
                Return ParseText().GetValueOrDefault(Date.MinValue)
            End Get
            Set(ByVal value As Date)
                Text = IIf(value = Date.MinValue, "", value.ToString(xDateTimeFormatInfo.ShortDatePattern, xDateTimeFormatInfo))
            End Set
        End Property
        Public ReadOnly Property xIsEmpty As Boolean
            Get
                Return Not ParseText().HasValue
            End Get
        End Property
    End Class

    ' Valid when either box is empty or ControlToValidate's date is on or after ControlToCompare's (Operator
    ' GreaterThanEqual, the one the application sets).
    Public Class DateTextBoxCompareValidator
        Inherits BaseValidator
        Public Property ControlToCompare As String
        Public Property [Operator] As ValidationCompareOperator
        Public Sub New()
            EnableClientScript = False
        End Sub
        Protected Overrides Function EvaluateIsValid() As Boolean
            Dim a As DateTextBox = TryCast(NamingContainer.FindControl(ControlToValidate), DateTextBox)
            Dim b As DateTextBox = TryCast(NamingContainer.FindControl(ControlToCompare), DateTextBox)
            If a Is Nothing OrElse b Is Nothing OrElse a.xIsEmpty OrElse b.xIsEmpty Then Return True
            Return Date.Compare(a.xDate, b.xDate) >= 0
        End Function
    End Class
End Namespace
