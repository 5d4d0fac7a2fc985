Option Strict Off
Option Explicit On
''' <summary>
''' Holds one DAO engine shared by all code in this assembly.
''' </summary>
Friend Module UpgradeSupport
    '''<summary>Returns the default instance for module member DBEngine</summary>
    Friend DAODBEngine_definst As New DAO.DBEngine
End Module
