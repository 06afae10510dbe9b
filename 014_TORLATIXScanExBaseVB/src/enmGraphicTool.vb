''' <summary>
''' Lists the drawing and measuring tools, with Pointer as the zero default.
''' </summary>
Public Enum enmGraphicTool
	Pointer = 0
	Polyline = 1
	Polygon = 2
	Rectangle = 3
	Ellipse = 4
	Waterlevel = 5
	Measure2D = 6
	Measure3D = 7
	ZoomGlass = 8
	Point = 9
End Enum
