Public Module Program
    Function Main(args As String()) As Integer
        If args.Length < 5 OrElse args.Skip(4).Any(Function(a) a.Split("="c).Length <> 2) Then
            Console.Error.WriteLine("usage: Example PATIENT CHART BEGIN END DATE=WEIGHT [DATE=WEIGHT...]")
            Return 1
        End If
        Dim ds As New VisualDiabetes.dsData()
        For Each entry In args.Skip(4)
            Dim parts = entry.Split("="c)
            ds.Weight.AddWeightRow(args(2), args(3), parts(0), parts(1), args(0), args(1))
        Next
        ds.WriteXml(Console.Out, XmlWriteMode.WriteSchema)
        Return 0
    End Function
End Module
