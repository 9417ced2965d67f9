' Holds one shared entry point that sets an invoice's status and cancellation date by uuid through
' the ActualizarEstatusFacturaMetadata procedure; the private constructor leaves only shared
' access.
Imports System.Data.SqlClient

Public NotInheritable Class Metadata

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs in its own transaction on the shared conexion and returns the procedure's RETURN value.
    ''' fechaCancelacion is an Object, so DBNull.Value can be passed to send NULL.
    ''' </summary>
    Public Shared Function ActualizarEstatusFacturaMetadata(uuid As String, estatus As String, fechaCancelacion As Object) As Integer
        Dim cmd As New SqlCommand()
        Dim idActualizado As Integer = 0

        ' conexion must be closed on entry, since Open on an already open connection throws; it is
        ' closed again on both the success and the error path.
        conexion.Open()
        Dim tran As SqlTransaction
        tran = conexion.BeginTransaction
        Try
            With cmd
                .Transaction = tran
                .Connection = conexion
                .CommandType = CommandType.StoredProcedure
                .CommandText = "ActualizarEstatusFacturaMetadata"
                .Parameters.Clear()
                .Parameters.Add("@Uuid", SqlDbType.NVarChar, 50).Value = uuid
                .Parameters.Add("@Estatus", SqlDbType.NVarChar, 20).Value = estatus
                .Parameters.Add("@FechaCancelacion", SqlDbType.DateTime).Value = fechaCancelacion
                ' The ReturnValue parameter is filled by the procedure's RETURN statement and can
                ' only be read after ExecuteNonQuery has run.
                Dim retval As SqlParameter = .Parameters.Add("@ReturnVal", SqlDbType.Int)
                retval.Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                idActualizado = retval.Value
                tran.Commit()
                conexion.Close()
            End With
        Catch ex As Exception
            Try
                tran.Rollback()
            Catch
            End Try
            conexion.Close()
            Throw ex
        End Try

        Return idActualizado
    End Function

End Class
