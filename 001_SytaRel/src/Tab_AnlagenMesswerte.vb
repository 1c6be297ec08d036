''' <summary>
''' Wraps one row of a measurement-values table held by the base class and mirrors its sixty
''' numbered value fields into the string array Messw, so callers can address a value by number.
''' Every read path runs the base read and then FillArr, which copies the fields into the array.
''' Insert and Update first run FromArr, which copies the array back, and only then let the base
''' write. The array and the fields are two copies that agree only right after a read or just before
''' a write. Failures go to msgError and become a False result instead of an exception.
''' </summary>
Public Class Tab_AnlagenMesswerte
    Inherits Tab_AnlagenMesswerte_Base
    ''' <summary>
    ''' Each constructor reads this once to size Messw. CInt(60) is the upper bound, so the array
    ''' has 61 slots, 0 through 60, and slot 0 is never filled or written back. Changing the value
    ''' later does not resize an existing array.
    ''' </summary>
    Public Property MesswCount As Object = 60
    Public Messw() As String

    ''' <summary>
    ''' Every slot stays Nothing here, since no fields have been copied yet.
    ''' </summary>
    Public Sub New()
        ReDim Messw(CInt(MesswCount))
    End Sub
    Public Sub New(_GUID As String)
        MyBase.New(_GUID)
        ' The array must exist before FillArr runs, which then copies the fields as the base
        ' constructor left them.
        ReDim Messw(CInt(MesswCount))
        FillArr()
    End Sub

    Public Function Read(_AnlID As String) As Boolean
        Dim Fnc As String

        Fnc = "Function Tab_AnlagenMesswerte.Read " & _AnlID

        Try
            MyBase.Read(_AnlID)
            FillArr()
        Catch ex As Exception
            msgError(ex, "")
        End Try

        ' The result comes from the base's NoMatch flag as that read left it, so after a caught
        ' exception it reflects whatever NoMatch then holds.
        Return Not NoMatch

    End Function

    Public Function ReadLast(_anlID As Integer) As Boolean
        Dim retval As Boolean = False
        Try
            ' Filters on the numeric AnlID and sorts by Datum descending. Unlike Read, it returns
            ' the base ReadByFilter result itself, or False when an exception was caught.
            retval = MyBase.ReadByFilter("AnlID = " & _anlID, "Datum Desc")
            FillArr()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' This uses Shadows, not Overrides: a call through a variable typed as the base class reaches
    ''' the base method and skips FillArr, leaving Messw stale. The same holds for Insert and
    ''' Update, which would then save the fields without the array's edits.
    ''' </summary>
    Public Shadows Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Fnc As String
        Fnc = "Function Tab_AnlagenMesswerte.ReadByFilter " & sFilter
        Try
            MyBase.ReadByFilter(sFilter, sOrderBy)
            FillArr()
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function
    Public Shadows Function Insert() As Boolean
        Dim Fnc As String
        Fnc = "Function Tab_AnlagenMesswerte.Insert "
        Dim ret As Boolean = False
        Try
            ' The base writes the fields, so the array is copied into them first. Edits made
            ' directly to the MesswNN fields since the last FillArr are overwritten here by the
            ' array's values.
            FromArr()
            ret = MyBase.Insert
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function
    Public Shadows Function Update() As Boolean
        Dim Fnc As String
        Fnc = "Function Tab_AnlagenMesswerte.Update "
        Dim ret As Boolean = False
        Try

            FromArr()
            ret = MyBase.Update
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Maps field MesswNN to slot NN, e.g. Messw07 to Messw(7). A shorter array would throw at the
    ''' first missing index, and msgError would report it after the lower slots were already copied.
    ''' </summary>
    Public Sub FillArr()
        Try
            Messw(1) = Messw01
            Messw(2) = Messw02
            Messw(3) = Messw03
            Messw(4) = Messw04
            Messw(5) = Messw05
            Messw(6) = Messw06
            Messw(7) = Messw07
            Messw(8) = Messw08
            Messw(9) = Messw09
            Messw(10) = Messw10
            Messw(11) = Messw11
            Messw(12) = Messw12
            Messw(13) = Messw13
            Messw(14) = Messw14
            Messw(15) = Messw15
            Messw(16) = Messw16
            Messw(17) = Messw17
            Messw(18) = Messw18
            Messw(19) = Messw19
            Messw(20) = Messw20
            Messw(21) = Messw21
            Messw(22) = Messw22
            Messw(23) = Messw23
            Messw(24) = Messw24
            Messw(25) = Messw25
            Messw(26) = Messw26
            Messw(27) = Messw27
            Messw(28) = Messw28
            Messw(29) = Messw29
            Messw(30) = Messw30
            Messw(31) = Messw31
            Messw(32) = Messw32
            Messw(33) = Messw33
            Messw(34) = Messw34
            Messw(35) = Messw35
            Messw(36) = Messw36
            Messw(37) = Messw37
            Messw(38) = Messw38
            Messw(39) = Messw39
            Messw(40) = Messw40
            Messw(41) = Messw41
            Messw(42) = Messw42
            Messw(43) = Messw43
            Messw(44) = Messw44
            Messw(45) = Messw45
            Messw(46) = Messw46
            Messw(47) = Messw47
            Messw(48) = Messw48
            Messw(49) = Messw49
            Messw(50) = Messw50
            Messw(51) = Messw51
            Messw(52) = Messw52
            Messw(53) = Messw53
            Messw(54) = Messw54
            Messw(55) = Messw55
            Messw(56) = Messw56
            Messw(57) = Messw57
            Messw(58) = Messw58
            Messw(59) = Messw59
            Messw(60) = Messw60

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Exact inverse of FillArr, copying slot NN to field MesswNN and ignoring slot 0.
    ''' </summary>
    Public Sub FromArr()
        Try
            Messw01 = Messw(1)
            Messw02 = Messw(2)
            Messw03 = Messw(3)
            Messw04 = Messw(4)
            Messw05 = Messw(5)
            Messw06 = Messw(6)
            Messw07 = Messw(7)
            Messw08 = Messw(8)
            Messw09 = Messw(9)
            Messw10 = Messw(10)
            Messw11 = Messw(11)
            Messw12 = Messw(12)
            Messw13 = Messw(13)
            Messw14 = Messw(14)
            Messw15 = Messw(15)
            Messw16 = Messw(16)
            Messw17 = Messw(17)
            Messw18 = Messw(18)
            Messw19 = Messw(19)
            Messw20 = Messw(20)
            Messw21 = Messw(21)
            Messw22 = Messw(22)
            Messw23 = Messw(23)
            Messw24 = Messw(24)
            Messw25 = Messw(25)
            Messw26 = Messw(26)
            Messw27 = Messw(27)
            Messw28 = Messw(28)
            Messw29 = Messw(29)
            Messw30 = Messw(30)
            Messw31 = Messw(31)
            Messw32 = Messw(32)
            Messw33 = Messw(33)
            Messw34 = Messw(34)
            Messw35 = Messw(35)
            Messw36 = Messw(36)
            Messw37 = Messw(37)
            Messw38 = Messw(38)
            Messw39 = Messw(39)
            Messw40 = Messw(40)
            Messw41 = Messw(41)
            Messw42 = Messw(42)
            Messw43 = Messw(43)
            Messw44 = Messw(44)
            Messw45 = Messw(45)
            Messw46 = Messw(46)
            Messw47 = Messw(47)
            Messw48 = Messw(48)
            Messw49 = Messw(49)
            Messw50 = Messw(50)
            Messw51 = Messw(51)
            Messw52 = Messw(52)
            Messw53 = Messw(53)
            Messw54 = Messw(54)
            Messw55 = Messw(55)
            Messw56 = Messw(56)
            Messw57 = Messw(57)
            Messw58 = Messw(58)
            Messw59 = Messw(59)
            Messw60 = Messw(60)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
End Class
