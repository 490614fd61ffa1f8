Module UpgradeSupport
	''' <summary>
	''' One DAO engine instance, created once and shared across the assembly.
	''' </summary>
	Friend DAODBEngine_definst As New DAO.DBEngine
End Module 'UpgradeSupport
