''' <summary>
''' Turns command-line arguments into Weight rows of a typed dataset, one per DATE=WEIGHT pair
''' sharing the patient, chart and date range, and writes them with schema to standard output;
''' malformed input returns 1.
''' </summary>
Public Module Program
    Function Main(args As String()) As Integer
        Dim pairs = args.Skip(4).Select(Function(a) a.Split("="c)).ToArray()
        If args.Length < 5 OrElse pairs.Any(Function(p) p.Length <> 2) Then
            Console.Error.WriteLine("usage: Example PATIENT CHART BEGIN END DATE=WEIGHT [DATE=WEIGHT...]")
            Return 1
        End If
        Dim ds As New VisualDiabetes.dsData()
        For Each parts In pairs
            ds.Weight.AddWeightRow(args(2), args(3), parts(0), parts(1), args(0), args(1))
        Next
        ds.WriteXml(Console.Out, XmlWriteMode.WriteSchema)
        Return 0
    End Function
End Module
