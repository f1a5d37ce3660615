''' <summary>
''' Names three output quality levels, which implicitly take the values 0, 1 and 2 in order.
''' </summary>
Public Enum enumOutputQuality
    High
    Standard
    Low
End Enum
