''' <summary>
''' Event delgate that is raised when an Inclination Changed event happens.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub InclinationChangedDelegate()
