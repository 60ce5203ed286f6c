' Provides an abstract base that adapts a curve trap to the orbit trap interface. Most interface
' members either forward to the inherited CurveTrap members or defer to subclass overrides for
' cloning, comparing, editing and XML persistence. Solidifying through the interface runs the
' subclass's one-argument Solidify and then the inherited overload, which takes the owner's
' optimization flag. The trap reports itself as non-composite with one trapped array, and its long
' name is the same as its short name.
Namespace MiveNex.FractalTools
Public MustInherit Class CurveOrbitTrap
    Inherits CurveTrap
    Implements IOrbitTrap

    Private m_TrapName As String

    Public Sub New(ByVal name As String)
        MyBase.New()
        m_TrapName = name
    End Sub

    Public MustOverride Function Clone() As CurveOrbitTrap

    ''' <summary>
    ''' Lets each concrete trap write a single typed Clone that also serves callers using the
    ''' interface.
    ''' </summary>
    Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
        Return Clone()
    End Function

    Public MustOverride Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals

    ''' <summary>
    ''' The typed overload uses the inherited Equals rather than the abstract interface comparison.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As CurveOrbitTrap) As Boolean
        Return MyBase.Equals(target)
    End Function

    Public ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
        Get
            Return m_TrapName
        End Get
    End Property

    Public ReadOnly Property LongTrapName() As String Implements IOrbitTrap.LongTrapName
        Get
            Return TrapName
        End Get
    End Property

    Public MustOverride Overloads Sub Solidify(ByVal f As Fractal)

    ''' <summary>
    ''' The subclass hook runs before the inherited overload. The owner is dereferenced here, so
    ''' passing Nothing throws a NullReferenceException.
    ''' </summary>
    Private Sub IOrbitTrap_Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
        Solidify(f)
        Solidify(f, owner.CurveTrapOptimizationOk())
    End Sub

    ''' <summary>
    ''' Has no body, so syncing leaves the trap unchanged.
    ''' </summary>
    Public Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
    End Sub

    ''' <summary>
    ''' p is passed ByRef so that the inherited Apply can update the caller's sample point.
    ''' </summary>
    Public Overloads Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
        MyBase.Apply(z, p)
    End Sub

    ''' <summary>
    ''' Has no body, so trapped and trappedCount come back exactly as the caller passed them.
    ''' </summary>
    Public Overloads Sub Apply(ByVal z As ComplexNumber, _
                               ByVal p As SamplePoint, _
                               ByRef trapped() As SamplePoint, _
                               ByRef trappedCount As Integer) Implements IOrbitTrap.Apply
    End Sub

    Public ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Always one, which matches IsCompositeOrbitTrap returning False.
    ''' </summary>
    Public ReadOnly Property TrappedArrayCount() As Integer Implements IOrbitTrap.TrappedArrayCount
        Get
            Return 1
        End Get
    End Property

    Public MustOverride Function Editor(ByVal f As Fractal) As Utilities.IPropertiesEditorNode Implements IOrbitTrap.Editor

    Public MustOverride ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName

    Public MustOverride Sub Save(ByVal xtw As Utilities.XMLTools.XmlTextWriterEx) Implements IOrbitTrap.Save
    Public MustOverride Sub Load(ByVal xtr As Utilities.XMLTools.XmlTextReaderEx) Implements IOrbitTrap.Load
End Class
End Namespace
