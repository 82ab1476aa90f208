''' <summary>
''' Connection state of a line as PropConnectionState carries it: an extension in service is
''' connected, one out of service disconnected (the values of ExtensionItem.aocExtensionStates).
''' </summary>
Public Enum ConnectionState
    aocConnected = ExtensionItem.aocExtensionStates.StateInService
    aocDisconnected = ExtensionItem.aocExtensionStates.StateOutOfService
    aocConnecting = &H8
    aocAlerting = &H10
End Enum
