''' <summary>
''' Event delgate that is raised when an Pressure Changed event happens.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub PressureChangedDelegate()
