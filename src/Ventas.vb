Imports System.Data.SqlClient

''' <summary>
''' Every routine here calls Conexion() before it uses the shared cnn and closes cnn in its Finally
''' block when it is open. Failures show up as message boxes or returned error strings, not as
''' thrown exceptions.
''' </summary>
Module Ventas
    Sub CrearTablaVentas()
        Conexion()
        ' The OBJECT_ID guard lets this run again without failing once the table exists. Fecha and
        ' DiaHora are text because they receive the formatted strings that the sales views
        ' produce.
        Dim Sql As String = "IF OBJECT_ID (N'dbo.FTPMVentas', N'U') IS NULL
    CREATE TABLE dbo.FTPMVentas(
        ID INT PRIMARY KEY NOT NULL,
        CodLocal VARCHAR(20),
        Fecha   VARCHAR(10),
        DiaHora VARCHAR(2),
        TotalArticulos DECIMAL(28,4),
        TotalTransVentas DECIMAL(28,4),
        Tasa DECIMAL(28,4),
        TotalBruto DECIMAL(28,4),
        TotalImpuestos DECIMAL(28,4),
        TotalNeto DECIMAL(28,4),
        UltFechaE DATETIME,
        ID_OPER VARCHAR(20))"

        Dim cmd As New SqlCommand(Sql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de Ventas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Upserts the single configuration row keyed by CodConf 1, with IDENTITY_INSERT switched on so
    ''' the INSERT branch can supply that explicit key. Null arguments are stored as empty strings,
    ''' and the result is an empty string on success or the error text otherwise.
    ''' </summary>
    Function InsertarConf_Ventas(ByRef CodLocal_F As String, ByVal CorrelVentas_F As String) As String
        Conexion()
        Dim squery As String
        Dim Error_F As String

        squery = "SET IDENTITY_INSERT FTPMConf ON
MERGE FTPMConf A
    USING (SELECT '1' AS CodConf) AS B ON B.CodConf = A.CodConf
        WHEN MATCHED THEN
            UPDATE SET 
                CodLocal= @CodLocal,
                CorrelVentas= @CorrelVentas
        WHEN NOT MATCHED THEN
            INSERT (CodConf,CodLocal,CorrelVentas) VALUES (1,
                         @CodLocal,
                         @CorrelVentas);
SET IDENTITY_INSERT FTPMConf OFF"
        Dim cmd As New SqlCommand(squery, cnn)
        cmd.Parameters.AddWithValue("@CodLocal", If(CodLocal_F, ""))
        cmd.Parameters.AddWithValue("@CorrelVentas", If(CorrelVentas_F, ""))
        Try
            cmd.ExecuteNonQuery()
            Error_F = ""
        Catch ex As Exception
            Error_F = "Error al insertar configuración FTP" & vbCrLf & ex.Message
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try

        Return Error_F
    End Function

    ''' <summary>
    ''' Returns the rows of the view named by Vista_F, concatenated into the SQL as is, that are
    ''' newer than the latest UltFechaE already in FTPMVentas, not before FechaInicio_F and not in
    ''' the current hour.
    ''' </summary>
    Function MostrarVentas(ByRef Vista_F As String, ByVal FechaInicio_F As String) As DataTable
        VerCorrelVista()
        Try
            Conexion()
            ' Dates are compared as yyyy-MM-dd HH:mm:ss strings, which sort chronologically. With
            ' FTPMVentas empty, the subquery yields '0', which every such string exceeds. The last
            ' condition skips the hour still in progress: at 14:20, a row stamped 14:05 the same
            ' day is left out, while one stamped 13:59 passes.
            cmd = New SqlCommand("SELECT * FROM " & Vista_F & " WHERE 
    FORMAT(UltFechaE,'yyyy-MM-dd HH:mm:ss') > (SELECT ISNULL(MAX(FORMAT(UltFechaE,'yyyy-MM-dd HH:mm:ss')),0) FROM FTPMVentas) AND 
    UltFechaE >= @FechaInicio AND
    FORMAT(UltFechaE,'dd/MM/yy/HH') <> (FORMAT(GETDATE(),'dd/MM/yy/HH'))
ORDER BY UltFechaE")
            cmd.Connection = cnn
            cmd.Parameters.AddWithValue("@FechaInicio", If(FechaInicio_F, ""))
            ' ExecuteNonQuery returns -1 for a SELECT, a nonzero value read as True, so the
            ' adapter fill runs whenever the query does not throw.
            If cmd.ExecuteNonQuery() Then
                'Colocamos los valores en grilla
                Using dt As New DataTable
                    Using SDA As New SqlDataAdapter(cmd)
                        SDA.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ejecutar Query Mostrar ventas!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Highest ID in FTPMVentas, or 0 when the table is empty; an error also yields 0, after the
    ''' message box.
    ''' </summary>
    Function VerMaxID() As Integer
        Conexion()
        Dim ID_F As Integer = 0
        Dim query As String = "SELECT ISNULL(MAX(ID),0) ID FROM FTPMVentas"
        Dim cmd As New SqlCommand(query, cnn)
        Dim dr As SqlDataReader
        Try
            dr = cmd.ExecuteReader
            If dr.Read Then
                ID_F = CInt(dr.Item("ID"))
            End If
            Return ID_F
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar FTPMVentas", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds a WHERE fragment from the semicolon-separated CorrelVentas list: 'A01;B02' becomes
    ''' AND (A.NumeroD LIKE '%A01%' OR A.NumeroD LIKE '%B02%'). With no setting it becomes LIKE
    ''' '%%', which matches any non-null NumeroD. On error it returns an empty string, which adds no
    ''' filter.
    ''' </summary>
    Function VerCorrelVista() As String
        Conexion()
        Dim CorrelVentasStr As String = ""
        Dim query As String = "SELECT ISNULL(CorrelVentas,'')CorrelVentas FROM FTPMConf WITH (NOLOCK)"
        Dim cmd As New SqlCommand(query, cnn)
        Dim dr As SqlDataReader
        Try
            dr = cmd.ExecuteReader
            If dr.Read Then
                CorrelVentasStr = dr.Item("CorrelVentas").ToString
            End If
            If CorrelVentasStr <> "" Then
                ' Quotes are doubled before the semicolons are replaced, so the quotes that the
                ' replacement adds stay single.
                CorrelVentasStr = Replace(CorrelVentasStr, "'", "''")
                CorrelVentasStr = Replace(CorrelVentasStr, ";", "%' OR A.NumeroD LIKE '%")
            End If
            Return "AND (A.NumeroD LIKE '%" & CorrelVentasStr & "%') "
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar FTPMVentas", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Turns each grid row into one multi-row INSERT tagged with ID_OPER, updating the progress bar
    ''' and labels as it goes, then runs it as one serializable transaction. Returns an empty string
    ''' on success; on failure it shows Boton2 and returns the error text.
    ''' </summary>
    Function InsertarRegistrosFTP(ByRef ID_OPER As String, ByVal DGV As DataGridView,
                                  ByVal Progresbar As ProgressBar, ByVal Texto1 As Label,
                                  ByVal Texto2 As Label, ByVal Texto3 As Label,
                                  ByVal Boton1 As Button, ByVal Boton2 As Button) As String
        Conexion()
        Dim query As String
        Dim values As String
        Dim valueschar As String
        Dim Errores_05 As String
        Dim Error_F As String

        ' With an empty grid the VALUES list stays empty, the batch cannot be parsed, and the
        ' Catch branch reports the error.
        Dim total As Integer = DGV.RowCount
        Progresbar.Maximum = total
        Progresbar.Minimum = 0
        Progresbar.Value = 0
        Dim progress As Integer

        query = ""
        valueschar = ""
        values = ""
        Errores_05 = ""
        Error_F = ""

        Try
            DGV.Refresh()
            For c = 0 To DGV.Rows.Count - 1 Step 1
                With DGV.Rows(c)
                    Progresbar.Value = c + 1
                    Dim ID As String = .Cells("ID").Value
                    Dim NUMSERIE As String = Replace(CStr(.Cells("NUMSERIE").Value), "'", "''")
                    Dim FECHA As String = .Cells("FECHA").Value
                    Dim HORA As String = .Cells(3).Value
                    ' Decimal commas become dots so the values are valid SQL numeric literals:
                    ' 1234,50 becomes 1234.50.
                    Dim TotalArticulos As String = Replace(.Cells("TotalArticulos").Value, ",", ".")
                    Dim TotalTransVentas As String = Replace(.Cells("TotalTransVentas").Value, ",", ".")
                    Dim TASA As String = Replace(.Cells("TASA").Value, ",", ".")
                    Dim TOTALBRUTO As String = Replace(.Cells("TOTALBRUTO").Value, ",", ".")
                    Dim TOTALIMPUESTOS As String = Replace(.Cells("TOTALIMPUESTOS").Value, ",", ".")
                    Dim TOTALNETO As String = Replace(.Cells("TOTALNETO").Value, ",", ".")
                    Dim Ult_Fecha_FTP As String = Format(.Cells("UltFechaE").Value, "yyyy-MM-dd HH:mm:ss")
                    ' Each row ends with a comma, which is trimmed from the last row after the
                    ' loop. ID_OPER is written unquoted, as a numeric literal.
                    valueschar = "(" & ID & ",'" & NUMSERIE & "','" & FECHA & "','" & HORA & "'," &
                        TotalArticulos & "," & TotalTransVentas & "," & TASA & "," & TOTALBRUTO & "," &
                        TOTALIMPUESTOS & "," & TOTALNETO & ",'" & Ult_Fecha_FTP & "'," & ID_OPER & "),"
                    values = values & vbCrLf & valueschar
                    ' The division is floating point and the result is rounded into the Integer:
                    ' with 3 rows the label shows 33, 67 and 100.
                    progress = (100 / total) * (c + 1)
                    Texto1.Text = .Cells(0).Value & " Actualizado tabla de ventas FTP"
                    Texto2.Text = progress & "%  Completado"
                    Texto1.Refresh()
                    Texto2.Refresh()
                End With
            Next
            values = Trim(values).TrimEnd(",")
            ' Under SERIALIZABLE, the ID_OPER existence check and the insert share one
            ' transaction. If rows with this ID_OPER already exist, the batch sets 1004 and
            ' inserts nothing. Any nonzero count rolls back, and the final SELECT returns the
            ' count as ERROR.
            query = "SET TRANSACTION ISOLATION LEVEL SERIALIZABLE
BEGIN TRANSACTION VENTAS
SET DATEFORMAT YMD;
DECLARE @NUMERRORS INT;
DECLARE @ID_OPER VARCHAR(20);
SET @NUMERRORS=0;
SET @ID_OPER='" & ID_OPER & "';

IF NOT EXISTS(SELECT TOP 1 ID FROM FTPMVentas WITH (NOLOCK) WHERE ID_OPER=@ID_OPER)
    BEGIN
        INSERT INTO FTPMVentas (ID,CodLocal,Fecha,DiaHora,TotalArticulos,TotalTransVentas,Tasa,TotalBruto,TotalImpuestos,TotalNeto,UltFechaE,ID_OPER)
                        VALUES " & values & "
        SET @NUMERRORS=@NUMERRORS+@@ERROR;
    END
ELSE
    SET @NUMERRORS=1004;
IF @NUMERRORS>0
    ROLLBACK TRANSACTION VENTAS;
ELSE
    COMMIT TRANSACTION DEPO;
SELECT @NUMERRORS AS ERROR;"

            Dim cmd As New SqlCommand(query, cnn)
            Dim dr_05 As SqlDataReader
            dr_05 = cmd.ExecuteReader
            If dr_05.Read() Then
                Errores_05 = dr_05.Item("ERROR").ToString
            End If
            ' A positive count is turned into an exception so the Catch branch updates the labels
            ' and returns the message.
            If Errores_05 > 0 Then Throw New System.ArgumentException("Error ejecutando query!!!")
            Texto3.Text = total & " Registros guardados en base de datos"
            Error_F = ""
            Return Error_F
        Catch ex As Exception
            Texto3.Text = "Error al enviar registros a base de datos"
            Boton2.Visible = True
            Error_F = "Error al enviar registros" & vbCrLf & ex.Message
            Return Error_F
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Removes every FTPMVentas row carrying ID_OPER, the tag that InsertarRegistrosFTP writes on
    ''' each row of a batch; a null ID_OPER is sent as an empty string.
    ''' </summary>
    Sub EliminarRegistrosFTP(ByRef ID_OPER As String)
        Conexion()
        Dim squery As String
        squery = "DELETE FTPMVentas WHERE ID_OPER=@ID_OPER;"
        Dim cmd As New SqlCommand(squery, cnn)
        cmd.Parameters.AddWithValue("@ID_OPER", If(ID_OPER, ""))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar registros FTPMVentas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub

End Module
