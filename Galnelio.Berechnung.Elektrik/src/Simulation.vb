Namespace Simulation

    ''' <summary>
    ''' Art der Montage des Generators. Sie bestimmt, wie stark sich das Modul über die
    ''' Umgebungstemperatur erwärmt (siehe PVModul.GetModulTemperatur).
    ''' </summary>
    Public Enum generatroInstallation
        ''' <summary>Freistehend, gut hinterlüftet.</summary>
        Installation1 = 1
        ''' <summary>Aufdach mit Hinterlüftung.</summary>
        Installation2 = 2
        ''' <summary>Dachintegriert, wenig Hinterlüftung.</summary>
        Installation3 = 3
        ''' <summary>Gebäudeintegriert (Fassade, Indach ohne Hinterlüftung).</summary>
        Gebaeude = 4
    End Enum

    ''' <summary>
    ''' Zelltechnologie eines PV-Moduls. Sie bestimmt die typischen Diodenkennwerte.
    ''' </summary>
    Public Enum Celltechnology
        undefined = 0
        mono = 1
        Poly = 2
        Si = 3
        Silicium = 4
        kristallin = 5
        amorph = 6
        thinfilm = 7
        CIS = 8
        other = 9
    End Enum

    ''' <summary>
    ''' Gemeinsamer Zustand der Ertragssimulation.
    ''' </summary>
    Public Module ModSimulation
        ''' <summary>
        ''' Abbruchwunsch: wird er während einer Berechnung gesetzt, liefert sie Nothing.
        ''' </summary>
        Public m_Stop As Boolean = False
    End Module

End Namespace
