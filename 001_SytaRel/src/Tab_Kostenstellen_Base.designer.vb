Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_Kostenstellen_Base
    Public Property DBGrp As String = "BLGEINST"
    Public Property TableName As String = "Kostenstellen"
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    Public Property Kostenstelle As String = ""
    Public Property Beschreibung As String = ""
    Public Property KzProduktiv As Boolean = False
    Public Property BelegdruckAbsenderZeile As String = ""
    Public Property BelegdruckKopftext As String = ""

    Public Sub New()
        MyBase.New()
        modDB.DB_Check_Init(DBGrp)
    End Sub
    Public Sub New(ByVal _Kostenstelle As String)
        MyBase.New()
        Dim sFilter As String
        Dim Meth As String = "Sub Tab_Kostenstellen_Base.new "

        Try
            modDB.DB_Check_Init(DBGrp)

            Kostenstelle = _Kostenstelle
            sFilter = "Kostenstelle = '" & Replace(Kostenstelle, "'", "''") & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch E As Exception
            msgError(E, "")
        End Try
    End Sub
    Public Function Read(ByVal _Kostenstelle As String) As Boolean
        Dim sFilter As String
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Read "

        Try
            Kostenstelle = _Kostenstelle
            sFilter = "Kostenstelle = '" & Replace(Kostenstelle, "'", "''") & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch E As Exception
            msgError(E, "")
        End Try
        Return Not NoMatch
    End Function
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.ReadByFilter " & sFilter
        Try
            If dbBlgEinst.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch E As Exception
            msgError(E, "")
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.ReadByFilterAccess " & sFilter
        Dim sSql As String


        Try
            NoMatch = True

            Using dbConn As OleDbConnection = dbBlgEinst.getConnOleDB()
                If Not IsNothing(dbConn) Then

                    sSql = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If

                    Using dbComm As New OleDbCommand(sSql, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader As OleDbDataReader = dbComm.ExecuteReader()
                            While reader.Read
                                Kostenstelle = col_Str(reader, "Kostenstelle")
                                Beschreibung = col_Str(reader, "Beschreibung")
                                KzProduktiv = col_bool(reader, "KzProduktiv")
                                BelegdruckAbsenderZeile = col_Str(reader, "BelegdruckAbsenderZeile")
                                BelegdruckKopftext = col_Str(reader, "BelegdruckKopftext")
                                NoMatch = False
                                Exit While
                            End While
                            dbConn.Close()
                        Catch E As Exception
                            msgError(E)
                        End Try
                    End Using
                End If
            End Using


        Catch E As Exception
            msgError(E)
        End Try
        Return Not NoMatch
    End Function


    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Read "
        Dim sSql As String

        Try
            NoMatch = True

            Using dbConn As MySqlConnection = dbBlgEinst.getConnMySQL()
                If Not IsNothing(dbConn) Then

                    sSql = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If

                    Using dbComm As New MySqlCommand(sSql, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader As MySqlDataReader = dbComm.ExecuteReader()
                            While reader.Read
                                Kostenstelle = col_Str(reader, "Kostenstelle")
                                Beschreibung = col_Str(reader, "Beschreibung")
                                KzProduktiv = col_bool(reader, "KzProduktiv")
                                BelegdruckAbsenderZeile = col_Str(reader, "BelegdruckAbsenderZeile")
                                BelegdruckKopftext = col_Str(reader, "BelegdruckKopftext")
                                NoMatch = False
                                Exit While
                            End While
                            dbConn.Close()
                        Catch E As Exception
                            msgError(E)
                        End Try
                    End Using

                End If
            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Not NoMatch
    End Function


    Public Function Insert() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Insert "
        Dim Rc As Boolean = False

        Try
            If dbBlgEinst.IsMySQL Then
                Rc = InsertMySQL()
            Else
                Rc = InsertAccess()
            End If

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Private Function InsertAccess() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.InsertAccess "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try

            Using dbConn As OleDbConnection = dbBlgEinst.getConnOleDB()
                If Not IsNothing(dbConn) Then
                    sSql = "INSERT INTO " & TableName & _
                            " ([Kostenstelle], [Beschreibung], [KzProduktiv], [BelegdruckAbsenderZeile], [BelegdruckKopftext])" & _
                            " VALUES (?, ?, ?, ?, ?)"

                    Using dbComm As New OleDbCommand(sSql, dbConn)
                        dbComm.Parameters.Add("@Kostenstelle", OleDbType.VarChar).Value = c_left(Kostenstelle, 50)
                        dbComm.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                        dbComm.Parameters.Add("@KzProduktiv", OleDbType.Boolean).Value = KzProduktiv
                        dbComm.Parameters.Add("@BelegdruckAbsenderZeile", OleDbType.VarChar).Value = BelegdruckAbsenderZeile
                        dbComm.Parameters.Add("@BelegdruckKopftext", OleDbType.VarChar).Value = BelegdruckKopftext

                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If
            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Private Function InsertMySQL() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.InsertMySQL "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try

            Using dbConn As MySqlConnection = dbBlgEinst.getConnMySQL()
                If Not IsNothing(dbConn) Then
                    sSql = "INSERT INTO " & TableName & _
                            " (`Kostenstelle`, `Beschreibung`, `KzProduktiv`, `BelegdruckAbsenderZeile`, `BelegdruckKopftext`)" & _
                            " VALUES (@Kostenstelle, @Beschreibung, @KzProduktiv, @BelegdruckAbsenderZeile, @BelegdruckKopftext)"

                    Using dbComm As New MySqlCommand(sSql, dbConn)
                        dbComm.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 50))
                        dbComm.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        dbComm.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
                        dbComm.Parameters.AddWithValue("@BelegdruckAbsenderZeile", BelegdruckAbsenderZeile)
                        dbComm.Parameters.AddWithValue("@BelegdruckKopftext", BelegdruckKopftext)

                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If
            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Public Function Update() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Update "
        Dim Rc As Boolean = False

        Try
            If dbBlgEinst.IsMySQL Then
                Rc = UpdateMySQL()
            Else
                Rc = UpdateAccess()
            End If

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Public Function UpdateAccess() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Update "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try
            Using dbConn As OleDbConnection = dbBlgEinst.getConnOleDB()
                If Not IsNothing(dbConn) Then
                    sSql = "UPDATE " & TableName & _
                    " SET " & _
                    " [Beschreibung] = ?," & _
                    " [KzProduktiv] = ?," & _
                    " [BelegdruckAbsenderZeile] = ?," & _
                    " [BelegdruckKopftext] = ? " & _
                    " WHERE Kostenstelle = ?"
                    Using dbComm As New OleDbCommand(sSql, dbConn)
                        dbComm.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                        dbComm.Parameters.Add("@KzProduktiv", OleDbType.Boolean).Value = KzProduktiv
                        dbComm.Parameters.Add("@BelegdruckAbsenderZeile", OleDbType.VarChar).Value = BelegdruckAbsenderZeile
                        dbComm.Parameters.Add("@BelegdruckKopftext", OleDbType.VarChar).Value = BelegdruckKopftext
                        dbComm.Parameters.Add("@Kostenstelle", OleDbType.VarChar).Value = c_left(Kostenstelle, 50)

                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If
            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.Update "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try
            Using dbConn As MySqlConnection = dbBlgEinst.getConnMySQL()
                If Not IsNothing(dbConn) Then
                    sSql = "UPDATE " & TableName & _
                    " SET " & _
                    " `Beschreibung`=@Beschreibung," & _
                    " `KzProduktiv`=@KzProduktiv," & _
                    " `BelegdruckAbsenderZeile`=@BelegdruckAbsenderZeile," & _
                    " `BelegdruckKopftext`=@BelegdruckKopftext " & _
                    " WHERE Kostenstelle = @Kostenstelle"
                    Using dbComm As New MySqlCommand(sSql, dbConn)
                        dbComm.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        dbComm.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
                        dbComm.Parameters.AddWithValue("@BelegdruckAbsenderZeile", BelegdruckAbsenderZeile)
                        dbComm.Parameters.AddWithValue("@BelegdruckKopftext", BelegdruckKopftext)
                        dbComm.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 50))

                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If
            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.DeleteByFilter "
        Dim Rc As Boolean = False

        Try
            If dbBlgEinst.IsMySQL Then
                Rc = DeleteByFilterMySQL(sFilter)
            Else
                Rc = DeleteByFilterAccess(sFilter)
            End If

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.DeleteByFilterMySQL "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try

            Using dbConn As OleDbConnection = dbBlgEinst.getConnOleDB()
                If Not IsNothing(dbConn) Then

                    sSql = "Delete from " & TableName &
                           " where " & sFilter

                    Using dbComm As New OleDbCommand(sSql, dbConn)
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If


            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim Meth As String = "Function Tab_Kostenstellen_Base.DeleteByFilterAccess "
        Dim Rc As Boolean = False
        Dim sSql As String

        Try

            Using dbConn As MySqlConnection = dbBlgEinst.getConnMySQL()
                If Not IsNothing(dbConn) Then

                    sSql = "Delete  from " & TableName &
                           " where " & sFilter

                    Using dbComm As New MySqlCommand(sSql, dbConn)
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            Rc = True
                        Catch E As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(E)
                        End Try
                    End Using
                End If


            End Using

        Catch E As Exception
            msgError(E)
        End Try
        Return Rc
    End Function
End Class
