Namespace KitCashProtocol
''' <summary>
''' Identifierer for hvilken type forbindelse vi har til KitCash modulet
''' </summary>
Friend Enum ConnectionTypeInfo
  ''' <summary>
  ''' Implicitly 0, the default, so unassigned fields read as COM_PORT, not Unknown.
  ''' </summary>
  COM_PORT
  TCP_IP
  Unknown = -1
End Enum
End Namespace
