''' <summary>
''' Wraps the Anl01 to Anl60 fields of the base record in a 1-based string array so callers can
''' address them by number. The read methods run the base query and then copy the fields into the
''' array with Anl_ArrFill. Insert and Update do the reverse with Anl_FromArr before the base write,
''' so edits made through the array are what get stored. Errors are reported through msgError and
''' swallowed, so callers only see a False, empty or zero result. The shared helpers create a
''' temporary instance to translate between an AnlID and its GUID.
''' </summary>
Public Class Tab_Anlagen
    Inherits Tab_Anlagen_Base

    ''' <summary>
    ''' Declared without a type, so it holds an Object; it must stay above Anl because the array
    ''' bound is taken from it when the instance is created.
    ''' </summary>
    Property AnlCount = 60  'number of anl you app gets
    ''' <summary>
    ''' The upper bound is AnlCount, so with 60 there are 61 slots and index 0 is never used;
    ''' changing AnlCount later does not resize the array.
    ''' </summary>
    Public Anl(AnlCount) As String

    ''' <summary>
    ''' Leaves every Anl slot as Nothing until one of the read methods fills it.
    ''' </summary>
    Sub New()
        MyBase.New

    End Sub
    Sub New(_AnlID As Integer)
        MyBase.New(_AnlID)
        Anl_ArrFill()
    End Sub

#Region "CRUDS"
    ''' <summary>
    ''' Returns False both when no row matched and when the read threw, because NoMatch is checked
    ''' after the Try block.
    ''' </summary>
    Public Overloads Function Read(ByVal _AnlID As Integer) As Boolean
        Dim sFunc As String = "Function Tab_Anlagen_Base.Read " & _AnlID

        Try
            MyBase.Read(_AnlID)
            Anl_ArrFill()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function 'Read

    Overloads Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_Anlagen_Base.ReadByFilter " & sFilter

        Try
            MyBase.ReadByFilter(sFilter, sOrderBy)
            Anl_ArrFill()

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function 'ReadbyFilter
    ''' <summary>
    ''' Returns the match result as text ("True" or "False"), not as a Boolean.
    ''' </summary>
    Public Function ReadByGUID(ByVal sGUID As String) As String
        Dim sFunc As String = "Function Tab_Anlagen.ReadByGUID " & sGUID
        Try
            ' GUID is set before the query, so it keeps the requested value even when no row
            ' matches.
            GUID = sGUID

            ' Backslashes are doubled and single quotes doubled, so a value like a'b becomes the
            ' filter GUID = 'a''b'.
            Dim sFilter = "GUID = '" & Replace(Replace(sGUID, "\", "\\"), "'", "''") & "'"
            ReadByFilter(sFilter)
            Anl_ArrFill()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function 'ReadByGUID
    ''' <summary>
    ''' Anl_FromArr runs first so values changed through the Anl array overwrite the fields before
    ''' the base insert writes them.
    ''' </summary>
    Overloads Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_Anlagen_Base.Insert "
        Dim Ret As Boolean = False
        Try
            Anl_FromArr()
            Ret = MyBase.Insert()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Ret
    End Function 'Insert
    Overloads Function Update() As Boolean
        Dim sFunc As String = "Function Tab_Anlagen.Update "
        Dim Ret As Boolean = False
        Try
            Anl_FromArr()
            Ret = MyBase.Update()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Ret
    End Function 'Update
#End Region
#Region "Static Class Helpers"
    ''' <summary>
    ''' Returns an empty string if loading the record throws.
    ''' </summary>
    Shared Function GetGUID(ByVal iAnlID As Integer) As String
        Dim sFunc As String = "Function Tab_Anlagen.GetGUID " & iAnlID
        Dim Ret As String = ""
        Try
            Dim obj As New Tab_Anlagen(iAnlID)
            Ret = obj.GUID
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Returns 0 if the lookup throws; otherwise it returns whatever AnlID holds after ReadByGUID.
    ''' </summary>
    Shared Function GetAnlID(ByVal sGUID As String) As Integer
        Dim sFunc As String = "Function Tab_Anlagen.GetID " & sGUID
        Dim Ret As Integer = 0
        Try
            Dim obj As New Tab_Anlagen()
            obj.ReadByGUID(sGUID)
            Ret = obj.AnlID
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Copies field AnlNN into slot NN for 1 to 60 and leaves slot 0 alone; it must stay in step
    ''' with Anl_FromArr when fields are added.
    ''' </summary>
    Sub Anl_ArrFill()
        Try

            Anl(1) = Anl01
            Anl(2) = Anl02
            Anl(3) = Anl03
            Anl(4) = Anl04
            Anl(5) = Anl05
            Anl(6) = Anl06
            Anl(7) = Anl07
            Anl(8) = Anl08
            Anl(9) = Anl09
            Anl(10) = Anl10
            Anl(11) = Anl11
            Anl(12) = Anl12
            Anl(13) = Anl13
            Anl(14) = Anl14
            Anl(15) = Anl15
            Anl(16) = Anl16
            Anl(17) = Anl17
            Anl(18) = Anl18
            Anl(19) = Anl19
            Anl(20) = Anl20
            Anl(21) = Anl21
            Anl(22) = Anl22
            Anl(23) = Anl23
            Anl(24) = Anl24
            Anl(25) = Anl25
            Anl(26) = Anl26
            Anl(27) = Anl27
            Anl(28) = Anl28
            Anl(29) = Anl29
            Anl(30) = Anl30
            Anl(31) = Anl31
            Anl(32) = Anl32
            Anl(33) = Anl33
            Anl(34) = Anl34
            Anl(35) = Anl35
            Anl(36) = Anl36
            Anl(37) = Anl37
            Anl(38) = Anl38
            Anl(39) = Anl39
            Anl(40) = Anl40
            Anl(41) = Anl41
            Anl(42) = Anl42
            Anl(43) = Anl43
            Anl(44) = Anl44
            Anl(45) = Anl45
            Anl(46) = Anl46
            Anl(47) = Anl47
            Anl(48) = Anl48
            Anl(49) = Anl49
            Anl(50) = Anl50
            Anl(51) = Anl51
            Anl(52) = Anl52
            Anl(53) = Anl53
            Anl(54) = Anl54
            Anl(55) = Anl55
            Anl(56) = Anl56
            Anl(57) = Anl57
            Anl(58) = Anl58
            Anl(59) = Anl59
            Anl(60) = Anl60

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Exact reverse of Anl_ArrFill, so a read followed by a write without array edits leaves the
    ''' fields unchanged.
    ''' </summary>
    Sub Anl_FromArr()
        Try
            Anl01 = Anl(1)
            Anl02 = Anl(2)
            Anl03 = Anl(3)
            Anl04 = Anl(4)
            Anl05 = Anl(5)
            Anl06 = Anl(6)
            Anl07 = Anl(7)
            Anl08 = Anl(8)
            Anl09 = Anl(9)
            Anl10 = Anl(10)
            Anl11 = Anl(11)
            Anl12 = Anl(12)
            Anl13 = Anl(13)
            Anl14 = Anl(14)
            Anl15 = Anl(15)
            Anl16 = Anl(16)
            Anl17 = Anl(17)
            Anl18 = Anl(18)
            Anl19 = Anl(19)
            Anl20 = Anl(20)
            Anl21 = Anl(21)
            Anl22 = Anl(22)
            Anl23 = Anl(23)
            Anl24 = Anl(24)
            Anl25 = Anl(25)
            Anl26 = Anl(26)
            Anl27 = Anl(27)
            Anl28 = Anl(28)
            Anl29 = Anl(29)
            Anl30 = Anl(30)
            Anl31 = Anl(31)
            Anl32 = Anl(32)
            Anl33 = Anl(33)
            Anl34 = Anl(34)
            Anl35 = Anl(35)
            Anl36 = Anl(36)
            Anl37 = Anl(37)
            Anl38 = Anl(38)
            Anl39 = Anl(39)
            Anl40 = Anl(40)
            Anl41 = Anl(41)
            Anl42 = Anl(42)
            Anl43 = Anl(43)
            Anl44 = Anl(44)
            Anl45 = Anl(45)
            Anl46 = Anl(46)
            Anl47 = Anl(47)
            Anl48 = Anl(48)
            Anl49 = Anl(49)
            Anl50 = Anl(50)
            Anl51 = Anl(51)
            Anl52 = Anl(52)
            Anl53 = Anl(53)
            Anl54 = Anl(54)
            Anl55 = Anl(55)
            Anl56 = Anl(56)
            Anl57 = Anl(57)
            Anl58 = Anl(58)
            Anl59 = Anl(59)
            Anl60 = Anl(60)


        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

#End Region
End Class
