Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Declared MustInherit, so it is used only through derived classes. Those classes inherit both
''' constructors' defaults and all the read and write methods, which address the table named in
''' TableName.
''' </summary>
Public MustInherit Class Tab_ArtSetPos_Base

    ''' <summary>
    ''' Group key passed to DB_Check_Init in both constructors; each constructor sets it to "SET"
    ''' before any other work.
    ''' </summary>
    Public Property DBGrp As String
    ''' <summary>
    ''' Spliced as raw text into every SELECT, INSERT, UPDATE and DELETE statement below, so a
    ''' derived class that changes it after construction redirects all of them. It is neither quoted
    ''' nor parameterised.
    ''' </summary>
    Public Property TableName As String

    ''' <summary>
    ''' Result flag of the last read. Each ReadByFilter path sets it to True before querying and to
    ''' False only after a row has been copied, and Read and ReadByFilter return its negation. It
    ''' starts False, so a freshly constructed object that has never been read reports a match.
    ''' </summary>
    Public Property NoMatch As Boolean
    ''' <summary>
    ''' Row key. It is the only column left out of the INSERT and UPDATE column lists: Insert fills
    ''' it from the database after the row is created, and UpdateAccess and UpdateMySQL use it as
    ''' their WHERE condition.
    ''' </summary>
    Public Property PosiD As Integer
    Public Property TiteliD As Integer
    Public Property PosNrInt As Integer
    Public Property ParentID As Integer
    Public Property KzKalk As Boolean
    ''' <summary>
    ''' String form written through c_left with 10. PosNrInt is a separate Integer column, and
    ''' nothing in this class derives one from the other.
    ''' </summary>
    Public Property PosNr As String
    Public Property Posart As String
    Public Property IdentNr As String
    Public Property ArtikelNr As String
    ''' <summary>
    ''' Text and TextSpeicher are the only strings written without c_left; the OleDb paths send them
    ''' as LongVarChar.
    ''' </summary>
    Public Property Text As String
    Public Property TextSpeicher As String
    Public Property KzText As Boolean
    Public Property LohnGrp As Integer
    Public Property LohnProStd As Double
    Public Property LohnMin As Double
    Public Property CuRel As Integer
    Public Property CuGewicht As Double
    Public Property EKohneCU As Double
    Public Property EKMat As Double
    Public Property EKLohn As Double
    ''' <summary>
    ''' EK, VK and the related amount properties are stored values only. Nothing in this class
    ''' computes one from another, so callers must keep any relation between them before calling
    ''' Insert or Update.
    ''' </summary>
    Public Property EK As Double
    Public Property AufschlagMat As Double
    Public Property AufschlagLohn As Double
    Public Property Aufschlag As Double
    Public Property VKMat As Double
    Public Property VKLohn As Double
    Public Property VK As Double
    Public Property VKinclMwSt As Double
    ''' <summary>
    ''' Backed by the database column ME, not pME: both read paths read "ME" into it, and both write
    ''' paths store it into ME after passing it through c_left with 4.
    ''' </summary>
    Public Property pME As String
    Public Property PE As Integer
    Public Property VPE As Double
    Public Property Menge As Double
    Public Property KzCuAufschlag As Boolean
    Public Property VKListe As Double
    Public Property RG As String
    Public Property KdnRabatt As Double
    Public Property FormelID As Integer
    Public Property BildID As Integer
    Public Property BildSize As Double
    Public Property KzAufm As Boolean
    Public Property LfKennz As String
    Public Property fwVKinclMwSt As Double
    Public Property WerkzeugNr As String
    Public Property WerkzeugKosten As Double
    Public Property A As Double
    Public Property B As Double
    Public Property C As Double
    Public Property D As Double
    Public Property VKListe2 As Double
    Public Property CuBasis As Double
    Public Property PosAufschlag As Double
    Public Property KzMitarbeiterUmsatz As Boolean
    ''' <summary>
    ''' Written through c_left with 80, the largest length used for any string column in this class.
    ''' </summary>
    Public Property Zeile As String
    Public Property EKFremd As Double
    Public Property EKMasch As Double
    Public Property AufschlagFremd As Double
    Public Property AufschlagMasch As Double
    Public Property VKFremd As Double
    Public Property VKMasch As Double
    Public Property MaschNr As String
    Public Property MaschMin As Double
    Public Property EKMaschProStd As Double
    Public Property KzPos35a As Boolean
    Public Property PosBetrag35a As Double
    Public Property Betrag35a As Double
    Public Property RabattMat1 As Double
    ''' <summary>
    ''' Written through c_left with 36 on every insert and update and read back from the column
    ''' posGUID. The constructors leave it empty, and nothing in this class generates a value for
    ''' it.
    ''' </summary>
    Public Property posGUID As String

    ''' <summary>
    ''' Parameterless constructor: gives every property a zero, False or empty-string value, then
    ''' calls DB_Check_Init for the "SET" group. No SELECT is issued, so the object starts as a
    ''' blank row with PosiD 0, ready to be filled and passed to Insert.
    ''' </summary>
    Public Sub New()
        DBGrp = "SET"
        TableName = "ArtSetPos"
        Me.NoMatch = False
        Me.PosiD = 0
        Me.TiteliD = 0
        Me.PosNrInt = 0
        Me.ParentID = 0
        Me.KzKalk = False
        Me.PosNr = ""
        Me.Posart = ""
        Me.IdentNr = ""
        Me.ArtikelNr = ""
        Me.Text = ""
        Me.TextSpeicher = ""
        Me.KzText = False
        Me.LohnGrp = 0
        Me.LohnProStd = 0.0
        Me.LohnMin = 0.0
        Me.CuRel = 0
        Me.CuGewicht = 0.0
        Me.EKohneCU = 0.0
        Me.EKMat = 0.0
        Me.EKLohn = 0.0
        Me.EK = 0.0
        Me.AufschlagMat = 0.0
        Me.AufschlagLohn = 0.0
        Me.Aufschlag = 0.0
        Me.VKMat = 0.0
        Me.VKLohn = 0.0
        Me.VK = 0.0
        Me.VKinclMwSt = 0.0
        Me.pME = ""
        Me.PE = 0
        Me.VPE = 0.0
        Me.Menge = 0.0
        Me.KzCuAufschlag = False
        Me.VKListe = 0.0
        Me.RG = ""
        Me.KdnRabatt = 0.0
        Me.FormelID = 0
        Me.BildID = 0
        Me.BildSize = 0.0
        Me.KzAufm = False
        Me.LfKennz = ""
        Me.fwVKinclMwSt = 0.0
        Me.WerkzeugNr = ""
        Me.WerkzeugKosten = 0.0
        Me.A = 0.0
        Me.B = 0.0
        Me.C = 0.0
        Me.D = 0.0
        Me.VKListe2 = 0.0
        Me.CuBasis = 0.0
        Me.PosAufschlag = 0.0
        Me.KzMitarbeiterUmsatz = False
        Me.Zeile = ""
        Me.EKFremd = 0.0
        Me.EKMasch = 0.0
        Me.AufschlagFremd = 0.0
        Me.AufschlagMasch = 0.0
        Me.VKFremd = 0.0
        Me.VKMasch = 0.0
        Me.MaschNr = ""
        Me.MaschMin = 0.0
        Me.EKMaschProStd = 0.0
        Me.KzPos35a = False
        Me.PosBetrag35a = 0.0
        Me.Betrag35a = 0.0
        Me.RabattMat1 = 0.0
        Me.posGUID = ""

        ' Runs after all properties are set and outside any Try, so an exception raised here
        ' reaches the caller of New, unlike in the key constructor.
        DB_Check_Init(Me.DBGrp)


    End Sub

    ''' <summary>
    ''' Constructor that loads one row by key. After the same defaults as the parameterless
    ''' constructor, it builds the filter "PosiD = " followed by the number and reads through
    ''' ReadByFilter. Example: New(42) issues SELECT * FROM ArtSetPos WHERE PosiD = 42. If no row
    ''' has that key, the properties keep their defaults except PosiD, which stays 42, and NoMatch
    ''' is True. Callers must check NoMatch rather than PosiD to learn whether the row exists.
    ''' </summary>
    Public Sub New(_PosiD As Integer)

        DBGrp = "SET"
        TableName = "ArtSetPos"

        ' Repeats the default list of the parameterless constructor. A property added to the class
        ' needs its default in both places, as well as an entry in every read and write method.
        Me.NoMatch = False
        Me.PosiD = 0
        Me.TiteliD = 0
        Me.PosNrInt = 0
        Me.ParentID = 0
        Me.KzKalk = False
        Me.PosNr = ""
        Me.Posart = ""
        Me.IdentNr = ""
        Me.ArtikelNr = ""
        Me.Text = ""
        Me.TextSpeicher = ""
        Me.KzText = False
        Me.LohnGrp = 0
        Me.LohnProStd = 0.0
        Me.LohnMin = 0.0
        Me.CuRel = 0
        Me.CuGewicht = 0.0
        Me.EKohneCU = 0.0
        Me.EKMat = 0.0
        Me.EKLohn = 0.0
        Me.EK = 0.0
        Me.AufschlagMat = 0.0
        Me.AufschlagLohn = 0.0
        Me.Aufschlag = 0.0
        Me.VKMat = 0.0
        Me.VKLohn = 0.0
        Me.VK = 0.0
        Me.VKinclMwSt = 0.0
        Me.pME = ""
        Me.PE = 0
        Me.VPE = 0.0
        Me.Menge = 0.0
        Me.KzCuAufschlag = False
        Me.VKListe = 0.0
        Me.RG = ""
        Me.KdnRabatt = 0.0
        Me.FormelID = 0
        Me.BildID = 0
        Me.BildSize = 0.0
        Me.KzAufm = False
        Me.LfKennz = ""
        Me.fwVKinclMwSt = 0.0
        Me.WerkzeugNr = ""
        Me.WerkzeugKosten = 0.0
        Me.A = 0.0
        Me.B = 0.0
        Me.C = 0.0
        Me.D = 0.0
        Me.VKListe2 = 0.0
        Me.CuBasis = 0.0
        Me.PosAufschlag = 0.0
        Me.KzMitarbeiterUmsatz = False
        Me.Zeile = ""
        Me.EKFremd = 0.0
        Me.EKMasch = 0.0
        Me.AufschlagFremd = 0.0
        Me.AufschlagMasch = 0.0
        Me.VKFremd = 0.0
        Me.VKMasch = 0.0
        Me.MaschNr = ""
        Me.MaschMin = 0.0
        Me.EKMaschProStd = 0.0
        Me.KzPos35a = False
        Me.PosBetrag35a = 0.0
        Me.Betrag35a = 0.0
        Me.RabattMat1 = 0.0
        Me.posGUID = ""

        Dim strSub As String = "Sub Tab_ArtSetPos_Base.new "
        Dim sFilter As String

        Try
            ' Placed inside the Try, so a failure here or during the read goes to msgError and the
            ' constructor still returns an object holding default values.
            DB_Check_Init(Me.DBGrp)
            Me.PosiD = _PosiD

            ' The Integer key is concatenated into the filter text, e.g. 7 gives "PosiD = 7".
            sFilter = "PosiD = " & Me.PosiD

            ' The returned Boolean is ignored here; the outcome stays in NoMatch for the caller to
            ' check.
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            Call msgError(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Reloads this object from the row with the given key and returns True when a row was found.
    ''' PosiD is overwritten before the query, and the read paths do not reset the other properties.
    ''' On a miss, the object therefore holds the requested key together with whatever values an
    ''' earlier read or assignment left in the other properties.
    ''' </summary>
    Public Function Read(_PosiD As Integer) As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Read "
        Dim sFilter As String

        Try

            Me.PosiD = _PosiD

            sFilter = "PosiD = " & Me.PosiD

            Call ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex)
        End Try

        ' Computed from NoMatch after the Try. An exception raised after NoMatch was cleared, such
        ' as one from closing the connection, still yields True.
        Return Not Me.NoMatch

    End Function

    ''' <summary>
    ''' Public entry point for reads with any WHERE text and optional ORDER BY text; it only picks
    ''' the provider and returns Not NoMatch. sFilter is a SQL condition without the WHERE keyword,
    ''' e.g. "TiteliD = 3", and sOrderBy is a column list without ORDER BY, e.g. "PosNrInt". Because
    ''' only the first row is copied, sOrderBy decides which row wins when several match: with
    ''' "TiteliD = 3" and "PosNrInt", the matching row with the lowest PosNrInt is loaded.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.ReadByFilter " & sFilter

        Try

            ' The back end is checked on every call, so one object can read through one provider
            ' and write through the other if dbSet.IsMySQL changes between calls.
            If dbSet.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            ' The provider methods handle their own errors, so this Catch covers anything raised
            ' by the dbSet.IsMySQL check itself.
            Call msgError(ex)
        End Try

        Return Not Me.NoMatch

    End Function


    ''' <summary>
    ''' OleDb variant of the read. It builds SELECT * with the optional WHERE and ORDER BY, opens
    ''' the connection and copies the first row column by column through col_int, col_bool, col_Str
    ''' and col_dbl, choosing the helper that matches each property's type. Its return value equals
    ''' Not NoMatch; ReadByFilter ignores it and recomputes the same value.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.ReadByFilterAccess " & sFilter

        Try

            ' Set before anything else, so every early exit leaves NoMatch True and makes the
            ' method return False. Early exits include no connection, an empty result and an
            ' exception before the copy finishes.
            Me.NoMatch = True

            ' When getConnOleDB yields Nothing, the whole query is skipped and no error is raised
            ' here; the caller sees only a False result.
            Dim conn As OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                ' Using disposes the connection obtained above when the block ends, including when
                ' an exception is caught inside, so this method does not hand the connection back
                ' open.
                Using conn

                    Dim sql As String = "SELECT * FROM " & Me.TableName
                    ' An empty filter selects the whole table. Only its first row is then copied,
                    ' taken in the order set by sOrderBy, or in an order the database chooses when
                    ' sOrderBy is empty too.
                    If Len(sFilter) <> 0 Then
                        ' Filterzeichen * in Wildcard % wandeln
                        sFilter = Microsoft.VisualBasic.Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        ' Every asterisk in the filter becomes %, including one inside a quoted
                        ' literal or one used for multiplication. For example, "Text LIKE '*abc*'"
                        ' becomes "Text LIKE '%abc%'", and "Menge*2 > 5" becomes "Menge%2 > 5".
                        sql = sql & " WHERE " & sFilter
                    End If


                    ' sOrderBy is appended after the WHERE clause exactly as given, so it may name
                    ' several columns and include DESC, e.g. "PosNrInt DESC, PosiD".
                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As OleDbCommand = New OleDbCommand(sql, conn)

                        Try
                            ' The connection is opened inside the inner Try, so a failure to open
                            ' is reported through msgError and leaves NoMatch True.
                            conn.Open()

                            ' ExecuteReader runs the built SELECT; the loop below consumes at most
                            ' one row of its result.
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()

                            ' The While acts as a one-shot If: the body ends with Exit While, so
                            ' extra matching rows are never read and the properties come from the
                            ' first row only.
                            While reader.Read()

                                ' Property and column names match one to one except pME, which
                                ' reads column ME. Every column name used here must be present in
                                ' the result of SELECT * on TableName.
                                Me.PosiD = col_int(reader, "PosiD")
                                Me.TiteliD = col_int(reader, "TiteliD")
                                Me.PosNrInt = col_int(reader, "PosNrInt")
                                Me.ParentID = col_int(reader, "ParentID")
                                Me.KzKalk = col_bool(reader, "KzKalk")
                                Me.PosNr = col_Str(reader, "PosNr")
                                Me.Posart = col_Str(reader, "Posart")
                                Me.IdentNr = col_Str(reader, "IdentNr")
                                Me.ArtikelNr = col_Str(reader, "ArtikelNr")
                                Me.Text = col_Str(reader, "Text")
                                Me.TextSpeicher = col_Str(reader, "TextSpeicher")
                                Me.KzText = col_bool(reader, "KzText")
                                Me.LohnGrp = col_int(reader, "LohnGrp")
                                Me.LohnProStd = col_dbl(reader, "LohnProStd")
                                Me.LohnMin = col_dbl(reader, "LohnMin")
                                Me.CuRel = col_int(reader, "CuRel")
                                Me.CuGewicht = col_dbl(reader, "CuGewicht")
                                Me.EKohneCU = col_dbl(reader, "EKohneCU")
                                Me.EKMat = col_dbl(reader, "EKMat")
                                Me.EKLohn = col_dbl(reader, "EKLohn")
                                Me.EK = col_dbl(reader, "EK")
                                Me.AufschlagMat = col_dbl(reader, "AufschlagMat")
                                Me.AufschlagLohn = col_dbl(reader, "AufschlagLohn")
                                Me.Aufschlag = col_dbl(reader, "Aufschlag")
                                Me.VKMat = col_dbl(reader, "VKMat")
                                Me.VKLohn = col_dbl(reader, "VKLohn")
                                Me.VK = col_dbl(reader, "VK")
                                Me.VKinclMwSt = col_dbl(reader, "VKinclMwSt")
                                Me.pME = col_Str(reader, "ME")
                                Me.PE = col_int(reader, "PE")
                                Me.VPE = col_dbl(reader, "VPE")
                                Me.Menge = col_dbl(reader, "Menge")
                                Me.KzCuAufschlag = col_bool(reader, "KzCuAufschlag")
                                Me.VKListe = col_dbl(reader, "VKListe")
                                Me.RG = col_Str(reader, "RG")
                                Me.KdnRabatt = col_dbl(reader, "KdnRabatt")
                                Me.FormelID = col_int(reader, "FormelID")
                                Me.BildID = col_int(reader, "BildID")
                                Me.BildSize = col_dbl(reader, "BildSize")
                                Me.KzAufm = col_bool(reader, "KzAufm")
                                Me.LfKennz = col_Str(reader, "LfKennz")
                                Me.fwVKinclMwSt = col_dbl(reader, "fwVKinclMwSt")
                                Me.WerkzeugNr = col_Str(reader, "WerkzeugNr")
                                Me.WerkzeugKosten = col_dbl(reader, "WerkzeugKosten")
                                Me.A = col_dbl(reader, "A")
                                Me.B = col_dbl(reader, "B")
                                Me.C = col_dbl(reader, "C")
                                Me.D = col_dbl(reader, "D")
                                Me.VKListe2 = col_dbl(reader, "VKListe2")
                                Me.CuBasis = col_dbl(reader, "CuBasis")
                                Me.PosAufschlag = col_dbl(reader, "PosAufschlag")
                                Me.KzMitarbeiterUmsatz = col_bool(reader, "KzMitarbeiterUmsatz")
                                Me.Zeile = col_Str(reader, "Zeile")
                                Me.EKFremd = col_dbl(reader, "EKFremd")
                                Me.EKMasch = col_dbl(reader, "EKMasch")
                                Me.AufschlagFremd = col_dbl(reader, "AufschlagFremd")
                                Me.AufschlagMasch = col_dbl(reader, "AufschlagMasch")
                                Me.VKFremd = col_dbl(reader, "VKFremd")
                                Me.VKMasch = col_dbl(reader, "VKMasch")
                                Me.MaschNr = col_Str(reader, "MaschNr")
                                Me.MaschMin = col_dbl(reader, "MaschMin")
                                Me.EKMaschProStd = col_dbl(reader, "EKMaschProStd")
                                Me.KzPos35a = col_bool(reader, "KzPos35a")
                                Me.PosBetrag35a = col_dbl(reader, "PosBetrag35a")
                                Me.Betrag35a = col_dbl(reader, "Betrag35a")
                                Me.RabattMat1 = col_dbl(reader, "RabattMat1")
                                Me.posGUID = col_Str(reader, "posGUID")

                                ' Cleared only after the last column has been copied. An exception
                                ' in the middle of the copy therefore leaves NoMatch True, even
                                ' though some properties already hold values from the new row.
                                Me.NoMatch = False
                                Exit While

                            End While
                            ' Reached only when the open and the read succeeded. On an exception,
                            ' control jumps to the Catch and the connection is left for the outer
                            ' Using to dispose.
                            conn.Close()
                        Catch ex As Exception
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            ' Catches errors from building the SQL or obtaining the connection, which happen
            ' outside the inner Try.
            Call msgError(ex)
        End Try

        Return Not Me.NoMatch

    End Function

    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess, with the same steps, SQL text and column mapping, but
    ''' using MySqlConnection, MySqlCommand and MySqlDataReader. The same col_ helpers receive a
    ''' MySqlDataReader here and an OleDbDataReader in the Access twin, so they must accept both
    ''' reader types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Read "

        Try

            ' Same reset as the Access path: any failure before the first row is fully copied
            ' makes the method return False.
            Me.NoMatch = True

            Dim conn As MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    Dim sql As String = "SELECT * FROM " & Me.TableName
                    ' Both providers receive identical filter text, so a caller's condition must
                    ' be valid in both SQL dialects. The * to % conversion below is the only
                    ' translation made.
                    If Len(sFilter) <> 0 Then
                        ' Filterzeichen * in Wildcard % wandeln
                        sFilter = Microsoft.VisualBasic.Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        sql = sql & " WHERE " & sFilter
                    End If


                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If


                    Using cmd As MySqlCommand = New MySqlCommand(sql, conn)
                        Try
                            conn.Open()

                            Dim reader As MySqlDataReader = cmd.ExecuteReader()

                            ' Only the first row is consumed, as in the Access path.
                            While reader.Read()


                                ' The column list and helper choice mirror the Access copy line
                                ' for line; a change to one copy needs the same change in the
                                ' other.
                                Me.PosiD = col_int(reader, "PosiD")
                                Me.TiteliD = col_int(reader, "TiteliD")
                                Me.PosNrInt = col_int(reader, "PosNrInt")
                                Me.ParentID = col_int(reader, "ParentID")
                                Me.KzKalk = col_bool(reader, "KzKalk")
                                Me.PosNr = col_Str(reader, "PosNr")
                                Me.Posart = col_Str(reader, "Posart")
                                Me.IdentNr = col_Str(reader, "IdentNr")
                                Me.ArtikelNr = col_Str(reader, "ArtikelNr")
                                Me.Text = col_Str(reader, "Text")
                                Me.TextSpeicher = col_Str(reader, "TextSpeicher")
                                Me.KzText = col_bool(reader, "KzText")
                                Me.LohnGrp = col_int(reader, "LohnGrp")
                                Me.LohnProStd = col_dbl(reader, "LohnProStd")
                                Me.LohnMin = col_dbl(reader, "LohnMin")
                                Me.CuRel = col_int(reader, "CuRel")
                                Me.CuGewicht = col_dbl(reader, "CuGewicht")
                                Me.EKohneCU = col_dbl(reader, "EKohneCU")
                                Me.EKMat = col_dbl(reader, "EKMat")
                                Me.EKLohn = col_dbl(reader, "EKLohn")
                                Me.EK = col_dbl(reader, "EK")
                                Me.AufschlagMat = col_dbl(reader, "AufschlagMat")
                                Me.AufschlagLohn = col_dbl(reader, "AufschlagLohn")
                                Me.Aufschlag = col_dbl(reader, "Aufschlag")
                                Me.VKMat = col_dbl(reader, "VKMat")
                                Me.VKLohn = col_dbl(reader, "VKLohn")
                                Me.VK = col_dbl(reader, "VK")
                                Me.VKinclMwSt = col_dbl(reader, "VKinclMwSt")
                                Me.pME = col_Str(reader, "ME")
                                Me.PE = col_int(reader, "PE")
                                Me.VPE = col_dbl(reader, "VPE")
                                Me.Menge = col_dbl(reader, "Menge")
                                Me.KzCuAufschlag = col_bool(reader, "KzCuAufschlag")
                                Me.VKListe = col_dbl(reader, "VKListe")
                                Me.RG = col_Str(reader, "RG")
                                Me.KdnRabatt = col_dbl(reader, "KdnRabatt")
                                Me.FormelID = col_int(reader, "FormelID")
                                Me.BildID = col_int(reader, "BildID")
                                Me.BildSize = col_dbl(reader, "BildSize")
                                Me.KzAufm = col_bool(reader, "KzAufm")
                                Me.LfKennz = col_Str(reader, "LfKennz")
                                Me.fwVKinclMwSt = col_dbl(reader, "fwVKinclMwSt")
                                Me.WerkzeugNr = col_Str(reader, "WerkzeugNr")
                                Me.WerkzeugKosten = col_dbl(reader, "WerkzeugKosten")
                                Me.A = col_dbl(reader, "A")
                                Me.B = col_dbl(reader, "B")
                                Me.C = col_dbl(reader, "C")
                                Me.D = col_dbl(reader, "D")
                                Me.VKListe2 = col_dbl(reader, "VKListe2")
                                Me.CuBasis = col_dbl(reader, "CuBasis")
                                Me.PosAufschlag = col_dbl(reader, "PosAufschlag")
                                Me.KzMitarbeiterUmsatz = col_bool(reader, "KzMitarbeiterUmsatz")
                                Me.Zeile = col_Str(reader, "Zeile")
                                Me.EKFremd = col_dbl(reader, "EKFremd")
                                Me.EKMasch = col_dbl(reader, "EKMasch")
                                Me.AufschlagFremd = col_dbl(reader, "AufschlagFremd")
                                Me.AufschlagMasch = col_dbl(reader, "AufschlagMasch")
                                Me.VKFremd = col_dbl(reader, "VKFremd")
                                Me.VKMasch = col_dbl(reader, "VKMasch")
                                Me.MaschNr = col_Str(reader, "MaschNr")
                                Me.MaschMin = col_dbl(reader, "MaschMin")
                                Me.EKMaschProStd = col_dbl(reader, "EKMaschProStd")
                                Me.KzPos35a = col_bool(reader, "KzPos35a")
                                Me.PosBetrag35a = col_dbl(reader, "PosBetrag35a")
                                Me.Betrag35a = col_dbl(reader, "Betrag35a")
                                Me.RabattMat1 = col_dbl(reader, "RabattMat1")
                                Me.posGUID = col_Str(reader, "posGUID")

                                ' Set after the full copy, so the MySQL path reports a match only
                                ' for a row that was read completely.
                                Me.NoMatch = False
                                Exit While

                            End While
                            conn.Close()
                        Catch ex As Exception
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return Not Me.NoMatch

    End Function


    ''' <summary>
    ''' Adds the current property values as a new row and, on success, stores the key the database
    ''' assigned in PosiD, so an Update right after Insert targets the new row. Returns True only
    ''' when the provider method ran without an exception. A missing connection also yields False.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Insert "
        Dim bRC As Boolean = False

        Try

            ' The provider is chosen per call, exactly as in ReadByFilter.
            If dbSet.IsMySQL Then
                bRC = InsertMySQL()
            Else
                bRC = InsertAccess()
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function

    ''' <summary>
    ''' OleDb insert using positional ? placeholders. With text commands, OleDb binds parameters by
    ''' position and ignores their names, so the Parameters.Add calls must follow the column list
    ''' exactly; the @ names serve only as labels.
    ''' </summary>
    Private Function InsertAccess() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.InsertAccess "
        Dim bRC As Boolean = False

        Try

            ' Without a connection, no insert happens and the result is False, with no message
            ' from this method.
            Dim conn As OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' PosiD is left out of the column list so the database supplies the key, and
                    ' the value for column ME comes from the pME property.
                    Dim sql As String = "INSERT INTO " & Me.TableName & " ([TiteliD], [PosNrInt], [ParentID], [KzKalk], [PosNr], [Posart], [IdentNr], [ArtikelNr], [Text], [TextSpeicher], [KzText], [LohnGrp], [LohnProStd], [LohnMin], [CuRel], [CuGewicht], [EKohneCU], [EKMat], [EKLohn], [EK], [AufschlagMat], [AufschlagLohn], [Aufschlag], [VKMat], [VKLohn], [VK], [VKinclMwSt], [ME], [PE], [VPE], [Menge], [KzCuAufschlag], [VKListe], [RG], [KdnRabatt], [FormelID], [BildID], [BildSize], [KzAufm], [LfKennz], [fwVKinclMwSt], [WerkzeugNr], [WerkzeugKosten], [A], [B], [C], [D], [VKListe2], [CuBasis], [PosAufschlag], [KzMitarbeiterUmsatz], [Zeile], [EKFremd], [EKMasch], [AufschlagFremd], [AufschlagMasch], [VKFremd], [VKMasch], [MaschNr], [MaschMin], [EKMaschProStd], [KzPos35a], [PosBetrag35a], [Betrag35a], [RabattMat1], [posGUID]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using cmd As OleDbCommand = New OleDbCommand(sql, conn)
                        ' Each parameter gets an explicit OleDbType that follows the property's
                        ' .NET type: Integer for Integer properties, Boolean for Boolean ones,
                        ' Double for Double ones and VarChar or LongVarChar for strings.
                        cmd.Parameters.Add("@TiteliD", OleDbType.Integer).Value = Me.TiteliD
                        cmd.Parameters.Add("@PosNrInt", OleDbType.Integer).Value = Me.PosNrInt
                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = Me.ParentID
                        cmd.Parameters.Add("@KzKalk", OleDbType.Boolean).Value = Me.KzKalk
                        ' Short strings pass through c_left with a per-column number: 10 for PosNr
                        ' and Posart, 18 for ArtikelNr, and 20 for IdentNr, WerkzeugNr and
                        ' MaschNr. ME, RG and LfKennz use 4, Zeile uses 80 and posGUID uses 36.
                        ' The same numbers appear in all four write methods and must stay in step
                        ' with each other.
                        cmd.Parameters.Add("@PosNr", OleDbType.VarChar).Value = c_left(Me.PosNr, 10)
                        cmd.Parameters.Add("@Posart", OleDbType.VarChar).Value = c_left(Me.Posart, 10)
                        cmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                        cmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = c_left(Me.ArtikelNr, 18)
                        ' Text and TextSpeicher are sent whole, without c_left.
                        cmd.Parameters.Add("@Text", OleDbType.LongVarChar).Value = Me.Text
                        cmd.Parameters.Add("@TextSpeicher", OleDbType.LongVarChar).Value = Me.TextSpeicher
                        cmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = Me.KzText
                        cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = Me.LohnGrp
                        cmd.Parameters.Add("@LohnProStd", OleDbType.Double).Value = Me.LohnProStd
                        cmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = Me.LohnMin
                        cmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = Me.CuRel
                        cmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = Me.CuGewicht
                        cmd.Parameters.Add("@EKohneCU", OleDbType.Double).Value = Me.EKohneCU
                        cmd.Parameters.Add("@EKMat", OleDbType.Double).Value = Me.EKMat
                        cmd.Parameters.Add("@EKLohn", OleDbType.Double).Value = Me.EKLohn
                        cmd.Parameters.Add("@EK", OleDbType.Double).Value = Me.EK
                        cmd.Parameters.Add("@AufschlagMat", OleDbType.Double).Value = Me.AufschlagMat
                        cmd.Parameters.Add("@AufschlagLohn", OleDbType.Double).Value = Me.AufschlagLohn
                        cmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Me.Aufschlag
                        cmd.Parameters.Add("@VKMat", OleDbType.Double).Value = Me.VKMat
                        cmd.Parameters.Add("@VKLohn", OleDbType.Double).Value = Me.VKLohn
                        cmd.Parameters.Add("@VK", OleDbType.Double).Value = Me.VK
                        cmd.Parameters.Add("@VKinclMwSt", OleDbType.Double).Value = Me.VKinclMwSt
                        cmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(Me.pME, 4)
                        cmd.Parameters.Add("@PE", OleDbType.Integer).Value = Me.PE
                        cmd.Parameters.Add("@VPE", OleDbType.Double).Value = Me.VPE
                        cmd.Parameters.Add("@Menge", OleDbType.Double).Value = Me.Menge
                        cmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = Me.KzCuAufschlag
                        cmd.Parameters.Add("@VKListe", OleDbType.Double).Value = Me.VKListe
                        cmd.Parameters.Add("@RG", OleDbType.VarChar).Value = c_left(Me.RG, 4)
                        cmd.Parameters.Add("@KdnRabatt", OleDbType.Double).Value = Me.KdnRabatt
                        cmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = Me.FormelID
                        cmd.Parameters.Add("@BildID", OleDbType.Integer).Value = Me.BildID
                        cmd.Parameters.Add("@BildSize", OleDbType.Double).Value = Me.BildSize
                        cmd.Parameters.Add("@KzAufm", OleDbType.Boolean).Value = Me.KzAufm
                        cmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = c_left(Me.LfKennz, 4)
                        cmd.Parameters.Add("@fwVKinclMwSt", OleDbType.Double).Value = Me.fwVKinclMwSt
                        cmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(Me.WerkzeugNr, 20)
                        cmd.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = Me.WerkzeugKosten
                        cmd.Parameters.Add("@A", OleDbType.Double).Value = Me.A
                        cmd.Parameters.Add("@B", OleDbType.Double).Value = Me.B
                        cmd.Parameters.Add("@C", OleDbType.Double).Value = Me.C
                        cmd.Parameters.Add("@D", OleDbType.Double).Value = Me.D
                        cmd.Parameters.Add("@VKListe2", OleDbType.Double).Value = Me.VKListe2
                        cmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = Me.CuBasis
                        cmd.Parameters.Add("@PosAufschlag", OleDbType.Double).Value = Me.PosAufschlag
                        cmd.Parameters.Add("@KzMitarbeiterUmsatz", OleDbType.Boolean).Value = Me.KzMitarbeiterUmsatz
                        cmd.Parameters.Add("@Zeile", OleDbType.VarChar).Value = c_left(Me.Zeile, 80)
                        cmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = Me.EKFremd
                        cmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = Me.EKMasch
                        cmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = Me.AufschlagFremd
                        cmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = Me.AufschlagMasch
                        cmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = Me.VKFremd
                        cmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = Me.VKMasch
                        cmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = c_left(Me.MaschNr, 20)
                        cmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = Me.MaschMin
                        cmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = Me.EKMaschProStd
                        cmd.Parameters.Add("@KzPos35a", OleDbType.Boolean).Value = Me.KzPos35a
                        cmd.Parameters.Add("@PosBetrag35a", OleDbType.Double).Value = Me.PosBetrag35a
                        cmd.Parameters.Add("@Betrag35a", OleDbType.Double).Value = Me.Betrag35a
                        cmd.Parameters.Add("@RabattMat1", OleDbType.Double).Value = Me.RabattMat1
                        cmd.Parameters.Add("@posGUID", OleDbType.VarChar).Value = c_left(Me.posGUID, 36)

                        Try
                            conn.Open()
                            ' ExecuteScalar runs the INSERT. Its return value is discarded because
                            ' the key is fetched separately.
                            cmd.ExecuteScalar()
                            ' OleDb_GetAutoID receives the same connection, still open, right
                            ' after the INSERT; keep this call between ExecuteScalar and Close.
                            Me.PosiD = OleDb_GetAutoID(conn)
                            conn.Close()
                            ' bRC becomes True only after the insert, the key retrieval and the
                            ' close have all completed without an exception.
                            bRC = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed, so Close is called only when the
                            ' connection had opened before the failure. If the exception came from
                            ' Close itself, PosiD already holds the new key.
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function

    Private Function InsertMySQL() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.InsertMySQL "
        Dim bRC As Boolean = False

        Try

            ' Without a connection the insert is skipped and bRC stays False.
            Dim conn As MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn


                    Dim sql As String = "INSERT INTO " & Me.TableName & " (`TiteliD`, `PosNrInt`, `ParentID`, `KzKalk`, `PosNr`, `Posart`, `IdentNr`, `ArtikelNr`, `Text`, `TextSpeicher`, `KzText`, `LohnGrp`, `LohnProStd`, `LohnMin`, `CuRel`, `CuGewicht`, `EKohneCU`, `EKMat`, `EKLohn`, `EK`, `AufschlagMat`, `AufschlagLohn`, `Aufschlag`, `VKMat`, `VKLohn`, `VK`, `VKinclMwSt`, `ME`, `PE`, `VPE`, `Menge`, `KzCuAufschlag`, `VKListe`, `RG`, `KdnRabatt`, `FormelID`, `BildID`, `BildSize`, `KzAufm`, `LfKennz`, `fwVKinclMwSt`, `WerkzeugNr`, `WerkzeugKosten`, `A`, `B`, `C`, `D`, `VKListe2`, `CuBasis`, `PosAufschlag`, `KzMitarbeiterUmsatz`, `Zeile`, `EKFremd`, `EKMasch`, `AufschlagFremd`, `AufschlagMasch`, `VKFremd`, `VKMasch`, `MaschNr`, `MaschMin`, `EKMaschProStd`, `KzPos35a`, `PosBetrag35a`, `Betrag35a`, `RabattMat1`, `posGUID`) VALUES (@TiteliD, @PosNrInt, @ParentID, @KzKalk, @PosNr, @Posart, @IdentNr, @ArtikelNr, @Text, @TextSpeicher, @KzText, @LohnGrp, @LohnProStd, @LohnMin, @CuRel, @CuGewicht, @EKohneCU, @EKMat, @EKLohn, @EK, @AufschlagMat, @AufschlagLohn, @Aufschlag, @VKMat, @VKLohn, @VK, @VKinclMwSt, @pME, @PE, @VPE, @Menge, @KzCuAufschlag, @VKListe, @RG, @KdnRabatt, @FormelID, @BildID, @BildSize, @KzAufm, @LfKennz, @fwVKinclMwSt, @WerkzeugNr, @WerkzeugKosten, @A, @B, @C, @D, @VKListe2, @CuBasis, @PosAufschlag, @KzMitarbeiterUmsatz, @Zeile, @EKFremd, @EKMasch, @AufschlagFremd, @AufschlagMasch, @VKFremd, @VKMasch, @MaschNr, @MaschMin, @EKMaschProStd, @KzPos35a, @PosBetrag35a, @Betrag35a, @RabattMat1, @posGUID)"
                    ' Appends a second statement so that one command both inserts the row and
                    ' selects the new key. The INSERT returns no rows, so ExecuteScalar yields the
                    ' first column of the SELECT LAST_INSERT_ID() result. MySQL keeps that value
                    ' per connection, so both statements must run on this one command and
                    ' connection.
                    sql = sql & ";SELECT LAST_INSERT_ID();"

                    Using cmd As MySqlCommand = New MySqlCommand(sql, conn)
                        ' AddWithValue infers each parameter's type from the .NET value it
                        ' receives, here Integer, Boolean, Double or String, following the
                        ' property types.
                        cmd.Parameters.AddWithValue("@TiteliD", Me.TiteliD)
                        cmd.Parameters.AddWithValue("@PosNrInt", Me.PosNrInt)
                        cmd.Parameters.AddWithValue("@ParentID", Me.ParentID)
                        cmd.Parameters.AddWithValue("@KzKalk", Me.KzKalk)
                        cmd.Parameters.AddWithValue("@PosNr", c_left(Me.PosNr, 10))
                        cmd.Parameters.AddWithValue("@Posart", c_left(Me.Posart, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                        cmd.Parameters.AddWithValue("@ArtikelNr", c_left(Me.ArtikelNr, 18))
                        cmd.Parameters.AddWithValue("@Text", Me.Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                        cmd.Parameters.AddWithValue("@KzText", Me.KzText)
                        cmd.Parameters.AddWithValue("@LohnGrp", Me.LohnGrp)
                        cmd.Parameters.AddWithValue("@LohnProStd", Me.LohnProStd)
                        cmd.Parameters.AddWithValue("@LohnMin", Me.LohnMin)
                        cmd.Parameters.AddWithValue("@CuRel", Me.CuRel)
                        cmd.Parameters.AddWithValue("@CuGewicht", Me.CuGewicht)
                        cmd.Parameters.AddWithValue("@EKohneCU", Me.EKohneCU)
                        cmd.Parameters.AddWithValue("@EKMat", Me.EKMat)
                        cmd.Parameters.AddWithValue("@EKLohn", Me.EKLohn)
                        cmd.Parameters.AddWithValue("@EK", Me.EK)
                        cmd.Parameters.AddWithValue("@AufschlagMat", Me.AufschlagMat)
                        cmd.Parameters.AddWithValue("@AufschlagLohn", Me.AufschlagLohn)
                        cmd.Parameters.AddWithValue("@Aufschlag", Me.Aufschlag)
                        cmd.Parameters.AddWithValue("@VKMat", Me.VKMat)
                        cmd.Parameters.AddWithValue("@VKLohn", Me.VKLohn)
                        cmd.Parameters.AddWithValue("@VK", Me.VK)
                        cmd.Parameters.AddWithValue("@VKinclMwSt", Me.VKinclMwSt)
                        cmd.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                        cmd.Parameters.AddWithValue("@PE", Me.PE)
                        cmd.Parameters.AddWithValue("@VPE", Me.VPE)
                        cmd.Parameters.AddWithValue("@Menge", Me.Menge)
                        cmd.Parameters.AddWithValue("@KzCuAufschlag", Me.KzCuAufschlag)
                        cmd.Parameters.AddWithValue("@VKListe", Me.VKListe)
                        cmd.Parameters.AddWithValue("@RG", c_left(Me.RG, 4))
                        cmd.Parameters.AddWithValue("@KdnRabatt", Me.KdnRabatt)
                        cmd.Parameters.AddWithValue("@FormelID", Me.FormelID)
                        cmd.Parameters.AddWithValue("@BildID", Me.BildID)
                        cmd.Parameters.AddWithValue("@BildSize", Me.BildSize)
                        cmd.Parameters.AddWithValue("@KzAufm", Me.KzAufm)
                        cmd.Parameters.AddWithValue("@LfKennz", c_left(Me.LfKennz, 4))
                        cmd.Parameters.AddWithValue("@fwVKinclMwSt", Me.fwVKinclMwSt)
                        cmd.Parameters.AddWithValue("@WerkzeugNr", c_left(Me.WerkzeugNr, 20))
                        cmd.Parameters.AddWithValue("@WerkzeugKosten", Me.WerkzeugKosten)
                        cmd.Parameters.AddWithValue("@A", Me.A)
                        cmd.Parameters.AddWithValue("@B", Me.B)
                        cmd.Parameters.AddWithValue("@C", Me.C)
                        cmd.Parameters.AddWithValue("@D", Me.D)
                        cmd.Parameters.AddWithValue("@VKListe2", Me.VKListe2)
                        cmd.Parameters.AddWithValue("@CuBasis", Me.CuBasis)
                        cmd.Parameters.AddWithValue("@PosAufschlag", Me.PosAufschlag)
                        cmd.Parameters.AddWithValue("@KzMitarbeiterUmsatz", Me.KzMitarbeiterUmsatz)
                        cmd.Parameters.AddWithValue("@Zeile", c_left(Me.Zeile, 80))
                        cmd.Parameters.AddWithValue("@EKFremd", Me.EKFremd)
                        cmd.Parameters.AddWithValue("@EKMasch", Me.EKMasch)
                        cmd.Parameters.AddWithValue("@AufschlagFremd", Me.AufschlagFremd)
                        cmd.Parameters.AddWithValue("@AufschlagMasch", Me.AufschlagMasch)
                        cmd.Parameters.AddWithValue("@VKFremd", Me.VKFremd)
                        cmd.Parameters.AddWithValue("@VKMasch", Me.VKMasch)
                        cmd.Parameters.AddWithValue("@MaschNr", c_left(Me.MaschNr, 20))
                        cmd.Parameters.AddWithValue("@MaschMin", Me.MaschMin)
                        cmd.Parameters.AddWithValue("@EKMaschProStd", Me.EKMaschProStd)
                        cmd.Parameters.AddWithValue("@KzPos35a", Me.KzPos35a)
                        cmd.Parameters.AddWithValue("@PosBetrag35a", Me.PosBetrag35a)
                        cmd.Parameters.AddWithValue("@Betrag35a", Me.Betrag35a)
                        cmd.Parameters.AddWithValue("@RabattMat1", Me.RabattMat1)
                        cmd.Parameters.AddWithValue("@posGUID", c_left(Me.posGUID, 36))

                        Try
                            conn.Open()
                            ' c_int converts the LAST_INSERT_ID() result into the Integer key.
                            ' PosiD is set before Close, so a failure at Close leaves the new key
                            ' in PosiD while the method returns False.
                            Me.PosiD = c_int(cmd.ExecuteScalar())
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function

    ''' <summary>
    ''' Writes every property except PosiD into the row whose PosiD equals the current value. The
    ''' object must first have been loaded by Read or given a key by Insert; a default-constructed
    ''' object has PosiD 0. The result shows only that the command ran without an exception, not
    ''' that a row was changed.
    ''' </summary>
    Public Function Update() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Update "
        Dim bRC As Boolean = False

        Try

            If dbSet.IsMySQL Then
                bRC = UpdateMySQL()
            Else
                bRC = UpdateAccess()
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function


    ''' <summary>
    ''' OleDb update with positional ? placeholders in the SET list. As in InsertAccess, the
    ''' Parameters.Add order must match the SET order exactly, because OleDb ignores the names.
    ''' Unlike the other provider-specific methods it is Public, so a caller can invoke it directly
    ''' and skip the dbSet.IsMySQL check in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Update "
        Dim bRC As Boolean = False

        Try

            Dim conn As OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' The key is appended as literal text after the SET list rather than bound as
                    ' a parameter, so no parameter for PosiD follows the others. With PosiD 7 the
                    ' statement ends in "WHERE PosiD = 7".
                    Dim sql As String = "UPDATE " & Me.TableName & " SET " &
                                        " [TiteliD] = ?, [PosNrInt] = ?, [ParentID] = ?, [KzKalk] = ?, [PosNr] = ?, [Posart] = ?, [IdentNr] = ?, [ArtikelNr] = ?, [Text] = ?, [TextSpeicher] = ?, [KzText] = ?, [LohnGrp] = ?, [LohnProStd] = ?, [LohnMin] = ?, [CuRel] = ?, [CuGewicht] = ?, [EKohneCU] = ?, [EKMat] = ?, [EKLohn] = ?, [EK] = ?, [AufschlagMat] = ?, [AufschlagLohn] = ?, [Aufschlag] = ?, [VKMat] = ?, [VKLohn] = ?, [VK] = ?, [VKinclMwSt] = ?, [ME] = ?, [PE] = ?, [VPE] = ?, [Menge] = ?, [KzCuAufschlag] = ?, [VKListe] = ?, [RG] = ?, [KdnRabatt] = ?, [FormelID] = ?, [BildID] = ?, [BildSize] = ?, [KzAufm] = ?, [LfKennz] = ?, [fwVKinclMwSt] = ?, [WerkzeugNr] = ?, [WerkzeugKosten] = ?, [A] = ?, [B] = ?, [C] = ?, [D] = ?, [VKListe2] = ?, [CuBasis] = ?, [PosAufschlag] = ?, [KzMitarbeiterUmsatz] = ?, [Zeile] = ?, [EKFremd] = ?, [EKMasch] = ?, [AufschlagFremd] = ?, [AufschlagMasch] = ?, [VKFremd] = ?, [VKMasch] = ?, [MaschNr] = ?, [MaschMin] = ?, [EKMaschProStd] = ?, [KzPos35a] = ?, [PosBetrag35a] = ?, [Betrag35a] = ?, [RabattMat1] = ?, [posGUID] = ? " &
                                        " WHERE PosiD = " & Me.PosiD

                    Using cmd As OleDbCommand = New OleDbCommand(sql, conn)
                        ' The parameters repeat InsertAccess in the same order, with the same
                        ' types and c_left lengths, because the SET list uses the same column
                        ' order as the INSERT list.
                        cmd.Parameters.Add("@TiteliD", OleDbType.Integer).Value = Me.TiteliD
                        cmd.Parameters.Add("@PosNrInt", OleDbType.Integer).Value = Me.PosNrInt
                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = Me.ParentID
                        cmd.Parameters.Add("@KzKalk", OleDbType.Boolean).Value = Me.KzKalk
                        cmd.Parameters.Add("@PosNr", OleDbType.VarChar).Value = c_left(Me.PosNr, 10)
                        cmd.Parameters.Add("@Posart", OleDbType.VarChar).Value = c_left(Me.Posart, 10)
                        cmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                        cmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = c_left(Me.ArtikelNr, 18)
                        cmd.Parameters.Add("@Text", OleDbType.LongVarChar).Value = Me.Text
                        cmd.Parameters.Add("@TextSpeicher", OleDbType.LongVarChar).Value = Me.TextSpeicher
                        cmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = Me.KzText
                        cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = Me.LohnGrp
                        cmd.Parameters.Add("@LohnProStd", OleDbType.Double).Value = Me.LohnProStd
                        cmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = Me.LohnMin
                        cmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = Me.CuRel
                        cmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = Me.CuGewicht
                        cmd.Parameters.Add("@EKohneCU", OleDbType.Double).Value = Me.EKohneCU
                        cmd.Parameters.Add("@EKMat", OleDbType.Double).Value = Me.EKMat
                        cmd.Parameters.Add("@EKLohn", OleDbType.Double).Value = Me.EKLohn
                        cmd.Parameters.Add("@EK", OleDbType.Double).Value = Me.EK
                        cmd.Parameters.Add("@AufschlagMat", OleDbType.Double).Value = Me.AufschlagMat
                        cmd.Parameters.Add("@AufschlagLohn", OleDbType.Double).Value = Me.AufschlagLohn
                        cmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Me.Aufschlag
                        cmd.Parameters.Add("@VKMat", OleDbType.Double).Value = Me.VKMat
                        cmd.Parameters.Add("@VKLohn", OleDbType.Double).Value = Me.VKLohn
                        cmd.Parameters.Add("@VK", OleDbType.Double).Value = Me.VK
                        cmd.Parameters.Add("@VKinclMwSt", OleDbType.Double).Value = Me.VKinclMwSt
                        cmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(Me.pME, 4)
                        cmd.Parameters.Add("@PE", OleDbType.Integer).Value = Me.PE
                        cmd.Parameters.Add("@VPE", OleDbType.Double).Value = Me.VPE
                        cmd.Parameters.Add("@Menge", OleDbType.Double).Value = Me.Menge
                        cmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = Me.KzCuAufschlag
                        cmd.Parameters.Add("@VKListe", OleDbType.Double).Value = Me.VKListe
                        cmd.Parameters.Add("@RG", OleDbType.VarChar).Value = c_left(Me.RG, 4)
                        cmd.Parameters.Add("@KdnRabatt", OleDbType.Double).Value = Me.KdnRabatt
                        cmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = Me.FormelID
                        cmd.Parameters.Add("@BildID", OleDbType.Integer).Value = Me.BildID
                        cmd.Parameters.Add("@BildSize", OleDbType.Double).Value = Me.BildSize
                        cmd.Parameters.Add("@KzAufm", OleDbType.Boolean).Value = Me.KzAufm
                        cmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = c_left(Me.LfKennz, 4)
                        cmd.Parameters.Add("@fwVKinclMwSt", OleDbType.Double).Value = Me.fwVKinclMwSt
                        cmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(Me.WerkzeugNr, 20)
                        cmd.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = Me.WerkzeugKosten
                        cmd.Parameters.Add("@A", OleDbType.Double).Value = Me.A
                        cmd.Parameters.Add("@B", OleDbType.Double).Value = Me.B
                        cmd.Parameters.Add("@C", OleDbType.Double).Value = Me.C
                        cmd.Parameters.Add("@D", OleDbType.Double).Value = Me.D
                        cmd.Parameters.Add("@VKListe2", OleDbType.Double).Value = Me.VKListe2
                        cmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = Me.CuBasis
                        cmd.Parameters.Add("@PosAufschlag", OleDbType.Double).Value = Me.PosAufschlag
                        cmd.Parameters.Add("@KzMitarbeiterUmsatz", OleDbType.Boolean).Value = Me.KzMitarbeiterUmsatz
                        cmd.Parameters.Add("@Zeile", OleDbType.VarChar).Value = c_left(Me.Zeile, 80)
                        cmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = Me.EKFremd
                        cmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = Me.EKMasch
                        cmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = Me.AufschlagFremd
                        cmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = Me.AufschlagMasch
                        cmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = Me.VKFremd
                        cmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = Me.VKMasch
                        cmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = c_left(Me.MaschNr, 20)
                        cmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = Me.MaschMin
                        cmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = Me.EKMaschProStd
                        cmd.Parameters.Add("@KzPos35a", OleDbType.Boolean).Value = Me.KzPos35a
                        cmd.Parameters.Add("@PosBetrag35a", OleDbType.Double).Value = Me.PosBetrag35a
                        cmd.Parameters.Add("@Betrag35a", OleDbType.Double).Value = Me.Betrag35a
                        cmd.Parameters.Add("@RabattMat1", OleDbType.Double).Value = Me.RabattMat1
                        cmd.Parameters.Add("@posGUID", OleDbType.VarChar).Value = c_left(Me.posGUID, 36)

                        Try
                            conn.Open()
                            ' ExecuteScalar runs a statement that returns no rows; neither its
                            ' result nor the affected-row count is inspected.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            ' Closes only a connection that actually opened, meaning a state other
                            ' than Closed, before the error is reported.
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function
    Private Function UpdateMySQL() As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.Update "
        Dim bRC As Boolean = False

        Try

            Dim conn As MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' As in the Access update, PosiD is concatenated into the WHERE text after the
                    ' SET list.
                    Dim sql As String = "UPDATE " & Me.TableName & " SET " &
                                        " `TiteliD`=@TiteliD, `PosNrInt`=@PosNrInt, `ParentID`=@ParentID, `KzKalk`=@KzKalk, `PosNr`=@PosNr, `Posart`=@Posart, `IdentNr`=@IdentNr, `ArtikelNr`=@ArtikelNr, `Text`=@Text, `TextSpeicher`=@TextSpeicher, `KzText`=@KzText, `LohnGrp`=@LohnGrp, `LohnProStd`=@LohnProStd, `LohnMin`=@LohnMin, `CuRel`=@CuRel, `CuGewicht`=@CuGewicht, `EKohneCU`=@EKohneCU, `EKMat`=@EKMat, `EKLohn`=@EKLohn, `EK`=@EK, `AufschlagMat`=@AufschlagMat, `AufschlagLohn`=@AufschlagLohn, `Aufschlag`=@Aufschlag, `VKMat`=@VKMat, `VKLohn`=@VKLohn, `VK`=@VK, `VKinclMwSt`=@VKinclMwSt, `ME`=@pME, `PE`=@PE, `VPE`=@VPE, `Menge`=@Menge, `KzCuAufschlag`=@KzCuAufschlag, `VKListe`=@VKListe, `RG`=@RG, `KdnRabatt`=@KdnRabatt, `FormelID`=@FormelID, `BildID`=@BildID, `BildSize`=@BildSize, `KzAufm`=@KzAufm, `LfKennz`=@LfKennz, `fwVKinclMwSt`=@fwVKinclMwSt, `WerkzeugNr`=@WerkzeugNr, `WerkzeugKosten`=@WerkzeugKosten, `A`=@A, `B`=@B, `C`=@C, `D`=@D, `VKListe2`=@VKListe2, `CuBasis`=@CuBasis, `PosAufschlag`=@PosAufschlag, `KzMitarbeiterUmsatz`=@KzMitarbeiterUmsatz, `Zeile`=@Zeile, `EKFremd`=@EKFremd, `EKMasch`=@EKMasch, `AufschlagFremd`=@AufschlagFremd, `AufschlagMasch`=@AufschlagMasch, `VKFremd`=@VKFremd, `VKMasch`=@VKMasch, `MaschNr`=@MaschNr, `MaschMin`=@MaschMin, `EKMaschProStd`=@EKMaschProStd, `KzPos35a`=@KzPos35a, `PosBetrag35a`=@PosBetrag35a, `Betrag35a`=@Betrag35a, `RabattMat1`=@RabattMat1, `posGUID`=@posGUID " &
                                        " WHERE PosiD = " & Me.PosiD

                    Using cmd As MySqlCommand = New MySqlCommand(sql, conn)
                        ' Parameter names and c_left lengths match InsertMySQL. A column added to
                        ' the class needs an entry in both lists and in the Access twins.
                        cmd.Parameters.AddWithValue("@TiteliD", Me.TiteliD)
                        cmd.Parameters.AddWithValue("@PosNrInt", Me.PosNrInt)
                        cmd.Parameters.AddWithValue("@ParentID", Me.ParentID)
                        cmd.Parameters.AddWithValue("@KzKalk", Me.KzKalk)
                        cmd.Parameters.AddWithValue("@PosNr", c_left(Me.PosNr, 10))
                        cmd.Parameters.AddWithValue("@Posart", c_left(Me.Posart, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                        cmd.Parameters.AddWithValue("@ArtikelNr", c_left(Me.ArtikelNr, 18))
                        cmd.Parameters.AddWithValue("@Text", Me.Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                        cmd.Parameters.AddWithValue("@KzText", Me.KzText)
                        cmd.Parameters.AddWithValue("@LohnGrp", Me.LohnGrp)
                        cmd.Parameters.AddWithValue("@LohnProStd", Me.LohnProStd)
                        cmd.Parameters.AddWithValue("@LohnMin", Me.LohnMin)
                        cmd.Parameters.AddWithValue("@CuRel", Me.CuRel)
                        cmd.Parameters.AddWithValue("@CuGewicht", Me.CuGewicht)
                        cmd.Parameters.AddWithValue("@EKohneCU", Me.EKohneCU)
                        cmd.Parameters.AddWithValue("@EKMat", Me.EKMat)
                        cmd.Parameters.AddWithValue("@EKLohn", Me.EKLohn)
                        cmd.Parameters.AddWithValue("@EK", Me.EK)
                        cmd.Parameters.AddWithValue("@AufschlagMat", Me.AufschlagMat)
                        cmd.Parameters.AddWithValue("@AufschlagLohn", Me.AufschlagLohn)
                        cmd.Parameters.AddWithValue("@Aufschlag", Me.Aufschlag)
                        cmd.Parameters.AddWithValue("@VKMat", Me.VKMat)
                        cmd.Parameters.AddWithValue("@VKLohn", Me.VKLohn)
                        cmd.Parameters.AddWithValue("@VK", Me.VK)
                        cmd.Parameters.AddWithValue("@VKinclMwSt", Me.VKinclMwSt)
                        cmd.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                        cmd.Parameters.AddWithValue("@PE", Me.PE)
                        cmd.Parameters.AddWithValue("@VPE", Me.VPE)
                        cmd.Parameters.AddWithValue("@Menge", Me.Menge)
                        cmd.Parameters.AddWithValue("@KzCuAufschlag", Me.KzCuAufschlag)
                        cmd.Parameters.AddWithValue("@VKListe", Me.VKListe)
                        cmd.Parameters.AddWithValue("@RG", c_left(Me.RG, 4))
                        cmd.Parameters.AddWithValue("@KdnRabatt", Me.KdnRabatt)
                        cmd.Parameters.AddWithValue("@FormelID", Me.FormelID)
                        cmd.Parameters.AddWithValue("@BildID", Me.BildID)
                        cmd.Parameters.AddWithValue("@BildSize", Me.BildSize)
                        cmd.Parameters.AddWithValue("@KzAufm", Me.KzAufm)
                        cmd.Parameters.AddWithValue("@LfKennz", c_left(Me.LfKennz, 4))
                        cmd.Parameters.AddWithValue("@fwVKinclMwSt", Me.fwVKinclMwSt)
                        cmd.Parameters.AddWithValue("@WerkzeugNr", c_left(Me.WerkzeugNr, 20))
                        cmd.Parameters.AddWithValue("@WerkzeugKosten", Me.WerkzeugKosten)
                        cmd.Parameters.AddWithValue("@A", Me.A)
                        cmd.Parameters.AddWithValue("@B", Me.B)
                        cmd.Parameters.AddWithValue("@C", Me.C)
                        cmd.Parameters.AddWithValue("@D", Me.D)
                        cmd.Parameters.AddWithValue("@VKListe2", Me.VKListe2)
                        cmd.Parameters.AddWithValue("@CuBasis", Me.CuBasis)
                        cmd.Parameters.AddWithValue("@PosAufschlag", Me.PosAufschlag)
                        cmd.Parameters.AddWithValue("@KzMitarbeiterUmsatz", Me.KzMitarbeiterUmsatz)
                        cmd.Parameters.AddWithValue("@Zeile", c_left(Me.Zeile, 80))
                        cmd.Parameters.AddWithValue("@EKFremd", Me.EKFremd)
                        cmd.Parameters.AddWithValue("@EKMasch", Me.EKMasch)
                        cmd.Parameters.AddWithValue("@AufschlagFremd", Me.AufschlagFremd)
                        cmd.Parameters.AddWithValue("@AufschlagMasch", Me.AufschlagMasch)
                        cmd.Parameters.AddWithValue("@VKFremd", Me.VKFremd)
                        cmd.Parameters.AddWithValue("@VKMasch", Me.VKMasch)
                        cmd.Parameters.AddWithValue("@MaschNr", c_left(Me.MaschNr, 20))
                        cmd.Parameters.AddWithValue("@MaschMin", Me.MaschMin)
                        cmd.Parameters.AddWithValue("@EKMaschProStd", Me.EKMaschProStd)
                        cmd.Parameters.AddWithValue("@KzPos35a", Me.KzPos35a)
                        cmd.Parameters.AddWithValue("@PosBetrag35a", Me.PosBetrag35a)
                        cmd.Parameters.AddWithValue("@Betrag35a", Me.Betrag35a)
                        cmd.Parameters.AddWithValue("@RabattMat1", Me.RabattMat1)
                        cmd.Parameters.AddWithValue("@posGUID", c_left(Me.posGUID, 36))

                        Try
                            conn.Open()
                            ' The method returns True below even when the WHERE condition matched
                            ' no row, since nothing checks the affected count.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC

    End Function


    ''' <summary>
    ''' Deletes every row that matches sFilter, a WHERE condition without the keyword; e.g. "TiteliD
    ''' = 3" removes all rows with that TiteliD. Returns True when the DELETE ran without an
    ''' exception, however many rows were removed.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.DeleteByFilter "
        Dim bRC As Boolean = False

        Try

            If dbSet.IsMySQL Then
                bRC = DeleteByFilterMySQL(sFilter)
            Else
                bRC = DeleteByFilterAccess(sFilter)
            End If


        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' OleDb delete. The filter is always preceded by " where ", so an empty sFilter produces a
    ''' statement ending in "where " that the database rejects; the exception goes to msgError and
    ''' the method returns False. Unlike the read path, asterisks are not converted to %, so a LIKE
    ''' pattern here must already use the wildcard the database expects.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.DeleteByFilterMySQL "
        Dim bRC As Boolean = False

        Try

            Dim conn As OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' The object's properties are left untouched, so deleting the row this object
                    ' was read from keeps its values and PosiD in memory.
                    Dim sql As String = "Delete from " & Me.TableName & " where " & sFilter

                    Using cmd As OleDbCommand = New OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            ' ExecuteScalar executes the DELETE; its return value is discarded.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, with the same statement shape, the same behaviour on an
    ''' empty filter and no * to % conversion.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

        Dim strSub As String = "Function Tab_ArtSetPos_Base.DeleteByFilterAccess "
        Dim bRC As Boolean = False

        Try

            Dim conn As MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    Dim sql As String = "Delete  from " & Me.TableName & " where " & sFilter

                    Using cmd As MySqlCommand = New MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            ' Runs the DELETE; only the absence of an exception is recorded in
                            ' bRC.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            ' Same close-if-open pattern as the other write methods, applied
                            ' before the error is reported.
                            If conn.State <> 0 Then conn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return bRC
    End Function

End Class
