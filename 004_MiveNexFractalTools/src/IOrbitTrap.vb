' Declares the contract for an orbit trap: cloning, equality, a properties editor, and XML load
' and save under its element name. Apply tests a complex value against a sample point. Solidify
' and SyncProperties take the owning Fractal.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
  Public Interface IOrbitTrap
    Function Clone() As IOrbitTrap
    Function Equals(ByVal target As IOrbitTrap) As Boolean
    Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
    ReadOnly Property XMLElementName() As String
    ReadOnly Property LongTrapName() As String
    ReadOnly Property TrapName() As String
    ReadOnly Property IsCompositeOrbitTrap() As Boolean
    ReadOnly Property TrappedArrayCount() As Integer

    Sub Load(ByVal xtr As Utilities.XMLTools.XmlTextReaderEx)
    Sub Save(ByVal xtw As Utilities.XMLTools.XmlTextWriterEx)

    Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint)
    ''' <summary>
    ''' Overload writing into the caller's trapped array and count; both are ByRef, so an
    ''' implementation may replace the array itself.
    ''' </summary>
    Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer)
    Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray)
    Sub SyncProperties(ByVal f As Fractal)

  End Interface

End Namespace
