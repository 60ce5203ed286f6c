' Receives drawn vectors and color changes, and exposes the coordinate space in use.
Imports MiveNex.Geometry

Public Interface ILSystemDisplay

    Sub DrawVector(ByVal v As VectorR)

    Sub ChangeColor(ByVal colorIndex As Integer)

    ReadOnly Property XYSpace() As XYSpace

End Interface
