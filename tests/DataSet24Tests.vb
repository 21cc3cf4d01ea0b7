''' <summary>
''' xUnit tests that pin down the behaviour of the typed DataSet24 and its four tables T_Alumnos,
''' T_Inventario, T_Prestamos and T_Entregas. Rows go in through the generated Add…Row methods,
''' which return typed rows, and are read back through FindBy… lookups. The tests expect key numbers
''' to start at zero and to be read-only and unique, and text columns to stop at 255 characters.
''' They also check null handling, row events, and Clone and Copy. Round trips through
''' WriteXml/ReadXml, XmlSerializer and BinaryFormatter must rebuild the typed tables, and
''' GetTypedDataSetSchema must add its schema to a set only once.
''' </summary>
Public Class DataSet24Tests

    ''' <summary>
    ''' The RNE is built from the name, so each distinct name gives a distinct RNE while the other
    ''' columns stay fixed.
    ''' </summary>
    Private Shared Function AddStudent(ByVal ds As DataSet24, ByVal name As String) As DataSet24.T_AlumnosRow
        Return ds.T_Alumnos.AddT_AlumnosRow("2024", name, "RNE-" & name, "Bachillerato", "3", "A", "Secretaria", "01/03/2024")
    End Function

    ''' <summary>
    ''' Only the student varies: every loan is for the same book, LIB-7, so tests can tell loans
    ''' apart by number and student alone.
    ''' </summary>
    Private Shared Function AddLoan(ByVal ds As DataSet24, ByVal student As String) As DataSet24.T_PrestamosRow
        Return ds.T_Prestamos.AddT_PrestamosRow("2024", student, "RNE-" & student, "Bachillerato", "3", "A", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "05/03/2024")
    End Function

    <Fact>
    Public Sub RegisteringStudentsNumbersThemFromZeroAndFindsThemByNumber()
        Dim ds As New DataSet24()
        AddStudent(ds, "Ana")
        AddStudent(ds, "Luis")
        ' Numbering starts at zero, so Ana gets 0 and Luis, added second, gets 1; looking up 1
        ' must return Luis's row.
        Dim found = ds.T_Alumnos.FindByNo_Registro(1)
        Assert.Equal(0, ds.T_Alumnos(0).No_Registro)
        Assert.Equal(1, found.No_Registro)
        ' Comparing two arrays checks every typed getter in column order with a single assertion.
        Assert.Equal(New String() {"2024", "Luis", "RNE-Luis", "Bachillerato", "3", "A", "Secretaria", "01/03/2024"},
                     New String() {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
    End Sub

    <Fact>
    Public Sub BooksEnterTheStockAndAreFoundByNumber()
        Dim ds As New DataSet24()
        ds.T_Inventario.AddT_InventarioRow("2024", "Algebra", "Baldor", "Cultural", "40", "Matematica", "LIB-7", "Bachillerato", "3", "A", "Secretaria", "01/02/2024")
        ' The only row added gets number 0.
        Dim found = ds.T_Inventario.FindByNo_Registro(0)
        Assert.Equal(New String() {"2024", "Algebra", "Baldor", "Cultural", "40", "Matematica", "LIB-7", "Bachillerato", "3", "A", "Secretaria", "01/02/2024"},
                     New String() {found.Anio_Electivo, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Cantidad, found.Materia, found.Codigo_del_Libro, found.Modalidad, found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
    End Sub

    <Fact>
    Public Sub LoansAreRecordedAndFoundByNumber()
        Dim ds As New DataSet24()
        AddLoan(ds, "Ana")
        AddLoan(ds, "Luis")
        ' Luis's loan was added second, so it carries number 1.
        Dim found = ds.T_Prestamos.FindByNo_Prestamo(1)
        Assert.Equal(1, found.No_Prestamo)
        Assert.Equal(New String() {"2024", "Luis", "RNE-Luis", "Bachillerato", "3", "A", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "05/03/2024"},
                     New String() {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.Codigo_del_Libro, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Entregado_por, found.Fecha_de_Prestamo})
    End Sub

    <Fact>
    Public Sub ReturnsAreRecordedAndFoundByNumber()
        Dim ds As New DataSet24()
        ds.T_Entregas.AddT_EntregasRow("2024", "Ana", "Bachillerato", "3", "A", "RNE-Ana", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "20/11/2024")
        Dim found = ds.T_Entregas.FindByNo_Entrega(0)
        Assert.Equal(New String() {"2024", "Ana", "Bachillerato", "3", "A", "RNE-Ana", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "20/11/2024"},
                     New String() {found.Anio_Electivo, found.Nombre_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.RNE_del_Alumno, found.Codigo_del_Libro, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Recibido_por, found.Fecha_de_Entrega})
    End Sub

    <Fact>
    Public Sub ARemovedRowIsNoLongerFound()
        Dim ds As New DataSet24()
        Dim loan = AddLoan(ds, "Ana")
        ' RemoveT_PrestamosRow takes the row out of the table, so the lookup returns Nothing and
        ' Count falls to 0.
        ds.T_Prestamos.RemoveT_PrestamosRow(loan)
        Assert.Null(ds.T_Prestamos.FindByNo_Prestamo(0))
        Assert.Equal(0, ds.T_Prestamos.Count)
    End Sub

    <Fact>
    Public Sub AnEmptyFieldIsReportedAndReadingItNamesColumnAndTable()
        Dim ds As New DataSet24()
        ' Passing Nothing for Cantidad leaves that field null, which IsCantidadNull reports.
        Dim book = ds.T_Inventario.AddT_InventarioRow("2024", "Algebra", "Baldor", "Cultural", Nothing, "Matematica", "LIB-7", "Bachillerato", "3", "A", "Secretaria", "01/02/2024")
        Assert.True(book.IsCantidadNull())
        Assert.False(book.IsEditorialNull())
        ' SetEditorialNull clears a field that held a value.
        book.SetEditorialNull()
        Assert.True(book.IsEditorialNull())
        ' Reading a null field through its typed getter throws StrongTypingException, and the
        ' message quotes both the column and the table name.
        Dim ex = Assert.Throws(Of StrongTypingException)(Function() book.Cantidad)
        Assert.Contains("'Cantidad'", ex.Message)
        Assert.Contains("'T_Inventario'", ex.Message)
    End Sub

    <Fact>
    Public Sub TypedRowEventsCarryTheRowAndTheAction()
        Dim ds As New DataSet24()
        Dim table = ds.T_Alumnos
        Dim seen As New List(Of String)
        Dim rows As New List(Of DataSet24.T_AlumnosRow)
        ' Logs each event's name and action, and keeps the row so the test can check that every
        ' event carries the same row instance.
        Dim record = Sub(name As String, e As DataSet24.T_AlumnosRowChangeEvent)
                         seen.Add(name & " " & e.Action.ToString())
                         rows.Add(e.Row)
                     End Sub
        AddHandler table.T_AlumnosRowChanging, Sub(s, e) record("Changing", e)
        AddHandler table.T_AlumnosRowChanged, Sub(s, e) record("Changed", e)
        AddHandler table.T_AlumnosRowDeleting, Sub(s, e) record("Deleting", e)
        AddHandler table.T_AlumnosRowDeleted, Sub(s, e) record("Deleted", e)
        ' Adding raises Changing then Changed with action Add; deleting the added row raises
        ' Deleting then Deleted with action Delete.
        Dim student = AddStudent(ds, "Ana")
        student.Delete()
        Assert.Equal(New String() {"Changing Add", "Changed Add", "Deleting Delete", "Deleted Delete"}, seen.ToArray())
        Assert.All(rows, Sub(r) Assert.Same(student, r))
    End Sub

    <Fact>
    Public Sub AnXmlFileWithItsSchemaFillsANewDataSet()
        Dim ds As New DataSet24()
        AddStudent(ds, "Ana")
        AddLoan(ds, "Ana")
        ' The Finally block deletes the temporary file even when an assertion fails.
        Dim file = Path.GetTempFileName()
        Try
            ds.WriteXml(file, XmlWriteMode.WriteSchema)
            Dim back As New DataSet24()
            ' ReadXml into a fresh DataSet24 must put the rows back into the typed tables, where
            ' FindBy… can reach them.
            back.ReadXml(file)
            Assert.Equal("Ana", back.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
            Assert.Equal("Algebra", back.T_Prestamos.FindByNo_Prestamo(0).Nombre_del_Libro)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerRoundTripFillsTheTypedTables(ByVal mode As SchemaSerializationMode)
        Dim ds As New DataSet24()
        ds.SchemaSerializationMode = mode
        AddStudent(ds, "Ana")
        Dim serializer As New XmlSerializer(GetType(DataSet24))
        Dim text As New StringWriter()
        serializer.Serialize(text, ds)
        Dim back = CType(serializer.Deserialize(New StringReader(text.ToString())), DataSet24)
        Assert.Equal("Ana", back.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
        ' T_Entregas had no rows, yet its typed property must still be set after deserializing.
        Assert.NotNull(back.T_Entregas)
    End Sub

    <Fact>
    Public Sub TheWebServiceSchemaIsAddedToASchemaSetOnce()
        Dim schemas As New XmlSchemaSet()
        ' Called twice on the same set, the schema for the DataSet24 namespace must be added only
        ' once.
        DataSet24.GetTypedDataSetSchema(schemas)
        DataSet24.GetTypedDataSetSchema(schemas)
        Assert.Equal(1, schemas.Schemas("http://tempuri.org/DataSet24.xsd").Count)
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub BinaryFormatterRoundTripFillsTheTypedTables(ByVal mode As SchemaSerializationMode)
        Dim ds As New DataSet24()
        ds.SchemaSerializationMode = mode
        AddStudent(ds, "Ana")
        Dim formatter As New BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, ds)
        ' The stream is rewound first, so Deserialize reads from the start rather than from the
        ' end of what was written.
        stream.Position = 0
        Dim back = CType(formatter.Deserialize(stream), DataSet24)
        Assert.Equal("Ana", back.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
        Assert.NotNull(back.T_Prestamos)
    End Sub

    <Fact>
    Public Sub CloneAndCopyGiveATypedDataSet()
        Dim ds As New DataSet24()
        ' The mode is set before cloning so the test can check that Clone carries it over.
        ds.SchemaSerializationMode = SchemaSerializationMode.ExcludeSchema
        AddStudent(ds, "Ana")
        Dim clone = CType(ds.Clone(), DataSet24)
        Dim copy = CType(ds.Copy(), DataSet24)
        ' Clone copies structure with no rows; Copy, checked below, also brings the rows.
        Assert.Equal(0, clone.T_Alumnos.Count)
        Assert.NotNull(clone.T_Inventario)
        Assert.Equal(SchemaSerializationMode.ExcludeSchema, clone.SchemaSerializationMode)
        Assert.Equal("Ana", copy.T_Alumnos(0).Nombre_del_Alumno)
    End Sub

    <Fact>
    Public Sub KeyColumnsAreReadOnlyAndUnique()
        ' Every table is checked on the assumption that its key is column 0.
        For Each table As DataTable In New DataSet24().Tables
            ' Rows.Add() with no values lets the table supply the key; overwriting that key then
            ' throws ReadOnlyException.
            Dim row = table.Rows.Add()
            Assert.Throws(Of ReadOnlyException)(Sub() row(0) = 5)
            Dim twin = table.NewRow()
            ' Copying the key into the detached twin is expected to succeed; the uniqueness check
            ' fires only when Add attaches the twin.
            twin(0) = row(0)
            Assert.Throws(Of ConstraintException)(Sub() table.Rows.Add(twin))
        Next
    End Sub

    <Fact>
    Public Sub TextColumnsRefuseMoreThan255Characters()
        For Each table As DataTable In New DataSet24().Tables
            Dim row = table.Rows.Add()
            ' For each string column, 255 characters are accepted and 256 are expected to throw
            ' ArgumentException.
            For Each column As DataColumn In table.Columns
                If column.DataType Is GetType(String) Then
                    row(column) = New String("x"c, 255)
                    Assert.Throws(Of ArgumentException)(Sub() row(column) = New String("x"c, 256))
                End If
            Next
        Next
    End Sub
End Class
