' Lists the design variants as Integer values numbered from zero in declaration order, so each
' member's stored value depends on its position.
Option Strict On
Option Explicit On 
Option Infer Off

Namespace [Enum]
Public Enum AuslegungsVariante As Integer
    Standard '0
    SputnikMTSerie
    SputnikStandard
    Tripower
    KacoTL3
    KACOTR3
    KACOTL3M
    KACOTL3XL
    KACOPOW
    KACOSUP
    KACOXPHV
    KACOXPHVTL
    KACOKWSTATION
    KACOMWSTATION
    KACOPBPXI
    KACOPBPM
    KACOPBPX
    KACOPBPXP
    ''' <summary>
    ''' Appended after the KACO members; inserting a member above any line would renumber every
    ''' member below it.
    ''' </summary>
    SputnikMTSerieSymmetrisch
    KostalStandard
    KostalBA
    PowerOneStandard
    DiehlAkoStandard
    DiehlAkoR3
    DeltaStandard
    SunGrowStandard
    SolarEdgeStandard
    DiehlAkoR3_M2DXB
    FroniusStandard
    KOSTALNeueGeneration
    KostalEPC
    KostalEPCmitMischen
End Enum
End Namespace
