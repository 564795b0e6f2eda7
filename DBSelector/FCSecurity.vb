''' <summary>
''' The network licence. SYSTEM_Access holds the licensed access bits; &amp;H40 allows a database on
''' another machine. 0 is no network licence.
''' </summary>
Public Module FCSecurity
    Public SYSTEM_Access As Long = 0

    ''' <summary>
    ''' True when Access holds every bit of Flag.
    ''' </summary>
    Public Function CheckSystemAccess(ByVal Flag As Long, ByVal Access As Long) As Boolean
        Return (Access And Flag) = Flag
    End Function
End Module
