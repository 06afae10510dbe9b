''' <summary>
''' Event delgate that is raised when the carrier has been lost.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub CarrierLostDelegate()
