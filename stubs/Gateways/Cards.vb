' Stand-in gateways: the card checks that both gateway stand-ins make.
Public Module Cards

    ''' <summary>
    ''' True when number is all digits, 12 to 19 of them, and passes the Luhn check.
    ''' </summary>
    Public Function LuhnValid(ByVal number As String) As Boolean
        number = Trim(number)
        If number.Length < 12 OrElse number.Length > 19 OrElse Not number.All(AddressOf Char.IsDigit) Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To number.Length - 1
            Dim digit As Integer = AscW(number(number.Length - 1 - i)) - AscW("0"c)
            If i Mod 2 = 1 Then digit = If(digit * 2 > 9, digit * 2 - 9, digit * 2)
            sum += digit
        Next
        Return sum Mod 10 = 0
    End Function

    ''' <summary>
    ''' True when the month and year (two or four digits) name a month that has not yet ended.
    ''' </summary>
    Public Function ExpiryValid(ByVal month As String, ByVal year As String) As Boolean
        Dim m, y As Integer
        If Not Integer.TryParse(month, m) OrElse Not Integer.TryParse(year, y) OrElse m < 1 OrElse m > 12 _
            OrElse y < 0 OrElse y > 9000 Then Return False
        If y < 100 Then y += 2000
        Return New Date(y, m, 1).AddMonths(1) > Date.Today
    End Function

    ''' <summary>
    ''' A positive amount such as "12.50", or -1 when the text is no such amount.
    ''' </summary>
    Public Function ParseAmount(ByVal text As String) As Decimal
        Dim amount As Decimal
        If Decimal.TryParse(Trim(text), NumberStyles.Number, CultureInfo.InvariantCulture, amount) AndAlso amount > 0 Then Return amount
        Return -1
    End Function

    Public Function Money(ByVal amount As Decimal) As String
        Return amount.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

End Module
