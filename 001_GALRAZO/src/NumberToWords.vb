' Turns amounts into text in two ways: as English words ending in " Only", and as grouped numerals
' with a fixed number of decimals. ToCurrencyWords splits the amount's text at the decimal point.
' It words the whole part through ToWordsWithThousands, which gives the last three digits to
' ToWordsHundreds and the digits above them to ToWordsPairs. All three take single words and scale
' words from LookupWord. FormatAmount formats a Double in the culture picked by
' AppGlobals.DefaultInfoSettings.FormatCurrency. The long run of one-line functions after it
' forwards to FormatAmount, FormatBalanceDrCr or SqlFormatter's FormatCompanyDate under the names
' other files call. The wording routines work on the digits' text, so string lengths and digit
' positions decide which path runs.
Imports System.Globalization

Module NumberToWords
    ''' <summary>
    ''' The codes FormatAmount compares AppGlobals.DefaultInfoSettings.FormatCurrency with: 0 picks
    ''' Indian grouping and 1 picks British. They are Public fields, not constants, so FormatAmount
    ''' uses whatever values they hold at the time of the call.
    ''' </summary>
    Public CurrencyFormatIndian As Integer = 0
    Public CurrencyFormatBritish As Integer = 1

    ''' <summary>
    ''' Joins text to itself count times; a count of 0 or less returns "". ToWordsPairs uses it to
    ''' build the zeros of a scale value, e.g. Repeat("0", 2) gives "00".
    ''' </summary>
    Public Function Repeat(ByVal text As String, ByVal count As Integer) As String
        Dim result As String = ""
        For index As Integer = 1 To count
            result = result & text
        Next
        Return result
    End Function

    ''' <summary>
    ''' Words an amount as currencyName, the whole part, then " and " with fractionName and the
    ''' fraction words when the fraction is not zero, then " Only". Only two fraction digits are
    ''' used: 12.5 reads its fraction as "50", Fifty, and 12.345 as "34", cut rather than rounded.
    ''' For 1234.5 the whole part "1234" becomes One Thousand Two Hundred Thirty Four and the
    ''' fraction "50" becomes Fifty.
    ''' </summary>
    Public Function ToCurrencyWords(ByVal amount As Decimal, ByVal currencyName As String, ByVal fractionName As String) As String
        Dim result As String
        ' CStr writes the current culture's decimal separator, and the split below looks only for
        ' ".", so a fraction is found only where that separator is a point.
        Dim whole As String = CStr(amount)
        Dim fraction As String
        Dim words As String
        ' InStr returns the 1-based position of the point, and any nonzero position counts as
        ' True, so this branch runs whenever the text holds a point.
        If InStr(1, whole, ".") Then
            fraction = Mid(whole, InStr(1, whole, ".") + 1)
            ' A single fraction digit is tenths, so "5" is padded to "50" and worded as fifty
            ' hundredths.
            If Len(fraction) = 1 Then
                fraction = fraction & "0"
            End If
            If Len(fraction) > 2 Then
                fraction = Mid(fraction, 1, 2)
            End If
            ' whole keeps everything before the point, including a leading "-" for a negative
            ' amount; ToWordsWithThousands then words the absolute value.
            whole = Mid(whole, 1, InStr(1, whole, ".") - 1)
            ' IIf evaluates both arms before choosing, so ToWordsHundreds runs on the fraction
            ' even when it is "00". The test fraction > 0 compares the text as a number, so "00"
            ' adds nothing, while "05" adds " and ", fractionName and Five.
            words = IIf(whole = 1, currencyName, currencyName) & " " & ToWordsWithThousands(CDbl(whole)) & IIf(fraction > 0, " and " & fractionName & " " & ToWordsHundreds(CDbl(fraction)), "")
        Else
            ' With no point there is no fraction to word; Trim removes the spaces the wording
            ' routines leave at the ends of the whole-part words.
            words = IIf(whole = 1, currencyName, currencyName) & " " & Trim(ToWordsWithThousands(CDbl(whole)))
        End If
        result = words & " Only"
        Return result
    End Function

    ''' <summary>
    ''' The last three digits are worded as hundreds and the rest in Indian groups, so 1234567 is
    ''' Twelve Lakh Thirty Four Thousand Five Hundred Sixty Seven. A negative amount is worded as
    ''' its absolute value, as ToWordsHundreds words it.
    ''' </summary>
    Public Function ToWordsWithThousands(ByVal amount As Decimal) As String
        ' Math.Abs drops the sign before the digits are counted, so -1234 splits into "1" and
        ' "234". A whole number is expected, because a point in the text would be counted as a
        ' digit position.
        Dim digits As String = CStr(Math.Abs(amount))
        If Len(digits) <= 3 Then
            ' Three digits or fewer need no scale word; 999 gives Nine Hundred Ninety Nine.
            Return ToWordsHundreds(CDbl(digits))
        Else
            ' Mid(digits, 1, Len - 3) takes everything above the hundreds and Mid(digits, Len - 2)
            ' takes the last three digits. For 12345678 these are "12345", worded One Crore Twenty
            ' Three Lakh Forty Five Thousand, and "678", worded Six Hundred Seventy Eight.
            Return ToWordsPairs(CDbl(Mid(digits, 1, Len(digits) - 3))) & " " & ToWordsHundreds(CDbl(Mid(digits, Len(digits) - 2)))
        End If
    End Function

    ''' <summary>
    ''' Words the digits above the hundreds in Indian groups, read from the left: a lone leading
    ''' digit when the length is odd, then two-digit pairs, each followed by the scale word for its
    ''' place. The scale value is 1, then one zero per remaining digit, then "000" for the hundreds
    ''' already split off. With "1234", pair "12" has two digits after it, giving 100000, Lakh; pair
    ''' "34" gives 1000, Thousand.
    ''' </summary>
    Public Function ToWordsPairs(ByVal amount As Decimal) As String
        Dim result As String
        Dim part As String = ""
        Dim words As String = ""
        Dim digits As String = CStr(amount)
        ' An odd length leaves one digit alone at the top. With "12345" the leading "1" gets 1 &
        ' "0000" & "000" = 10000000, which LookupWord words as Crore.
        If Len(digits) Mod 2 <> 0 Then
            ' part is a String, so the Double from CDbl is turned back into text and compared with
            ' "0"; a zero group adds neither its number nor its scale word.
            part = CDbl(Mid(digits, 1, 1))
            If part <> "0" Then
                words = LookupWord(CDec(part))
                part = CDbl("1" & Repeat("0", Len(digits) - 1) & "000")
                words = words & " " & LookupWord(CDec(part))
            End If
            ' Mid from position 2 drops the lone digit, so the loop below starts on a pair
            ' boundary.
            digits = Mid(digits, 2)
        End If
        ' Len of "" is 0, which While reads as False, so the loop ends once Mid(digits, 3) has
        ' consumed every pair.
        While Len(digits)
            ' CDbl drops a leading zero, so a pair such as "05" is worded as Five.
            part = CDbl(Mid(digits, 1, 2))
            If part <> "0" Then
                words = words & " " & ToWordsHundreds(CDec(part))
                ' The scale values LookupWord knows stop at 10000000 (Crore), so the prefix this
                ' routine words with scale words is at most five digits long.
                part = CDbl("1" & Repeat("0", Len(digits) - 2) & "000")
                words = words & " " & LookupWord(CDec(part))
            End If
            digits = Mid(digits, 3)
        End While
        ' Each pair is added as " " & its words, so the result starts with a space when the first
        ' group is a pair.
        result = words
        Return result
    End Function

    ''' <summary>
    ''' Words 0 to 999. A third digit becomes "X Hundred"; the last one or two digits are worded as
    ''' one word up to 20 and as tens plus units above 20. One- and two-digit values start with a
    ''' space, e.g. 34 gives " Thirty Four". Four or more digits match neither test and give "".
    ''' </summary>
    Public Function ToWordsHundreds(ByVal amount As Decimal) As String
        Const HundredWord As String = "Hundred"
        Dim result As String
        Dim words As String = ""
        Dim digit As String = ""
        Dim digits As String
        ' The sign is dropped first so the digit counts below see digits only; -7 is worded as
        ' Seven.
        If amount < 0 Then
            amount = amount * -1
        End If
        digits = CStr(amount)
        ' A hundreds digit here is never 0, since CStr writes no leading zeros.
        If Len(digits) = 3 Then
            digit = CDbl(Mid(digits, 1, 1))
            words = LookupWord(CDec(digit)) & " " & HundredWord
            ' Mid with a length past the end returns the rest of the text, so "234" leaves "34",
            ' and "105" leaves "05", which CDbl reads as 5 and words as Five.
            digits = Mid(digits, 2, Len(digits))
        End If
        If Len(digits) <= 2 Then
            ' LookupWord has a single word for every value from 0 to 20, so these need no split. 0
            ' gives "", which leaves only the space, as after "One Hundred" for 100.
            If CDbl(digits) >= 0 And CDbl(digits) <= 20 Then
                words = words & " " & LookupWord(CDbl(digits))
            Else
                ' Above 20, a "0" is appended to the tens digit to find Thirty to Ninety, and the
                ' units digit is looked up alone; 40 gives Forty followed by the empty word for 0.
                words = words & " " & LookupWord(CDbl(Mid(digits, 1, 1) & "0")) & " " & LookupWord(CDbl(Mid(digits, 2, 1)))
            End If
        End If
        result = words
        Return result
    End Function

    ''' <summary>
    ''' Returns the English word for an exact table value: 1 to 20, the tens 30 to 90, and the scale
    ''' values 100, 1000, 100000 and 10000000. 0 and every other value give "", and the callers
    ''' depend on that to add no word. The table is rebuilt on every call and searched from the top.
    ''' </summary>
    Public Function LookupWord(ByVal amount As Decimal) As String
        Dim table(31, 1) As Object
        Dim index As Integer
        Dim result As String = ""
        ' Row 0 maps 0 to the empty word, so a zero units digit or a zero group adds no text.
        table(0, 0) = 0
        table(0, 1) = ""
        table(1, 0) = 1
        table(1, 1) = "One"
        table(2, 0) = 2
        table(2, 1) = "Two"
        table(3, 0) = 3
        table(3, 1) = "Three"
        table(4, 0) = 4
        table(4, 1) = "Four"
        table(5, 0) = 5
        table(5, 1) = "Five"
        table(6, 0) = 6
        table(6, 1) = "Six"
        table(7, 0) = 7
        table(7, 1) = "Seven"
        table(8, 0) = 8
        table(8, 1) = "Eight"
        table(9, 0) = 9
        table(9, 1) = "Nine"
        table(10, 0) = 10
        table(10, 1) = "Ten"
        table(11, 0) = 11
        table(11, 1) = "Eleven"
        table(12, 0) = 12
        table(12, 1) = "Twelve"
        table(13, 0) = 13
        table(13, 1) = "Thirteen"
        table(14, 0) = 14
        table(14, 1) = "Fourteen"
        table(15, 0) = 15
        table(15, 1) = "Fifteen"
        table(16, 0) = 16
        table(16, 1) = "Sixteen"
        table(17, 0) = 17
        table(17, 1) = "Seventeen"
        table(18, 0) = 18
        table(18, 1) = "Eighteen"
        table(19, 0) = 19
        table(19, 1) = "Nineteen"
        table(20, 0) = 20
        table(20, 1) = "Twenty"
        table(21, 0) = 30
        table(21, 1) = "Thirty"
        table(22, 0) = 40
        table(22, 1) = "Forty"
        table(23, 0) = 50
        table(23, 1) = "Fifty"
        table(24, 0) = 60
        table(24, 1) = "Sixty"
        table(25, 0) = 70
        table(25, 1) = "Seventy"
        table(26, 0) = 80
        table(26, 1) = "Eighty"
        table(27, 0) = 90
        table(27, 1) = "Ninety"
        ' "Hundred" is here for 100, although ToWordsHundreds writes that word from its own
        ' constant.
        table(28, 0) = 100
        table(28, 1) = "Hundred"
        table(29, 0) = 1000
        table(29, 1) = "Thousand"
        ' 100000 and 10000000 are the values ToWordsPairs builds as 1 followed by zeros for the
        ' Lakh and Crore places.
        table(30, 0) = 100000
        table(30, 1) = "Lakh"
        table(31, 0) = 10000000
        table(31, 1) = "Crore"
        ' UBound with no dimension argument gives the first dimension's upper bound, 31, so every
        ' row can be checked. The stored Integer is compared late-bound with the Decimal amount,
        ' and the loop stops at the first match.
        For index = 0 To UBound(table)
            If amount = table(index, 0) Then
                result = table(index, 1)
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Formats amount with the given number of decimals in the grouping the company setting picks.
    ''' The commas in the pattern only switch grouping on; the group sizes come from the culture. So
    ''' 1234567.891 with 2 decimals gives 12,34,567.89 under hi-IN and 1,234,567.89 under en-GB,
    ''' with ToString rounding the last place.
    ''' </summary>
    Public Function FormatAmount(ByVal amount As Double, Optional ByVal decimals As Double = 2.0R) As String
        Dim text As String = CStr(amount)
        text = CStr(amount)
        ' Both texts are replaced by "0.00", so a NaN amount prints as zero rather than as its
        ' name.
        If text = "NaN" Or text = "-1.#IND" Then
            text = "0.00"
        End If
        ' Val reads the number at the start of the text; an amount that reads as 0 becomes "0.00",
        ' which CDbl below turns back into 0.
        If Val(text) = 0 Then
            text = "0.00"
        End If
        amount = CDbl(text)
        Dim zeros As String = ""
        ' Adds one "0" for each whole step from 1 up to decimals: 2 gives "00", and 2.5 also gives
        ' "00" because the counter stops once it passes 2.5.
        If decimals > 0 Then
            For index As Double = 1.0R To decimals
                zeros = zeros + "0"
            Next
        Else
            ' Zero and negative counts get one placeholder so the pattern still ends in ".0". Only
            ' an exact 0 is reformatted below, so a negative count keeps one decimal place.
            zeros = "0"
        End If
        ' A setting that matches neither field leaves text as the plain CStr result of the amount.
        If AppGlobals.DefaultInfoSettings.FormatCurrency = CurrencyFormatIndian Then
            ' CreateSpecificCulture builds a new culture object on each call; its group sizes,
            ' group separator and decimal separator shape the text.
            text = amount.ToString("##,##,##,##,##,##,##,##0." & zeros, CultureInfo.CreateSpecificCulture("hi-IN"))
        ElseIf AppGlobals.DefaultInfoSettings.FormatCurrency = CurrencyFormatBritish Then
            text = amount.ToString("##,##,##,##,##,##,##,##0." & zeros, CultureInfo.CreateSpecificCulture("en-GB"))
        End If
        ' For 0 decimals, the one-decimal text goes to this module's FormatNumber with no digits
        ' after the point. That converts the text back to a number and groups it by the current
        ' culture, not by the one chosen above.
        If decimals = 0 Then
            text = FormatNumber(text, CInt(decimals))
        End If
        Return text
    End Function

    ' The names the report and print files call FormatAmount by. myFormat and Format2 also show a
    ' date, as FormatCompanyDate does.
    Public Function ConvDec(ByVal amount As Double, ByVal decimals As Double) As String
        ' Every name in this run takes decimals without a default and passes both values on
        ' unchanged. Each returns FormatAmount's text and leaves the caller's number as it was.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CurrencyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function DecimalPoint(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function F2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Format2 is overloaded by argument type: a Double with a decimals count is formatted as an
    ''' amount, and a lone Date goes to FormatCompanyDate in SqlFormatter, which, as a module
    ''' member, is reachable without qualification.
    ''' </summary>
    Public Function Format2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Format_Num(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format_Number(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format_Qty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatAmount2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatAmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDecimals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDecimalString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDecimalValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatFigure(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatFloat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatNum(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatNumberDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatQuantity(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function frmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function funcFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function gcn(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetDecimalString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetQtyDecimalFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function gFormatNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function gRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Math_Round(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function MathRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' myFormat has the same pair of overloads as Format2, so the types of the arguments decide
    ''' whether an amount or a date is shown.
    ''' </summary>
    Public Function myFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function myFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function MyRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumberFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumToStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundAmount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundAmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundDouble(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundOff(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundS(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundToDecimalPlace(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Val2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Val2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ValueInDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Unlike the names around it, Ccur can be called with the amount alone and then formats it
    ''' with 2 decimals, as FormatAmount does.
    ''' </summary>
    Public Function Ccur(ByVal amount As Double, Optional ByVal decimals As Double = 2.0R) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConRupee(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Rup_1(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvD(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvDecimalDigits_DCCurrencies(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Rounded(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Str2Dbl(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GF2DBRND(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatNumberStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function pSetDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Micro2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format11CurrencyWithoutSymbols(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CurrencyDP(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Showqty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CurrToStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetDoubleRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvertwithDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format_Quantity_Decimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function gNF(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Qty2QtyStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function funcStockQtyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function LedAmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The digits come out as FormatAmount writes them; nothing in this call changes their script.
    ''' </summary>
    Public Function ArabicDigit2HindiString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatDouble(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetToDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundQtyToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Get_Rounded_Value_With_Refondment_check(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function fGetDisplayFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatQtyNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function DisplayDigitType(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Cur2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function funcRoundDb(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The value reaches FormatAmount as it is, so ToString there rounds the last decimal to the
    ''' nearest value.
    ''' </summary>
    Public Function getRoundDown(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetDoubleRoundDB(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvertNumberToAmountFormated(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Roundnew(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function format_s(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Qty2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumberRoundStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatIndianNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Dis_Amount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function g_RoundDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function QtyDP(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Showpricedecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function QtyToStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function g_RoundDecValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CommaCut(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetDisplayFormatCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Get_Rounded_Qty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CurrDisplay(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumberFormating(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function fmtNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetDisplayFormatQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ReturnDecimalPointQtyDisplayStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Fn_Decimal_Currency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetLineTotalformonlist(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvDouble(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ToDouble(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ActualQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Rounding(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' A balance as the account reports show it: the amount without its sign in the company's
    ''' currency decimals, then " Dr" for a debit (below zero, as master1 and tran2 keep debits) or
    ''' " Cr" for a credit; zero shows as the amount alone. Caption is the amount label the
    ''' reports hand over with it, and keeps its text.
    ''' </summary>
    Public Function FormatBalanceDrCr(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        ' Math.Abs keeps the minus sign out of the text, since the suffix shows the side. With 2
        ' currency decimals under the Indian setting, -123456.7 gives 1,23,456.70 Dr.
        Dim text As String = FormatAmount(Math.Abs(amount), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
        If amount < 0 Then Return text & " Dr"
        If amount > 0 Then Return text & " Cr"
        Return text
    End Function
    ' The names the account reports call FormatBalanceDrCr by.
    Public Function ToCurrentFormat2(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        ' Each of these names passes the Label on to FormatBalanceDrCr and returns its text
        ' unchanged.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function Value2Rupees(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function ChangeNumericData(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function convAmt2FstDispFormat(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function GetObjVal(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function Fn_Add_Amt_Format_Report(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function FIND_LBLM(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function DispAmnt(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    ''' <summary>
    ''' Visual Basic names ignore case, so this and changeNumericFormat further down are overloads
    ''' of one name. A Label as the second argument picks this Dr/Cr form; a number picks the plain
    ''' FormatAmount form.
    ''' </summary>
    Public Function ChangeNumericFormat(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function Amount2StringDr_Cr(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function

    ' More names the account reports call FormatAmount by.
    Public Function toamount(ByVal amount As Double, ByVal decimals As Double) As String
        ' This run also forwards amount and decimals unchanged, and decimals has no default, so
        ' every call must supply it.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatingDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format_Unknown_Unit_To_String(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function convAmt2StdFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatFromQtyDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function adjDblStrin(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundQty2String(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NewNewFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The numeric overload of ChangeNumericFormat: no Dr or Cr suffix is added, and a negative
    ''' amount keeps its minus sign.
    ''' </summary>
    Public Function changeNumericFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function LRset(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function numFldProcess(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' FormatNumber reached as NumberToWords.FormatNumber: Visual Basic's own, unchanged (a module
    ''' member stands for every unqualified call too, so it keeps VB's signature and result).
    ''' </summary>
    Public Function FormatNumber(ByVal Expression As Object, Optional ByVal NumDigitsAfterDecimal As Integer = -1, Optional ByVal IncludeLeadingDigit As TriState = TriState.UseDefault, Optional ByVal UseParensForNegativeNumbers As TriState = TriState.UseDefault, Optional ByVal GroupDigits As TriState = TriState.UseDefault) As String
        ' Qualified with Microsoft.VisualBasic.Strings because an unqualified FormatNumber here
        ' would resolve to this same module member and call itself without end.
        Return Microsoft.VisualBasic.Strings.FormatNumber(Expression, NumDigitsAfterDecimal, IncludeLeadingDigit, UseParensForNegativeNumbers, GroupDigits)
    End Function
    Public Function funcCurrformat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FormatThePaise(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>FormatAmount as the VAT purchase report reaches it (NumberToWords.db2).</summary>
    Public Function db2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvDBLtoSTR(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundText(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' The names the pending order, challan and job work reports (MixReport2) call FormatAmount by.
    Public Function New_Fn(ByVal amount As Double, ByVal decimals As Double) As String
        ' The MixReport2 names forward unchanged, so their output changes only through
        ' FormatAmount and the company's currency-format setting.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function moneyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ToStringQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function modGetQtyPercision(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function funcGetRateDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Fn(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetQtyDecimalFormat_Challan(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ReverseSignValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FF(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Math5(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function variant_round(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function mynumFormatter(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Fix_g(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Val2Amt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundNumVB(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundNum(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Sgn_F2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function frmtCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' The names MixReport2's pending job work, order, quotation and returnable reports call FormatAmount by.
    Public Function GetDecimalStringCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ReplaceNumericWithCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' CurrenyFormat is spelled differently from CurrencyFormat above, so the two are separate
    ''' members that give the same result.
    ''' </summary>
    Public Function CurrenyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function UprRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Numerals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function GetNumeral(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvDBL(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function RoundFmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Value2Amount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function giveformat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Format_Renamed(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function cFrmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function NumFmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ToDoubleRoundmeInGeneral(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ConvertToTwoDecimal_Total(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function FltQty2STr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function QuantityDisplay(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function convert_amonut_string_from_decimalpoint_setting(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' The names the voucher print fields (PrintFuntions) call FormatAmount by.
    Public Function Chk4Dec(ByVal amount As Double, ByVal decimals As Double) As String
        ' The print-field names behave as the rest: a zero amount still comes back with the
        ' decimals asked for, e.g. 0 with 3 gives 0.000, and 0 with 0 gives 0.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function AmountDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function CurrencyDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
End Module
