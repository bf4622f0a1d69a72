Imports Jallavik.Cms.Common
Imports Xunit

Public Class EkFunctionsTests

    <Fact>
    Public Sub ReadDbValuesGiveTheTypesEmptyValueForDBNull()
        ' DBNull gives the type's empty value or the supplied default. ReadDbWholeNumber takes
        ' Nothing the same way, and ReadDbBool's third argument True turns DBNull into True.
        Assert.Equal(String.Empty, EkFunctions.ReadDbString(DBNull.Value))
        Assert.Equal(0L, EkFunctions.ReadDbLong(DBNull.Value))
        Assert.Equal(-1L, EkFunctions.ReadDbLongNumber(DBNull.Value, -1))
        Assert.Equal(7, EkFunctions.ReadDbWholeNumber(Nothing, 7))
        Assert.Equal(DateTime.MinValue, EkFunctions.ReadDbDate(DBNull.Value))
        Assert.False(EkFunctions.ReadDbBool(DBNull.Value))
        Assert.True(EkFunctions.ReadDbBool(DBNull.Value, -1, True))
        Assert.Equal(1.5D, EkFunctions.ReadDbDecimal(DBNull.Value, 1.5D))
        Assert.Null(EkFunctions.ReadDbVariant(DBNull.Value))
    End Sub

    <Fact>
    Public Sub ReadDbValuesConvertWhatTheRecordHolds()
        Assert.Equal(" a ", EkFunctions.ReadDbString(" a "))
        ' A second argument of True trims the string.
        Assert.Equal("a", EkFunctions.ReadDbString(" a ", True))
        Assert.Equal(42L, EkFunctions.ReadDbLong("42"))
        Assert.Equal(12345678901L, EkFunctions.ReadDbLong(12345678901L))
        Assert.Equal(3, EkFunctions.ReadDbWholeNumber(3L))
        ' 12345678901 is outside the Integer range, so ReadDbWholeNumber returns the default -1
        ' instead of overflowing, while ReadDbLong keeps the value.
        Assert.Equal(-1, EkFunctions.ReadDbWholeNumber(12345678901L, -1))
        ' A string that cannot be parsed reads as 0 rather than throwing.
        Assert.Equal(0L, EkFunctions.ReadDbLong("not a number"))
        Assert.True(EkFunctions.ReadDbBool(1))
        Assert.True(EkFunctions.ReadDbBool("True"))
        Assert.False(EkFunctions.ReadDbBool(0, True))
        Assert.Equal(New DateTime(2024, 5, 6), EkFunctions.ReadDbDate(New DateTime(2024, 5, 6)))
        Assert.Equal(2.25D, EkFunctions.ReadDbDecimal("2.25"))
    End Sub

    <Fact>
    Public Sub QualifyUrlJoinsWithOneSeparator()
        ' Joins with exactly one separator, whether both sides, one side or neither side carries
        ' it. A Windows path keeps its backslashes, an absolute URL replaces the base, and Nothing
        ' leaves the base unchanged.
        Assert.Equal("/site/img/a.gif", EkFunctions.QualifyURL("/site/", "/img/a.gif"))
        Assert.Equal("/site/img", EkFunctions.QualifyURL("/site", "img"))
        Assert.Equal("/WorkArea/", EkFunctions.QualifyURL("/", "WorkArea/"))
        Assert.Equal("C:\site\ContentDesigner\", EkFunctions.QualifyURL("C:\site", "ContentDesigner\"))
        Assert.Equal("http://other/x", EkFunctions.QualifyURL("/site/", "http://other/x"))
        Assert.Equal("/site", EkFunctions.QualifyURL("/site", Nothing))
    End Sub

    <Fact>
    Public Sub HtmlEncodeEscapesMarkupAndTakesNothing()
        ' Double quotes are escaped along with <, > and &, and Nothing becomes an empty string.
        Assert.Equal("&lt;b&gt;&quot;x&quot; &amp; y&lt;/b&gt;", EkFunctions.HtmlEncode("<b>""x"" & y</b>"))
        Assert.Equal(String.Empty, EkFunctions.HtmlEncode(Nothing))
    End Sub

    <Fact>
    Public Sub RatioAndPercentOfZeroAreZero()
        ' A zero divisor gives 0 instead of infinity or NaN; otherwise 5/2 = 2.5 and 1/4 = 25
        ' percent.
        Assert.Equal(0.0, EkFunctions.GetRatio(10, 0))
        Assert.Equal(0.0, EkFunctions.GetPercent(10, 0))
        Assert.Equal(2.5, EkFunctions.GetRatio(5, 2))
        Assert.Equal(25.0, EkFunctions.GetPercent(1, 4))
    End Sub

    <Fact>
    Public Sub PasswordHashVerifiesAgainstTheStoredHash()
        ' Hashes made with either value of the second argument verify against "secret". A wrong
        ' password fails, and so does a hash made from the stored hash itself.
        Dim stored As String = EkFunctions.HashPassword("secret", False)
        Assert.True(EkFunctions.VerifyHash(stored, "secret"))
        Assert.True(EkFunctions.VerifyHash(EkFunctions.HashPassword("secret", True), "secret"))
        Assert.False(EkFunctions.VerifyHash(stored, "other"))
        Assert.False(EkFunctions.VerifyHash(stored, EkFunctions.HashPassword(stored, False)))
    End Sub

    <Fact>
    Public Sub ThumbnailsOfGifsArePngs()
        ' The "orig_" prefix becomes "thumb_" and a .gif becomes a .png. A name with no prefix
        ' just gets "thumb_" and keeps .jpg.
        Assert.Equal("/assets/thumb_a.png", EkFunctions.GetThumbnailForContent("/assets/orig_a.gif"))
        Assert.Equal("/assets/thumb_b.jpg", EkFunctions.GetThumbnailForContent("/assets/b.jpg"))
    End Sub

End Class
