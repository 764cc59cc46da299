''' <summary>
''' Holds one spot's callsign, frequency, band and mode values, all as strings.
''' </summary>
Public Class dxSpot
    Property fullCallsign As String
    Property callsign As String
    Property frequency As String
    Property band As String
    Property mode As String
    Property modeDetail As String

End Class
