''' <summary>
''' Marks the legacy departure (clsSidData) and arrival (clsStarData) procedures that the
''' navigation data manager caches per airport as the longest SID and STAR.
''' </summary>
Public Interface ILegacySidData
End Interface

Public Interface ILegacyStarData
End Interface
