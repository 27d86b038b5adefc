' Stand-in for SQL Server (see Programa.vb). This file runs the T-SQL that the program in src/ sends:
' it splits a batch into statements (with or without semicolons), runs IF/ELSE/BEGIN/END itself
' (conditions asked of MariaDB), maps DECLARE/SET @var and sp_executesql parameters to MariaDB user
' variables, runs MERGE as a MariaDB check plus UPDATE or INSERT, and translates the rest of each
' statement's text for MariaDB: [names], N'...', dbo., WITH (NOLOCK), TOP n, ISNULL, GETDATE(),
' CONVERT, FORMAT, OBJECT_ID, sysdatabases, sysobjects, INFORMATION_SCHEMA.COLUMNS,
' SERVERPROPERTY('MachineName'), IDENTITY(1,1), @@ERROR, "DELETE Table WHERE".
' Like SQL Server, a failing statement sends its error and the batch goes on.
Partial Class Sesion
    Private Class Ficha
        Public T As String, U As String, Sp As Boolean, Pal As Boolean
    End Class
    Private toks As List(Of Ficha), lim As New Dictionary(Of Integer, String)
    Private hayError As Boolean, errNo As Integer, tokDone As Byte
    Private Shared ReadOnly Claves As New HashSet(Of String)(Split("SELECT INSERT UPDATE DELETE MERGE CREATE DROP USE IF ELSE BEGIN END DECLARE SET COMMIT ROLLBACK"))

    ''' <summary>Splits T-SQL into words, literals (T holds the MariaDB literal, U the value) and symbols.</summary>
    Private Function Fichas(s As String) As List(Of Ficha)
        Dim r As New List(Of Ficha), i = 0, sp = False
        While i < s.Length
            Dim c = s(i), j = i + 1, txt As String = Nothing, u As String = Nothing, esPal = False
            If Char.IsWhiteSpace(c) Then sp = True : i += 1 : Continue While
            If c = "-"c AndAlso j < s.Length AndAlso s(j) = "-"c Then
                j = s.IndexOf(vbLf, i) : i = If(j < 0, s.Length, j) : sp = True : Continue While
            End If
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso j < s.Length AndAlso s(j) = "'"c) Then
                Dim a = If(c = "'"c, i, j) + 1
                j = a
                Do
                    Dim q = s.IndexOf("'"c, j)
                    If q < 0 Then j = s.Length + 1 : Exit Do
                    If q + 1 < s.Length AndAlso s(q + 1) = "'"c Then j = q + 2 Else j = q + 1 : Exit Do
                Loop
                u = s.Substring(a, j - a - 1).Replace("''", "'")
                txt = "'" & u.Replace("\", "\\").Replace("'", "''") & "'"
                j = Math.Min(j, s.Length)
            ElseIf c = "["c Then
                j = s.IndexOf("]"c, i) + 1
                If j = 0 Then j = s.Length
                u = s.Substring(i + 1, Math.Max(0, j - i - 2))
                txt = "`" & u & "`" : u = u.ToUpperInvariant() : esPal = True
            ElseIf Char.IsLetterOrDigit(c) OrElse "_@#".Contains(c) Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_@#$".Contains(s(j)) OrElse (s(j) = "."c AndAlso Char.IsDigit(c)))
                    j += 1
                End While
                esPal = True
            ElseIf j < s.Length AndAlso "<>!".Contains(c) AndAlso "=>".Contains(s(j)) Then
                j += 1
            End If
            If txt Is Nothing Then txt = s.Substring(i, j - i)
            r.Add(New Ficha With {.T = txt, .U = If(u, txt.ToUpperInvariant()), .Sp = sp, .Pal = esPal})
            i = j : sp = False
        End While
        Return r
    End Function

    Function Pal(q As Integer) As String
        Return If(q < toks.Count AndAlso toks(q).Pal, toks(q).U, "")
    End Function

    Function Tx(q As Integer) As String
        Return If(q < toks.Count, toks(q).T, "")
    End Function

    Sub Ejecutar(sql As String)
        toks = Fichas(sql) : lim.Clear()
        Dim i = 0
        While i < toks.Count
            Sentencia(i, True)
        End While
    End Sub

    ''' <summary>Runs (or, with run False, only steps over) one statement, IF or BEGIN...END block.</summary>
    Sub Sentencia(ByRef i As Integer, run As Boolean)
        While Tx(i) = ";" : i += 1 : End While
        If i >= toks.Count Then Return
        Dim k = Pal(i)
        If k = "IF" Then
            Dim f = Fin(i, k), a = i + 1, ok = run AndAlso Seguro(Function() Cond(a, f))
            i = f
            Sentencia(i, ok)
            Dim e = i
            While Tx(e) = ";" : e += 1 : End While
            If Pal(e) = "ELSE" Then i = e + 1 : Sentencia(i, run AndAlso Not ok)
        ElseIf k = "BEGIN" AndAlso Not Pal(i + 1).StartsWith("TRAN") Then
            i += 1
            Do
                While Tx(i) = ";" : i += 1 : End While
                If i >= toks.Count OrElse Pal(i) = "END" Then Exit Do
                Sentencia(i, run)
            Loop
            i += 1
        Else
            Dim f = Fin(i, k), a = i
            If run Then Seguro(Function() Simple(a, f))
            i = f
        End If
    End Sub

    ''' <summary>Where the statement starting at i ends: a semicolon or the next statement's keyword.</summary>
    Function Fin(i As Integer, k As String) As Integer
        If k = "CREATE" AndAlso Pal(i + 1) = "VIEW" Then Return toks.Count
        Dim d = 0, cs = 0, upd = (k = "UPDATE"), vals = False
        For j = i + 1 To toks.Count - 1
            Dim t = Tx(j), u = Pal(j)
            If t = "(" Then d += 1
            If t = ")" Then d -= 1
            If d > 0 OrElse t = ")" Then Continue For
            If t = ";" Then Return j
            If u = "CASE" Then cs += 1
            If u = "END" AndAlso cs > 0 Then cs -= 1 : Continue For
            If cs > 0 OrElse k = "MERGE" Then Continue For
            If u = "VALUES" Then vals = True
            If u = "SET" AndAlso upd Then upd = False : Continue For
            If u = "SELECT" AndAlso k = "INSERT" AndAlso Not vals Then Continue For
            If Claves.Contains(u) Then Return j
        Next
        Return toks.Count
    End Function

    ''' <summary>Runs f; a failure is sent as an ERROR token (as SQL Server does) and sets @@ERROR.</summary>
    Function Seguro(f As Func(Of Boolean)) As Boolean
        w.Flush()
        Dim pos = o.Length
        Try
            Dim r = f()
            errNo = 0
            Return r
        Catch ex As Exception
            w.Flush() : o.SetLength(pos)
            Dim me2 = TryCast(ex, MySqlException)
            errNo = If(me2 IsNot Nothing AndAlso me2.Number > 0, me2.Number, 50000)
            hayError = True
            Errores(errNo, 16, ex.Message)
            Done(tokDone, 3, 0, 0)
            Return False
        End Try
    End Function

    Function Cond(a As Integer, b As Integer) As Boolean
        Dim v = Mi("SELECT (" & Trad(a, b) & ")")
        Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Val(v.ToString()) <> 0
    End Function

    Function Mi(sql As String, Optional v As Object = Nothing) As Object
        Using c As New MySqlCommand(sql, my)
            If sql.Contains("@v__") Then c.Parameters.AddWithValue("@v__", If(v, DBNull.Value))
            Return c.ExecuteScalar()
        End Using
    End Function

    Function Simple(a As Integer, b As Integer) As Boolean
        Dim k = Pal(a)
        Select Case k
            Case "USE"
                Dim db = Tx(a + 1).Trim("`"c), viejo = Mi("SELECT DATABASE()").ToString()
                Mi("USE `" & db & "`")
                EnvCambio(1, db, viejo)
            Case "DECLARE"
                For j = a + 1 To b - 1
                    If Tx(j).StartsWith("@") Then Mi("SET " & Tx(j) & " = NULL")
                Next
            Case "SET" ' SET IDENTITY_INSERT / DATEFORMAT need nothing in MariaDB
                If Tx(a + 1).StartsWith("@") OrElse Pal(a + 1) = "TRANSACTION" Then Mi(Trad(a, b))
            Case "BEGIN" : Mi("START TRANSACTION")
            Case "COMMIT", "ROLLBACK" : Mi(k) ' the transaction name is ignored
            Case "MERGE" : Merge(a, b)
            Case Else : Resultado(Trad(a, b), k)
        End Select
        Return True
    End Function

    ''' <summary>Runs one translated statement and sends its rows, or its DONE with the row count.</summary>
    Sub Resultado(sql As String, k As String)
        Using c As New MySqlCommand(sql, my)
            Dim r = c.ExecuteReader()
            If r.FieldCount > 0 Then
                Filas(r) : r.Close()
                Done(tokDone, 1, &HC1, 0) ' after a SELECT no count flag, so ExecuteNonQuery gives -1
            Else
                r.Close()
                Dim cmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, k)
                If cmd >= 0 Then Done(tokDone, &H11, &HC3 + cmd, r.RecordsAffected) Else Done(tokDone, 1, 0, 0)
            End If
        End Using
    End Sub

    ''' <summary>MERGE t USING (SELECT ...) AS s ON cond WHEN MATCHED THEN UPDATE SET ... WHEN NOT MATCHED THEN INSERT (...) VALUES (...).</summary>
    Sub Merge(a As Integer, b As Integer)
        Dim j = a + 1
        If Pal(j) = "INTO" Then j += 1
        Dim us = Buscar(j, b, "USING")
        Dim nom = Enumerable.Range(j, us - j).Where(Function(q) Pal(q) <> "DBO" AndAlso Pal(q) <> "AS" AndAlso Tx(q) <> ".").Select(Function(q) Tx(q)).ToList()
        Dim tabla = nom(0), al = nom.Last(), c = Cierre(us + 2, b)
        Dim src = "(" & Trad(us + 2, c) & ")"
        j = c + 1
        If Pal(j) = "AS" Then j += 1
        Dim sa = Tx(j), w1 = Buscar(j + 2, b, "WHEN")
        Dim union = tabla & " AS " & al & " JOIN " & src & " AS " & sa & " ON " & Trad(j + 2, w1)
        Dim existe = Val(Mi("SELECT EXISTS(SELECT 1 FROM " & union & ")").ToString()) = 1, hecho = False
        While w1 < b
            Dim sig = Buscar(w1 + 1, b, "WHEN"), th = Buscar(w1, sig, "THEN")
            If Pal(w1 + 1) = "MATCHED" AndAlso existe Then
                Dim sets = Partes(th + 3, sig).Select(Function(g) If(Tx(g(0) + 1) = ".", "", al & ".") & Trad(g(0), g(1)))
                Resultado("UPDATE " & union & " SET " & String.Join(", ", sets), "UPDATE") : hecho = True
            ElseIf Pal(w1 + 1) = "NOT" AndAlso Not existe Then
                Dim c1 = Cierre(th + 3, sig), c2 = Cierre(c1 + 3, sig)
                Resultado("INSERT INTO " & tabla & " (" & Trad(th + 3, c1) & ") SELECT " & Trad(c1 + 3, c2) & " FROM " & src & " AS " & sa, "INSERT") : hecho = True
            End If
            w1 = sig
        End While
        If Not hecho Then Done(tokDone, &H11, &HC5, 0)
    End Sub

    ''' <summary>First word palabra at depth 0 in [a, b), or b.</summary>
    Function Buscar(a As Integer, b As Integer, palabra As String) As Integer
        Dim d = 0
        For q = a To b - 1
            If Tx(q) = "(" Then d += 1
            If Tx(q) = ")" Then d -= 1
            If d = 0 AndAlso Pal(q) = palabra Then Return q
        Next
        Return b
    End Function

    ''' <summary>The first unmatched ")" from j on, or hasta.</summary>
    Function Cierre(j As Integer, hasta As Integer) As Integer
        Dim d = 0
        For q = j To hasta - 1
            If Tx(q) = "(" Then d += 1
            If Tx(q) = ")" Then d -= 1
            If d < 0 Then Return q
        Next
        Return hasta
    End Function

    ''' <summary>The comma-separated parts of [a, b) at depth 0, as {start, end}.</summary>
    Function Partes(a As Integer, b As Integer) As List(Of Integer())
        Dim r As New List(Of Integer()), d = 0, s = a
        For q = a To b - 1
            If Tx(q) = "(" Then d += 1
            If Tx(q) = ")" Then d -= 1
            If d = 0 AndAlso Tx(q) = "," Then r.Add({s, q}) : s = q + 1
        Next
        r.Add({s, b})
        Return r
    End Function

    Private Shared ReadOnly TrasTabla As New HashSet(Of String)(Split("WHERE INNER LEFT RIGHT CROSS JOIN ON ORDER GROUP UNION WITH"))

    Function Alia(q As Integer, nombre As String) As String
        Return If(Pal(q) = "" OrElse TrasTabla.Contains(Pal(q)), " AS " & nombre, "")
    End Function

    ''' <summary>The MariaDB text of the T-SQL tokens [a, b).</summary>
    Function Trad(a As Integer, b As Integer) As String
        Dim s As New StringBuilder, j = a
        While j < b
            Dim t = toks(j), u = Pal(j), x As String = Nothing, n = 1
            If lim.ContainsKey(j) Then s.Append(lim(j)) : lim.Remove(j)
            If u = "DBO" AndAlso Tx(j + 1) = "." AndAlso j + 2 < b Then toks(j + 2).Sp = t.Sp : j += 2 : Continue While
            If (u = "WITH" AndAlso Pal(j + 2) = "NOLOCK") OrElse t.T = ";" Then j += If(t.T = ";", 1, 4) : Continue While
            Dim c = If(Tx(j + 1) = "(", Cierre(j + 2, b), 0), g = If(c > 0, Partes(j + 2, c), Nothing)
            Select Case u
                Case "ISNULL" : x = "IFNULL"
                Case "GETDATE" : x = "NOW"
                Case "@@ERROR" : x = errNo.ToString()
                Case "IDENTITY" : If c > 0 Then x = "AUTO_INCREMENT" : n = c - j + 1
                Case "SERVERPROPERTY" : x = "@@hostname" : n = c - j + 1
                Case "SYSDATABASES" : x = "(SELECT schema_name AS name FROM information_schema.schemata)" & Alia(j + 1, u)
                Case "SYSOBJECTS" : x = "(SELECT table_name AS name FROM information_schema.tables WHERE table_schema = DATABASE())" & Alia(j + 1, u)
                Case "INFORMATION_SCHEMA"
                    If Pal(j + 2) = "COLUMNS" Then x = "(SELECT * FROM information_schema.columns WHERE table_schema = DATABASE())" & Alia(j + 3, "COLUMNS") : n = 3
                Case "DELETE" : If Pal(j + 1) <> "FROM" Then x = "DELETE FROM"
                Case "SELECT"
                    If Pal(j + 1) = "TOP" Then lim(Cierre(j + 1, b)) = " LIMIT " & Tx(j + 2) : x = "SELECT" : n = 3
                Case "OBJECT_ID" ' the object as a row of information_schema.tables, NULL when absent
                    Dim nombre = toks(g(0)(0)).U, tipo = If(g.Count > 1, toks(g(1)(0)).U.ToUpperInvariant().Trim(), "")
                    nombre = nombre.Substring(nombre.LastIndexOf("."c) + 1).Trim("["c, "]"c).ToLowerInvariant().Replace("'", "''")
                    x = "(SELECT 1 FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = '" & nombre & "'" &
                        If(tipo = "U", " AND table_type = 'BASE TABLE'", If(tipo = "V", " AND table_type = 'VIEW'", "")) & " LIMIT 1)"
                    n = c - j + 1
                Case "CONVERT" ' CONVERT(type, value) is CAST(value AS type) for DATE, TIME, DATETIME, DECIMAL(p,s)
                    x = "CAST(" & Trad(g(1)(0), g(1)(1)) & " AS " & Trad(g(0)(0), g(0)(1)) & ")" : n = c - j + 1
                Case "FORMAT" ' .NET date patterns; on a TIME value 'hh' is the hour of the day (TimeSpan format)
                    Dim hora = Pal(g(0)(0)) = "CONVERT" AndAlso Pal(g(0)(0) + 2) = "TIME"
                    Dim pat = RegularExpressions.Regex.Replace(toks(g(1)(0)).U, "yyyy|yy|MM|dd|HH|hh|mm|ss",
                        Function(m) If(m.Value = "hh" AndAlso Not hora, "%h", "%" & "YymdHHis".Chars("yyyy yy MM dd HH hh mm ss".Split(" "c).ToList().IndexOf(m.Value))))
                    x = "DATE_FORMAT(" & Trad(g(0)(0), g(0)(1)) & ", '" & pat & "')" : n = c - j + 1
            End Select
            If t.Sp AndAlso s.Length > 0 Then s.Append(" ")
            s.Append(If(x, t.T))
            j += n
        End While
        If lim.ContainsKey(b) Then s.Append(lim(b)) : lim.Remove(b)
        Return s.ToString()
    End Function
End Class
