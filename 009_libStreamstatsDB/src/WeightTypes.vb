Option Strict Off
Option Explicit On

''' <summary>
''' Weighting of a scenario's estimates with gaged data; nssWeight.WeightType holds it, 1 to 3 for
''' the kinds of weighting nssWeight describes.
''' </summary>
Public Enum WeightTypes
    None = 0
End Enum
