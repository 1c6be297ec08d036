''' <summary>
''' Keeps one record of the system-type table and mirrors its sixty numbered AnlFld and sixty
''' numbered MesswFld properties into two arrays, so callers can work with them by index. The read
''' paths (Read, ReadByFilter and the two lookups built on them) let the base class load the record
''' and then call ArrFill to copy the properties into the arrays. The write paths (Insert, Update)
''' go the other way: FromArr copies the arrays back into the properties before the base class
''' writes them. Exceptions are caught and handed to msgError rather than passed to the caller.
''' </summary>
Public Class Tab_AnlagenTypen
    Inherits Tab_AnlagenTypen_Base


    ''' <summary>
    ''' Declared without a type, so both counts are Object. They size the arrays only once, when the
    ''' instance is created, so a later change does not resize them.
    ''' </summary>
    Public Property AnlFldCount = 60
    Public Property MesswFldCount = 60
    ''' <summary>
    ''' The bound is inclusive, so each array has 61 slots (0 to 60). Slot 0 is never read or
    ''' written, and slot n pairs with the property numbered n. Both arrays are declared after their
    ''' count properties because initializers run in declaration order.
    ''' </summary>
    Public AnlFld(AnlFldCount) As String
    Public MesswFld(MesswFldCount) As String


    Public Sub New()
    End Sub


    ''' <summary>
    ''' Hands the id to the base constructor and does not call ArrFill, so the arrays keep Nothing
    ''' in every slot until a read method or ArrFill runs.
    ''' </summary>
    Public Sub New(_AnlTypeID As Integer)
        MyBase.New(_AnlTypeID)
    End Sub


    ''' <summary>
    ''' The result reflects the base NoMatch flag after the read. If an exception occurs, msgError
    ''' reports it and the flag is still returned unchanged.
    ''' </summary>
    Overloads Function Read(_AnlID As Integer) As Boolean
        Dim ProcName As String = "Function Tab_AnlagenTypen.Read " & _AnlID
        Try
            MyBase.Read(_AnlID)
            ' The copy runs after every read attempt, including one that found nothing, so the
            ' arrays always take whatever the properties then hold.
            ArrFill()

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' Does the same as Read but selects by a filter expression. The optional sort order is passed
    ''' to the base class as it is.
    ''' </summary>
    Overloads Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim ProcName As String = "Function Tab_AnlagenTypen.ReadByFilter " & sFilter
        Try
            MyBase.ReadByFilter(sFilter, sOrderBy)
            ArrFill()

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' Returns False when an exception is caught. Otherwise it returns the base Insert result.
    ''' </summary>
    Overloads Function Insert() As Boolean
        Dim ProcName As String = "Function Tab_AnlagenTypen.Insert "
        Dim bReturn As Boolean = False
        Try
            ' Copying from the arrays first means the arrays are the source of truth when writing:
            ' a value set directly on a numbered property is overwritten by the matching array
            ' slot.
            FromArr()
            bReturn = MyBase.Insert()

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function


    ''' <summary>
    ''' Follows the same order as Insert: the arrays are copied into the properties, then the base
    ''' Update runs. It returns False if an exception is caught.
    ''' </summary>
    Overloads Function Update() As Boolean
        Dim ProcName As String = "Function Tab_AnlagenTypen.Update "
        Dim bReturn As Boolean = False
        Try
            FromArr()
            bReturn = MyBase.Update
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function


    Public Function ReadByAnlTypeBez(_AnlTypeBez As String) As Boolean
        Dim ProcName As String = "Function Tab_AnlagenTypen.Read " & _AnlTypeBez
        Dim Filter As String
        Try
            ' The property is set before the search, so it keeps the requested name even if no
            ' record matches.
            AnlTypeBez = _AnlTypeBez
            ' Backslashes are doubled and single quotes are doubled before the name is wrapped in
            ' quotes. For example, O'Neil becomes AnlTypeBez = 'O''Neil'.
            Filter = "AnlTypeBez = '" & Replace(Replace(AnlTypeBez, "\", "\\"), "'", "''") & "'"
            ' Calls this class's ReadByFilter overload, so the arrays are refreshed from the
            ' record that was found.
            Call ReadByFilter(Filter)

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' Returns the name held after Read runs. The empty string set below is only returned when an
    ''' exception skips the Return.
    ''' </summary>
    Public Function Read_AnlTypeBez(_AnlTypeID As Integer) As String
        Dim ProcName As String = ""
        Read_AnlTypeBez = ""
        Try
            Call Read(_AnlTypeID)
            Return AnlTypeBez

        Catch ex As Exception
            msgError(ex)
        End Try
    End Function


    ''' <summary>
    ''' Declared as a Function with no return type and no return value. It is called only for its
    ''' side effect of copying slots 1 to 60 of each array into the properties with the same number.
    ''' </summary>
    Function FromArr()
        Try
            ' Each assignment pairs array slot n with the property whose two-digit suffix is n.
            ' Slot 60 maps to AnlFld60, and slot 0 is skipped.
            AnlFld01 = AnlFld(1)
            AnlFld02 = AnlFld(2)
            AnlFld03 = AnlFld(3)
            AnlFld04 = AnlFld(4)
            AnlFld05 = AnlFld(5)
            AnlFld06 = AnlFld(6)
            AnlFld07 = AnlFld(7)
            AnlFld08 = AnlFld(8)
            AnlFld09 = AnlFld(9)
            AnlFld10 = AnlFld(10)
            AnlFld11 = AnlFld(11)
            AnlFld12 = AnlFld(12)
            AnlFld13 = AnlFld(13)
            AnlFld14 = AnlFld(14)
            AnlFld15 = AnlFld(15)
            AnlFld16 = AnlFld(16)
            AnlFld17 = AnlFld(17)
            AnlFld18 = AnlFld(18)
            AnlFld19 = AnlFld(19)
            AnlFld20 = AnlFld(20)
            AnlFld21 = AnlFld(21)
            AnlFld22 = AnlFld(22)
            AnlFld23 = AnlFld(23)
            AnlFld24 = AnlFld(24)
            AnlFld25 = AnlFld(25)
            AnlFld26 = AnlFld(26)
            AnlFld27 = AnlFld(27)
            AnlFld28 = AnlFld(28)
            AnlFld29 = AnlFld(29)
            AnlFld30 = AnlFld(30)
            AnlFld31 = AnlFld(31)
            AnlFld32 = AnlFld(32)
            AnlFld33 = AnlFld(33)
            AnlFld34 = AnlFld(34)
            AnlFld35 = AnlFld(35)
            AnlFld36 = AnlFld(36)
            AnlFld37 = AnlFld(37)
            AnlFld38 = AnlFld(38)
            AnlFld39 = AnlFld(39)
            AnlFld40 = AnlFld(40)
            AnlFld41 = AnlFld(41)
            AnlFld42 = AnlFld(42)
            AnlFld43 = AnlFld(43)
            AnlFld44 = AnlFld(44)
            AnlFld45 = AnlFld(45)
            AnlFld46 = AnlFld(46)
            AnlFld47 = AnlFld(47)
            AnlFld48 = AnlFld(48)
            AnlFld49 = AnlFld(49)
            AnlFld50 = AnlFld(50)
            AnlFld51 = AnlFld(51)
            AnlFld52 = AnlFld(52)
            AnlFld53 = AnlFld(53)
            AnlFld54 = AnlFld(54)
            AnlFld55 = AnlFld(55)
            AnlFld56 = AnlFld(56)
            AnlFld57 = AnlFld(57)
            AnlFld58 = AnlFld(58)
            AnlFld59 = AnlFld(59)
            AnlFld60 = AnlFld(60)

            ' The measured-value block uses the same pairing as the AnlFld block: MesswFld(n) goes
            ' into MesswFldnn for n from 1 to 60.
            MesswFld01 = MesswFld(1)
            MesswFld02 = MesswFld(2)
            MesswFld03 = MesswFld(3)
            MesswFld04 = MesswFld(4)
            MesswFld05 = MesswFld(5)
            MesswFld06 = MesswFld(6)
            MesswFld07 = MesswFld(7)
            MesswFld08 = MesswFld(8)
            MesswFld09 = MesswFld(9)
            MesswFld10 = MesswFld(10)
            MesswFld11 = MesswFld(11)
            MesswFld12 = MesswFld(12)
            MesswFld13 = MesswFld(13)
            MesswFld14 = MesswFld(14)
            MesswFld15 = MesswFld(15)
            MesswFld16 = MesswFld(16)
            MesswFld17 = MesswFld(17)
            MesswFld18 = MesswFld(18)
            MesswFld19 = MesswFld(19)
            MesswFld20 = MesswFld(20)
            MesswFld21 = MesswFld(21)
            MesswFld22 = MesswFld(22)
            MesswFld23 = MesswFld(23)
            MesswFld24 = MesswFld(24)
            MesswFld25 = MesswFld(25)
            MesswFld26 = MesswFld(26)
            MesswFld27 = MesswFld(27)
            MesswFld28 = MesswFld(28)
            MesswFld29 = MesswFld(29)
            MesswFld30 = MesswFld(30)
            MesswFld31 = MesswFld(31)
            MesswFld32 = MesswFld(32)
            MesswFld33 = MesswFld(33)
            MesswFld34 = MesswFld(34)
            MesswFld35 = MesswFld(35)
            MesswFld36 = MesswFld(36)
            MesswFld37 = MesswFld(37)
            MesswFld38 = MesswFld(38)
            MesswFld39 = MesswFld(39)
            MesswFld40 = MesswFld(40)
            MesswFld41 = MesswFld(41)
            MesswFld42 = MesswFld(42)
            MesswFld43 = MesswFld(43)
            MesswFld44 = MesswFld(44)
            MesswFld45 = MesswFld(45)
            MesswFld46 = MesswFld(46)
            MesswFld47 = MesswFld(47)
            MesswFld48 = MesswFld(48)
            MesswFld49 = MesswFld(49)
            MesswFld50 = MesswFld(50)
            MesswFld51 = MesswFld(51)
            MesswFld52 = MesswFld(52)
            MesswFld53 = MesswFld(53)
            MesswFld54 = MesswFld(54)
            MesswFld55 = MesswFld(55)
            MesswFld56 = MesswFld(56)
            MesswFld57 = MesswFld(57)
            MesswFld58 = MesswFld(58)
            MesswFld59 = MesswFld(59)
            MesswFld60 = MesswFld(60)

        Catch ex As Exception
            ' An exception partway through leaves the properties before the failing slot already
            ' updated and the later ones unchanged.
            msgError(ex)
        End Try
    End Function


    ''' <summary>
    ''' The reverse of FromArr: every numbered property is copied into its array slot, overwriting
    ''' any unsaved array edits.
    ''' </summary>
    Function ArrFill()
        Try
            AnlFld(1) = AnlFld01
            AnlFld(2) = AnlFld02
            AnlFld(3) = AnlFld03
            AnlFld(4) = AnlFld04
            AnlFld(5) = AnlFld05
            AnlFld(6) = AnlFld06
            AnlFld(7) = AnlFld07
            AnlFld(8) = AnlFld08
            AnlFld(9) = AnlFld09
            AnlFld(10) = AnlFld10
            AnlFld(11) = AnlFld11
            AnlFld(12) = AnlFld12
            AnlFld(13) = AnlFld13
            AnlFld(14) = AnlFld14
            AnlFld(15) = AnlFld15
            AnlFld(16) = AnlFld16
            AnlFld(17) = AnlFld17
            AnlFld(18) = AnlFld18
            AnlFld(19) = AnlFld19
            AnlFld(20) = AnlFld20
            AnlFld(21) = AnlFld21
            AnlFld(22) = AnlFld22
            AnlFld(23) = AnlFld23
            AnlFld(24) = AnlFld24
            AnlFld(25) = AnlFld25
            AnlFld(26) = AnlFld26
            AnlFld(27) = AnlFld27
            AnlFld(28) = AnlFld28
            AnlFld(29) = AnlFld29
            AnlFld(30) = AnlFld30
            AnlFld(31) = AnlFld31
            AnlFld(32) = AnlFld32
            AnlFld(33) = AnlFld33
            AnlFld(34) = AnlFld34
            AnlFld(35) = AnlFld35
            AnlFld(36) = AnlFld36
            AnlFld(37) = AnlFld37
            AnlFld(38) = AnlFld38
            AnlFld(39) = AnlFld39
            AnlFld(40) = AnlFld40
            AnlFld(41) = AnlFld41
            AnlFld(42) = AnlFld42
            AnlFld(43) = AnlFld43
            AnlFld(44) = AnlFld44
            AnlFld(45) = AnlFld45
            AnlFld(46) = AnlFld46
            AnlFld(47) = AnlFld47
            AnlFld(48) = AnlFld48
            AnlFld(49) = AnlFld49
            AnlFld(50) = AnlFld50
            AnlFld(51) = AnlFld51
            AnlFld(52) = AnlFld52
            AnlFld(53) = AnlFld53
            AnlFld(54) = AnlFld54
            AnlFld(55) = AnlFld55
            AnlFld(56) = AnlFld56
            AnlFld(57) = AnlFld57
            AnlFld(58) = AnlFld58
            AnlFld(59) = AnlFld59
            AnlFld(60) = AnlFld60

            ' The MesswFld block is filled after the AnlFld block. If an exception stops the
            ' AnlFld copy, this block keeps its previous contents.
            MesswFld(1) = MesswFld01
            MesswFld(2) = MesswFld02
            MesswFld(3) = MesswFld03
            MesswFld(4) = MesswFld04
            MesswFld(5) = MesswFld05
            MesswFld(6) = MesswFld06
            MesswFld(7) = MesswFld07
            MesswFld(8) = MesswFld08
            MesswFld(9) = MesswFld09
            MesswFld(10) = MesswFld10
            MesswFld(11) = MesswFld11
            MesswFld(12) = MesswFld12
            MesswFld(13) = MesswFld13
            MesswFld(14) = MesswFld14
            MesswFld(15) = MesswFld15
            MesswFld(16) = MesswFld16
            MesswFld(17) = MesswFld17
            MesswFld(18) = MesswFld18
            MesswFld(19) = MesswFld19
            MesswFld(20) = MesswFld20
            MesswFld(21) = MesswFld21
            MesswFld(22) = MesswFld22
            MesswFld(23) = MesswFld23
            MesswFld(24) = MesswFld24
            MesswFld(25) = MesswFld25
            MesswFld(26) = MesswFld26
            MesswFld(27) = MesswFld27
            MesswFld(28) = MesswFld28
            MesswFld(29) = MesswFld29
            MesswFld(30) = MesswFld30
            MesswFld(31) = MesswFld31
            MesswFld(32) = MesswFld32
            MesswFld(33) = MesswFld33
            MesswFld(34) = MesswFld34
            MesswFld(35) = MesswFld35
            MesswFld(36) = MesswFld36
            MesswFld(37) = MesswFld37
            MesswFld(38) = MesswFld38
            MesswFld(39) = MesswFld39
            MesswFld(40) = MesswFld40
            MesswFld(41) = MesswFld41
            MesswFld(42) = MesswFld42
            MesswFld(43) = MesswFld43
            MesswFld(44) = MesswFld44
            MesswFld(45) = MesswFld45
            MesswFld(46) = MesswFld46
            MesswFld(47) = MesswFld47
            MesswFld(48) = MesswFld48
            MesswFld(49) = MesswFld49
            MesswFld(50) = MesswFld50
            MesswFld(51) = MesswFld51
            MesswFld(52) = MesswFld52
            MesswFld(53) = MesswFld53
            MesswFld(54) = MesswFld54
            MesswFld(55) = MesswFld55
            MesswFld(56) = MesswFld56
            MesswFld(57) = MesswFld57
            MesswFld(58) = MesswFld58
            MesswFld(59) = MesswFld59
            MesswFld(60) = MesswFld60

        Catch ex As Exception
            ' The error is reported but not passed on, so the calling read method still returns
            ' its NoMatch-based result.
            msgError(ex)
        End Try
    End Function

End Class
