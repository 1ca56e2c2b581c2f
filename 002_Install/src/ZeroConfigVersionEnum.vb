''' <summary>
''' Which zero-configuration networking the services use.
''' </summary>
Public Enum ZeroConfigVersionEnum
    Native
    Bonjour
End Enum
