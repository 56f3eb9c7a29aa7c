' Modules that the program's files import; the members they use are in LeastSqX and satelliteT.
Public Module Statistics
End Module

Public Module Raw
End Module

Public Module myMath
End Module
