''' <summary>
''' Holds an id, three byte values named tier, band and rank, and a fee. All are set in the
''' constructor and exposed only through getters, so an instance never changes after it is created.
''' </summary>
Public NotInheritable Class TariffRecord

    Private _id As Integer
    Private _tier As Byte
    Private _band As Byte
    Private _rank As Byte
    Private _fee As Decimal

    Public Sub New(ByVal id As Integer, ByVal tier As Byte, ByVal band As Byte, ByVal rank As Byte, ByVal fee As Decimal)
        Me._id = id
        Me._tier = tier
        Me._band = band
        Me._rank = rank
        Me._fee = fee
    End Sub

    Public Function GetId() As Integer
        Return Me._id
    End Function

    Public Function GetTier() As Byte
        Return Me._tier
    End Function

    Public Function GetBand() As Byte
        Return Me._band
    End Function

    Public Function GetRank() As Byte
        Return Me._rank
    End Function

    Public Function GetFee() As Decimal
        Return Me._fee
    End Function

End Class
