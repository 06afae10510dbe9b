''' <summary>
''' Event delgate that is raised when a Location Changed event happens.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub LocationChangedDelegate()
