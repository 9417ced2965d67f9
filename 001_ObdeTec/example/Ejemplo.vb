Imports System.Data.SqlClient

''' <summary>
''' ObdeTec in use: one SAT mailbox notice added, read back by id and by range (with the company
''' name joined), modified and retired, against the database named by BaseDatos in App.config.
''' </summary>
Module Ejemplo
    Sub Main()
        ' ObdeTec reads company names but has no call that adds a company, so one is inserted here.
        Dim idEmpresa As Integer
        Using cmd As New SqlCommand("INSERT INTO EmpresasReceptoras (Nombre) VALUES (@Nombre); SELECT SCOPE_IDENTITY()", ObdeTec.ConexionBD.conexion)
            cmd.Parameters.AddWithValue("@Nombre", "Comercializadora Ejemplo SA de CV")
            ObdeTec.ConexionBD.conexion.Open()
            idEmpresa = CInt(cmd.ExecuteScalar())
            ObdeTec.ConexionBD.conexion.Close()
        End Using

        Dim aviso As New Date(2026, 3, 2, 10, 30, 0)
        Dim id As Integer = ObdeTec.BuzonSAT.Agregar(1, "CEJ010101AB1", "SAT-2026-0001", "Servicio de Administración Tributaria", "Requerimiento de información", aviso, "Notificación", idEmpresa, "buzon_sat_0001.txt")
        Console.WriteLine("Agregado: IdDocumento " & id)
        Mostrar("Por id", ObdeTec.BuzonSAT.Obtener(id))
        Mostrar("Por rango de fechas", ObdeTec.BuzonSAT.Obtener(idEmpresa, aviso.Date, aviso.Date.AddDays(1), aviso.Date, aviso.Date))

        ObdeTec.BuzonSAT.Modificar(2, id, "CEJ010101AB1", "SAT-2026-0001", "Servicio de Administración Tributaria", "Requerimiento atendido", aviso, "Notificación", idEmpresa, "buzon_sat_0001.txt")
        Mostrar("Modificado", ObdeTec.BuzonSAT.Obtener(id))

        ObdeTec.BuzonSAT.Baja(2, id)
        Mostrar("Dado de baja", ObdeTec.BuzonSAT.Obtener(id))
    End Sub

    Sub Mostrar(titulo As String, tabla As DataTable)
        Console.WriteLine(titulo & ": " & tabla.Rows.Count & " fila(s)")
        For Each fila As DataRow In tabla.Rows
            For Each columna As DataColumn In tabla.Columns
                Console.WriteLine("  {0} = {1}", columna.ColumnName, fila(columna))
            Next
        Next
    End Sub
End Module
