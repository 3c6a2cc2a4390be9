Imports CalraRia

''' CalraRia's application-mode messages.
Public Class MessageTests

    <Fact>
    Public Sub Report_LineGivesItsFieldsAndEachChannelsMillivolts()
        ' AD1-AD4 = 10 FF 7D 00 with low bits 1, -, 3, 2 (B1): AD2 is unused.
        Dim objDat As New clsDataPresentationAscii(":01810701C881234567000002000BB800050F10FF7D00B148")
        Dim objFmt As clsDataFormatSimple = objDat.objFormat
        Dim objPay As clsDataPayloadIO_0x81 = objFmt.objPayload

        Assert.Equal(1, objFmt.byDstAddr)
        Assert.Equal(&H81, objFmt.byCmd)
        Assert.Equal(&H81234567UI, objPay.iAddrSender)
        Assert.Equal(200, objPay.byLQI)
        Assert.Equal(3000, objPay.iVolt)
        Assert.Equal(5, objPay.iBtnMask)
        Assert.Equal(15, objPay.iBtnUsedMask)
        ' The expected values follow from the comment above: each 8-bit reading is shifted left 2
        ' and joined with its low bits, then multiplied by 4. So 0x10 with 1 gives 65 and then
        ' 260, 0x7D with 3 gives 503 and then 2012, and 0x00 with 2 gives 8. Unused AD2 reads
        ' 0xFFFF.
        Assert.Equal(New Integer() {260, &HFFFF, 2012, 8}, {objPay(0), objPay(1), objPay(2), objPay(3)})
        ' ToString returns the exact text the object was built from.
        Assert.Equal(":01810701C881234567000002000BB800050F10FF7D00B148", objDat.ToString())
    End Sub

    <Fact>
    Public Sub Report_LineThatCannotBeReadHasNoFormat()
        ' Each line breaks the good report in one way: the last checksum digit is raised by one,
        ' the leading colon is dropped, or a non-hex Z is put in the payload. Each case leaves
        ' objFormat Nothing instead of throwing.
        Assert.Null(New clsDataPresentationAscii(":01810701C881234567000002000BB800050F10FF7D00B149").objFormat)
        Assert.Null(New clsDataPresentationAscii("01810701C881234567000002000BB800050F10FF7D00B148").objFormat)
        Assert.Null(New clsDataPresentationAscii(":01810701C8812345670000020Z0BB800050F10FF7D00B148").objFormat)
        ' A report cut short, whose bytes still sum to 0.
        Assert.Null(New clsDataPresentationAscii(":0181017D").objFormat)
    End Sub
End Class
