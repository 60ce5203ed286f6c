' Keeps a group of form controls in step with a Fractal's view center, rotation angle,
' magnification and pixel size. Initialize copies the fractal's values into the controls,
' converting the angle to degrees. It then converts the controls back into a snapshot. UpdateData
' re-reads the controls and writes them to the fractal only when they differ from that snapshot.
' The m_Frozen flag silences the size and checkbox handlers while code is setting controls, so
' those writes do not re-enter. With the aspect box checked, editing either size field adjusts the
' other to keep the ratio captured at the last Initialize.
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
'Represents a block of controls used to edit the viewport of a fractal
Partial Public Class FractalViewportEditor

    'Members
#Region "private members"

    ''' <summary>
    ''' Declared WithEvents so FractalViewChanged on the assigned fractal re-runs Initialize;
    ''' assigning a new fractal moves the subscription to it.
    ''' </summary>
    Private WithEvents m_Fractal As Fractal
    ''' <summary>
    ''' True while code is writing the controls; UpdateImageSize and the checkbox handler then do
    ''' nothing, which keeps their change events from recursing.
    ''' </summary>
    Private m_Frozen As Boolean = False
    Private m_ConstrainAspectRatio As Boolean = False
    ''' <summary>
    ''' Height divided by width, e.g. 600/800 = 0.75; changed only by UpdateAspectRatio.
    ''' </summary>
    Private m_AspectRatio As Double = 1.0#
    ''' <summary>
    ''' These four hold the control values as converted at the end of Initialize; UpdateData
    ''' compares a fresh conversion against them.
    ''' </summary>
    Private m_ViewCenter As PointR
    Private m_ViewAngle As Double
    Private m_Magnification As Double
    Private m_Pixels As PointI
    ''' <summary>
    ''' Last size seen by UpdateImageSize, used to tell which of the two size fields was edited.
    ''' </summary>
    Private m_ImageSize As PointI

#End Region

    'Public Methods
#Region "public methods"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Initialize
    Public Sub Initialize(ByVal f As Fractal)

        'Initialize controls with data from current fractal
        m_Frozen = True

        'Grab current values
        m_Fractal = f
        With m_Fractal

            'Extract and convert values
            Dim newCenter As New ComplexValue
            newCenter.Reset(New ComplexNumber(.ViewCenter.X, .ViewCenter.Y))
            ' Radians to degrees; Mod keeps the sign, so 450 becomes 90 and -450 becomes -90,
            ' while values under 360 in magnitude stay as they are.
            Dim newAngle As Single = CSng(.ViewAngle * 180.0# / Math.PI)
            If Math.Abs(newAngle) >= 360.0! Then
                newAngle = newAngle Mod 360.0!
            End If

            'Update controls
            txtCenter.Value = newCenter
            txtAngle.Value = newAngle
            txtMagnification.Text = .Magnification.ToString
            ' Setting these raises ValueChanged, but UpdateImageSize returns at once because
            ' m_Frozen is set.
            txtImageSizeX.Value = CType(.Pixels.X, Single)
            txtImageSizeY.Value = CType(.Pixels.Y, Single)
            m_ImageSize = .Pixels

            'Aspect ratio
            m_ConstrainAspectRatio = GlobalState.ConstrainAspectRatio
            ' This can raise CheckedChanged, which writes the value back to GlobalState but skips
            ' UpdateData while frozen.
            chkConstrainAspectRatio.Checked = m_ConstrainAspectRatio

        End With

        'Update member variables
        UpdateValues(m_ViewCenter, m_ViewAngle, m_Magnification, m_Pixels)

        'Aspect ratio
        UpdateAspectRatio()

        'Enabled
        UpdateEnabled()

        m_Frozen = False

    End Sub

    'UpdateEnabled:  update controls to match type of fractal
    Public Sub UpdateEnabled()

        ' Center, angle and magnification are disabled for the LSystem type; the size fields and
        ' aspect checkbox stay enabled for every type.
        Dim b As Boolean = (m_Fractal.Type <> Fractal.FractalType.LSystem)

        lblCenter.Enabled = b
        txtCenter.Enabled = b
        lblAngle.Enabled = b
        lblAngleDetails.Enabled = b
        txtAngle.Enabled = b
        lblMagnification.Enabled = b
        txtMagnification.Enabled = b

    End Sub

    'Converts value to point
    Private Function ImageSize() As PointI

        ' CInt rounds to the nearest integer, ties to even, rather than truncating.
        Return New PointI(CInt(txtImageSizeX.Value), CInt(txtImageSizeY.Value))

    End Function

    'Converts control values to fractal values (the angle back to radians)
    Private Sub UpdateValues(ByRef center As PointR, ByRef angle As Double, ByRef magnification As Double, ByRef pixels As PointI)

        Dim c As ComplexNumber = txtCenter.Value.Data
        center = New PointR(c.R, c.I)
        ' Degrees back to radians, the inverse of the conversion in Initialize.
        angle = txtAngle.Value * Math.PI / 180.0#
        ' Text that does not parse falls back to the fractal's current magnification, so a bad
        ' entry leaves it unchanged.
        magnification = StringToValue(txtMagnification.Text, m_Fractal.Magnification)
        pixels = ImageSize()

    End Sub

    'UpdateData:  update data controls with fractal data
    Public Sub UpdateData()

        ' The size correction runs first so the values read afterwards already satisfy the aspect
        ' constraint.
        Dim newMagnification As Double
        Dim newPixels As PointI
        Dim newAngle As Double
        Dim newCenter As PointR

        'Update image size control
        'This may update the aspect ratio
        UpdateImageSize()

        'Extract values
        UpdateValues(newCenter, newAngle, newMagnification, newPixels)

        'Update fractal
        If Not (newCenter.Equals(m_ViewCenter) AndAlso _
                newAngle.Equals(m_ViewAngle) AndAlso _
                newMagnification.Equals(m_Magnification) AndAlso _
                newPixels.Equals(m_Pixels)) Then
            ' The comparison is with the snapshot from the last Initialize, not with the fractal;
            ' any single difference writes all four properties.
            With m_Fractal
                .ViewCenter = newCenter
                .ViewAngle = newAngle
                .Pixels = newPixels
                .Magnification = newMagnification
            End With
        End If

    End Sub

#End Region

    'Private Methods
#Region "private methods"

    'Update image size
    Private Sub UpdateImageSize()

        If m_ConstrainAspectRatio And Not m_Frozen Then
            Dim newImageSize As PointI = ImageSize()
            If Not newImageSize.Equals(m_ImageSize) Then
                ' Freezing keeps the assignment below from re-entering this method through
                ' ValueChanged.
                m_Frozen = True
                If newImageSize.X <> m_ImageSize.X Then
                    ' X wins if both changed; e.g. ratio 0.75 and X edited to 1000 gives Y = 750.
                    txtImageSizeY.Value = CInt(CInt(txtImageSizeX.Value) * m_AspectRatio)
                ElseIf newImageSize.Y <> m_ImageSize.Y Then
                    ' E.g. ratio 0.75 and Y edited to 300 gives X = 400.
                    txtImageSizeX.Value = CInt(CInt(txtImageSizeY.Value) / m_AspectRatio)
                End If
                ' Re-read after the correction so the next edit is measured against the adjusted
                ' size.
                m_ImageSize = ImageSize()
                m_Frozen = False
            End If
        End If

    End Sub

    'Set aspect ratio
    Private Sub UpdateAspectRatio()

        ' Reads m_Pixels, so it must follow UpdateValues in Initialize; 800 by 600 gives 0.75, and
        ' either side under 8 falls back to 1.0.
        If m_Pixels.X >= 8 AndAlso m_Pixels.Y >= 8 Then
            m_AspectRatio = CDbl(m_Pixels.Y) / CDbl(m_Pixels.X)
        Else
            m_AspectRatio = 1.0#
        End If

    End Sub

    'Convert string to double
    Private Function StringToValue(ByVal s As String, ByVal defaultValue As Double) As Double

        Try
            Dim value As Double
            ' TryParse returns False instead of throwing on bad or empty text, and it uses the
            ' current culture's number format.
            If System.Double.TryParse(s, value) Then
                Return value
            End If
        Catch
            'Ignore exceptions
        End Try

        Return defaultValue

    End Function

    'Subscriptions
    Private Sub m_Fractal_FractalViewChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Fractal.FractalViewChanged

        ' A view change on the fractal refreshes every control and the snapshot.
        Initialize(m_Fractal)

    End Sub

    Private Sub chkConstrainAspectRatio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConstrainAspectRatio.CheckedChanged

        m_ConstrainAspectRatio = chkConstrainAspectRatio.Checked
        GlobalState.ConstrainAspectRatio = m_ConstrainAspectRatio
        ' Only turning the constraint on outside Initialize runs UpdateData, which pushes any
        ' pending control edits to the fractal.
        If m_ConstrainAspectRatio And Not m_Frozen Then
            UpdateData()
        End If

    End Sub

    ''' <summary>
    ''' Each size edit re-applies the aspect constraint to the other field at once.
    ''' </summary>
    Private Sub txtImageSizeX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImageSizeX.ValueChanged
        UpdateImageSize()
    End Sub

    Private Sub txtImageSizeY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImageSizeY.ValueChanged
        UpdateImageSize()
    End Sub

#End Region

End Class
End Namespace
