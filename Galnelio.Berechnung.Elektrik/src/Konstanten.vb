''' <summary>
''' Normstufen für die Auslegung der AC-Seite.
''' </summary>
Public Module Konstanten

    ''' <summary>Nennströme der Leitungsschutzsicherungen in A, aufsteigend.</summary>
    Public ReadOnly c_Sicherungsstufen As Decimal() = {6D, 10D, 13D, 16D, 20D, 25D, 32D, 35D, 40D, 50D, 63D, 80D, 100D, 125D, 160D, 200D, 250D}

    ''' <summary>Normquerschnitte der Kabel in mm², aufsteigend.</summary>
    Public ReadOnly c_KabelQuerschnittStufen As Decimal() = {1.5D, 2.5D, 4D, 6D, 10D, 16D, 25D, 35D, 50D, 70D, 95D, 120D}

End Module
