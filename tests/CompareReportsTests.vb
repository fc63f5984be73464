Imports Xunit

Public Class CompareReportsTests
    <Fact>
    Public Sub QuotesDoublesApostrophesForJetSql()
        ' Expects the text wrapped in apostrophes, with each inner apostrophe doubled.
        Assert.Equal("'O''Brien'", Pelvera.CompareReports.mGlob.Quotes("O'Brien"))
    End Sub
End Class
