''' <summary>
''' this structure is used in both abs and como to send raw
''' text.  it is stored in mobile, transported in lost
''' then displayed
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Structure ATC
    ''' <summary>
    ''' para id
    ''' </summary>
    ''' <remarks></remarks>
    Public c As String
    ''' <summary>
    ''' atc data/advice
    ''' </summary>
    ''' <remarks></remarks>
    Public ATCData As String
End Structure
