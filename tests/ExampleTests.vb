''' <summary>
''' Runs the example program with standard output captured, once with valid arguments and once with
''' a pair lacking a weight, then parses the captured XML into the typed dataset.
''' </summary>
Public Class ExampleTests

    <Fact>
    Public Sub ExampleWritesOneWeightRowPerPairAndRejectsAPairWithoutWeight()
        Dim out As New StringWriter()
        Dim saved = Console.Out
        Console.SetOut(out)
        Try
            Assert.Equal(0, Example.Program.Main({"Patient A", "1001", "01/01/2026", "12/31/2026", "03/15/2026=180"}))
            Assert.Equal(1, Example.Program.Main({"Patient A", "1001", "01/01/2026", "12/31/2026", "03/15/2026"}))
        Finally
            ' Restoring in Finally keeps later tests writing to the real console even when an
            ' assertion fails.
            Console.SetOut(saved)
        End Try
        ' The rejected call writes only to standard error, so the captured output holds one
        ' dataset.
        Dim ds As New dsData()
        ds.ReadXml(New StringReader(out.ToString()))
        Assert.Equal({"03/15/2026", "180", "Patient A"}, {ds.Weight(0)._Date, ds.Weight(0).Weight, ds.Weight(0).Patient})
    End Sub
End Class
