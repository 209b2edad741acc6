Namespace Elektrik
    Public Interface IMPPTracker
        Property AnzahlAnschlussklemmen As Integer
        Property IdcMax_A As Decimal
        Property IscMax_A As Decimal
        Property PdcMax_W As Decimal
        Property UmppMinSymetrisch_V As Decimal
        Property UmppMinAssymetrisch_V As Decimal
        Property ImppMaxSymetrisch_A As Decimal
        Property ImppMaxAssymetrisch_A As Decimal
        ''' <summary>
        ''' The efficiency points are Single-precision PointF values, while the current, voltage and
        ''' power limits above are Decimal.
        ''' </summary>
        ''' <summary>
        ''' Mindestanzahl Straenge am Tracker; 0 oder weniger = keine.
        ''' </summary>
        Property MinAnzahlStrings As Integer
        Property SpannungsAbhaenigerWirkungsgrad As System.Collections.Generic.List(Of System.Drawing.PointF)

    End Interface
End Namespace
