''' <summary>
''' Defines laser kinds and scan directions; a default value of either enum is its zero member,
''' Undefined or L2R.
''' </summary>
Public Enum enmLaserType
    Undefined = 0
	RingLaser = 1
	ParallelLaser = 2
	MultiLaser = 3
End Enum


Public Enum enmSSDir
	L2R = 0
	T2B = 1
	R2L = 2
	B2T = 3
End Enum
