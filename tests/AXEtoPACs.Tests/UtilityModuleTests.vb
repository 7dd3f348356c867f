''' <summary>
''' Calls the shared helper functions directly, with no form: checking and padding an IP address,
''' checking numeric text, finding a string in a sorted array, and splitting off the first part of a
''' string.
''' </summary>
Public Class UtilityModuleTests

    <Fact>
    Public Sub VerifyIPAddress_PadsGoodAddressAndRefusesBadOnes()
        Dim outIP As String = Nothing, outNum As UInt32, errMsg As String = Nothing
        ' A good address comes back with each octet padded to three digits. outNum is the octets
        ' read as one big-endian number: 10×16777216 + 1 = 167772161.
        Assert.True(FCN_VerifyIPAddress("10.0.0.1", outIP, outNum, errMsg))
        Assert.Equal("010.000.000.001", outIP)
        Assert.Equal(167772161UI, outNum)
        Assert.Equal("", errMsg)

        ' The bad cases are an octet over 255, three parts, a lone minus and an overflowing octet.
        ' Each one clears outIP.
        For Each bad As String In {"10.0.256.1", "10.0.1", "10.0.0.-", "-.0.0.1", "10.0.0.99999999999"}
            Assert.False(FCN_VerifyIPAddress(bad, outIP, outNum, errMsg))
            Assert.Equal("", outIP)
            Assert.StartsWith("The Remote IP Address must be in the form xxx.xxx.xxx.xxx", errMsg)
        Next
    End Sub

    <Fact>
    Public Sub CheckNumeric_TakesDigitsAndOneLeadingMinusOnlyWhereAllowed()
        ' Surrounding spaces are accepted, while a second argument of False refuses the leading
        ' minus.
        Assert.True(FCN_CheckNumeric(" 123 "))
        Assert.True(FCN_CheckNumeric("-5"))
        Assert.False(FCN_CheckNumeric("-5", False))
        Assert.False(FCN_CheckNumeric("5-"))
        Assert.False(FCN_CheckNumeric("1.5"))
        Assert.False(FCN_CheckNumeric(""))
    End Sub

    <Fact>
    Public Sub SearchStringArray_FindsOrReportsMissing()
        Dim sorted As String() = {"North_NAXE1_FLOW1", "North_NAXE1_LEVEL1", "South_SAXE1_TEMP3"}
        ' An exact match returns its index, and a missing value returns -1.
        Assert.Equal(1, FCN_SearchStringArray(sorted, "North_NAXE1_LEVEL1"))
        Assert.Equal(-1, FCN_SearchStringArray(sorted, "North_NAXE1_PUMP1_OK"))
        ' FCN_MakeSortedArray leaves one Nothing element for an empty list.
        Assert.Equal(-1, FCN_SearchStringArray(New String(0) {}, "North_NAXE1_LEVEL1"))
    End Sub

    <Fact>
    Public Sub Token_SplitsOffTheFirstPart()
        Dim rest As String = "North,NAXE1"
        ' FCN_Token returns the text before the first delimiter and cuts it, with the delimiter,
        ' from the ByRef string. When no delimiter is left, it returns the whole rest and leaves
        ' the string empty.
        Assert.Equal("North", FCN_Token(rest, ","))
        Assert.Equal("NAXE1", rest)
        Assert.Equal("NAXE1", FCN_Token(rest, ","))
        Assert.Equal("", rest)
    End Sub

End Class
