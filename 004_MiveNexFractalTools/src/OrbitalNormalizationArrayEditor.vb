' Lets the user choose one of an orbital's sample normalizers from a combo box and edit it in an
' embedded normalization editor. The choice is stored in the orbital's CurrentNormalizerSelection.
' When the selection changes, pending edits are flushed to the previously shown normalizer before
' the new one loads. m_Frozen suppresses the selection handler while the combo box is being
' filled.
Imports MiveNex.Utilities
Imports MiveNex.Geometry
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

    Public Class OrbitalNormalizationArrayEditor
        Implements IPropertiesEditor

        Private m_Orbital As Orbital

        ''' <summary>
        ''' The combo items are these elements in the same order, so a combo index equals an array
        ''' index.
        ''' </summary>
        Private m_Normalizers() As OrbitalSampleNormalizer

        Private m_ControlSize As Size

        Private m_Frozen As Boolean

        Public Sub New(ByVal label As String, ByVal orbital As Orbital, ByVal normalizers() As OrbitalSampleNormalizer)

            m_Frozen = True

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            Reset(label, orbital, normalizers)
        End Sub
        ''' <summary>
        ''' The orbital's CurrentNormalizerSelection must be a valid index into normalizers, because
        ''' it both sets SelectedIndex and indexes the array.
        ''' </summary>
        Private Sub Reset(ByVal label As String, ByVal orbital As Orbital, ByVal normalizers() As OrbitalSampleNormalizer)
            m_Frozen = True

            m_ControlSize = Me.Size

            m_Orbital = orbital
            m_Normalizers = normalizers

            cboNormalizer.Items.Clear()
            cboNormalizer.Items.AddRange(m_Normalizers)
            cboNormalizer.SelectedIndex = m_Orbital.CurrentNormalizerSelection

            Reset(m_Orbital.CurrentNormalizerSelection)
            m_Frozen = False
        End Sub

        Private Sub Reset(ByVal index As Integer)
            m_Orbital.CurrentNormalizerSelection = index
            normalizationEditor.Reset(m_Normalizers(index))
        End Sub
        Private Sub UpdateData()
            normalizationEditor.UpdateData()
        End Sub

        Private Sub cboNormalizer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNormalizer.SelectedIndexChanged
            If Not m_Frozen Then
                ' Flushes edits to the normalizer that was showing before Reset switches to the
                ' new index.
                UpdateData()
                Reset(cboNormalizer.SelectedIndex)
            End If
        End Sub

#Region " IPropertiesEditor Implementation "

        Private Function RefControl() As Control Implements IPropertiesEditor.Control
            Return Me
        End Function
        Private Function RefControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
            Return m_ControlSize
        End Function

        Private Sub RefUpdateData() Implements IPropertiesEditor.UpdateData
            UpdateData()
        End Sub

        ''' <summary>
        ''' Every command is ignored.
        ''' </summary>
        Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        End Sub
#End Region

    End Class

End Namespace
