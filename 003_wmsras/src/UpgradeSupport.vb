' Exposes one shared DAO database engine instance as a public module field.
Option Strict Off
Option Explicit On


Module UpgradeSupport
    Public DAODBEngine_definst As dao.DBEngine = New dao.DBEngineClass
End Module
