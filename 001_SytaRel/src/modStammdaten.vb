Option Compare Text

Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports System.IO


''' <summary>
''' Module-level settings for one export. ExportStammdaten fills them and Export_Tabelle reads only
''' these, so calling Export_Tabelle directly reuses the values from the previous call.
''' </summary>
Module modStammdaten
    Dim Firma As String
    Dim FirmaPW As String
    Dim MySQL_DB As String
    Dim PW As String
    Dim Server As String
    Dim User As String
    Dim Port As String
    Dim Mitarbeiter As String
    Dim Delete As Boolean
    Dim AlleMitarbeiter As Boolean
    Dim Tabelle As String
    Dim ExportFilter As String
    ''' <summary>
    ''' Stores the arguments, takes the company login from cEinst, and returns Export_Tabelle's
    ''' result. False therefore means a failed read, an empty table or a failed service call.
    ''' </summary>
    Function ExportStammdaten(_Server As String, _User As String, _PW As String, _Port As String, _MySQL_DB As String,
                       _Delete As Boolean, _Tabelle As String, _ExportFilter As String, _Mitarbeiter As String,
                       _AlleMitarbeiter As Boolean) As Boolean
        Server = _Server
        User = _User
        PW = _PW
        Port = _Port
        MySQL_DB = _MySQL_DB
        Delete = _Delete
        Tabelle = _Tabelle
        ExportFilter = _ExportFilter
        Mitarbeiter = _Mitarbeiter

        AlleMitarbeiter = _AlleMitarbeiter
        Firma = cEinst.Ws_Firma_User
        FirmaPW = cEinst.Ws_Firma_PW

        ' Übertrage Stammdaten
        Return Export_Tabelle()
    End Function

    Public Function Export_Tabelle() As Boolean

        Dim ConnStr As String = cEinst.GetConnStr(MySQL_DB)
        Dim mySQLConn As New MySqlConnection(ConnStr)
        Dim sAdapter As MySqlDataAdapter
        Dim Dt As New DataTable
        Using mySQLConn
            Dim S As String = ""
            ' An empty ExportFilter exports the whole table. Otherwise the filter text is appended
            ' as written after WHERE, e.g. Tabelle "Artikel" with filter "Aktiv=1" gives SELECT *
            ' FROM Artikel WHERE Aktiv=1.
            If ExportFilter = "" Then
                S = "SELECT * FROM " & Tabelle
            Else
                S = "SELECT * FROM " & Tabelle & " WHERE " & ExportFilter
            End If
            Dim iDbCommand As New MySqlCommand(S, mySQLConn)
            Using iDbCommand
                Try
                    mySQLConn.Open()
                    sAdapter = New MySqlDataAdapter(iDbCommand)
                    sAdapter.Fill(Dt)
                    sAdapter.Dispose()
                    mySQLConn.Close()
                Catch ex As Exception
                    ' A failed open or fill closes the connection if it is still open and returns
                    ' False before any file is written or the service is called.
                    If mySQLConn.State <> ConnectionState.Closed Then mySQLConn.Close()
                    msgError(ex, "")
                    Return False
                End Try
            End Using
        End Using

        If Dt IsNot Nothing Then
            ' Zero rows also return False, with no file written and no service call made.
            If Dt.Rows.Count > 0 Then
                Dim result = JsonConvert.SerializeObject(Dt, Formatting.Indented)

                ' Date and time parts are not zero-padded, so 9:05:07 becomes _9_5_7. Two exports
                ' of one table within the same second use the same path.
                Dim path As String = getTempDirectory() & "\" & Tabelle & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                System.IO.File.AppendAllText(path, result)

                ' WriteAllText replaces what AppendAllText wrote, so the file keeps the compact
                ' JSON while the service receives the indented text in result.
                File.WriteAllText(path, Newtonsoft.Json.JsonConvert.SerializeObject(Dt))

                Dim calnovia As New TransferService.TransferServiceClient
                Dim I_Request As New TransferService.StammRequest With {
                    .FirmaPW = FirmaPW,
                    .Daten = result,
                    .FirmaNr = Firma,
                    .Tabelle = Tabelle,
                    .MitarbeiterNr = Mitarbeiter,
                    .Filter = ExportFilter,
                    .AlleMitarbeiter = AlleMitarbeiter
                }
                Dim I_Response As New TransferService.StammResponse
                Try
                    calnovia.Open()
                    ' The response is not inspected, so True means only that the call completed
                    ' without an exception. Any exception aborts the client and returns False.
                    I_Response = calnovia.StammFromFirmaToServer(I_Request)
                    calnovia.Close()
                Catch ex As Exception
                    calnovia.Abort()
                    msgError(ex, "")
                    Return False
                End Try
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the parent of the current working directory, or an empty string when that fails, for
    ''' example at a drive root where Parent is Nothing.
    ''' </summary>
    Private Function getHandwerkDirectory() As String
        Dim dir As System.IO.DirectoryInfo
        Dim info As System.IO.DirectoryInfo

        Dim value As String

        Try
            dir = New System.IO.DirectoryInfo(System.Environment.CurrentDirectory)
            info = New System.IO.DirectoryInfo(dir.Parent.FullName)
            value = info.ToString

            Return value

        Catch ex As Exception
            msgError(ex, "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Goes two levels above the working directory and appends \TEMP, e.g. C:\A\B\C gives
    ''' C:\A\TEMP. An error yields an empty string.
    ''' </summary>
    Private Function getTempDirectory() As String
        Dim dir As System.IO.DirectoryInfo
        Dim info As System.IO.DirectoryInfo

        Dim value As String

        Try
            dir = New System.IO.DirectoryInfo(getHandwerkDirectory())
            info = New System.IO.DirectoryInfo(dir.Parent.FullName)
            value = info.ToString & "\TEMP"

            Return value

        Catch ex As Exception
            msgError(ex, "")
            Return ""
        End Try
    End Function

End Module
