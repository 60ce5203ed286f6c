' Builds a Windows Forms panel that edits the options and data files of one named page of a
' ProcessingInstructionsProperties object. Reset walks the option specs and gives each visible one
' on the page a row: a caption, an entry control chosen by the option type, an optional details
' label and, for gradient options, a preview row. Data table editors for the page's data file
' specs are stacked below the rows. Each entry control keeps its spec in Tag, and the spec keeps
' the control, so the two can find each other in both directions. A user edit runs OptionChanged,
' which copies the controls back into the specs, refreshes the controls that depend on the changed
' value and asks the model to update enabling. m_Frozen is held True whenever controls are set
' from code, so their change events do not run the handlers again.
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsPropertiesEditor
    Implements MiveNex.Utilities.IPropertiesEditor

    ''' <summary>
    ''' The label becomes the group box caption, d is the shared model the controls read and write,
    ''' and pageName picks which specs appear. Reset adds controls to gbMain and ToolTip, so it must
    ''' run after InitializeComponent().
    ''' </summary>
    Public Sub New(ByVal label As String, ByVal d As ProcessingInstructionsProperties, ByVal pageName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Reset(label, d, pageName)
    End Sub

    ''' <summary>
    ''' Layout sizes in pixels. Rows start at y = 24 and are 32 apart, and each control is 21 high,
    ''' which leaves an 11 pixel gap between rows.
    ''' </summary>
    Private Const yStart As Integer = 24
    Private Const yDelta As Integer = 32
    Private Const xPad As Integer = 8
    Private Const yPad As Integer = 8
    Private Const dy As Integer = 21

    Private Const xLabel As Integer = xPad
    Private Const dxLabel As Integer = 152
    ''' <summary>
    ''' The entry column begins at 8 + 152 + 8 = 168, just right of the caption column.
    ''' </summary>
    Private Const xControl As Integer = xLabel + dxLabel + xPad
    Private Const dxControl As Integer = 400
    Private Const dxDivider As Integer = dxControl
    Private Const dxComplex As Integer = 224
    Private Const dxNumber As Integer = 80
    Private Const dxColor As Integer = 80
    Private Const dxColorSet As Integer = dxControl
    Private Const dxBoolean As Integer = dxControl
    Private Const dxComboboxTiny As Integer = 80
    Private Const dxComboboxSmall As Integer = 152
    Private Const dxComboboxMedium As Integer = 272
    Private Const dxComboboxLarge As Integer = dxControl
    ''' <summary>
    ''' The panel width is 8 + 152 + 8 + 400 + 8 = 576, and the message width is 576 - 16 = 560.
    ''' </summary>
    Private Const dxDialog As Integer = xPad + dxLabel + xPad + dxControl + xPad
    Private Const dxMessage As Integer = dxDialog - 2 * xPad
    Private Const dyMessage As Integer = 72

    ''' <summary>
    ''' The model whose option and data file specs this panel shows and writes back into. Every
    ''' lookup below goes through it.
    ''' </summary>
    Private m_ProcessingInstructionsProperties As ProcessingInstructionsProperties
    Private m_PageName As String
    ''' <summary>
    ''' The size Reset worked out for the whole panel. ControlSize reports it to the host.
    ''' </summary>
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts True so that no handler acts until Reset has built and filled every control. Any
    ''' handler that finds it True returns at once.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ''' <summary>
    ''' Builds the whole panel from the model in one pass, laying out option rows top to bottom in
    ''' spec order and then the data editors. It sets m_Frozen while it works, because filling each
    ''' control raises change events.
    ''' </summary>
    Private Sub Reset(ByVal label As String, ByVal d As ProcessingInstructionsProperties, ByVal pageName As String)
        Me.SuspendLayout()

        ' During the reset, all event handlers are suppressed.
        '
        m_Frozen = True

        m_ProcessingInstructionsProperties = d
        m_PageName = pageName

        ' Runs before the loops below, which read IsVisible for every spec on this page.
        m_ProcessingInstructionsProperties.UpdateVisible(m_PageName)

        gbMain.Text = label

        ' Counts visible option rows and visible data file editors together. If the total is zero,
        ' the empty page message is shown instead.
        Dim nVisible As Integer = 0         ' The number of visible options

        Dim i As Integer

        '' Add the option controls to the group box --
        '' i.e., a caption and a data entry control.
        ''
        '' See if the control and label can fit onto one line.
        ''
        Dim y As Integer = yStart
        Dim opt As ProcessingInstructionsProperties.OptionSpec
        For i = 0 To m_ProcessingInstructionsProperties.OptionSpecs.Count - 1
            opt = m_ProcessingInstructionsProperties.OptionSpecs.Item(i)
            ' Only specs for this page that are visible get controls. Every later loop in this
            ' class uses the same filter, so they only touch specs whose Control was set here.
            If opt.PageName = m_PageName AndAlso opt.IsVisible Then

                ' Integer and float options share one builder. NumberControl tells them apart
                ' through the spec type.
                Select Case opt.Type
                    Case ProcessingInstructionsProperties.OptionSpecType.OptionDivider
                        opt.Control = DividerControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.ComplexOption
                        opt.Control = ComplexControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerOption
                        opt.Control = NumberControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.FloatOption
                        opt.Control = NumberControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.BooleanOption
                        opt.Control = BooleanControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.EnumOption
                        opt.Control = EnumControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.IndexedEnumOption
                        opt.Control = IndexedEnumControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerEnumOption
                        opt.Control = IntegerEnumControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorOption
                        opt.Control = ColorControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorSetOption
                        opt.Control = ColorSetControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.SamplePointValueOption
                        opt.Control = SamplePointValueControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.FunctionProxyOption
                        opt.Control = FunctionProxyControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.OptionMapOption
                        opt.Control = OptionMapControl(opt, y)

                    Case ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                        opt.Control = GradientIndexControl(opt, y)
                End Select

                ' A divider shows its caption inside its own control, so only other types with a
                ' non-empty caption get a caption label on the left.
                If (opt.Type <> ProcessingInstructionsProperties.OptionSpecType.OptionDivider) AndAlso (opt.Caption.Length <> 0) Then
                    opt.CaptionControl = LabelControl(opt, y)
                    gbMain.Controls.Add(opt.CaptionControl)
                End If

                gbMain.Controls.Add(opt.Control)
                ToolTip.SetToolTip(opt.Control, opt.ToolTip())

                ' Builds a details label to the right of narrow entry controls only. Nothing comes
                ' back when the control fills the column or there are no details.
                opt.DetailsControl = DetailsControl(opt, y)
                If (opt.DetailsControl IsNot Nothing) Then
                    gbMain.Controls.Add(opt.DetailsControl)
                End If

                ' Each row moves y down by 32, so rows sit at 24, 56, 88 and so on.
                y += yDelta


                ' A gradient option takes a second row for its preview. The preview is built after
                ' the combo box, because it reads the combo's selection from spec.Control.
                Select Case opt.Type
                    Case ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                        opt.PreviewControl = GradientIndexPreview(opt, y)
                        gbMain.Controls.Add(opt.PreviewControl)
                        y += yDelta
                End Select

                nVisible += 1

            End If
        Next i

        ' s starts as the panel's current width with zero height. With two rows y ends at 88, so
        ' the group box becomes 88 + 8 = 96 high.
        Dim s As Size = New Size(Me.Width, 0)
        If (nVisible <> 0) Then
            gbMain.Visible = True
            gbMain.Size = New Size(s.Width, y + yPad)
            s = gbMain.Size
        Else
            gbMain.Visible = False
        End If

        ' After the loop, d1 refers to the last data table editor created, or Nothing if none was
        ' created.
        Dim d1 As DataTableEditor = Nothing
        Dim c As ProcessingInstructionsProperties.DataFileSpec
        For i = 0 To m_ProcessingInstructionsProperties.DataFileSpecs.Count - 1
            c = m_ProcessingInstructionsProperties.DataFileSpecs.Item(i)
            If c.PageName = m_PageName AndAlso c.IsVisible Then
                d1 = New DataTableEditor
                c.Control = d1

                ' Each editor goes 8 pixels below the height so far, and s grows by its height
                ' plus 8. For example, after a 96 high group box and a 200 high editor, the next
                ' editor starts at 96 + 200 + 8 + 8 = 312.
                d1.Location = New Drawing.Point(0, s.Height + yPad)
                d1.Reset(c)
                d1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                Me.Controls.Add(d1)

                s = New Size(s.Width, s.Height + d1.Height + yPad)

                nVisible += 1
            End If
        Next i

        ' Nothing is visible on the page. The group box is shown anyway with the message, at 24 +
        ' 72 + 24 = 120 high.
        If (nVisible = 0) Then
            gbMain.Visible = True
            gbMain.Controls.Add(EmptyMessageControl)
            gbMain.Size = New Size(s.Width, yStart + dyMessage + 3 * yPad)
            s = gbMain.Size
        End If

        Me.Size = s

        ' Only the last editor is anchored to the bottom as well, so it is the only part that
        ' grows vertically when the panel is stretched. Editors above it keep their height.
        If (d1 IsNot Nothing) Then
            d1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End If
        m_ControlSize = s

        ' The freeze is released before UpdateEnabled, which returns at once while frozen.
        m_Frozen = False

        Me.ResumeLayout()

        UpdateEnabled()

    End Sub

    ''' <summary>
    ''' Copies every visible control on this page back into its spec, dispatching by option type to
    ''' the matching UpdateDataFrom method. Then it asks each visible data table editor to store its
    ''' own data. Dividers hold no value.
    ''' </summary>
    Private Sub UpdateData()
        Dim i As Integer
        For i = 0 To m_ProcessingInstructionsProperties.OptionSpecs.Count - 1
            Dim opt As ProcessingInstructionsProperties.OptionSpec = m_ProcessingInstructionsProperties.OptionSpecs.Item(i)
            If opt.PageName = m_PageName AndAlso opt.IsVisible Then

                Select Case opt.Type
                    Case ProcessingInstructionsProperties.OptionSpecType.OptionDivider
                        ' no updates...

                    Case ProcessingInstructionsProperties.OptionSpecType.ComplexOption
                        UpdateDataFromComplexControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerOption
                        UpdateDataFromNumberControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.FloatOption
                        UpdateDataFromNumberControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.BooleanOption
                        UpdateDataFromBooleanControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.EnumOption
                        UpdateDataFromEnumControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.IndexedEnumOption
                        UpdateDataFromIndexedEnumControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerEnumOption
                        UpdateDataFromIntegerEnumControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorOption
                        UpdateDataFromColorControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorSetOption
                        UpdateDataFromColorSetControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.SamplePointValueOption
                        UpdateDataFromSamplePointValueControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.FunctionProxyOption
                        UpdateDataFromFunctionProxyControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.OptionMapOption
                        UpdateDataFromOptionMapControl(opt)

                    Case ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                        UpdateDataFromGradientIndexControl(opt)

                End Select

            End If
        Next i

        Dim c As ProcessingInstructionsProperties.DataFileSpec
        For i = 0 To m_ProcessingInstructionsProperties.DataFileSpecs.Count - 1
            c = m_ProcessingInstructionsProperties.DataFileSpecs.Item(i)
            If c.PageName = m_PageName AndAlso c.IsVisible Then
                ' Control is the DataTableEditor that Reset assigned for this spec. The same page
                ' and visibility filter keeps this call to specs that have one.
                c.Control.UpdateData()
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Full width centred label, used only when the page has no visible options or data files.
    ''' </summary>
    Private Function EmptyMessageControl() As System.Windows.Forms.Control
        Dim c As Label = New Label()

        c.Location = New Drawing.Point(xPad, yStart)
        c.Size = New Size(dxDialog - 2 * xPad, dyMessage)
        c.TextAlign = ContentAlignment.MiddleCenter
        c.AutoEllipsis = True
        c.Text = "There are no options defined on this page."

        EmptyMessageControl = c
    End Function

    ''' <summary>
    ''' Right aligned caption in the label column on the row's y. For example, a caption of "Scale"
    ''' shows as "Scale:".
    ''' </summary>
    Private Function LabelControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As Label = New Label()

        c.Location = New Drawing.Point(xLabel, y)
        c.Size = New Size(dxLabel, dy)
        c.TextAlign = ContentAlignment.MiddleRight
        c.AutoEllipsis = True
        c.Text = spec.Caption + ":"

        LabelControl = c
    End Function

    ''' <summary>
    ''' Turns the spec's size class into a pixel width: 80, 152, 272 or the full 400. A size outside
    ''' these four gives 0, the Integer default.
    ''' </summary>
    Private Function ComboboxWidth(ByVal spec As ProcessingInstructionsProperties.OptionSpec) As Integer
        Select Case spec.Size
            Case ProcessingInstructionsProperties.OptionSpecSize.Tiny
                ComboboxWidth = dxComboboxTiny
            Case ProcessingInstructionsProperties.OptionSpecSize.Small
                ComboboxWidth = dxComboboxSmall
            Case ProcessingInstructionsProperties.OptionSpecSize.Medium
                ComboboxWidth = dxComboboxMedium
            Case ProcessingInstructionsProperties.OptionSpecSize.Large
                ComboboxWidth = dxComboboxLarge
        End Select
    End Function

    ''' <summary>
    ''' w is the width the entry control takes in the column. A details label fills what is left of
    ''' the 400 pixels after an 8 pixel gap. For an integer option that is x = 168 + 80 + 8 = 256
    ''' and width 400 - 80 - 8 = 312. Types that fill the column, or that are not listed, leave w at
    ''' 0 and get no label.
    ''' </summary>
    Private Function DetailsControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim w As Integer = 0

        Select Case spec.Type
            Case ProcessingInstructionsProperties.OptionSpecType.ComplexOption
                w = dxComplex
            Case ProcessingInstructionsProperties.OptionSpecType.IntegerOption
                w = dxNumber
            Case ProcessingInstructionsProperties.OptionSpecType.FloatOption
                w = dxNumber
            Case ProcessingInstructionsProperties.OptionSpecType.ColorOption
                w = dxColor
            Case ProcessingInstructionsProperties.OptionSpecType.ColorSetOption
                w = 0
            Case ProcessingInstructionsProperties.OptionSpecType.EnumOption, _
                    ProcessingInstructionsProperties.OptionSpecType.IndexedEnumOption, _
                    ProcessingInstructionsProperties.OptionSpecType.IntegerEnumOption, _
                    ProcessingInstructionsProperties.OptionSpecType.FunctionProxyOption, _
                    ProcessingInstructionsProperties.OptionSpecType.OptionMapOption, _
                    ProcessingInstructionsProperties.OptionSpecType.SamplePointValueOption, _
                    ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                If (spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large) Then
                    w = 0
                Else
                    w = ComboboxWidth(spec)
                End If

        End Select

        ' Both conditions must hold. Details text on a full width control is dropped here, but a
        ' boolean option shows it as its check box text instead.
        If (spec.Details.Length <> 0) AndAlso (w <> 0) Then
            Dim c As Label = New Label()

            c.Location = New Drawing.Point(xControl + w + xPad, y)
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            c.Size = New Size(dxControl - w - xPad, dy)
            c.TextAlign = ContentAlignment.MiddleLeft
            c.AutoEllipsis = True
            c.Text = spec.Details

            DetailsControl = c
        Else
            DetailsControl = Nothing
        End If
    End Function

    ''' <summary>
    ''' A full width divider in the entry column with a tinted background. It has no value and
    ''' registers no handler.
    ''' </summary>
    Private Function DividerControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As Label = New Label()

        c.Location = New Drawing.Point(xControl, y)
        c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        c.Size = New Size(dxControl, dy)
        c.TextAlign = ContentAlignment.MiddleLeft
        c.AutoEllipsis = True
        c.BackColor = Color.Cornsilk
        c.Text = spec.Caption

        DividerControl = c
    End Function

    ''' <summary>
    ''' Filled from CurrentString, the expression text, rather than from CurrentValue, so the user
    ''' sees what was typed before.
    ''' </summary>
    Private Function ComplexControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComplexExprTextBox = New ComplexExprTextBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(dxComplex, dy)
        UpdateComplexControlFromData(c, spec.CurrentString)
        AddHandler c.ValueChanged, AddressOf OptionChanged
        ComplexControl = c
    End Function

    ''' <summary>
    ''' Stores both the expression text and its evaluated number, which keeps CurrentString and
    ''' CurrentValue in step.
    ''' </summary>
    Private Sub UpdateDataFromComplexControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComplexExprTextBox = spec.Control
        spec.CurrentString = c.Value.Expr
        spec.CurrentValue = c.Value.Data
    End Sub

    Private Sub UpdateComplexControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As String)
        Dim c As ComplexExprTextBox = control
        c.Value = New ComplexValue(data)
    End Sub

    ''' <summary>
    ''' One text box serves both numeric types. IntegerValue is set only for integer specs, and the
    ''' spec's range limits and real default are copied across.
    ''' </summary>
    Private Function NumberControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As NumericTextBoxD = New NumericTextBoxD()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(dxNumber, dy)
        c.IntegerValue = (spec.Type = ProcessingInstructionsProperties.OptionSpecType.IntegerOption)
        c.AllowMinValue = spec.AllowMinValue
        c.AllowMaxValue = spec.AllowMaxValue
        c.MinValue = spec.MinValue
        c.MaxValue = spec.MaxValue
        c.DefaultValue = spec.DefaultValue.R
        UpdateNumberControlFromData(c, spec.CurrentValue)
        AddHandler c.ValueChanged, AddressOf OptionChanged
        NumberControl = c
    End Function

    ''' <summary>
    ''' Numbers are held in the real part, and the imaginary part is always set to zero.
    ''' </summary>
    Private Sub UpdateDataFromNumberControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As NumericTextBoxD = spec.Control

        With spec
            .CurrentValue.R = c.Value
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateNumberControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As NumericTextBoxD = control
        c.Value = data.R
    End Sub

    ''' <summary>
    ''' A full width check box whose own text is the spec's Details.
    ''' </summary>
    Private Function BooleanControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As CheckBox = New CheckBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        c.AutoEllipsis = True
        c.Size = New Size(dxControl, dy)
        c.Text = spec.Details
        UpdateBooleanControlFromData(c, spec.CurrentValue)
        AddHandler c.CheckedChanged, AddressOf OptionChanged
        BooleanControl = c
    End Function

    ''' <summary>
    ''' Stores checked as 1 and unchecked as 0 in the real part.
    ''' </summary>
    Private Sub UpdateDataFromBooleanControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As CheckBox = spec.Control
        spec.CurrentValue.R = CInt(IIf(c.Checked, 1, 0))
    End Sub

    Private Sub UpdateBooleanControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As CheckBox = control
        ' Any non-zero real part counts as checked.
        c.Checked = (data.R <> 0)
    End Sub

    ''' <summary>
    ''' The list comes from the enum spec named by spec.EnumSpec, and the stored value is the list
    ''' position. The handler is attached after the first selection is set, and Reset keeps m_Frozen
    ''' True in any case.
    ''' </summary>
    Private Function EnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        ' Only large combo boxes stretch with the panel. Smaller ones keep their fixed width.
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        Dim opts As ProcessingInstructionsProperties.EnumSpec = _
                m_ProcessingInstructionsProperties.LookupEnumSpec(spec.EnumSpec)
        Dim i As Integer
        For i = 0 To opts.Count - 1
            c.Items.Add(opts.Item(i))
        Next i

        UpdateEnumControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        EnumControl = c
    End Function

    ''' <summary>
    ''' Stores the list position. A ComboBox reports -1 when nothing is selected.
    ''' </summary>
    Private Sub UpdateDataFromEnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            .CurrentValue.R = c.SelectedIndex
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateEnumControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control
        c.SelectedIndex = CInt(data.R)
    End Sub

    ''' <summary>
    ''' Like EnumControl, except the list depends on another option's current value.
    ''' UpdateOptionControls refills it when that option changes.
    ''' </summary>
    Private Function IndexedEnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        UpdateIndexedEnumComboBox(spec, c)

        UpdateIndexedEnumControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        IndexedEnumControl = c
    End Function

    ''' <summary>
    ''' Finds the option named by spec.EnumIndex and takes its real value as an index n. It then
    ''' looks up the enum spec named by spec(n) and refills the list. The list is cleared first, so
    ''' this can run again on a live control.
    ''' </summary>
    Private Sub UpdateIndexedEnumComboBox(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal c As ComboBox)
        Dim opts As ProcessingInstructionsProperties.EnumSpec

        Dim enumIndexSpec As ProcessingInstructionsProperties.OptionSpec = m_ProcessingInstructionsProperties.LookupOptionSpec(spec.EnumIndex)
        ' Assigning the Double real part to an Integer rounds it to the nearest whole number, with
        ' halves going to the even one.
        Dim enumIndex As Integer = enumIndexSpec.CurrentValue.R
        opts = m_ProcessingInstructionsProperties.LookupEnumSpec(spec(enumIndex))

        c.Items.Clear()

        Dim i As Integer
        For i = 0 To opts.Count - 1
            c.Items.Add(opts.Item(i))
        Next i
    End Sub

    Private Sub UpdateDataFromIndexedEnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            .CurrentValue.R = c.SelectedIndex
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateIndexedEnumControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control
        c.SelectedIndex = data.R
    End Sub

    ''' <summary>
    ''' Lists each integer from MinValue to MaxValue, so position i holds MinValue + i. With Min 2
    ''' and Max 5 the items are 2, 3, 4 and 5.
    ''' </summary>
    Private Function IntegerEnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        ' The range limits are converted to Integer in the same way before the loop.
        Dim aMin As Integer = spec.MinValue
        Dim aMax As Integer = spec.MaxValue
        Dim i As Integer
        For i = aMin To aMax
            c.Items.Add(i)
        Next i

        UpdateIntegerEnumControlFromData(spec, c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        IntegerEnumControl = c
    End Function

    Private Sub UpdateDataFromIntegerEnumControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            ' Turns the list position back into the integer it shows. With Min 2, position 2
            ' stores 4.
            .CurrentValue.R = CInt(spec.MinValue + c.SelectedIndex)
            .CurrentValue.I = 0
        End With
    End Sub

    ''' <summary>
    ''' Turns the stored integer into a list position and falls back to the default for values
    ''' outside the list. With Min 2 and four items, a value of 9 gives 7, which is at least 4, so
    ''' the default is selected instead.
    ''' </summary>
    Private Sub UpdateIntegerEnumControlFromData(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control

        Dim i As Integer = data.R - spec.MinValue

        If (i < 0) OrElse (i >= c.Items.Count) Then
            c.SelectedIndex = spec.DefaultValue.R - spec.MinValue
        Else
            c.SelectedIndex = data.R - spec.MinValue
        End If
    End Sub

    ''' <summary>
    ''' The chosen colour is held as the box's BackColor. Clicking the box opens ChooseColor, not
    ''' OptionChanged directly.
    ''' </summary>
    Private Function ColorControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As PictureBox = New PictureBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(dxColor, dy)
        c.BorderStyle = BorderStyle.FixedSingle
        UpdateColorControlFromData(c, spec.CurrentValue)
        AddHandler c.Click, AddressOf ChooseColor
        ColorControl = c
    End Function

    ''' <summary>
    ''' Packs the BackColor through ImageRGB into one integer, stored in the real part.
    ''' </summary>
    Private Sub UpdateDataFromColorControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As PictureBox = spec.Control
        Dim ir As ImageRGB = New ImageRGB(c.BackColor)

        With spec
            .CurrentValue.R = ir.Value
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateColorControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As PictureBox = control
        ' Unpacks the integer colour held in the real part back into a Color.
        Dim ir As ImageRGB = New ImageRGB(CInt(data.R))
        c.BackColor = ir.Color
    End Sub

    ''' <summary>
    ''' Passes a one element array holding the current colour and reads element 0 back after OK.
    ''' Changing BackColor raises no handled event, so OptionChanged is called by hand. Cancel
    ''' leaves the colour and the model unchanged.
    ''' </summary>
    Private Sub ChooseColor(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim c As PictureBox = CType(sender, PictureBox)
        Dim selectedColors As System.Drawing.Color() = {c.BackColor}
        Dim cb As ColorBrowser = New ColorBrowser(1, selectedColors)
        If cb.ShowDialog(Me) = DialogResult.OK Then
            c.BackColor = selectedColors(0)
            OptionChanged(sender, e)
        End If
        cb.Dispose()
    End Sub

    ''' <summary>
    ''' The colour count is refreshed from the set's count option only when the spec's VisibleExpr
    ''' is not empty.
    ''' </summary>
    Private Function ColorSetControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ColorBoxes = New ColorBoxes()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(dxControl, dy)
        UpdateColorSetControlFromData(c, spec.Colors, (spec.VisibleExpr.Length <> 0))
        AddHandler c.Click, AddressOf SelectColors
        ColorSetControl = c
    End Function

    ''' <summary>
    ''' Replaces the set's colours with the ones the boxes currently hold.
    ''' </summary>
    Private Sub UpdateDataFromColorSetControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ColorBoxes = spec.Control
        spec.Colors.ResetColors(c.Colors)
    End Sub

    Private Sub UpdateColorSetControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ProcessingInstructionsProperties.ColorSet, ByVal updateCount As Boolean)
        ' If updateCount is True, the data.Count is taken from the set's mapped option.
        '
        ' This prevents reset loops...
        '
        Dim opt As ProcessingInstructionsProperties.OptionSpec
        If updateCount Then
            ' If the count option cannot be found, the set keeps the count it already has.
            opt = m_ProcessingInstructionsProperties.LookupOptionSpec(data.CountOption)
            If (opt IsNot Nothing) Then
                data.Count = CInt(opt.CurrentValue.R)
            End If
        End If

        Dim c As ColorBoxes = control
        c.Reset(data.Colors, data.Count)
    End Sub

    ''' <summary>
    ''' The browser gets the boxes' count and their own Colors array. After OK, that array is
    ''' applied again with ResetColors and the change goes through OptionChanged.
    ''' </summary>
    Private Sub SelectColors(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cb As ColorBoxes = CType(sender, ColorBoxes)
        Dim cbr As ColorBrowser = New ColorBrowser(cb.Count, cb.Colors)
        If cbr.ShowDialog(Me) = DialogResult.OK Then
            cb.ResetColors(cb.Colors)

            OptionChanged(sender, e)
        End If
        cbr.Dispose()
    End Sub

    ''' <summary>
    ''' The items are the descriptor strings for the owner's controller type. For any other owner
    ''' the list stays empty.
    ''' </summary>
    Private Function SamplePointValueControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        Dim descriptor() As String = Descriptors()
        If (descriptor IsNot Nothing) Then
            c.Items.AddRange(descriptor)
        End If

        UpdateSamplePointValueControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        SamplePointValueControl = c
    End Function

    ''' <summary>
    ''' The master and plain form of each controller type share one descriptor list. Any other owner
    ''' type returns Nothing.
    ''' </summary>
    Private Function Descriptors() As String()
        Descriptors = Nothing

        Select Case m_ProcessingInstructionsProperties.Owner.Type
            Case ProcessingInstructions.OwnerType.ClassicController, ProcessingInstructions.OwnerType.ClassicMasterController
                Descriptors = ClassicControllerEx.SamplePointValueDescriptors()
            Case ProcessingInstructions.OwnerType.OrbitTrapController, ProcessingInstructions.OwnerType.OrbitTrapMasterController
                Descriptors = OrbitTrapControllerEx.SamplePointValueDescriptors()
            Case ProcessingInstructions.OwnerType.OrbitalController, ProcessingInstructions.OwnerType.OrbitalMasterController
                Descriptors = OrbitalControllerEx.SamplePointValueDescriptors()
        End Select
    End Function

    Private Sub UpdateDataFromSamplePointValueControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            .CurrentValue.R = c.SelectedIndex
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateSamplePointValueControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control
        c.SelectedIndex = data.R
    End Sub

    ''' <summary>
    ''' One item per gradient in the owner's gradient array, shown by its ToString text. When there
    ''' is no array, the list is empty.
    ''' </summary>
    Private Function GradientIndexControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        Dim gradients As ImageTools.GradientArray = GradientArray()
        If (Not (gradients Is Nothing)) Then
            Dim i As Integer
            For i = 0 To gradients.Count - 1
                c.Items.Add(gradients.Item(i).ToString())
            Next i
        End If

        UpdateGradientIndexControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        GradientIndexControl = c
    End Function

    ''' <summary>
    ''' Sits on the row below the combo at the same width. Its first image comes from the combo's
    ''' current selection.
    ''' </summary>
    Private Function GradientIndexPreview(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As PictureBoxEx = New PictureBoxEx()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.BorderStyle = BorderStyle.FixedSingle

        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If


        UpdateGradientPreview(spec.Control, c)
        AddHandler c.Resize, AddressOf GradientPreviewResized

        GradientIndexPreview = c
    End Function

    ''' <summary>
    ''' Draws the gradient again at the preview's new size, so the image matches the box. Nothing
    ''' happens while frozen, which covers layout during Reset.
    ''' </summary>
    Private Sub GradientPreviewResized(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_Frozen Then Exit Sub

        Dim p As PictureBoxEx = sender

        Dim spec As ProcessingInstructionsProperties.OptionSpec = p.Tag
        UpdateGradientPreview(spec.Control, spec.PreviewControl)
    End Sub

    ''' <summary>
    ''' Only the three plain controller owner types supply an array, read from the owner's data
    ''' object. Master owners and any other type return Nothing, so the list is empty and the
    ''' preview stays blank.
    ''' </summary>
    Private Function GradientArray() As ImageTools.GradientArray
        Select Case m_ProcessingInstructionsProperties.Owner.Type
            Case ProcessingInstructions.OwnerType.ClassicController
                Dim cc As ClassicController = m_ProcessingInstructionsProperties.Owner.Data
                Return cc.GradientArray

            Case ProcessingInstructions.OwnerType.OrbitalController
                Dim oc As OrbitalController = m_ProcessingInstructionsProperties.Owner.Data
                Return oc.GradientArray

            Case ProcessingInstructions.OwnerType.OrbitTrapController
                Dim otc As OrbitTrapController = m_ProcessingInstructionsProperties.Owner.Data
                Return otc.GradientArray

        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' A -1 selection is ignored, so the stored index keeps its last value instead of becoming -1.
    ''' </summary>
    Private Sub UpdateDataFromGradientIndexControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        Dim idx As Integer = c.SelectedIndex
        If (idx >= 0) Then
            With spec
                .CurrentValue.R = idx
                .CurrentValue.I = 0
            End With
        End If
    End Sub

    ''' <summary>
    ''' An index outside the list leaves the selection as it is. During creation that means nothing
    ''' is selected.
    ''' </summary>
    Private Sub UpdateGradientIndexControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control

        Dim idx As Integer = data.R
        If (idx >= 0) AndAlso (idx < c.Items.Count) Then
            c.SelectedIndex = idx
        End If
    End Sub

    ''' <summary>
    ''' Sizes the selected gradient to the preview's ImageSize, renders it again and hands the image
    ''' to the preview. It does nothing when there is no array or no valid selection.
    ''' </summary>
    Private Sub UpdateGradientPreview(ByVal control As System.Windows.Forms.Control, ByVal preview As System.Windows.Forms.Control)
        Dim gra As ImageTools.GradientArray = GradientArray()
        Dim c As ComboBox = control
        Dim p As PictureBoxEx = preview
        Dim idx As Integer = c.SelectedIndex
        If (Not (gra Is Nothing)) AndAlso (idx >= 0) AndAlso (idx < gra.Count) Then
            Dim g As ImageTools.Gradient = gra.Item(idx)
            g.Resize(p.ImageSize.X, p.ImageSize.Y)
            g.ResetImage()
            p.ResetImageData(g.Image)
        End If
    End Sub

    ''' <summary>
    ''' The items come from the function set named by spec.FunctionSet, and the stored value is the
    ''' list position.
    ''' </summary>
    Private Function FunctionProxyControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        Dim opts As ProcessingInstructionsProperties.FunctionSet = m_ProcessingInstructionsProperties.LookupFunctionSet(spec.FunctionSet)
        Dim i As Integer
        For i = 0 To opts.Count - 1
            c.Items.Add(opts.Item(i))
        Next i

        UpdateFunctionProxyControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        FunctionProxyControl = c
    End Function

    Private Sub UpdateDataFromFunctionProxyControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            .CurrentValue.R = c.SelectedIndex
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateFunctionProxyControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control
        c.SelectedIndex = CInt(data.R)
    End Sub

    ''' <summary>
    ''' Each item is one entry of the named option map. Choosing one sets the options the map
    ''' covers, as OptionChanged shows.
    ''' </summary>
    Private Function OptionMapControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec, ByVal y As Integer) As System.Windows.Forms.Control
        Dim c As ComboBox = New ComboBox()
        c.Tag = spec
        c.Location = New Drawing.Point(xControl, y)
        c.Size = New Size(ComboboxWidth(spec), dy)
        c.DropDownStyle = ComboBoxStyle.DropDownList
        If spec.Size = ProcessingInstructionsProperties.OptionSpecSize.Large Then
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        c.BeginUpdate()

        Dim opts As ProcessingInstructionsProperties.OptionMap = m_ProcessingInstructionsProperties.LookupOptionMap(spec.OptionMap)
        Dim i As Integer
        For i = 0 To opts.Count - 1
            c.Items.Add(opts.Item(i))
        Next i

        UpdateOptionMapControlFromData(c, spec.CurrentValue)
        AddHandler c.SelectedIndexChanged, AddressOf OptionChanged
        c.EndUpdate()

        OptionMapControl = c
    End Function

    Private Sub UpdateDataFromOptionMapControl(ByVal spec As ProcessingInstructionsProperties.OptionSpec)
        Dim c As ComboBox = spec.Control
        With spec
            .CurrentValue.R = c.SelectedIndex
            .CurrentValue.I = 0
        End With
    End Sub

    Private Sub UpdateOptionMapControlFromData(ByVal control As System.Windows.Forms.Control, ByVal data As ComplexNumber)
        Dim c As ComboBox = control
        c.SelectedIndex = data.R
    End Sub

    ''' <summary>
    ''' Finds the spec whose Control is this exact control instance, searching every spec whatever
    ''' its page. Returns Nothing when none matches.
    ''' </summary>
    Private Function LookupOptionSpec(ByVal c As System.Windows.Forms.Control) As ProcessingInstructionsProperties.OptionSpec
        Dim opt As ProcessingInstructionsProperties.OptionSpec
        Dim i As Integer
        For i = 0 To m_ProcessingInstructionsProperties.OptionSpecs.Count - 1
            opt = m_ProcessingInstructionsProperties.OptionSpecs.Item(i)
            If c Is opt.Control Then Return opt
        Next i
        Return Nothing
    End Function

    ''' <summary>
    ''' Handles every user edit. Picking an option map entry pushes that entry's values into the
    ''' mapped options and refreshes their controls, without reading the other controls. Any other
    ''' edit first copies all controls into the model with UpdateData. It then moves option map
    ''' combos to the entry matching the new values and refreshes the dependents. For example,
    ''' changing a colour count option resizes the colour set whose CountOption names it. The freeze
    ''' around the refresh stops those changes from calling back in.
    ''' </summary>
    Private Sub OptionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_Frozen Then Exit Sub

        '' Handles the sender's appropriate change
        '' Calls UpdateData
        '' Calls UpdateEnabled
        ''
        Dim c As System.Windows.Forms.Control = sender
        ' Every builder that attaches this handler also sets Tag to the spec, and ChooseColor and
        ' SelectColors pass the same control on.
        Dim spec As ProcessingInstructionsProperties.OptionSpec = c.Tag

        If spec.Type = ProcessingInstructionsProperties.OptionSpecType.OptionMapOption Then
            Dim mapicb As ComboBox = sender
            m_Frozen = True
            UpdateOptionMapOptionControls(spec, mapicb.SelectedIndex)
            m_Frozen = False
        Else
            UpdateData()
            m_Frozen = True
            UpdateOptionMapControls()
            UpdateOptionControls(spec)
            m_Frozen = False
        End If

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Applies the chosen map entry to the model, then reloads the controls of the options the map
    ''' names from their new values. Only options on this page that are visible have controls to
    ''' reload.
    ''' </summary>
    Private Sub UpdateOptionMapOptionControls(ByVal mapSpec As ProcessingInstructionsProperties.OptionSpec, ByVal itemIndex As Integer)
        m_ProcessingInstructionsProperties.UpdateOptionMapOptions(mapSpec, itemIndex, False)

        Dim map As ProcessingInstructionsProperties.OptionMap = m_ProcessingInstructionsProperties.LookupOptionMap(mapSpec.OptionMap)

        Dim i As Integer
        For i = 0 To map.OptionCount - 1
            ' Looks up by option name through the model, not by control.
            Dim spec As ProcessingInstructionsProperties.OptionSpec = m_ProcessingInstructionsProperties.LookupOptionSpec(map.OptionName(i))
            If (spec.PageName = m_PageName) AndAlso (spec.IsVisible) Then
                Dim control As System.Windows.Forms.Control = spec.Control
                Dim strg As String = spec.CurrentString
                Dim value As ComplexNumber = spec.CurrentValue

                Select Case spec.Type
                    Case ProcessingInstructionsProperties.OptionSpecType.OptionDivider
                        ' no updates...

                    Case ProcessingInstructionsProperties.OptionSpecType.ComplexOption
                        UpdateComplexControlFromData(control, strg)

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerOption
                        UpdateNumberControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.FloatOption
                        UpdateNumberControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.BooleanOption
                        UpdateBooleanControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.EnumOption
                        UpdateEnumControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.IndexedEnumOption
                        ' nope not handled...

                    Case ProcessingInstructionsProperties.OptionSpecType.IntegerEnumOption
                        UpdateIntegerEnumControlFromData(spec, control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorOption
                        UpdateColorControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.ColorSetOption
                        ' nope not handled...

                    Case ProcessingInstructionsProperties.OptionSpecType.SamplePointValueOption
                        ' nope not handled...

                    Case ProcessingInstructionsProperties.OptionSpecType.FunctionProxyOption
                        UpdateFunctionProxyControlFromData(control, value)

                    Case ProcessingInstructionsProperties.OptionSpecType.OptionMapOption
                        ' nope not handled...

                    Case ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                        UpdateGradientIndexControlFromData(control, value)
                        ' The preview is drawn again after its combo moves, so the image follows
                        ' the index.
                        UpdateGradientPreview(control, spec.PreviewControl)

                End Select
            End If
        Next i

    End Sub

    ''' <summary>
    ''' For each visible option map combo on the page, asks the model which map entry matches the
    ''' current option values. It stores that index as the spec's value and selects it. val is a
    ''' fresh local value, so only its real part is filled.
    ''' </summary>
    Private Sub UpdateOptionMapControls()
        Dim i As Integer
        For i = 0 To m_ProcessingInstructionsProperties.OptionSpecs.Count - 1
            Dim spec As ProcessingInstructionsProperties.OptionSpec = m_ProcessingInstructionsProperties.OptionSpecs.Item(i)
            If spec.PageName = m_PageName AndAlso spec.IsVisible Then
                If spec.Type = ProcessingInstructionsProperties.OptionSpecType.OptionMapOption Then
                    Dim c As System.Windows.Forms.Control = spec.Control
                    Dim map As ProcessingInstructionsProperties.OptionMap = m_ProcessingInstructionsProperties.LookupOptionMap(spec.OptionMap)
                    Dim val As ComplexNumber
                    val.R = m_ProcessingInstructionsProperties.OptionMapIndex(map)
                    spec.CurrentValue = val
                    UpdateOptionMapControlFromData(c, val)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' After an edit has been stored, refreshes the controls that take their content from the
    ''' edited option. Matches are made by comparing optChanging.Name with the name each dependent
    ''' refers to.
    ''' </summary>
    Private Sub UpdateOptionControls(ByVal optChanging As ProcessingInstructionsProperties.OptionSpec)
        ' Handle non-atomic updates -- that is all updates
        ' other than that performed by the target control
        ' itself...
        ''
        Select Case optChanging.Type
            ' Only the edited gradient option's own preview needs drawing again. Other gradient
            ' previews do not depend on this edit.
            Case ProcessingInstructionsProperties.OptionSpecType.GradientIndexOption
                UpdateGradientPreview(optChanging.Control, optChanging.PreviewControl)
        End Select

        Dim i As Integer
        For i = 0 To m_ProcessingInstructionsProperties.OptionSpecs.Count - 1
            Dim spec As ProcessingInstructionsProperties.OptionSpec = m_ProcessingInstructionsProperties.OptionSpecs.Item(i)
            If spec.PageName = m_PageName AndAlso spec.IsVisible Then
                Select Case spec.Type
                    Case ProcessingInstructionsProperties.OptionSpecType.ColorSetOption
                        If CommonTools.StringMatch(optChanging.Name, spec.Colors.CountOption) Then
                            Dim c As ColorBoxes = spec.Control
                            ' The edited option's real value becomes the colour count, both in the
                            ' model and in the boxes.
                            Dim colorCount As Integer = CInt(optChanging.CurrentValue.R)
                            spec.Colors.Count = colorCount
                            c.ResetCount(colorCount)
                        End If

                    Case ProcessingInstructionsProperties.OptionSpecType.IndexedEnumOption
                        If CommonTools.StringMatch(optChanging.Name, spec.EnumIndex) Then
                            Dim c As ComboBox = spec.Control
                            c.BeginUpdate()
                            UpdateIndexedEnumComboBox(spec, c)
                            ' The list has just been replaced, so the old position may not exist
                            ' in it. The selection goes back to position 0.
                            spec.CurrentValue = ComplexConstants.ComplexZero
                            UpdateIndexedEnumControlFromData(c, spec.CurrentValue)
                            c.EndUpdate()
                        End If

                End Select
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Lets the model work out enabled states for this page. While frozen the call is skipped, and
    ''' Reset and OptionChanged call it again once unfrozen.
    ''' </summary>
    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub

        m_ProcessingInstructionsProperties.UpdateEnabled(m_PageName)
    End Sub

    ''' <summary>
    ''' The panel itself is the control the host puts in place.
    ''' </summary>
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    ''' <summary>
    ''' Returns the size Reset worked out, not the panel's current size.
    ''' </summary>
    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Host-driven save: stores all controls into the model, then moves option map combos to match
    ''' the stored values, frozen so the combos do not raise OptionChanged.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()

        m_Frozen = True
        UpdateOptionMapControls()
        m_Frozen = False
    End Sub

    ''' <summary>
    ''' No command changes this editor, so the call returns at once.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
