''' <summary>
''' Class of extension methods to be called from XSL-Ts used for processing of ValtaTia labels.
''' </summary>
Public Class LabelXsltExtensions

    ''' <summary>
    ''' Appended after every variable-length value so the reader can tell where that field ends.
    ''' Fixed-length fields never get it.
    ''' </summary>
    Private Const EAN128_FIELD_TERMINATOR As String = "È"

    ''' <summary>
    ''' Return a new string left-padded with zeros to a specified total length.
    ''' </summary>
    ''' <param name="intLength">Length to pad to.</param>
    ''' <param name="strValue">Source string.</param>
    ''' <returns>String value.</returns>
    Public Function PadLeftZero(ByVal intLength As Integer, _
                                ByVal strValue As String) As String

        ' If strValue is already intLength or longer, PadLeft returns it unchanged, so this never
        ' shortens. A Nothing value throws.
        Return strValue.PadLeft(intLength, "0")

    End Function

    ''' <summary>
    ''' Return a new string truncated at the end to a specified total length.
    ''' </summary>
    ''' <param name="intLength">Length to truncate to.</param>
    ''' <param name="strValue">Source string.</param>
    ''' <returns>String value.</returns>
    Public Function TruncEnd(ByVal intLength As Integer, _
                             ByVal strValue As String) As String

        ' A Nothing strValue throws here. Values at or under intLength are returned as they are.
        If strValue.Length > intLength Then
            Return strValue.Substring(0, intLength)
        Else
            Return strValue
        End If

    End Function

    ''' <summary>
    ''' Format a specified value as a GS1 field.
    ''' </summary>
    ''' <param name="strAICode">GS1 application identifier.</param>
    ''' <param name="strValue">Value of the field.</param>
    ''' <returns>String value.</returns>
    Public Function GS1Field(ByVal strAICode As String, _
                             ByVal strValue As String) As String

        Dim strAI As String
        Dim dtGS1Date As DateTime
        Dim decGS1Decimal As Decimal
        Dim intGS1DecimalPlaces As Integer
        Dim strGS1FurtherClassification As String

        ' A missing value gives an empty result for every AI, so the stylesheet can pass optional
        ' fields without testing them first.
        If strValue Is Nothing Then
            Return String.Empty
        End If

        ' strAICode must have at least two characters or Substring throws. Families that read
        ' further characters need three (40, 42) or four (31–36, 70, 80–82).
        strAI = strAICode.Substring(0, 2)
        ' An AI prefix not listed throws rather than returning empty, so an unknown code stops the
        ' label instead of printing a wrong field.
        Select Case strAI
            Case "00"   ' SSCC
                ' An empty value is not filtered here. It becomes seventeen zeros plus a check
                ' digit.
                Return strAICode & GS1EAN(strValue, 18)
            Case "01", "02" ' GTIN
                Return strAICode & GS1EAN(strValue, 14)
            Case "10" ' Batch/Lot
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case "11", "12", "13", "15", "17" ' Manufacture/Expiry/Best Before Dates
                ' Parsed with the current culture's date rules. Text that does not parse drops the
                ' field rather than throwing.
                If DateTime.TryParse(strValue, dtGS1Date) Then
                    Return strAICode & GS1Date(dtGS1Date)
                Else
                    Return String.Empty
                End If
            Case "20" ' Product Variant
                If strValue.Length > 0 Then
                    Return strAICode & GS1Fixed(strValue, 2)
                Else
                    Return String.Empty
                End If
            Case "21", "22", "23", "24", "25", "30" ' Varible length strings
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case "31", "32", "33", "34", "35", "36" ' Decimal-fixed-amount length strings
                ' The fourth AI character gives the decimal places. For example, AI "3102" with
                ' "12.5" gives "12.50", then "1250", then "001250". Decimal.TryParse follows the
                ' current culture.
                If Decimal.TryParse(strValue, decGS1Decimal) AndAlso _
                    Integer.TryParse(strAICode.Substring(3, 1), intGS1DecimalPlaces) Then
                    Return strAICode & GS1Decimal(decGS1Decimal, intGS1DecimalPlaces)
                Else
                    Return String.Empty
                End If
            Case "37" ' Count
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case "39" ' Currency
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case "40" ' Order and shipment references
                If strValue.Length > 0 Then
                    ' The third AI character picks the format within the 40 family.
                    strGS1FurtherClassification = strAICode.Substring(2, 1)
                    Select Case strGS1FurtherClassification
                        Case "0", "1", "3" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case "2" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 17)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "41" ' Location numbers
                If strValue.Length > 0 Then
                    Return strAICode & GS1Fixed(strValue, 13)
                Else
                    Return String.Empty
                End If
            Case "42" ' Postal codes and countries
                If strValue.Length > 0 Then
                    ' The third AI character splits postal codes (variable) from three-character
                    ' country codes.
                    strGS1FurtherClassification = strAICode.Substring(2, 1)
                    Select Case strGS1FurtherClassification
                        Case "0", "1", "3" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case "2", "4", "5", "6" ' Country codes
                            Return strAICode & GS1Fixed(strValue, 3)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "70" ' Further product data
                If strValue.Length > 0 Then
                    ' The 70, 80, 81 and 82 families are told apart by the third and fourth AI
                    ' characters.
                    strGS1FurtherClassification = strAICode.Substring(2, 2)
                    Select Case strGS1FurtherClassification
                        Case "01" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 13)
                        Case "02", "04", "30", "31", "32", "33", "34", "35", "36", "37", "38", "39" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case "03" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 10)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "80" ' Further identifiers
                If strValue.Length > 0 Then
                    strGS1FurtherClassification = strAICode.Substring(2, 2)
                    Select Case strGS1FurtherClassification
                        Case "01" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 14)
                        Case "02", "03", "04", "07", "08", "20" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case "05" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 6)
                        Case "06", "18" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 18)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "81" ' Coupon codes
                If strValue.Length > 0 Then
                    strGS1FurtherClassification = strAICode.Substring(2, 2)
                    Select Case strGS1FurtherClassification
                        Case "00" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 6)
                        Case "01" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 10)
                        Case "02" ' Fixed length
                            Return strAICode & GS1Fixed(strValue, 2)
                        Case "10" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "82" ' Extended data
                If strValue.Length > 0 Then
                    strGS1FurtherClassification = strAICode.Substring(2, 2)
                    Select Case strGS1FurtherClassification
                        Case "00" ' Variable length
                            Return strAICode & GS1Variable(strValue)
                        Case Else
                            Throw New Exception("AI code " & strAICode & " is not understood.")
                    End Select
                Else
                    Return String.Empty
                End If
            Case "90" ' Internal Utility
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case "91" ' Application Creator
                If strValue.Length > 0 Then
                    Return strAICode & GS1Variable(strValue)
                Else
                    Return String.Empty
                End If
            Case Else
                Throw New Exception("AI code " & strAICode & " is not understood.")
        End Select

    End Function

    ''' <summary>
    ''' Brings a value to exactly intLength characters, with the check digit last.
    ''' </summary>
    Private Function GS1EAN(ByVal strValue As String, _
                            ByVal intLength As Integer) As String

        ' Shorter values are zero-padded to intLength - 1 before the check digit is worked out.
        ' For example, "12345" for GTIN becomes "0000000012345" plus its digit.
        If strValue.Length < (intLength - 1) Then
            Return strValue.PadLeft(intLength - 1, "0") & CheckDigit(strValue.PadLeft(intLength - 1, "0"))
        ElseIf strValue.Length = (intLength - 1) Then
            Return strValue & CheckDigit(strValue)
        ElseIf strValue.Length = intLength Then
            Return strValue
        Else
            ' Longer values keep their first intLength characters, and no check digit is
            ' recomputed.
            Return strValue.Substring(0, intLength)
        End If

    End Function

    Private Function GS1Fixed(ByVal strValue As String, _
                              ByVal intLength As Integer) As String

        ' Longer values lose characters from the end. Shorter ones get leading zeros, even when
        ' the value is not numeric.
        If strValue.Length > intLength Then
            Return strValue.Substring(0, intLength)
        Else
            Return strValue.PadLeft(intLength, "0")
        End If

    End Function

    Private Function GS1Variable(ByVal strValue As String) As String

        Return strValue & EAN128_FIELD_TERMINATOR

    End Function

    Private Function GS1Decimal(ByVal decValue As Decimal, _
                                ByVal intPlaces As Integer) As String

        ' For example, 12.5 with two places gives "12.50" and then "1250", whatever the culture's
        ' decimal separator.
        Dim strValue As String = decValue.ToString("F" & intPlaces, Globalization.CultureInfo.InvariantCulture).Replace(".", "")
        ' GS1 decimal fields are six digits. Shorter results are zero-padded on the left, and
        ' longer ones do not fit, so the label stops rather than print a wrong amount.
        If strValue.Length <= 6 Then
            Return New String("0", 6 - strValue.Length) & strValue
        Else
            Throw New Exception("Value " & decValue & " does not fit a six-digit GS1 decimal field.")
        End If

    End Function

    Private Function GS1Date(ByVal dValue As DateTime) As String

        ' Two-digit year, and the time of day is dropped.
        Return dValue.ToString("yyMMdd")

    End Function

    ''' <summary>
    ''' Return a string formatted for currency.
    ''' </summary>
    ''' <param name="decValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatCurrency(ByVal decValue As Decimal) As String

        ' The currency symbol and separators come from the current culture.
        Return decValue.ToString("C2")

    End Function

    ''' <summary>
    ''' Return a string formatted for weight.
    ''' </summary>
    ''' <param name="decValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatWeight(ByVal decValue As Decimal) As String

        ' Always three decimals, with the culture's group separator.
        Return decValue.ToString("N3")

    End Function

    ''' <summary>
    ''' Return a string formatted for long date representation.
    ''' </summary>
    ''' <param name="dValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatDateLong(ByVal dValue As DateTime) As String

        ' In .NET custom formats "/" is the culture's date separator, not a literal slash. "dddd"
        ' is the culture's full day name.
        Return dValue.ToString("dddd, dd/MM/yyyy")

    End Function

    ''' <summary>
    ''' Return a string formatted for short date representation.
    ''' </summary>
    ''' <param name="dValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatDateShort(ByVal dValue As DateTime) As String

        Return dValue.ToString("dd/MM/yyyy")

    End Function

    ''' <summary>
    ''' Return a string formatted for long date-time representation.
    ''' </summary>
    ''' <param name="dValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatDateTimeLong(ByVal dValue As DateTime) As String

        ' The two spaces between the date and the time are printed as written. The hour is on the
        ' 12-hour clock, as the AM/PM designator that follows it says.
        Return dValue.ToString("dddd, dd/MM/yyyy  hh:mm tt")

    End Function

    ''' <summary>
    ''' Return a string formatted for short date-time representation.
    ''' </summary>
    ''' <param name="dValue">Value to format.</param>
    ''' <returns>String.</returns>
    Public Function FormatDateTimeShort(ByVal dValue As DateTime) As String

        ' "/" and ":" are replaced by the culture's date and time separators.
        Return dValue.ToString("dd/MM/yyyy HH:mm")

    End Function

    ''' <summary>
    ''' Public so stylesheets can call it directly. The supported input lengths are 7, 11, 12, 13
    ''' and 17 digits.
    ''' </summary>
    Public Function CheckDigit(ByVal strBarcode As String) As String
        ' This function calculates the check digit.
        ' The length of the string argument must be one
        ' character less than the desired barcode length.
        ' The 1, 2, 3, 4 position of this string matches
        ' the 2, 3, 4, 5 position of the completed barcode. 

        Dim intArray(strBarcode.Length - 1) As Integer
        Dim i As Integer
        For i = 0 To strBarcode.Length - 1
            ' Int32.Parse throws on any non-digit, so the input must be all digits.
            intArray(i) = Int32.Parse(strBarcode.Chars(i))
        Next i

        Dim intCheckSum As Integer

        ' Switches on the finished barcode length. Any other length throws.
        Select Case strBarcode.Length + 1
            Case 8 ' EAN-JAN 8  
                ' Multiply value of each position by
                ' weight factor "3" or "1" alternately
                ' beginning with the first position
                For i = 0 To intArray.Length - 1
                    If Not String.IsNullOrEmpty(intArray(i)) Then
                        If (i And 1) = 0 Then
                            intCheckSum += (intArray(i) * 3)
                        Else
                            intCheckSum += (intArray(i) * 1)
                        End If
                    End If
                Next
            Case 12 ' UPC  
                ' Multiply value of each position by
                ' weight factor "3" or "1" alternately
                ' beginning with the first position
                For i = 0 To intArray.Length - 1
                    If Not String.IsNullOrEmpty(intArray(i)) Then
                        If (i And 1) = 0 Then
                            intCheckSum += (intArray(i) * 3)
                        Else
                            intCheckSum += (intArray(i) * 1)
                        End If
                    End If
                Next
            ' The weights start with 1 here because the input has an even length. In every case
            ' the digit next to the check digit gets weight 3.
            Case 13 ' EAN-JAN 13  
                ' Multiply value of each position by
                ' weight factor "1" or "3" alternately
                ' beginning with the first position
                For i = 0 To intArray.Length - 1
                    If Not String.IsNullOrEmpty(intArray(i)) Then
                        If (i And 1) = 0 Then
                            intCheckSum += (intArray(i) * 1)
                        Else
                            intCheckSum += (intArray(i) * 3)
                        End If
                    End If
                Next
            Case 14 ' Shipping Container Code 
                ' Multiply value of each position by
                ' weight factor "3" or "1" alternately
                ' beginning with the first position
                For i = 0 To intArray.Length - 1
                    If Not String.IsNullOrEmpty(intArray(i)) Then
                        If (i And 1) = 0 Then
                            intCheckSum += (intArray(i) * 3)
                        Else
                            intCheckSum += (intArray(i) * 1)
                        End If
                    End If
                Next
            Case 18 ' Extension Code
                ' Multiply value of each position by
                ' weighting factor "3" or "1" alternately
                ' beginning with the first position
                For i = 0 To intArray.Length - 1
                    If Not String.IsNullOrEmpty(intArray(i)) Then
                        If (i And 1) = 0 Then
                            intCheckSum += (intArray(i) * 3)
                        Else
                            intCheckSum += (intArray(i) * 1)
                        End If
                    End If
                Next
            Case Else
                Throw New Exception("Invalid pre-check-digit barcode length.")
        End Select
        ' Take modulus 10 of the total sum
        Dim intResult As Integer = intCheckSum Mod 10
        ' Subtract the modulus from 10 to get the check digit.
        ' Change 10 to 0 (ZERO)
        If intResult > 0 Then
            intResult = 10 - intResult
        End If
        Return intResult.ToString("F0")
    End Function

End Class
