' Holds one module-wide Random instance that other code can share for random numbers.
Option Explicit On
Option Infer On

Public Module RandomGenerator

#Region " Constant "

#End Region

#Region " Public Value "
    Public Random As Random
#End Region
End Module

#Region " Share Structure Class Enum Delegate "

#End Region
