Option Strict Off
Option Explicit On

''' <summary>
''' Where a light-location file's records come from. The tag models carry modPublic's instrument
''' codes (locMk10, locPAT2, ...); DAP is the archive source (locArchive), which like PAT2 records
''' 12 light levels per dawn or dusk.
''' </summary>
Public Enum Srcs
    DAP = 1
    PAT = 2
    PAT3 = 3
    SPLASH = 5
    MK7 = 7
    MK8 = 8
    MK9 = 9
    MK10 = 10
    MINIPAT = 20
End Enum

''' <summary>
''' Tag models as LocHeader.Instrument holds them: the same codes as Srcs and modPublic's loc*
''' constants (both SPLASH firmware kinds write "SPLASH").
''' </summary>
Public Enum fInstrumentType
    Pat2 = 2
    Pat = 3
    SPLASHFSW = 5
    SPLASHNorm = 6
    Mk7 = 7
    Mk8_10 = 8
    Mk9 = 9
    Mk10A = 10
    MiniPAT = 20
End Enum

''' <summary>
''' Kind of a message record; its name is written into .wcg2 files saved before V4LocFormat.
''' </summary>
Public Enum DawnDuskType
    Dusk = 1
    Dawn = 2
    Pair = 3
End Enum
