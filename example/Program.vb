' Example caller of the library: records two loans and a return, saves them to XML and reads them back.
Module Program
    Sub Main(ByVal args() As String)
        ' With no argument, the file name is relative, so it lands in the current working
        ' directory.
        Dim file As String = If(args.Length > 0, args(0), "prestamos.xml")
        Dim ds As New DataSet24()
        ds.T_Alumnos.AddT_AlumnosRow("2024", "Ana Perez", "RNE-101", "Bachillerato", "3", "A", "Secretaria", "01/03/2024")
        ds.T_Alumnos.AddT_AlumnosRow("2024", "Luis Gomez", "RNE-102", "Bachillerato", "3", "B", "Secretaria", "01/03/2024")
        ds.T_Inventario.AddT_InventarioRow("2024", "Algebra", "Baldor", "Cultural", "40", "Matematica", "LIB-7", "Bachillerato", "3", "A", "Secretaria", "01/02/2024")
        ds.T_Inventario.AddT_InventarioRow("2024", "Quimica", "Mora", "Santillana", "25", "Ciencias", "LIB-9", "Bachillerato", "3", "B", "Secretaria", "01/02/2024")
        ' No loan number is passed; the row comes back with its generated No_Prestamo, which the
        ' loop below reads.
        Dim first = ds.T_Prestamos.AddT_PrestamosRow("2024", "Ana Perez", "RNE-101", "Bachillerato", "3", "A", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "05/03/2024")
        Dim second = ds.T_Prestamos.AddT_PrestamosRow("2024", "Luis Gomez", "RNE-102", "Bachillerato", "3", "B", "LIB-9", "Quimica", "Mora", "Santillana", "Ciencias", "Biblioteca", "06/03/2024")
        ' The return repeats the first loan's student RNE and book code, but no loan number is
        ' passed to link them.
        ds.T_Entregas.AddT_EntregasRow("2024", "Ana Perez", "Bachillerato", "3", "A", "RNE-101", "LIB-7", "Algebra", "Baldor", "Cultural", "Matematica", "Biblioteca", "20/11/2024")

        ' Loan numbers are taken from the returned rows rather than assumed, then each is looked
        ' up again by key.
        For Each number As Integer In New Integer() {first.No_Prestamo, second.No_Prestamo}
            Dim loan = ds.T_Prestamos.FindByNo_Prestamo(number)
            Console.WriteLine("Loan {0}: {1} has {2} since {3}", number, loan.Nombre_del_Alumno, loan.Nombre_del_Libro, loan.Fecha_de_Prestamo)
        Next

        ' WriteSchema stores the schema together with the data in the same file.
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Dim back As New DataSet24()
        ' A fresh DataSet24 is filled from the file, so the counts below reflect only what was
        ' written there.
        back.ReadXml(file)
        For Each table As DataTable In back.Tables
            Console.WriteLine("{0}: {1} rows read back from {2}", table.TableName, table.Rows.Count, file)
        Next
    End Sub
End Module
