' Manages the app's licence record: registration data is read from a cloud MySQL table, packed
' into one encrypted space-separated string and stored in FTPMALL.FTPMCNX on SQL Server, then
' later decrypted to work out days left, licence type and validation status. ValidarLicencia is
' the entry point; it checks internet and cloud connectivity, may consult ConsultarApiSaint, and
' then hands off to ValidarLicAPP. ValidarLicAPP creates or refreshes the stored record through
' InsertarReg and re-reads it through ConsultarCNX into the shared CNX object. Day counts are
' measured against the FechaSaint field or VerFechaSaint, while FechaNube supplies the cloud
' server's date. Connections come from Conexion and ConexMysql through the shared cnn and cnnMysql
' objects.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient

Module Licencia

    ''' <summary>
    ''' Shared holder filled by ConsultarCNX; ValidarLicAPP reads LicenciaGuardada, TipoLic and
    ''' DiasLicApp from it right after each ConsultarCNX call, so its values are those of the last
    ''' successful read.
    ''' </summary>
    Public CNX As New Consulta_CNX_APP
    Public ID_Client As String
    Public DiasVencLic As Integer
    ''' <summary>
    ''' Reference date read by FechaActual, DiasSinValidar, DiasLic and DiasLicApi. Nothing in this
    ''' module assigns it, because VerFechaSaint works on a local variable of the same name, so
    ''' these readers see the Date default until it is set elsewhere.
    ''' </summary>
    Public FechaSaint As Date

    ''' <summary>
    ''' Ensures FTPMCNX exists with a VARCHAR key. A table whose CNX column is INT is dropped first
    ''' and then recreated. A table that already has the VARCHAR layout is left as is, along with
    ''' its rows. The connection is closed in Finally whether or not the batch succeeds.
    ''' </summary>
    Public Sub CrearTablaReg()
        Conexion()
        Dim strSql As String = "USE FTPMALL
                 IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'FTPMCNX' AND COLUMN_NAME = 'CNX' AND DATA_TYPE='INT')
                 BEGIN
                    DROP TABLE FTPMCNX;
                 END;
	             IF OBJECT_ID (N'dbo.FTPMCNX', N'U') IS NULL
                 CREATE TABLE FTPMCNX( 
                 CNX VARCHAR(80) PRIMARY KEY NOT NULL,
                 L1 VARCHAR(150));"

        Dim cmd As New SqlCommand(strSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the MySQL server's current date, with the time dropped by formatting through
    ''' yyyy-MM-dd. If the query fails, the result is Nothing, which for Date is its minimum value.
    ''' If no row is read, the Date default is returned.
    ''' </summary>
    Public Function FechaNube() As Date
        ConexMysql()
        Dim StrSql As String = "select now()"
        Dim cmd As New MySqlCommand(StrSql, cnnMysql)
        Dim dr As MySqlDataReader
        Dim fecha As Date
        Try
            dr = cmd.ExecuteReader
            If dr.Read Then
                fecha = Format(dr.Item("now()"), "yyyy-MM-dd")
            End If
            Return fecha
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes a business date from the latest FechaE of SAFACT rows with TipoFac 'A' and of
    ''' SACOMP rows with TipoCom 'H', using ISNULL so an empty table yields the server's GETDATE.
    ''' The later of the two wins, and it is then raised to today's local date if it is earlier. For
    ''' example, invoices 3 days ahead and purchases 1 day ago give the invoice date, while both in
    ''' the past give today.
    ''' </summary>
    Public Function VerFechaSaint() As Date
        Conexion()
        Dim StrSql As String
        StrSql = "SET DATEFORMAT YMD;
                  SELECT MesCurso,
                  (SELECT TOP 1 ISNULL(MAX(FechaE),GETDATE()) FROM SAFACT WITH (NOLOCK) WHERE TipoFac='A') SAFACT,
                  (SELECT TOP 1 ISNULL(MAX(FechaE),GETDATE()) FROM SACOMP WITH (NOLOCK) WHERE TipoCom='H') SACOMP
                  FROM SACONF"

        Dim cmd As New SqlCommand(StrSql, cnn)
        Dim TiempoEspera As Integer = 1800
        cmd.CommandType = System.Data.CommandType.Text
        ' CommandTimeout is in seconds, so the MAX scans over these tables may run up to 30
        ' minutes.
        cmd.CommandTimeout = TiempoEspera
        Try
            Dim dr As SqlDataReader = cmd.ExecuteReader
            Dim FechaFact As Date
            Dim FechaComp As Date
            Dim FechaSaint As Date
            Dim FechaSistema As Date = Format(Now, "yyyy-MM-dd")
            ' When SACONF returns no row, both dates stay at the Date default and the comparison
            ' below lifts the result to today.
            If dr.Read Then
                FechaFact = Format(dr.Item("SAFACT"), "yyyy-MM-dd")
                FechaComp = Format(dr.Item("SACOMP"), "yyyy-MM-dd")

            End If
            If FechaFact > FechaComp Then
                FechaSaint = FechaFact
            Else
                FechaSaint = FechaComp
            End If

            If FechaSaint < FechaSistema Then
                FechaSaint = FechaSistema
            End If
            Return Format(FechaSaint, "yyyy-MM-dd")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver fecha Saint", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Picks the later of the cloud date and the FechaSaint field. For example, if FechaNube fails
    ''' and returns the minimum date, FechaSaint is returned.
    ''' </summary>
    Public Function FechaActual() As Date
        Try
            Dim A = FechaNube()
            Dim B = FechaSaint
            Dim Z As Date
            If A >= B Then
                Z = A
            Else
                Z = B
            End If
            Return Z
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver fecha actual", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts days from field 4 of the decrypted record to FechaSaint. Field 4 is the cloud date
    ''' that InsertarReg wrote at the last refresh, so a record refreshed 7 days before FechaSaint
    ''' gives 7. The result is 0 when no record exists.
    ''' </summary>
    Public Function DiasSinValidar() As Integer
        Try
            Dim Dias As Integer
            Dim tbl As DataTable = MostrarCNX(My.Settings.LicenSaintClient)
            If tbl.Rows.Count > 0 Then
                Dim resus() As String
                ' The decrypted L1 holds six space-separated fields in the order InsertarReg
                ' builds them: serial, start date, app expiry, type, stamp date and API expiry.
                resus = Split(Encriptacion.Desencriptar(tbl.Rows(0).Item("L1").ToString), " ")
                Dim FechaIni As Date = CDate(resus(4))
                Dim FechActual As Date = FechaSaint
                Dim A As Integer = DateDiff(DateInterval.Day, FechaIni, FechActual)
                Dias = A
            End If
            Return Dias
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver dias sin validar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Days from FechaSaint to the app expiry in field 2. A licence expiring 30 days after
    ''' FechaSaint gives 30, and one that expired 5 days before gives -5.
    ''' </summary>
    Public Function DiasLic() As Integer
        Try
            Dim Dias As Integer
            Dim tbl As DataTable = MostrarCNX(My.Settings.LicenSaintClient)
            If tbl.Rows.Count > 0 Then
                Dim resus() As String
                resus = Split(Encriptacion.Desencriptar(tbl.Rows(0).Item("L1").ToString), " ")
                Dim FechaExp As Date = CDate(resus(2))
                Dim FechActual As Date = FechaSaint
                Dim A As Integer = DateDiff(DateInterval.Day, FechActual, FechaExp)
                Dias = A
            End If

            Return Dias
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver dias licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as DiasLic, but measured against the API expiry stored in field 5.
    ''' </summary>
    Public Function DiasLicApi() As Integer
        Try
            Dim DiasLic As Integer
            Dim tbl As DataTable = MostrarCNX(My.Settings.LicenSaintClient)
            If tbl.Rows.Count > 0 Then
                Dim resus() As String
                resus = Split(Encriptacion.Desencriptar(tbl.Rows(0).Item("L1").ToString), " ")

                Dim FechaExpApi As Date = CDate(resus(5))
                Dim FechActual As Date = FechaSaint
                Dim A As Integer = DateDiff(DateInterval.Day, FechActual, FechaExpApi)

                DiasLic = A

            End If

            Return DiasLic
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver dias licencia api", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the type code in field 3. CInt throws on non-numeric text, and the catch then
    ''' returns 0, the same value used for demo licences.
    ''' </summary>
    Public Function TipoLic() As Integer
        Try
            Dim Tipo As Integer
            Dim tbl As DataTable = MostrarCNX(My.Settings.LicenSaintClient)
            If tbl.Rows.Count > 0 Then
                Dim resus() As String
                resus = Split(Encriptacion.Desencriptar(tbl.Rows(0).Item("L1").ToString), " ")

                Tipo = CInt(resus(3))

            End If

            Return Tipo
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ver dias licencia", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Looks up the cloud registration row matching this app's Serial setting and the given
    ''' licence. A Nothing value for either is sent as an empty string. Any failure returns Nothing
    ''' without a message, so callers must handle a missing table.
    ''' </summary>
    Public Function MostrarProdRegNube(ByVal Licen As String) As DataTable
        Try
            ConexMysql()
            CmdMysql = New MySqlCommand("SELECT * FROM DMXREGPROD WHERE SeriProd=@Serial AND LicenSaint=@Licen")
            CmdMysql.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            CmdMysql.Parameters.AddWithValue("@Licen", If(Licen, ""))
            CmdMysql.Connection = cnnMysql
            ' ExecuteNonQuery returns -1 for a SELECT, and nonzero converts to True, so this
            ' branch is taken and the adapter then runs the query again to fill the table.
            If CmdMysql.ExecuteNonQuery Then
                Using tabla As New DataTable
                    Using ada As New MySqlDataAdapter(CmdMysql)
                        ada.Fill(tabla)
                        Return tabla
                    End Using
                End Using
            Else
                Return Nothing
            End If

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds and upserts the local record for the serial in the first SACONF row. The cloud
    ''' registration row provides start date, expiry and type, and FechaNube provides the stamp
    ''' date. If the cloud lookup yields no table or no rows, the Rows(0) access throws and the
    ''' catch shows the error, leaving the stored record unchanged.
    ''' </summary>
    Public Sub InsertarReg()
        Try
            Conexion()
            Dim CNX = MostrarSaconf.Rows(0).Item("NroSerial").ToString

            Dim TblProdNube As DataTable = MostrarProdRegNube(CNX)
            Dim FechaIni As Date = CDate(TblProdNube.Rows(0).Item("FechaIni").ToString)
            Dim FechaExp As Date = CDate(TblProdNube.Rows(0).Item("FechaFin").ToString)
            Dim TipoLic As String = TblProdNube.Rows(0).Item("TipoLic").ToString
            Dim FechaIniFor As String = Format(FechaIni, "yyyy-MM-dd")
            Dim FechaExpFor As String = Format(FechaExp, "yyyy-MM-dd")
            Dim FechaV As String = Format(FechaNube(), "yyyy-MM-dd")
            Dim ApiSaintCnx As String

            ' When ValApiSaint is "1", ConsultarApiSaint is expected to populate Api_ExpLIc. If it
            ' stays empty, or when the flag is off, the app expiry fills field 5 so the record
            ' always has six fields.
            If TblProdNube.Rows(0).Item("ValApiSaint").ToString = "1" Then
                ConsultarApiSaint(CNX)
                If Api_ExpLIc = "" Then
                    Api_ExpLIc = FechaExpFor
                End If
            Else
                Api_ExpLIc = FechaExpFor
            End If


            ' Fields are joined by single spaces and split the same way on reading, so a value
            ' containing a space would shift every later index.
            ApiSaintCnx = CNX & " " & FechaIniFor & " " & FechaExpFor & " " & TipoLic & " " & FechaV & " " & Api_ExpLIc

            ApiSaintCnx = Encriptacion.Encriptar(ApiSaintCnx)

            ' MERGE keeps exactly one row per CNX key, updating L1 in place on later calls instead
            ' of inserting duplicates.
            Dim StrSql As String = "USE FTPMALL
                      MERGE FTPMCNX
                      USING (SELECT @CNX AS CNX) AS SRC ON SRC.CNX = FTPMCNX.CNX
                      WHEN MATCHED THEN
                      UPDATE SET L1 = @L1
                      WHEN NOT MATCHED THEN
                      INSERT (CNX,L1) VALUES (@CNX,@L1);"

            Dim cmd As New SqlCommand(StrSql, cnn)
            cmd.Parameters.AddWithValue("@CNX", CNX)
            cmd.Parameters.AddWithValue("@L1", If(ApiSaintCnx, ""))
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Registro CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns every FTPMCNX row for the given key. Because CNX is the primary key, there is at
    ''' most one, and callers use Rows(0). Errors show a message and return Nothing, and callers
    ''' then fail on tbl.Rows inside their own Try.
    ''' </summary>
    Public Function MostrarCNX(ByVal Licencia As String) As DataTable
        Try
            Conexion()
            Dim tbl As New DataTable
            cmd = New SqlCommand("USE FTPMALL
                                  SELECT * FROM FTPMCNX WHERE CNX=@CNX")
            cmd.Parameters.AddWithValue("@CNX", If(Licencia, ""))
            cmd.Connection = cnn
            If cmd.ExecuteNonQuery Then
                Using tabla As New DataTable
                    Using ada As New SqlDataAdapter(cmd)
                        ada.Fill(tabla)
                        Return tabla
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar CNX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the stored record into the shared CNX object and returns a readable summary. It
    ''' returns an empty string when no row exists, which ValidarLicAPP treats as not registered. On
    ''' an exception it returns the error text, which is not empty.
    ''' </summary>
    Public Function ConsultarCNX(ByRef LicenciaSaint_F As String) As String
        Dim Resultado As String = ""
        Conexion()
        Dim StrSql As String = "USE FTPMALL
                 SELECT * FROM FTPMCNX WHERE CNX=@CNX"
        Dim CmdCheck As New SqlCommand(StrSql, cnn)
        CmdCheck.Parameters.AddWithValue("@CNX", If(LicenciaSaint_F, ""))
        Try
            Dim dr As SqlDataReader = CmdCheck.ExecuteReader
            If dr.Read Then
                Resultado = Encriptacion.Desencriptar(dr.Item("L1").ToString)
                Dim Res() As String = Split(Resultado, " ")
                CNX.LicenciaGuardada = Res(0)
                CNX.FechaIni = CDate(Res(1))
                CNX.FechaExp = CDate(Res(2))
                CNX.TipoLic = Res(3)
                CNX.FechaUltV = CDate(Res(4))
                CNX.FechaExpLicSaint = Res(5)
                ' Days remaining are measured from VerFechaSaint, which is never earlier than the
                ' local date, rather than from the FechaSaint field.
                CNX.DiasLicApp = DateDiff(DateInterval.Day, VerFechaSaint, CNX.FechaExp)

                Dim TipoLic As String
                TipoLic = CNX.TipoLic
                ' Type "0" is labelled demo and "1" full. Zero or negative days count as expired,
                ' so "1" with 0 days shows "Vencida". Any other code is shown unchanged.
                If TipoLic = "0" And CNX.DiasLicApp <= 0 Then
                    TipoLic = "Demo Vencido"
                End If
                If TipoLic = "0" And CNX.DiasLicApp > 0 Then
                    TipoLic = "Demo Activo"
                End If
                If TipoLic = "1" And CNX.DiasLicApp <= 0 Then
                    TipoLic = "Vencida"
                End If
                If TipoLic = "1" And CNX.DiasLicApp > 0 Then
                    TipoLic = "Activa"
                End If

                Resultado = "Datos de registro local CNX de APP" & vbCrLf &
                            "Licencia actual: " & LicenciaSaint_F & vbCrLf &
                            "Licencia Registrada con APP: " & CNX.LicenciaGuardada & vbCrLf &
                            "Fecha de inicio: " & CNX.FechaIni & vbCrLf &
                            "Fecha de expiración: " & CNX.FechaExp & vbCrLf &
                            "Dias de Licencia: " & CNX.DiasLicApp & vbCrLf &
                            "Tipo de licencia: " & TipoLic & vbCrLf &
                            "Fecha ultima validación: " & CNX.FechaUltV & vbCrLf &
                            "Fecha expiración licencia Saint: " & CNX.FechaExpLicSaint & vbCrLf &
                            "Serial APP: " & My.Settings.Serial

            End If
            Return Resultado
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns 1 only when ValidarLicAPP confirms a valid licence. Every early exit returns the
    ''' default 0, including no internet and a cloud connection where Conectado1 is not 1, the
    ''' latter without any message.
    ''' </summary>
    Public Function ValidarLicencia() As Integer
        Dim total As Integer = 0
        Dim Internet As Boolean = ConexionInternet()
        Dim LICEN_F As String = My.Settings.LicenSaintClient

        If Not Internet Then
            MsgBox("Sin Conexión a internet para validar licencia revise y vuelva a intentar!!!", vbExclamation)
            Exit Function
        End If

        ConexMysql()
        If Conectado1 = 1 Then

            If VerCampoProdNube("ValApiSaint") = "1" Then
                Dim VarInf As String = ConsultarApiSaint(LICEN_F)

                ' A StatusConsulta other than "0" means the API lookup itself failed, so the
                ' returned text is shown as the reason.
                If ApiSaint.StatusConsulta <> "0" Then
                    MsgBox(VarInf, vbCritical, "Licencia Saint Invalida")
                    Exit Function
                Else
                    ' StatusLic "0" marks an invalid licence. The expiry note is added only when
                    ' the API date is before the cloud date. A non-date expiry falls back to the
                    ' cloud date, which is not earlier than itself, so no note is added in that
                    ' case.
                    If ApiSaint.StatusLic = "0" Then
                        Dim FechaVencApi As Date = Now()
                        Dim FecNube As Date = FechaNube()
                        If Not IsDate(ApiSaint.FechaExp) Then
                            FechaVencApi = FechaNube()
                        Else
                            FechaVencApi = CDate(ApiSaint.FechaExp)
                        End If
                        If FechaVencApi < FecNube Then
                            VarInf &= vbCrLf & vbCrLf & "Licencia Saint Vencida" & vbCrLf &
                                      "Caduco el día " & FechaVencApi & vbCrLf &
                                      "Debe actualizar la misma para seguir disfrutando de este producto"

                        End If

                        MsgBox(VarInf, vbCritical, "Licencia Saint Invalida")
                        Exit Function
                    Else
                        total = ValidarLicAPP(LICEN_F)
                    End If

                End If
            Else
                total = ValidarLicAPP(LICEN_F)
            End If
        End If
        Return total
    End Function

    ''' <summary>
    ''' If no stored record exists, one is written and the user is asked to validate again,
    ''' returning 0. If the stored licence matches, the record is refreshed, UpdateUltValidac runs,
    ''' and the record is re-read so DiasLicApp reflects the new expiry. It returns 1 when days are
    ''' above 0. A stored licence that differs returns 0 with no message.
    ''' </summary>
    Public Function ValidarLicAPP(ByRef LIC_SAINT_F As String) As Integer
        Dim total As Integer = 0
        If ConsultarCNX(LIC_SAINT_F) = "" Then
            InsertarReg()
            MsgBox("Licencia no registrada en base de datos local" & vbCrLf & "Presione el boton de validación nuevamente para validar!!!", vbExclamation)
        Else
            If CNX.LicenciaGuardada = LIC_SAINT_F Then
                InsertarReg()
                UpdateUltValidac()
                ConsultarCNX(LIC_SAINT_F)
                Dim diasLicd = CNX.DiasLicApp

                Dim ldemo As String = ""
                If CNX.TipoLic = "0" Then
                    ldemo = "Demo "
                End If

                If diasLicd <= 0 Then
                    MsgBox("Licencia " & ldemo & "Vencida Llame a su representante Saint para su activación!!!", vbCritical, "Licencia de APP vencida")
                Else
                    MsgBox("Licencia " & ldemo & "validada correctamente!!!" & vbCrLf & diasLicd & " Dias disponible", vbInformation)
                    total = 1
                End If
            End If
        End If

        Return total
    End Function


End Module

''' <summary>
''' Holds the six decoded fields of one stored record plus DiasLicApp, which ConsultarCNX computes
''' rather than reading from the record.
''' </summary>
Class Consulta_CNX_APP
    Public Property LicenciaGuardada As String
    Public Property FechaIni As Date
    Public Property FechaExp As Date
    Public Property TipoLic As String
    Public Property FechaUltV As Date
    Public Property FechaExpLicSaint As String
    Public Property DiasLicApp As Integer

End Class
