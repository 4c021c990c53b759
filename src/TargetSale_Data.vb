''' <summary>
''' One shop row of the yearly target list: the twelve monthly targets and their total.
''' </summary>
<Serializable()> _
Public Class TargetSale_Data

    Public Property ProductLevelID As Integer
    Public Property ProductLevelName As String
    Public Property January As Double
    Public Property February As Double
    Public Property March As Double
    Public Property April As Double
    Public Property May As Double
    Public Property June As Double
    Public Property July As Double
    Public Property August As Double
    Public Property September As Double
    Public Property October As Double
    Public Property November As Double
    Public Property December As Double
    Public Property TotalTarget As String

End Class
