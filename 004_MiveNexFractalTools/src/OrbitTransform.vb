' Reads and writes an empty OrbitTransform XML element: Load only checks that the reader is on
' that element and throws otherwise, and Save writes the start and end tags with nothing between
' them.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Math
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
    Public Class OrbitTransform
        Public Const ElementName As String = "OrbitTransform"
        Public Shared Sub Load(ByVal xtr As XmlTextReaderEx)
            If xtr.IsElement(ElementName) Then
            Else
                Throw New Exception("bad file format")
            End If
        End Sub
        Public Shared Sub Save(ByVal xtw As XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)
            xtw.WriteEndElement()
        End Sub
    End Class
End Namespace
