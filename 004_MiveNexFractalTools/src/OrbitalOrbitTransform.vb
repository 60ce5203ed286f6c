' Reads and writes an XML element named by ElementName with no content. Load only checks that the
' reader is on that element and throws otherwise.
Imports MiveNex.Utilities.XMLTools
Namespace MiveNex.FractalTools

    Public Class OrbitalOrbitTransform

        Public Const ElementName As String = "OrbitalOrbitTransform"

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
