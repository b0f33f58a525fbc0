' Example: links suppliers to titles given as pairs of Guids on the command line
' (proveedor1 titulo1 proveedor2 titulo2 ...) and writes the DataSet as XML.
Module Program
    Sub Main(ByVal args As String())
        Dim ds As New ProveedoresTitulosDataSet()
        For i As Integer = 0 To args.Length - 2 Step 2
            Try
                ds.ProveedoresTitulos.AddProveedoresTitulosRow(New Guid(args(i)), New Guid(args(i + 1)))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        Next
        ds.WriteXml(Console.Out)
        Console.WriteLine()
    End Sub
End Module
