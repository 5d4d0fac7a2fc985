' Keeps a user's parameter values for one region: assigning Region rebuilds UserParms with one
' userParameter per region parameter, keyed by NSSName. Region must be set before CopyUserParms,
' which reads the state's Metric flag.
Imports atcUtility
<System.Runtime.InteropServices.ProgId("userRegion_NET.userRegion")> Public Class userRegion
  Private pRegion As nssRegion
  Public UserParms As atcCollection = New atcCollection 'collection of userParameter
  Public Discharges As atcCollection = New atcCollection

#Region "Public properties"
  Public Property Region() As nssRegion
    Get
      Region = pRegion
    End Get
    Set(ByVal Value As nssRegion)
      pRegion = Value
      ' Replaces UserParms, so values entered for any earlier region are dropped.
      PopulateUserParms
    End Set
  End Property
#End Region

#Region "Public methods"
  ''' <summary>
  ''' Linear search by parameter ID; returns 0 when no entry matches.
  ''' </summary>
  Public Function ParmIDVal(ByRef ParmID As Integer, ByRef Metric As Boolean) As Double
    Dim UP As userParameter
    For Each UP In UserParms
      If UP.Parameter.ID = ParmID Then
        ParmIDVal = UP.GetValue(Metric)
        Exit For
      End If
    Next
  End Function
  
  Public Function CopyUserParms() As atcCollection
    Dim UP As userParameter
    Dim UPCopy As userParameter
    CopyUserParms = New atcCollection
    For Each UP In UserParms
      UPCopy = New userParameter
      UPCopy.Parameter = UP.Parameter
      ' Reads and writes with the same unit flag, the state's Metric setting.
      UPCopy.SetValue(UP.GetValue(pRegion.State.Metric), pRegion.State.Metric)
      CopyUserParms.Add(UPCopy.Parameter.NSSName, UPCopy)
      UPCopy = Nothing
    Next
  End Function
#End Region

#Region "Private methods"
  Private Sub PopulateUserParms()
    Dim P As nssParameter
    Dim UP As userParameter
    UserParms = New atcCollection
    For Each P In pRegion.Parameters
      UP = New userParameter
      UP.Parameter = P
      UserParms.Add(P.NSSName, UP)
    Next
  End Sub
#End Region
End Class
