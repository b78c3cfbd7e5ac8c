''' <summary>
''' Enumerations and a report structure shared by the surveying code; Measurement.InstrumentPosition
''' returns Second when its vertical angle exceeds 200 grads and First otherwise, and
''' Measurement.Type holds an EnumPointType.
''' </summary>
Public Enum EnumInstrumentPosition
    First
    Second
End Enum

Public Enum EnumPointType
    Station
    NetWork
End Enum

Public Enum EnumFilterType
    Description
    Code
    Team
    TargetHeight
    NormalInstrumentPosition
    InverseInstrumentPosition
End Enum

Public Enum EnumNetMeasurement
    Distance
    Direction
    Angle
    Dh
End Enum

Public Enum EnumPointUse
    Orientation
    Station
    Target
End Enum

Public Enum EnumDerivatives
    x
    y
    theta
End Enum

''' <summary>
''' The outcome of InstrumentSetup.CheckDistribution.
''' </summary>
Public Structure ICheckReport
    Public Result As Boolean
    Public ResultMessage As String
    Public Details As List(Of String)
End Structure
