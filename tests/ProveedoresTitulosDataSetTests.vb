''' <summary>
''' Exercises the typed ProveedoresTitulosDataSet and its ProveedoresTitulos table with xUnit facts
''' and theories, each building a fresh dataset so no test sees another's rows. TwoLinks seeds one
''' supplier linked to two titles, and AssertTwoLinks checks exactly that state, so the XML and
''' binary round-trip tests compare against the same two rows. Other tests cover both add overloads,
''' lookup by the supplier and title pair, removal, refused rows, typed row events and typed
''' cloning.
''' </summary>
Public Class ProveedoresTitulosDataSetTests

    ''' <summary>
    ''' Fixed Guids with repeated digits keep the three ids distinct and readable in failure
    ''' messages; Proveedor is shared by both links, so only the pair tells the rows apart.
    ''' </summary>
    Private Shared ReadOnly Proveedor As Guid = New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly Titulo1 As Guid = New Guid("22222222-2222-2222-2222-222222222222")
    Private Shared ReadOnly Titulo2 As Guid = New Guid("33333333-3333-3333-3333-333333333333")

    Private Shared Function TwoLinks() As ProveedoresTitulosDataSet
        Dim ds As New ProveedoresTitulosDataSet()
        ds.ProveedoresTitulos.AddProveedoresTitulosRow(Proveedor, Titulo1)
        ds.ProveedoresTitulos.AddProveedoresTitulosRow(Proveedor, Titulo2)
        Return ds
    End Function

    Private Shared Sub AssertTwoLinks(ByVal table As ProveedoresTitulosDataSet.ProveedoresTitulosDataTable)
        Assert.Equal(2, table.Count)
        Assert.NotNull(table.FindByProveedor_IdTitulo_Id(Proveedor, Titulo1))
        ' Comparing the found row's title, not just checking for a row, makes a lookup that
        ' returned the other link of the same supplier fail.
        Assert.Equal(Titulo2, table.FindByProveedor_IdTitulo_Id(Proveedor, Titulo2).Titulo_Id)
    End Sub

    <Fact>
    Public Sub RecordsLinksAndReadsThemBackTyped()
        Dim ds As New ProveedoresTitulosDataSet()
        Dim table = ds.ProveedoresTitulos
        Dim added = table.AddProveedoresTitulosRow(Proveedor, Titulo1)
        Dim row = table.NewProveedoresTitulosRow()
        row.Proveedor_Id = Proveedor
        row.Titulo_Id = Titulo2
        ' The second row goes through NewProveedoresTitulosRow and the typed setters, so both add
        ' overloads are covered; it is expected at index 1 because rows keep insertion order,
        ' which the enumeration check below also relies on.
        table.AddProveedoresTitulosRow(row)

        Assert.Equal(2, table.Count)
        Assert.Same(added, table(0))
        Assert.Equal(Proveedor, table(1).Proveedor_Id)
        Assert.Equal(Titulo2, table(1).Titulo_Id)
        Dim titulos As New List(Of Guid)
        For Each r As ProveedoresTitulosDataSet.ProveedoresTitulosRow In table
            titulos.Add(r.Titulo_Id)
        Next
        Assert.Equal(New Guid() {Titulo1, Titulo2}, titulos)
    End Sub

    <Fact>
    Public Sub FindsAStoredPairAndNothingForAnUnknownOne()
        Dim table = TwoLinks().ProveedoresTitulos
        Assert.Same(table(1), table.FindByProveedor_IdTitulo_Id(Proveedor, Titulo2))
        ' The same Guids with the arguments swapped match no row, so the lookup must return
        ' Nothing rather than throw, showing that argument order matters.
        Assert.Null(table.FindByProveedor_IdTitulo_Id(Titulo2, Proveedor))
    End Sub

    <Fact>
    Public Sub RemovesALink()
        Dim table = TwoLinks().ProveedoresTitulos
        table.RemoveProveedoresTitulosRow(table.FindByProveedor_IdTitulo_Id(Proveedor, Titulo1))
        Assert.Equal(1, table.Count)
        Assert.Null(table.FindByProveedor_IdTitulo_Id(Proveedor, Titulo1))
        Assert.Equal(Titulo2, table(0).Titulo_Id)
    End Sub

    <Fact>
    Public Sub RefusesARepeatedPairAndAMissingTitle()
        Dim table = TwoLinks().ProveedoresTitulos
        ' Adding a pair that already exists must raise ConstraintException.
        Assert.Throws(Of System.Data.ConstraintException)(Sub() table.AddProveedoresTitulosRow(Proveedor, Titulo1))
        Dim row = table.NewProveedoresTitulosRow()
        row.Proveedor_Id = Proveedor
        ' Titulo_Id was never set, so this add must fail with NoNullAllowedException; the count
        ' check after it shows neither failed add left a row behind.
        Assert.Throws(Of System.Data.NoNullAllowedException)(Sub() table.AddProveedoresTitulosRow(row))
        Assert.Equal(2, table.Count)
    End Sub

    <Fact>
    Public Sub RaisesTypedEventsWithTheRowAndTheAction()
        Dim table = New ProveedoresTitulosDataSet().ProveedoresTitulos
        Dim seen As New List(Of String)
        Dim rows As New List(Of ProveedoresTitulosDataSet.ProveedoresTitulosRow)
        ' The watch handler tags each event with the given name, so a single list records the
        ' order across all three events.
        Dim watch = Function(name As String) New ProveedoresTitulosDataSet.ProveedoresTitulosRowChangeEventHandler(
            Sub(sender, e)
                seen.Add(name & " " & e.Action.ToString())
                rows.Add(e.Row)
            End Sub)
        AddHandler table.ProveedoresTitulosRowChanged, watch("Changed")
        AddHandler table.ProveedoresTitulosRowDeleting, watch("Deleting")
        AddHandler table.ProveedoresTitulosRowDeleted, watch("Deleted")
        Dim row = table.AddProveedoresTitulosRow(Proveedor, Titulo1)
        row.Delete()
        ' Add raises only Changed here, and Delete raises Deleting before Deleted; no Changing
        ' handler is attached, so none is expected.
        Assert.Equal(New String() {"Changed Add", "Deleting Delete", "Deleted Delete"}, seen)
        Assert.All(rows, Sub(r) Assert.Same(row, r))
    End Sub

    <Fact>
    Public Sub ClonesTypedAndEmptyKeepingTheSerializationMode()
        Dim ds = TwoLinks()
        ' ExcludeSchema is set before cloning so the test can see that the mode is carried into
        ' the copy.
        ds.SchemaSerializationMode = System.Data.SchemaSerializationMode.ExcludeSchema
        Dim copy = Assert.IsType(Of ProveedoresTitulosDataSet)(ds.Clone())
        Assert.Equal(System.Data.SchemaSerializationMode.ExcludeSchema, copy.SchemaSerializationMode)
        Assert.Equal(0, copy.ProveedoresTitulos.Count)
        ' In the clone, the typed property and a lookup by table name must reach the same table
        ' instance.
        Assert.Same(copy.Tables("ProveedoresTitulos"), copy.ProveedoresTitulos)
        ' Cloning the table alone must also yield the typed class, which the typed add and read
        ' below prove.
        Dim tableCopy = Assert.IsType(Of ProveedoresTitulosDataSet.ProveedoresTitulosDataTable)(ds.ProveedoresTitulos.Clone())
        tableCopy.AddProveedoresTitulosRow(Proveedor, Titulo1)
        Assert.Equal(Titulo1, tableCopy(0).Titulo_Id)
    End Sub

    <Fact>
    Public Sub RoundTripsThroughXmlSerializerAndAddsItsSchemaOnce()
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ProveedoresTitulosDataSet))
        Dim writer As New System.IO.StringWriter()
        serializer.Serialize(writer, TwoLinks())
        Dim back = CType(serializer.Deserialize(New System.IO.StringReader(writer.ToString())), ProveedoresTitulosDataSet)
        AssertTwoLinks(back.ProveedoresTitulos)

        Dim schemas As New System.Xml.Schema.XmlSchemaSet()
        ProveedoresTitulosDataSet.GetTypedDataSetSchema(schemas)
        ' Calling it again on the same set must not add a second schema, hence the count of 1.
        ProveedoresTitulosDataSet.GetTypedDataSetSchema(schemas)
        Assert.Equal(1, schemas.Count)
    End Sub

    Private Shared Function BinaryRoundTrip(Of T)(ByVal value As T) As T
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim stream As New System.IO.MemoryStream()
        formatter.Serialize(stream, value)
        ' The stream is rewound, because otherwise deserialization would start reading at the end
        ' of the written data.
        stream.Position = 0
        Return CType(formatter.Deserialize(stream), T)
    End Function

    <Theory>
    <InlineData(System.Data.SchemaSerializationMode.IncludeSchema)>
    <InlineData(System.Data.SchemaSerializationMode.ExcludeSchema)>
    Public Sub RoundTripsThroughBinaryFormatter(ByVal mode As System.Data.SchemaSerializationMode)
        Dim ds = TwoLinks()
        ds.SchemaSerializationMode = mode
        Dim back = BinaryRoundTrip(ds)
        AssertTwoLinks(back.ProveedoresTitulos)
        ' The table on its own must also round-trip, not just the whole dataset, under each schema
        ' mode supplied by InlineData.
        AssertTwoLinks(BinaryRoundTrip(ds.ProveedoresTitulos))
    End Sub
End Class
