Imports System.Data.SqlClient

''' <summary>
''' The views embed the CorrelVentas filter at creation time, so they must be dropped and recreated
''' after that setting changes. CREATE VIEW fails on an existing view, so each Borrar routine runs
''' before its Crear. The total-articles view must exist before the hourly and daily views that join
''' it.
''' </summary>
Module VistaVentas
    Sub BorrarVista_Ventas_Horas()
        Conexion()
        Dim squery As String
        ' sysobjects is matched by name only, whatever the object type or schema.
        squery = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_VentasXHoras_SOLDANEX_FTP') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_VentasXHoras_SOLDANEX_FTP]
    END"
        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Borrar Vista VW_ADM_VentasXHoras_SOLDANEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub
    Sub BorrarVista_Ventas_Dias()
        Conexion()
        Dim squery As String
        squery = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_VentasXDias_SOLDANEX_FTP') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_VentasXDias_SOLDANEX_FTP]
    END"
        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Borrar Vista VW_ADM_VentasXDias_SOLDANEX_FTP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub
    Sub BorrarVista_Total_Artic()
        Conexion()
        Dim squery As String
        squery = "IF EXISTS (SELECT * FROM sysobjects WHERE name='VW_ADM_TotalArticulos_SOLDANEX_FTP') 
    BEGIN
        DROP VIEW [dbo].[VW_ADM_TotalArticulos_SOLDANEX_FTP]
    END"
        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Borrar Vista VW_ADM_TotalArticulos_SOLDANEX_FTP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try

    End Sub
    Sub CrearVista_Total_Artic()
        ' VerCorrelVista opens and closes cnn itself, so it runs before Conexion() here; called
        ' afterwards, it would leave cnn closed for the CREATE.
        Dim CorrelVista_01 As String = VerCorrelVista()
        Conexion()
        Dim squery As String
        ' Sums quantities per document, negating them for TipoFac 'B' so those documents subtract:
        ' a 'B' document with 3 units gives -3. Only rows with NroLineaC 0 are counted.
        squery = "CREATE VIEW VW_ADM_TotalArticulos_SOLDANEX_FTP AS
    SELECT 
        A.TipoFac, A.NumeroD, 
        CONVERT(DECIMAL(16,2),
        (CASE WHEN A.TipoFac='B' THEN SUM(A.Cantidad)*-1 ELSE SUM(A.Cantidad) END)) TotalArticulos
    FROM SAITEMFAC A
    WHERE A.TipoFac IN ('A','B') " & CorrelVista_01 & " AND A.NroLineaC=0
    GROUP BY TipoFac, NumeroD"

        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear vista VW_ADM_TotalArticulos_SOLDANEX_FTP", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try

    End Sub

    Sub CrearVista_Ventas_Horas()
        ' The same filter is applied as in the total-articles view, so both sides of the join
        ' cover the same documents.
        Dim CorrelVista_01 As String = VerCorrelVista()
        Conexion()
        Dim squery As String
        ' Produces one row per date and hour text. NUMSERIE and TASA come from subqueries on
        ' FTPMConf and SACONF, and 'B' amounts are negated. Example: an 'A' invoice with TGravable
        ' 100, Texento 20 and MtoTax 16 plus a 'B' with 50, 0 and 8 gives TOTALBRUTO 70,
        ' TOTALIMPUESTOS 8 and TOTALNETO 78. With different NumeroD, TotalTransVentas is 2.
        ' UltFechaE is the group's latest FechaE, which MostrarVentas compares against FTPMVentas.
        squery = "CREATE VIEW [dbo].[VW_ADM_VentasXHoras_SOLDANEX_FTP] AS
	SELECT 
		(SELECT TOP 1 ISNULL(CodLocal,'') FROM FTPMConf WITH (NOLOCK)) NUMSERIE,
		FORMAT(CONVERT(DATE,A.FechaE),'dd/MM/yy')FECHA,
		FORMAT(CONVERT(TIME,A.FechaE),'hh') HORA,
		CONVERT(DECIMAL(16,2),SUM(B.TotalArticulos)) TotalArticulos,
		CONVERT(DECIMAL(16,2),COUNT(DISTINCT A.NumeroD)) TotalTransVentas,
		CONVERT(DECIMAL(16,2),(SELECT FACTOR FROM SACONF)) TASA,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN (A.TGravable+A.Texento) *-1 ELSE (A.TGravable+A.Texento) END)) TOTALBRUTO,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN A.MtoTax *-1 ELSE A.MtoTax END)) TOTALIMPUESTOS,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN A.MtoTax *-1 ELSE A.MtoTax END)+SUM(CASE WHEN A.TipoFac='B' THEN (A.TGravable+A.Texento) *-1 ELSE (A.TGravable+A.Texento) END)) TOTALNETO,
		MAX(FechaE) UltFechaE
	FROM SAFACT A
		INNER JOIN VW_ADM_TotalArticulos_SOLDANEX_FTP B ON B.NumeroD=A.NumeroD AND A.TipoFac=B.TipoFac
	WHERE A.TipoFac IN('A','B') " & CorrelVista_01 & "
	GROUP BY FORMAT(CONVERT(TIME,A.FechaE),'hh'),CONVERT(DATE,A.FechaE)"

        ' If the total-articles view does not exist yet, this CREATE fails and the error is only
        ' shown in a message box.
        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al vista Ventas_Horas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub

    Sub CrearVista_Ventas_Dias()
        Dim CorrelVista_01 As String = VerCorrelVista()
        Conexion()
        Dim squery As String
        ' Same totals as the hourly view, but one row per calendar date. DIA is the day of month,
        ' so grouping by it alongside the date does not split a date further.
        squery = "CREATE VIEW [dbo].[VW_ADM_VentasXDias_SOLDANEX_FTP] AS
	SELECT 
		(SELECT TOP 1 ISNULL(CodLocal,'') FROM FTPMConf WITH (NOLOCK)) NUMSERIE,
		FORMAT(CONVERT(DATE,A.FechaE),'dd/MM/yy')FECHA,
		FORMAT(CONVERT(DATETIME,A.FechaE),'dd') DIA,
		CONVERT(DECIMAL(16,2),SUM(B.TotalArticulos)) TotalArticulos,
		CONVERT(DECIMAL(16,2),COUNT(DISTINCT A.NumeroD)) TotalTransVentas,
		CONVERT(DECIMAL(16,2),(SELECT FACTOR FROM SACONF)) TASA,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN (A.TGravable+A.Texento) *-1 ELSE (A.TGravable+A.Texento) END)) TOTALBRUTO,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN A.MtoTax *-1 ELSE A.MtoTax END)) TOTALIMPUESTOS,
		CONVERT(DECIMAL(16,2),SUM(CASE WHEN A.TipoFac='B' THEN A.MtoTax *-1 ELSE A.MtoTax END)+SUM(CASE WHEN A.TipoFac='B' THEN (A.TGravable+A.Texento) *-1 ELSE (A.TGravable+A.Texento) END)) TOTALNETO,
		MAX(FechaE) UltFechaE
	FROM SAFACT A
	INNER JOIN VW_ADM_TotalArticulos_SOLDANEX_FTP B ON A.NumeroD=B.NumeroD AND A.TipoFac=B.TipoFac
	WHERE A.TipoFac IN('A','B') " & CorrelVista_01 & "
	GROUP BY FORMAT(CONVERT(DATETIME,A.FechaE),'dd'),CONVERT(DATE,A.FechaE)"

        Dim cmd As New SqlCommand(squery, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al borrar vista Ventas_Dias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (cnn.State = ConnectionState.Open) Then cnn.Close()
        End Try
    End Sub

End Module
