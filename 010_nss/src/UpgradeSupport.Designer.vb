Option Strict Off
Option Explicit On
Friend Module UpgradeSupport

    '--------------------------------------------------------------------------------
    '	DAODBEngine
    '--------------------------------------------------------------------------------
    Friend DAODBEngine_definst As DAO.DBEngine
    Sub New()
        DAODBEngine_definst = New DAO.DBEngine
    End Sub
End Module
