''' <summary>
''' Holds 30 independent theme colours, each reached only through its own GetColorSlotNN and
''' SetColorSlotNN pair. No slot is given an initial value here, so each reads as Color.Empty until
''' its setter runs. Setters accept any Color, including Color.Empty. There is no locking, so writes
''' from several threads are not coordinated.
''' </summary>
Public NotInheritable Class ThemePalette

    ''' <summary>
    ''' The number in each field name must match its accessors. Each getter returns only the field
    ''' with the same number.
    ''' </summary>
    Private m_ColorSlot01 As Color
    ''' <summary>
    ''' Like m_ColorSlot01, each of these fields is private and the class is NotInheritable, so only
    ''' its matching getter and setter can read or write it. Renumbering a field therefore means
    ''' editing just that one accessor pair and its callers.
    ''' </summary>
    Private m_ColorSlot02 As Color
    Private m_ColorSlot03 As Color
    Private m_ColorSlot04 As Color
    Private m_ColorSlot05 As Color
    Private m_ColorSlot06 As Color
    Private m_ColorSlot07 As Color
    Private m_ColorSlot08 As Color
    Private m_ColorSlot09 As Color
    Private m_ColorSlot10 As Color
    Private m_ColorSlot11 As Color
    Private m_ColorSlot12 As Color
    Private m_ColorSlot13 As Color
    Private m_ColorSlot14 As Color
    Private m_ColorSlot15 As Color
    Private m_ColorSlot16 As Color
    Private m_ColorSlot17 As Color
    Private m_ColorSlot18 As Color
    Private m_ColorSlot19 As Color
    Private m_ColorSlot20 As Color
    Private m_ColorSlot21 As Color
    Private m_ColorSlot22 As Color
    Private m_ColorSlot23 As Color
    Private m_ColorSlot24 As Color
    Private m_ColorSlot25 As Color
    Private m_ColorSlot26 As Color
    Private m_ColorSlot27 As Color
    Private m_ColorSlot28 As Color
    Private m_ColorSlot29 As Color
    Private m_ColorSlot30 As Color

    ''' <summary>
    ''' The accessor pairs run in mixed order, mostly from 30 down to 1 with some neighbours
    ''' swapped. The order has no effect because no accessor touches another slot.
    ''' </summary>
    Public Function GetColorSlot30() As System.Drawing.Color
        ' Color is a structure, so the caller gets a copy of the stored value. Because Color is
        ' also immutable, the stored slot can only change through SetColorSlot30, never through
        ' the returned copy.
        Return Me.m_ColorSlot30
    End Function

    ''' <summary>
    ''' The new value replaces the old one outright. No event is raised, so nothing here tells a
    ''' reader that the slot changed.
    ''' </summary>
    Public Sub SetColorSlot30(ByVal value As System.Drawing.Color)
        ' Passing Nothing from Visual Basic stores the default Color, which is Color.Empty. After
        ' that the slot cannot be told apart from one that was never set.
        Me.m_ColorSlot30 = value
    End Sub

    Public Function GetColorSlot29() As System.Drawing.Color
        ' A slot that was never set reports IsEmpty as True. A slot set with Color.FromArgb(0, 0,
        ' 0, 0) reports IsEmpty as False, even though ToArgb gives the same number for both. So
        ' test IsEmpty, not ToArgb, to find an unset slot.
        Return Me.m_ColorSlot29
    End Function

    Public Sub SetColorSlot29(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot29 = value
    End Sub

    Public Function GetColorSlot28() As System.Drawing.Color
        ' Comparing two returned values with = also checks how each colour was made. Color.Red and
        ' Color.FromArgb(255, 0, 0) compare unequal even though ToArgb returns the same value for
        ' both, so compare ToArgb results when only the shade matters.
        Return Me.m_ColorSlot28
    End Function

    Public Sub SetColorSlot28(ByVal value As System.Drawing.Color)
        ' There is no range or alpha check. A colour with alpha 128 is stored as it is and reads
        ' back still half-transparent.
        Me.m_ColorSlot28 = value
    End Sub

    Public Function GetColorSlot27() As System.Drawing.Color
        Return Me.m_ColorSlot27
    End Function

    Public Sub SetColorSlot27(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot27 = value
    End Sub

    Public Function GetColorSlot26() As System.Drawing.Color
        Return Me.m_ColorSlot26
    End Function

    Public Sub SetColorSlot26(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot26 = value
    End Sub

    Public Function GetColorSlot24() As System.Drawing.Color
        ' Slot 24 shares no state with slot 25 that follows it. After SetColorSlot24(Color.Green),
        ' GetColorSlot25 still returns whatever slot 25 held before.
        Return Me.m_ColorSlot24
    End Function

    Public Sub SetColorSlot24(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot24 = value
    End Sub

    Public Function GetColorSlot25() As System.Drawing.Color
        Return Me.m_ColorSlot25
    End Function

    Public Sub SetColorSlot25(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot25 = value
    End Sub

    Public Function GetColorSlot23() As System.Drawing.Color
        Return Me.m_ColorSlot23
    End Function

    Public Sub SetColorSlot23(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot23 = value
    End Sub

    Public Function GetColorSlot22() As System.Drawing.Color
        Return Me.m_ColorSlot22
    End Function

    Public Sub SetColorSlot22(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot22 = value
    End Sub

    Public Function GetColorSlot21() As System.Drawing.Color
        Return Me.m_ColorSlot21
    End Function

    Public Sub SetColorSlot21(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot21 = value
    End Sub

    Public Function GetColorSlot20() As System.Drawing.Color
        Return Me.m_ColorSlot20
    End Function

    Public Sub SetColorSlot20(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot20 = value
    End Sub

    Public Function GetColorSlot19() As System.Drawing.Color
        ' Reading slot 19 right after SetColorSlot19 on the same thread returns exactly the value
        ' just written, because the setter does nothing but one assignment.
        Return Me.m_ColorSlot19
    End Function

    Public Sub SetColorSlot19(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot19 = value
    End Sub

    Public Function GetColorSlot18() As System.Drawing.Color
        Return Me.m_ColorSlot18
    End Function

    Public Sub SetColorSlot18(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot18 = value
    End Sub

    Public Function GetColorSlot17() As System.Drawing.Color
        Return Me.m_ColorSlot17
    End Function

    Public Sub SetColorSlot17(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot17 = value
    End Sub

    Public Function GetColorSlot16() As System.Drawing.Color
        Return Me.m_ColorSlot16
    End Function

    Public Sub SetColorSlot16(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot16 = value
    End Sub

    Public Function GetColorSlot15() As System.Drawing.Color
        Return Me.m_ColorSlot15
    End Function

    Public Sub SetColorSlot15(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot15 = value
    End Sub

    Public Function GetColorSlot14() As System.Drawing.Color
        Return Me.m_ColorSlot14
    End Function

    Public Sub SetColorSlot14(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot14 = value
    End Sub

    Public Function GetColorSlot13() As System.Drawing.Color
        Return Me.m_ColorSlot13
    End Function

    Public Sub SetColorSlot13(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot13 = value
    End Sub

    Public Function GetColorSlot11() As System.Drawing.Color
        ' SetColorSlot11(Color.Blue) leaves GetColorSlot12 unchanged. If slot 12 was never set, it
        ' still returns Color.Empty.
        Return Me.m_ColorSlot11
    End Function

    Public Sub SetColorSlot11(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot11 = value
    End Sub

    Public Function GetColorSlot12() As System.Drawing.Color
        Return Me.m_ColorSlot12
    End Function

    Public Sub SetColorSlot12(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot12 = value
    End Sub

    Public Function GetColorSlot08() As System.Drawing.Color
        Return Me.m_ColorSlot08
    End Function

    Public Sub SetColorSlot08(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot08 = value
    End Sub

    Public Function GetColorSlot09() As System.Drawing.Color
        Return Me.m_ColorSlot09
    End Function

    Public Sub SetColorSlot09(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot09 = value
    End Sub

    Public Function GetColorSlot10() As System.Drawing.Color
        ' Slots 08, 09 and 10 sit in rising order here, but since each pair reads and writes only
        ' its own field, calls to them can be made in any order.
        Return Me.m_ColorSlot10
    End Function

    Public Sub SetColorSlot10(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot10 = value
    End Sub

    Public Function GetColorSlot07() As System.Drawing.Color
        Return Me.m_ColorSlot07
    End Function

    Public Sub SetColorSlot07(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot07 = value
    End Sub

    Public Function GetColorSlot06() As System.Drawing.Color
        Return Me.m_ColorSlot06
    End Function

    Public Sub SetColorSlot06(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot06 = value
    End Sub

    Public Function GetColorSlot05() As System.Drawing.Color
        Return Me.m_ColorSlot05
    End Function

    Public Sub SetColorSlot05(ByVal value As System.Drawing.Color)
        ' This setter cannot throw. Color is a value type, so there is no null to reject, and the
        ' body holds no check that could fail.
        Me.m_ColorSlot05 = value
    End Sub

    ''' <summary>
    ''' Slots 01 to 04 come last in the file. They still follow the same one-field-per-pair rule.
    ''' </summary>
    Public Function GetColorSlot01() As System.Drawing.Color
        ' Getters have no side effects, so calling GetColorSlot01 any number of times returns the
        ' same value until SetColorSlot01 runs again.
        Return Me.m_ColorSlot01
    End Function

    Public Sub SetColorSlot01(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot01 = value
    End Sub

    Public Function GetColorSlot02() As System.Drawing.Color
        Return Me.m_ColorSlot02
    End Function

    Public Sub SetColorSlot02(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot02 = value
    End Sub

    Public Function GetColorSlot03() As System.Drawing.Color
        Return Me.m_ColorSlot03
    End Function

    Public Sub SetColorSlot03(ByVal value As System.Drawing.Color)
        Me.m_ColorSlot03 = value
    End Sub

    Public Function GetColorSlot04() As System.Drawing.Color
        Return Me.m_ColorSlot04
    End Function

    Public Sub SetColorSlot04(ByVal value As System.Drawing.Color)
        ' The value is copied in, so later changes to the caller's variable do not reach slot 04.
        ' Only another call to this setter replaces it.
        Me.m_ColorSlot04 = value
    End Sub
End Class
