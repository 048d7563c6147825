''' <summary>
''' The rules that label stylesheets rely on through urn:LabelXsltExtensions.
''' </summary>
Public Class LabelXsltExtensionsTests

    Private ReadOnly m_lxeExtensions As New LabelXsltExtensions()

    <Fact>
    Public Sub CheckDigitWeighsTheDigitBesideItByThree()
        ' Each expected digit follows the weights 3 and 1 taken in turn from the rightmost digit
        ' leftwards. For 9638507 that is 7×3 + 0×1 + 5×3 + 8×1 + 3×3 + 6×1 + 9×3 = 86, and (10 −
        ' 86 mod 10) mod 10 = 4.
        Assert.Equal("4", m_lxeExtensions.CheckDigit("9638507"))
        Assert.Equal("3", m_lxeExtensions.CheckDigit("629104150021"))
        Assert.Equal("7", m_lxeExtensions.CheckDigit("0000000012345"))
        Assert.Equal("1", m_lxeExtensions.CheckDigit("00001234567890123"))
        ' Inputs of 7, 12, 13 and 17 digits succeed, but a three-digit input must throw.
        Assert.ThrowsAny(Of Exception)(Function() m_lxeExtensions.CheckDigit("123"))
    End Sub

    <Fact>
    Public Sub GS1FieldFormatsEachKindOfApplicationIdentifier()
        ' For 01 the value is zero-padded to 13 digits and its check digit is appended, giving
        ' 0000000012345 then 7. For 00 the value is padded to 17 digits, and the check digit is 1,
        ' as on the line above.
        Assert.Equal("0100000000123457", m_lxeExtensions.GS1Field("01", "12345"))
        Assert.Equal("00000012345678901231", m_lxeExtensions.GS1Field("00", "1234567890123"))
        ' Variable-length fields get a trailing È. An empty or Nothing value yields no field at
        ' all, so the identifier is dropped too.
        Assert.Equal("10LOT7È", m_lxeExtensions.GS1Field("10", "LOT7"))
        Assert.Equal(String.Empty, m_lxeExtensions.GS1Field("10", ""))
        Assert.Equal(String.Empty, m_lxeExtensions.GS1Field("21", Nothing))
        ' An ISO date becomes a two-digit year, then the month and the day.
        Assert.Equal("17260304", m_lxeExtensions.GS1Field("17", "2026-03-04"))
        ' The last identifier digit sets the decimal places, so 12.5 × 100 = 1250, padded to six
        ' digits.
        Assert.Equal("3102001250", m_lxeExtensions.GS1Field("3102", "12.5"))
        Assert.Equal("40200000000000001234", m_lxeExtensions.GS1Field("402", "1234"))
        Assert.Equal("403ABCÈ", m_lxeExtensions.GS1Field("403", "ABC"))
        ' An identifier the extension does not handle must throw rather than pass through.
        Assert.ThrowsAny(Of Exception)(Function() m_lxeExtensions.GS1Field("99", "X"))
    End Sub

    <Fact>
    Public Sub GS1DecimalIsSixDigitsWithoutSeparatorInAnyCulture()
        Dim ciCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' Under de-DE the comma is the decimal separator, and 12,5 must still give 001250.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal("3102001250", m_lxeExtensions.GS1Field("3102", "12,5"))
        Finally
            ' The culture is restored in Finally, so later tests on this thread keep the original
            ' culture.
            Threading.Thread.CurrentThread.CurrentCulture = ciCulture
        End Try
        ' 12345.67 × 100 = 1234567 has seven digits, which cannot fit the six-digit field.
        Assert.ThrowsAny(Of Exception)(Function() m_lxeExtensions.GS1Field("3102", "12345.67"))
    End Sub

End Class
