Namespace MiveNex.FractalTools
''' <summary>
''' Edits one ShapeTransformation of a ShapeTransformationSet: its shape type and arguments.
''' </summary>
Public Class ShapeTransformationEditor

    Public Event TypeChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private m_ShapeTransformation As ShapeTransformation
    ''' <summary>
    ''' Starts frozen so the SelectedIndexChanged raised while Reset loads the list does not write
    ''' back or raise TypeChanged.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub Reset(ByVal st As ShapeTransformation)
        m_Frozen = True
        m_ShapeTransformation = st

        cboType.Items.Clear()
        ' The combo index is the ShapeType value, so the descriptors must be in enum order.
        cboType.Items.AddRange(ShapeTransformation.ShapeTypeDescriptors())
        cboType.SelectedIndex = CInt(m_ShapeTransformation.Type)
        txtArgR.Value = m_ShapeTransformation.ArgR
        txtArgS.Value = m_ShapeTransformation.ArgS
        txtArgN.Value = m_ShapeTransformation.ArgN

        m_Frozen = False
    End Sub

    Public Sub UpdateData()
        m_ShapeTransformation.Type = CType(cboType.SelectedIndex, ShapeTransformation.ShapeType)
        m_ShapeTransformation.ArgR = txtArgR.Value
        m_ShapeTransformation.ArgS = txtArgS.Value
        m_ShapeTransformation.ArgN = txtArgN.Value
    End Sub

    ''' <summary>
    ''' The type is written back before TypeChanged is raised, so the owner's label shows the new
    ''' shape name.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        If m_Frozen Then Return
        UpdateData()
        RaiseEvent TypeChanged(Me, e)
    End Sub

End Class
End Namespace
