' Holds an ordered list of Gradient objects that can be read from and written to XML, imported
' from Ultra Fractal .ugr text files, and condensed into a plain array for fast processing. XML
' loading and saving go through XMLTools, which is handed this class's Load and Save(xtw) methods
' as the callbacks that read or write the GradientArray element and pass each child to Gradient.
' The .ugr path runs LoadUFGradient, then InitializeUGR to split the text into named blocks, then
' CreateGradient with its small token readers to turn each block into color and opacity control
' points. Two shared, lazily created instances hold the built-in and the user's gradients, and
' Name tells them apart by identity.
Imports MiveNex.Utilities

Public Class GradientArray
    Inherits ArrayList

    ''' <summary>
    ''' Raised by Save(fileName) only after XMLTools.Save returns, so a save that throws raises no
    ''' event.
    ''' </summary>
    Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by OpenBrowser; the class does nothing else on this request, so handlers decide what
    ''' happens.
    ''' </summary>
    Public Event OpenBrowserRequest(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub OpenBrowser()
        RaiseEvent OpenBrowserRequest(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Starts with an empty path, so a later Save() without a file name passes an empty string to
    ''' XMLTools.Save.
    ''' </summary>
    Public Sub New()
        Me.Path = String.Empty
    End Sub

    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub

#Region "Load/Save"
    ''' <summary>
    ''' Tag of the root XML element, used both when writing and when checking the element Load is
    ''' positioned on.
    ''' </summary>
    Public Const ElementName As String = "GradientArray"
    ''' <summary>
    ''' Passes the element name, the current path and the optional stream to XMLTools, with Load as
    ''' the callback that reads the root element; the built-in defaults use the stream form, the
    ''' user's gradients the path-only form.
    ''' </summary>
    Public Sub LoadXML(Optional ByVal stream As IO.Stream = Nothing)
        XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
    End Sub

    ''' <summary>
    ''' Expects the reader positioned on the GradientArray element; previous contents are discarded
    ''' first, so a format error leaves the list holding only the gradients read before it.
    ''' </summary>
    Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        Clear()

        If xtr.IsElement(ElementName) Then
            Clear()
            ' An empty element is a valid, empty array, and the reader is not advanced further.
            If xtr.IsEmptyElement Then
                Return
            End If
            ' Each child must be a Gradient element, read by Gradient.Load; the first end element
            ' ends the array, and any other node is a format error.
            Do While xtr.Read()
                ' exit loop if this is the end of the array definition
                If xtr.IsElement("Gradient") Then
                    Dim g As New Gradient
                    g.Load(xtr)
                    Add(g)

                ElseIf xtr.IsEndElement() Then
                    Exit Do
                Else
                    Throw New Exception("bad file format")
                End If
            Loop
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Writes back to the file the array was created with.
    ''' </summary>
    Public Sub Save()
        Save(m_Path)
    End Sub

    ''' <summary>
    ''' Writing to another file does not change Path, so a later Save() still targets the old file.
    ''' </summary>
    Public Sub Save(ByVal fileName As String)
        XMLTools.Save(ElementName, fileName, AddressOf Save)
        RaiseEvent Saved(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Writes one GradientArray element wrapping each gradient's own output in list order, which is
    ''' the order Load restores.
    ''' </summary>
    Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        For i As Integer = 0 To Count - 1
            Dim grd As Gradient = Me(i)
            grd.Save(xtw)
        Next
        xtw.WriteEndElement()

    End Sub
#End Region

#Region "Array Property"

    ' these fields are used to optimize storage for fast processing

    Public Gradient() As Gradient
    ''' <summary>
    ''' Gradient and GradientCount are a snapshot filled by Solidify; they do not follow later Add,
    ''' Clear or Load calls, and Gradient is Nothing when GradientCount is 0.
    ''' </summary>
    Public GradientCount As Integer


    ''' <summary>
    ''' Typed view over the ArrayList; an item that is not a Gradient makes the getter fail on the
    ''' CType cast.
    ''' </summary>
    Default Property Item(ByVal index As Integer) As Gradient
        Get
            Return CType(MyBase.Item(index), Gradient)
        End Get
        Set(ByVal Value As Gradient)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a Clone of each source gradient rather than the source's own objects; Path is left
    ''' unchanged.
    ''' </summary>
    Public Overloads Sub Copy(ByVal source As GradientArray)
        Clear()
        For i As Integer = 0 To source.Count - 1
            Add(source(i).Clone)
        Next
    End Sub

    ''' <summary>
    ''' Equal only when both hold the same number of gradients and each pair at the same position is
    ''' equal by Gradient.Equals, so the same gradients in another order compare unequal; Path is
    ''' not compared.
    ''' </summary>
    Public Overloads Function Equals(ByVal grd As GradientArray) As Boolean
        If Count <> grd.Count Then Return False
        For i As Integer = 0 To Count - 1
            If Not Me(i).Equals(grd(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The copy keeps the same Path, so Save on the clone writes to the original's file.
    ''' </summary>
    Public Function Clone() As GradientArray
        Clone = New GradientArray(m_Path)
        Clone.Copy(Me)
    End Function

    ''' <summary>
    ''' An empty array returns False.
    ''' </summary>
    Public Function IsOpacityDefined() As Boolean
        ' return true if OpacityController has control points defined for any gradient
        For i As Integer = 0 To Count - 1
            If Me(i).OpacityController.ControlPointCount <> 0 Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns the first position whose gradient g.Equals reports as equal, or -1 when none
    ''' matches; it compares by Equals, not by reference.
    ''' </summary>
    Public Function LookupGradientIndex(ByVal g As Gradient) As Integer
        ' search array for matching gradient
        ' intended use when length of array is very small

        For i As Integer = 0 To Count - 1
            If g.Equals(Me(i)) Then
                Return i
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Rebuilds the snapshot from the current list: each entry gets Solidify(colorTableSize) in
    ''' list order, and an empty list yields GradientCount 0 with Gradient set to Nothing rather
    ''' than an empty array.
    ''' </summary>
    Public Sub Solidify(ByVal colorTableSize As Integer)
        ' this creates a condensed array of gradients optimized for processing speed
        GradientCount = Count
        If GradientCount = 0 Then
            Gradient = Nothing
        Else
            ReDim Gradient(GradientCount - 1)
            For i As Integer = 0 To GradientCount - 1
                Gradient(i) = Me(i)
                Gradient(i).Solidify(colorTableSize)
            Next
        End If
    End Sub

#End Region

#Region "Properties"
    Private m_Path As String
    ''' <summary>
    ''' Setting Path also derives the file name part; a path FileInfo rejects is swallowed and
    ''' leaves that name empty instead of failing the assignment.
    ''' </summary>
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal Value As String)
            m_Path = value
            m_Name = ""
            If m_Path.Length > 0 Then
                Try
                    Dim fi As New IO.FileInfo(m_Path)
                    m_Name = fi.Name
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Private m_Name As String
    ''' <summary>
    ''' The identity checks come first, and calling BuiltInGradients or MyGradients may create and
    ''' load those shared instances on first use; any other array is named by CommonTools.BaseName
    ''' of its path.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            If Me Is BuiltInGradients() Then
                Return "Built-in Gradients"
            ElseIf Me Is MyGradients() Then
                Return "My Gradients"
            Else
                Return CommonTools.BaseName(m_Path)
            End If
        End Get
    End Property

#End Region

#Region "Defaults"
    ''' <summary>
    ''' Created once; later calls return the same object, so changes to it are seen by every caller.
    ''' </summary>
    Private Shared m_BuiltInGradients As GradientArray
    Public Shared Function BuiltInGradients() As GradientArray
        ' Read array from defaults directory

        If m_BuiltInGradients Is Nothing Then
            ' The path only names the array and is where Save() would write; the content comes
            ' from the embedded resource stream, not from that file.
            Dim path As String = ProductInfo.MyProgram("BuiltIn Gradients.xml")
            m_BuiltInGradients = New GradientArray(path)
            m_BuiltInGradients.LoadXML(Resource.GetResourceStream("BuiltIn Gradients.xml"))
        End If
        Return m_BuiltInGradients
    End Function

    Private Shared m_MyGradients As GradientArray
    ''' <summary>
    ''' Unlike BuiltInGradients, LoadXML is called without a stream, so XMLTools gets only the path
    ''' to read from.
    ''' </summary>
    Public Shared Function MyGradients() As GradientArray
        ' Read array from defaults directory

        If m_MyGradients Is Nothing Then
            Dim path As String = ProductInfo.MyProgram("My Gradients.xml")
            m_MyGradients = New GradientArray(path)
            m_MyGradients.LoadXML()
        End If
        Return m_MyGradients
    End Function

#End Region
#Region "Ultra Fractal"

    ''' <summary>
    ''' Compares the lower-cased extension with .ugr; a path FileInfo cannot handle counts as not a
    ''' .ugr file.
    ''' </summary>
    Public Function IsUFGradientFile() As Boolean
        Try
            Dim fi As New IO.FileInfo(Path)
            Return fi.Extension.ToLower = ".ugr"
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Does nothing for other extensions; the list is cleared only after the whole file was read,
    ''' and any failure, including syntax errors from InitializeUGR, is reported through
    ''' DebugOutput.Alert instead of being thrown, keeping whatever gradients were added before the
    ''' error.
    ''' </summary>
    Public Sub LoadUFGradient()
        Dim sr As IO.StreamReader = Nothing
        Try
            If IsUFGradientFile() Then
                If Not CommonTools.FileExists(Path) Then Throw New Exception("file does not exist")
                sr = New System.IO.StreamReader(Path)
                Dim str As String = sr.ReadToEnd()
                Clear()
                InitializeUGR(str)
            End If
        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading Ultra Fractal gradient file '{0}' ({1}).", Path, ex.Message))
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a two-state parser over the lines: outside a block a line must hold "name {", inside
    ''' one lines are collected until one holds "}", and then CreateGradient builds the gradient.
    ''' Text after "{" or "}" on the same line is dropped. Returns True when the list holds at least
    ''' one gradient.
    ''' </summary>
    Private Function InitializeUGR(ByVal data As String) As Boolean
        'Gradient_Name {
        'body
        '}
        ' the rest of a line following a semicolon is ignored as a comment

        ' fix up line breaks
        data = CommonTools.StringReplace(CommonTools.StringReplace(CommonTools.StringReplace(CommonTools.StringReplace(data, vbTab, " "), vbCrLf, vbNullChar), vbLf, vbNullChar), vbCr, vbNullChar)

        ' loop through parsing lines
        Dim sc As New System.Collections.Specialized.StringCollection
        Dim pi As Integer
        Dim inBody As Boolean = False
        Dim gradientName As String = ""
        Dim line As String

        ' split into lines
        Dim lines() As String = Split(data, vbNullChar)
        ' Tabs became spaces and each CR LF, LF or CR became a NUL before the split, CR LF first
        ' so it counts as one break; blank lines left over are skipped below.
        For i As Integer = 0 To lines.GetUpperBound(0)
            line = lines(i)

            ' remove rest of line preceded by a semicolon
            pi = InStr(1, line, ";")
            ' The first semicolon cuts the line wherever it stands, since the search takes no
            ' account of quotes.
            If pi > 0 Then line = Left(line, pi - 1)
            line = Trim(line)
            If line.Length = 0 Then Continue For

            If inBody Then
                ' parsing within a block
                '    } terminates block
                pi = InStr(1, line, "}")
                If pi = 0 Then
                    sc.Add(line)
                Else
                    line = Trim(Left(line, pi - 1))
                    If line.Length <> 0 Then
                        sc.Add(line)
                    End If

                    ' A block whose only content is "}" is a syntax error; a non-empty block that
                    ' yields no color or opacity nodes is skipped because CreateGradient returns
                    ' Nothing.
                    If sc.Count = 0 Then
                        Throw New SyntaxErrorException("no lines found in body for gradient " & gradientName)
                    Else
                        Dim g As Gradient = CreateGradient(gradientName, sc)
                        If g IsNot Nothing Then Add(g)
                        ' A fresh collection per block keeps one gradient's lines out of the next.
                        sc = New System.Collections.Specialized.StringCollection
                        inBody = False
                    End If
                End If
                Continue For

            Else
                ' expecting start of block
                pi = InStr(1, line, "{")
                ' A block start needs "{"; the name is the trimmed text before it, so "Fire {"
                ' gives "Fire".
                If pi = 0 Then
                    Throw New SyntaxErrorException("unexpected text in line '" & line & "'")
                End If
                line = Trim(Left(line, pi - 1))
                If line.Length = 0 Then
                    Throw New SyntaxErrorException("missing gradient name")
                End If
                gradientName = line
                inBody = True
                Continue For
            End If
        Next

        Return (Count <> 0)
    End Function

    Private m_Len As Integer

    ''' <summary>
    ''' Reads one block: "gradient:" and "opacity:" switch the section, lines before either are
    ''' ignored, and every other line is a run of name=value pairs. pos2 is the node cursor: "index"
    ''' stores a position at the cursor, "color" or "opacity" stores the value there and advances
    ''' it, and the arrays grow on demand when numnodes is absent or too small. So "index=0
    ''' color=255" then "index=200 color=4227327" fill slots 0 and 1.
    ''' </summary>
    Private Function CreateGradient(ByVal name As String, ByVal body As System.Collections.Specialized.StringCollection) As Gradient
        'gradient:
        '    title="My Gradient" smooth=yes
        '    index=0 color=255
        '    index=200 color=4227327
        '    index=399 color=8388608
        'opacity:
        '    smooth=yes
        '    index=0 opacity=0
        '    index=200 opacity=64
        '    index=399 opacity=255

        Dim g As New Gradient(name)

        Dim numColors As Integer = 0
        Dim nodeColorIndex As Integer()
        Dim nodeColor As System.Drawing.Color() = Nothing

        Dim i As Integer, tok As String
        Dim pos1 As Integer, posn As Integer
        Dim pos2 As Integer
        Dim numOpacity As Integer
        Dim opacityIndex As Integer()
        Dim nodeOpacity As System.Drawing.Color() = Nothing

        numColors = 0
        numOpacity = 0
        pos2 = 0

        Dim section As SectionType = SectionType.None
        For i = 0 To body.Count - 1
            tok = body(i)
            If CommonTools.StringMatch(tok, "gradient:") Then
                section = SectionType.Gradient
            ElseIf CommonTools.StringMatch(tok, "opacity:") Then
                section = SectionType.Opacity
                ' Opacity nodes start again from slot 0, whatever number of color nodes came
                ' before.
                pos2 = 0
            Else
                If section = SectionType.None Then
                    ' haven't established whether we are reading gradient data or opacity data
                    Continue For
                End If

                ' expecting list of name=value pairs
                pos1 = 1
                ' Each pass reads a name up to "=" and the matching reader consumes the value
                ' after it. In "index=0 color=255", reading "index" leaves pos1 at 7, "0" leaves
                ' it at 9, "color" at 15 and "255" at 19, past the end.
                Do While pos1 <= body(i).Length
                    tok = GetToken(body(i), pos1, "=", False)
                    If tok.Length <> 0 Then
                        Select Case tok
                            Case "title" : g.Title = GetQuotedString(body(i), pos1)
                            Case "smooth"
                                Select Case section
                                    Case SectionType.Gradient : g.ColorController.Smooth = GetYesNo(body(i), pos1)
                                    Case SectionType.Opacity : g.OpacityController.Smooth = GetYesNo(body(i), pos1)
                                End Select
                            ' The value is read so that pos1 moves past it.
                            Case "position", "rotation" : posn = GetNumber(body(i), pos1)
                            Case "numnodes"
                                Select Case section
                                    Case SectionType.Gradient
                                        numColors = GetNumber(body(i), pos1)
                                        ' numnodes presizes the arrays and restarts the cursor;
                                        ' ReDim without Preserve clears any nodes already read for
                                        ' that section.
                                        ReDim nodeColorIndex(numColors - 1)
                                        ReDim nodeColor(numColors - 1)
                                        pos2 = 0
                                    Case SectionType.Opacity
                                        numOpacity = GetNumber(body(i), pos1)
                                        ReDim opacityIndex(numOpacity - 1)
                                        ReDim nodeOpacity(numOpacity - 1)
                                        pos2 = 0
                                End Select
                            Case "index"
                                Select Case section
                                    Case SectionType.Gradient
                                        ' Grows both arrays by one slot when the cursor reaches
                                        ' their end, so position and value arrays stay the same
                                        ' length.
                                        If pos2 >= numColors Then
                                            numColors = pos2 + 1
                                            ReDim Preserve nodeColorIndex(numColors - 1)
                                            ReDim Preserve nodeColor(numColors - 1)
                                        End If
                                        nodeColorIndex(pos2) = GetNumber(body(i), pos1)
                                    Case SectionType.Opacity
                                        If pos2 >= numOpacity Then
                                            numOpacity = pos2 + 1
                                            ReDim Preserve opacityIndex(numOpacity - 1)
                                            ReDim Preserve nodeOpacity(numOpacity - 1)
                                        End If
                                        opacityIndex(pos2) = GetNumber(body(i), pos1)
                                End Select
                            Case "color"
                                Select Case section
                                    Case SectionType.Gradient
                                        If pos2 >= numColors Then
                                            numColors = pos2 + 1
                                            ReDim Preserve nodeColorIndex(numColors - 1)
                                            ReDim Preserve nodeColor(numColors - 1)
                                        End If
                                        nodeColor(pos2) = GetColor(body(i), pos1)
                                        ' Only the value advances the cursor, so a node's index
                                        ' must come before its color.
                                        pos2 = pos2 + 1
                                End Select
                            Case "opacity"
                                Select Case section
                                    Case SectionType.Opacity
                                        If pos2 >= numOpacity Then
                                            numOpacity = pos2 + 1
                                            ReDim Preserve opacityIndex(numOpacity - 1)
                                            ReDim Preserve nodeOpacity(numOpacity - 1)
                                        End If
                                        nodeOpacity(pos2) = GetOpacity(body(i), pos1)
                                        pos2 = pos2 + 1
                                End Select
                            Case "linked" : Dim b As Boolean = GetYesNo(body(i), pos1)
                            ' Any name not listed above aborts the whole .ugr load with a syntax
                            ' error.
                            Case Else : Throw New SyntaxErrorException("unknown token: " & tok)
                        End Select
                    End If
                Loop
            End If
        Next

        ' A block with no nodes in either section gives no gradient.
        If (numColors = 0) AndAlso (numOpacity = 0) Then Return Nothing

        ' save node data in gradient
        If numColors <> 0 Then g.ColorController.SetControlPoints(numColors, nodeColorIndex, nodeColor)
        ' Each controller gets the node count with its position and value arrays, which match in
        ' length because every growth step resizes both.
        If numOpacity <> 0 Then g.OpacityController.SetControlPoints(numOpacity, opacityIndex, nodeOpacity)

        Return g
    End Function

    Private Enum SectionType
        None
        Gradient
        Opacity
    End Enum

    ''' <summary>
    ''' Positions are 1-based like Mid; with no delimiter left the token runs to the end of s and
    ''' pos becomes s.Length + 2. For s "a=1", pos 1 and delim "=", the token is "a" and pos becomes
    ''' 3. Past the end the token is empty, which throws unless checkForEmptyString is False.
    ''' </summary>
    Private Function GetToken(ByVal s As String, ByRef pos As Integer, ByVal delim As String, Optional ByVal checkForEmptyString As Boolean = True) As String
        ' in a string s, starting from position pos, find next token delimited by the
        ' character delim. s(.) upto but not including delimiting char is trimmed and
        ' returned. pos is made to re point to position following delimiting char.
        GetToken = ""
        If pos <= s.Length Then
            Dim i As Integer
            For i = pos To s.Length
                If Mid(s, i, 1) = delim Then Exit For
            Next
            GetToken = Trim(Mid(s, pos, i - pos))
            pos = i + 1
        End If
        If checkForEmptyString AndAlso (GetToken.Length = 0) Then
            Throw New SyntaxErrorException("expecting non-empty string")
        End If
        Return GetToken
    End Function

    ''' <summary>
    ''' Message prefixes the detail with "syntax error: ", which LoadUFGradient includes in its
    ''' alert.
    ''' </summary>
    Private Class SyntaxErrorException
        Inherits ApplicationException

        Private m_details As String
        Public Sub New(ByVal details As String)
            m_details = details
        End Sub
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "syntax error: " & m_details
            End Get
        End Property

    End Class
#End Region

    ''' <summary>
    ''' pos must sit on the opening quote, as it does right after "title="; the title ends at the
    ''' next quote, and an empty title throws through GetToken's empty check.
    ''' </summary>
    Private Function GetQuotedString(ByVal s As String, ByRef pos As Integer) As String
        If Mid(s, pos, 1) = """" Then
            pos += 1
            Return GetToken(s, pos, """")
        Else
            Throw New SyntaxErrorException("expecting quoted string")
        End If
    End Function

    ''' <summary>
    ''' Reads up to the next space and accepts exactly "yes" or "no".
    ''' </summary>
    Private Function GetYesNo(ByVal s As String, ByRef pos As Integer) As Boolean
        Dim tok As String = GetToken(s, pos, " ")
        Select Case tok
            Case "yes" : Return True
            Case "no" : Return False
        End Select
        Throw New SyntaxErrorException("expecting yes|no")
    End Function

    ''' <summary>
    ''' A non-numeric token and GetToken's own empty-string error are both reported as "expecting
    ''' number".
    ''' </summary>
    Private Function GetNumber(ByVal s As String, ByRef pos As Integer) As Integer
        Try
            Return Integer.Parse(GetToken(s, pos, " "))
        Catch
            Throw New SyntaxErrorException("expecting number")
        End Try
    End Function

    ''' <summary>
    ''' The low byte goes to the red component, the next byte to green and the third to blue;
    ''' 4227327 is &amp;H4080FF and gives red 255, green 128, blue 64.
    ''' </summary>
    Private Function GetColor(ByVal s As String, ByRef pos As Integer) As System.Drawing.Color
        Try
            Dim b As Integer = Integer.Parse(GetToken(s, pos, " "))
            Dim c As System.Drawing.Color
            Dim blue As Integer = (b And &HFF)
            Dim green As Integer = (b And &HFF00) \ &H100
            Dim red As Integer = (b And &HFF0000) \ &H10000
            c = System.Drawing.Color.FromArgb(blue, green, red)
            Return c
        Catch
            Throw New SyntaxErrorException("expecting number")
        End Try
    End Function

    ''' <summary>
    ''' Only the low byte is kept, and it goes to the red component with green and blue at zero;
    ''' opacity=64 gives red 64.
    ''' </summary>
    Private Function GetOpacity(ByVal s As String, ByRef pos As Integer) As System.Drawing.Color
        Try
            Dim b As Integer = Integer.Parse(GetToken(s, pos, " "))
            Dim c As System.Drawing.Color
            Dim blue As Integer = (b And &HFF)
            Dim green As Integer = 0
            Dim red As Integer = 0
            c = System.Drawing.Color.FromArgb(blue, green, red)
            Return c
        Catch
            Throw New SyntaxErrorException("expecting number")
        End Try
    End Function

End Class
