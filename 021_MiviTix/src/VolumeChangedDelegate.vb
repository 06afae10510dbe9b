''' <summary>
''' Event delgate that is raised when an Volume Changed event happens.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub VolumeChangedDelegate()
