' Maps one row of the MitarbMobilAndroid table in the ADRESSEN database group onto public
' properties. Each public operation (ReadByFilter, Insert, Update, DeleteByFilter) asks
' dbAdressen.IsMySQL and forwards to an OleDb or a MySQL variant that builds the same statement
' with that backend's quoting and parameter style. Reads copy the first result row into the
' properties and track the outcome in NoMatch. Inserts and updates send the current property
' values as parameters. Every database exception is reported through msgError and turned into a
' False result rather than thrown, so callers must check the Boolean.
Option Compare Text
''' <summary>Tab_MitarbMobilAndroid_Base (ADRESSEN.MitarbMobilAndroid)</summary>
Public MustInherit Class Tab_MitarbMobilAndroid_Base
   '    ********************** Table   MitarbMobilAndroid **********************    '
    Public Property DBGrp() As String = "ADRESSEN"
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE below.
    ''' </summary>
    Public Property TableName() As String = "MitarbMobilAndroid"
    ''' <summary>
    ''' Each read sets this True before querying and False only after copying a row. Read and
    ''' ReadByFilter return its negation. An object from the parameterless constructor shows False
    ''' without having read anything.
    ''' </summary>
    Public Property NoMatch as Boolean = False
    ''' <summary>
    ''' Key of the row. Update uses it only in its WHERE clause and never writes it, so an update
    ''' cannot move a record to another number.
    ''' </summary>
    Public Property MitArbNr As Integer  = 0
    Public Property Passwort As String  = ""            ' Für(Empty = kein Passwort nötig)
    Public Property RechtEK As Boolean  = False         ' Darf EK sehen
    Public Property RechtVK As Boolean  = False         ' Darf VK sehen
    Public Property ArtikelAbw As String  = ""          ' Manuell abweichendes Art.-Mgm
    Public Property DelOldDataDays As Integer  = 0      ' Lokale Daten vor Tagen löschen 
    Public Property VersIst_AndroidApp As String  = ""  ' 04.02.2025
    Public Property kzNurZeit As Boolean  = False       ' 14.02.2025

   '
   '--- Funktionen zum Handling der Tabelle ----------------
   '

      Public Sub New()
      ' Only prepares the database group; no row is read, so all properties keep their defaults
      ' until set for an Insert.
      modDB.DB_Check_Init(DBGrp)
   End Sub

   ''' <summary>
   ''' Stores the requested number before reading. If no row matches, for example New(17) on an
   ''' empty table, MitArbNr stays 17, NoMatch becomes True and the other properties keep their
   ''' defaults, so a following Insert creates row 17.
   ''' </summary>
   Public Sub New(_MitArbNr as Integer)
      Const fn As String = "Sub Tab_MitarbMobilAndroid_Base.new "
      Try
         modDB.DB_Check_Init(DBGrp)
         
         MitArbNr = _MitArbNr
         ' Filter is plain text, e.g. "MitArbNr = 17", passed on as the WHERE clause.
         Dim sFilter = "MitArbNr = " & MitArbNr
         ReadByFilter(sFilter)
      Catch ex As Exception
         msgError(ex)
      End Try
   End Sub


   ''' <summary>
   ''' Reloads an existing object. If no row matches, the properties other than MitArbNr keep
   ''' whatever an earlier read left in them; only NoMatch shows the miss.
   ''' </summary>
   Public Function Read (_MitArbNr as Integer) As Boolean
      Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Read "
      Try
         MitArbNr = _MitArbNr

         Dim sFilter = "MitArbNr = " & MitArbNr
         ReadByFilter(sFilter)
      Catch ex As Exception
         msgError(ex)
      End Try
      Return Not NoMatch
   End Function


   ''' <summary>
   ''' sFilter becomes the raw WHERE text and sOrderBy the raw ORDER BY text. Returns True when a
   ''' row was copied, False when none matched or the query failed.
   ''' </summary>
   Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "" ) As Boolean
      Dim fn As String = "Function Tab_MitarbMobilAndroid_Base.ReadByFilter " & sFilter
      Try
            ' All public operations use this same test, so one object always talks to the backend
            ' dbAdressen reports at call time.
            If dbAdressen.IsMySQL Then    ' Wenn MySQL dann nicht Access abfragen.
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
         msgError(ex)
      End Try
      Return Not NoMatch
   End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim fn As String = "Function Tab_MitarbMobilAndroid_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before anything can fail, so a missing connection, an exception or an empty
            ' result all leave the method returning False.
            NoMatch = True
            Using conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
               ' Leaves through the Using, which disposes nothing here, and returns the unset
               ' Boolean result, False.
               If IsNothing(conn) Then Exit Function
               Dim sql = "SELECT * FROM " & TableName

                ' Len returns 0 for an empty or Nothing filter, which converts to False, so no
                ' WHERE is added and the whole table is queried.
                If Len(sFilter) Then
                    ' Every asterisk anywhere in the filter text becomes the SQL wildcard, e.g.
                    ' "Passwort LIKE 'ab*'" turns into "Passwort LIKE 'ab%'".
                    sFilter = Replace(sFilter, "*", "%")
                    sql = sql & " WHERE " & sFilter
                End If

                ' The sort order matters because only the first returned row is kept.
                If Len(sOrderBy) Then
                    sql = sql & " ORDER BY " & sOrderBy
                End If

               Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                  Try
                     ' Opening inside this inner Try reports connection and reader errors here,
                     ' while the Using blocks still dispose the command and connection.
                     conn.Open()
                     Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader()
                     ' Copies at most one row. Exit While stops after the first one, so further
                     ' matches are ignored without notice.
                     While dr.Read()
                        MitArbNr            = col_int(dr, "MitArbNr")
                        Passwort            = col_Str(dr, "Passwort")           ' Für(Empty = kein Passwort nötig)
                        RechtEK             = col_bool(dr, "RechtEK")           ' Darf EK sehen
                        RechtVK             = col_bool(dr, "RechtVK")           ' Darf VK sehen
                        ArtikelAbw          = col_Str(dr, "ArtikelAbw")         ' Manuell abweichendes Art.-Mgm
                        DelOldDataDays      = col_int(dr, "DelOldDataDays")     ' Lokale Daten vor Tagen löschen 
                        VersIst_AndroidApp  = col_Str(dr, "VersIst_AndroidApp") ' 04.02.2025
                        kzNurZeit           = col_bool(dr, "kzNurZeit")         ' 14.02.2025
                        NoMatch             = False
                        Exit While
                     End While
                     ' Reached only without an exception; otherwise the Using on conn disposes it.
                     conn.Close()
                  Catch ex As Exception
                     msgError(ex)
                  End Try
               End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

   ''' <summary>
   ''' Same flow as ReadByFilterAccess against MySQL: NoMatch preset True, same wildcard
   ''' replacement, first row only.
   ''' </summary>
   Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "" ) As Boolean
      Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Read "
      Try
         NoMatch = True
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If IsNothing(conn) Then Exit Function
                Dim sql = "SELECT * FROM " & TableName

                If Len(sFilter) Then
                    ' Same asterisk-to-percent replacement as the Access variant, so filters
                    ' behave alike on both backends.
                    sFilter = Replace(sFilter, "*", "%")
                    sql = sql & " WHERE " & sFilter
                End If

                If Len(sOrderBy) Then
                    sql = sql & " ORDER BY " & sOrderBy
                End If

                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    Try
                        conn.Open()
                        Dim dr As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        ' As in the Access variant, only the first row is copied before Exit
                        ' While.
                        While dr.Read()
                            MitArbNr = col_int(dr, "MitArbNr")
                            Passwort = col_Str(dr, "Passwort")             ' Für(Empty = kein Passwort nötig)
                            RechtEK = col_bool(dr, "RechtEK")             ' Darf EK sehen
                            RechtVK = col_bool(dr, "RechtVK")             ' Darf VK sehen
                            ArtikelAbw = col_Str(dr, "ArtikelAbw")           ' Manuell abweichendes Art.-Mgm
                            DelOldDataDays = col_int(dr, "DelOldDataDays")      ' Lokale Daten vor Tagen löschen 
                            VersIst_AndroidApp = col_Str(dr, "VersIst_AndroidApp")      ' 04.02.2025
                            kzNurZeit = col_bool(dr, "kzNurZeit")             ' 14.02.2025
                            NoMatch = False
                            Exit While
                         End While
                        conn.Close()
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
         msgError(ex)
      End Try
      Return Not NoMatch
   End Function

   ''' <summary>
   ''' Writes the current property values as a new row. It returns True when the statement ran
   ''' without an exception.
   ''' </summary>
   Public Function Insert () As Boolean
      Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Insert "
      Dim ret As Boolean = False
      Try
         If dbAdressen.IsMySQL Then    ' Wenn MySQL dann nicht Access abfragen.
            ret = InsertMySQL()
         Else
            ret = InsertAccess()
         End If
      Catch ex As Exception
         msgError(ex)
      End Try
      Return ret
   End Function


   Private Function InsertAccess() As Boolean
      Const fn As String = "Function Tab_MitarbMobilAndroid_Base.InsertAccess "
      Dim ret As Boolean = False
      Try
            Using conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If IsNothing(conn) Then Exit Function
                ' OleDb binds the question marks by position, not by the @ names, so the Add calls
                ' below must stay in the same order as this column list.
                Dim sql = "INSERT INTO " & TableName & " ([MitArbNr], [Passwort], [RechtEK], [RechtVK], [ArtikelAbw], [DelOldDataDays], [VersIst_AndroidApp], [kzNurZeit]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)"
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    cmd.Parameters.Add("@MitArbNr", OleDb.OleDbType.[Integer]).Value = MitArbNr
                    cmd.Parameters.Add("@Passwort", OleDb.OleDbType.VarChar).Value = c_left(Passwort, 50)  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.
                    cmd.Parameters.Add("@RechtEK", OleDb.OleDbType.[Boolean]).Value = RechtEK
                    cmd.Parameters.Add("@RechtVK", OleDb.OleDbType.[Boolean]).Value = RechtVK
                    cmd.Parameters.Add("@ArtikelAbw", OleDb.OleDbType.VarChar).Value = c_left(ArtikelAbw, 50)  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.
                    cmd.Parameters.Add("@DelOldDataDays", OleDb.OleDbType.[Integer]).Value = DelOldDataDays
                    cmd.Parameters.Add("@VersIst_AndroidApp", OleDb.OleDbType.VarChar).Value = c_left(VersIst_AndroidApp, 10)  ' Länge begrenzen wenn sie in der DB z.B. nur 10 Zeichen lang ist.
                    cmd.Parameters.Add("@kzNurZeit", OleDb.OleDbType.[Boolean]).Value = kzNurZeit
                    Try
                        conn.Open()
                        ' The scalar result is discarded. Success is judged only by the absence of
                        ' an exception, and ret is set after Close.
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        ' Closes an open connection before reporting, so a failed execute does not
                        ' leave it open until the Using ends.
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
         msgError(ex)
      End Try
      Return ret
   End Function

    Private Function InsertMySQL() As Boolean
       Const fn As String = "Function Tab_MitarbMobilAndroid_Base.InsertMySQL "
       Dim ret As Boolean = False
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If IsNothing(conn) Then Exit Function
                ' MySQL binds these @ names by name, so the AddWithValue calls need not follow the
                ' column order, but every name here must be added.
                Dim sql = "INSERT INTO " & TableName & " (`MitArbNr`, `Passwort`, `RechtEK`, `RechtVK`, `ArtikelAbw`, `DelOldDataDays`, `VersIst_AndroidApp`, `kzNurZeit`) VALUES (@MitArbNr, @Passwort, @RechtEK, @RechtVK, @ArtikelAbw, @DelOldDataDays, @VersIst_AndroidApp, @kzNurZeit)"
                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    ' AddWithValue takes the parameter type from the .NET type of each property
                    ' value.
                    cmd.Parameters.AddWithValue("@MitArbNr", MitArbNr)
                    cmd.Parameters.AddWithValue("@Passwort", c_left(Passwort, 50))  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@RechtEK", RechtEK)
                    cmd.Parameters.AddWithValue("@RechtVK", RechtVK)
                    cmd.Parameters.AddWithValue("@ArtikelAbw", c_left(ArtikelAbw, 50))  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@DelOldDataDays", DelOldDataDays)
                    cmd.Parameters.AddWithValue("@VersIst_AndroidApp", c_left(VersIst_AndroidApp, 10))  ' Länge begrenzen wenn sie in der DB z.B. nur 10 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@kzNurZeit", kzNurZeit)
                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the row whose MitArbNr equals the current property, using
    ''' the current property values.
    ''' </summary>
    Public Function Update () As Boolean
        Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Update "
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL Then    ' Wenn MySQL dann nicht Access abfragen.
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Public, unlike the other backend variants, so a caller can run the Access update without the
    ''' IsMySQL dispatch.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Update "
        Dim ret As Boolean = False
        Try
            Using conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If IsNothing(conn) Then Exit Function
                ' The seven question marks are bound by position to the Add calls below. MitArbNr
                ' is an Integer appended as digits, e.g. "WHERE MitArbNr = 17".
                Dim sql = "UPDATE " & TableName & " SET " & _
                 " [Passwort] = ?," & _
                 " [RechtEK] = ?," & _
                 " [RechtVK] = ?," & _
                 " [ArtikelAbw] = ?," & _
                 " [DelOldDataDays] = ?," & _
                 " [VersIst_AndroidApp] = ?," & _
                 " [kzNurZeit] = ? " & _
                 " WHERE MitArbNr = " & MitArbNr   ' nicht überschreiben
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    cmd.Parameters.Add("@Passwort", OleDb.OleDbType.VarChar).Value = c_left(Passwort, 50)  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.
                    cmd.Parameters.Add("@RechtEK", OleDb.OleDbType.[Boolean]).Value = RechtEK
                    cmd.Parameters.Add("@RechtVK", OleDb.OleDbType.[Boolean]).Value = RechtVK
                    cmd.Parameters.Add("@ArtikelAbw", OleDb.OleDbType.VarChar).Value = c_left(ArtikelAbw, 50)  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.
                    cmd.Parameters.Add("@DelOldDataDays", OleDb.OleDbType.[Integer]).Value = DelOldDataDays
                    cmd.Parameters.Add("@VersIst_AndroidApp", OleDb.OleDbType.VarChar).Value = c_left(VersIst_AndroidApp, 10)  ' Länge begrenzen wenn sie in der DB z.B. nur 10 Zeichen lang ist.
                    cmd.Parameters.Add("@kzNurZeit", OleDb.OleDbType.[Boolean]).Value = kzNurZeit
                    Try
                        conn.Open()
                        ' The affected row count is not read, so an update whose MitArbNr has no
                        ' row changes nothing and still returns True.
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' MySQL twin of UpdateAccess with named parameters. Like it, it returns True even when no row
    ''' matched.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Const fn As String = "Function Tab_MitarbMobilAndroid_Base.Update "
        Dim ret As Boolean = False
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If IsNothing(conn) Then Exit Function
                ' Same SET list as the Access variant. The key is concatenated into the WHERE
                ' clause rather than passed as a parameter.
                Dim sql = "UPDATE " & TableName & " SET " & _
                                " `Passwort`=@Passwort," & _
                                " `RechtEK`=@RechtEK," & _
                                " `RechtVK`=@RechtVK," & _
                                " `ArtikelAbw`=@ArtikelAbw," & _
                                " `DelOldDataDays`=@DelOldDataDays," & _
                                " `VersIst_AndroidApp`=@VersIst_AndroidApp," & _
                                " `kzNurZeit`=@kzNurZeit " & _
                                " WHERE MitArbNr = " & MitArbNr   ' nicht überschreiben
                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@Passwort", c_left(Passwort, 50))  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@RechtEK", RechtEK)
                    cmd.Parameters.AddWithValue("@RechtVK", RechtVK)
                    cmd.Parameters.AddWithValue("@ArtikelAbw", c_left(ArtikelAbw, 50))  ' Länge begrenzen wenn sie in der DB z.B. nur 50 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@DelOldDataDays", DelOldDataDays)
                    cmd.Parameters.AddWithValue("@VersIst_AndroidApp", c_left(VersIst_AndroidApp, 10))  ' Länge begrenzen wenn sie in der DB z.B. nur 10 Zeichen lang ist.'
                    cmd.Parameters.AddWithValue("@kzNurZeit", kzNurZeit)
                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

   ' Mehre oder einen Satz löschen
    Public Function DeleteByFilter (sFilter as string) As Boolean              
      ' sFilter is used as the raw WHERE text. Unlike the reads, asterisks are not replaced and an
      ' empty filter is not checked for, so an empty string yields "where " with nothing after it.
      Const fn As String = "Function Tab_MitarbMobilAndroid_Base.DeleteByFilter "
      dim ret as boolean = false
      Try
         If dbAdressen.IsMySQL Then    ' Wenn MySQL dann nicht Access abfragen.
            ret = DeleteByFilterMySQL(sFilter)
         Else
            ret = DeleteByFilterAccess(sFilter)
         End If
      Catch ex As Exception
         msgError(ex)
      End Try
      Return ret
   End Function

    ''' <summary>
    ''' Runs the DELETE through OleDb. Any failure, including a missing connection, returns False.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Const fn As String = "Function Tab_MitarbMobilAndroid_Base.DeleteByFilterMySQL "
        Dim ret As Boolean = False
        Try
            Using conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If IsNothing(conn) Then Exit Function
                Dim sql = "Delete from " & TableName & " where " & sFilter
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, conn)
                    Try
                        conn.Open()
                        ' Returns True whenever no exception occurs, also when the filter matched
                        ' no rows.
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' MySQL variant of DeleteByFilterAccess with the same True/False rules.
    ''' </summary>
    Private Function DeleteByFilterMySQL (sFilter as string) As Boolean              ' Mehre oder einen Satz löschen
        Const fn As String = "Function Tab_MitarbMobilAndroid_Base.DeleteByFilterAccess "
        dim ret as boolean = false
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If IsNothing(conn) Then Exit Function
                Dim sql = "Delete  from " & TableName & " where " & sFilter
                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    Try
                        conn.Open()
                        ' The deleted row count is not examined; success means only that the
                        ' statement executed.
                        cmd.ExecuteScalar()
                        conn.Close()
                        ret = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then conn.Close()
                        msgError(ex)
                    End Try
                End Using 'cmd
            End Using 'conn
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret

    End Function

End Class
