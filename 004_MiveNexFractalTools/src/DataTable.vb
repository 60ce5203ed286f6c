' Parses a named block of text into a table of complex numbers, with an optional header row of
' named constants. The text, column count and header flag are set at construction or copied from
' another table. Compile then walks the text line by line, sending the first non-blank line to
' ProcessHeader when a header is expected and every other line to ProcessRow. Both helpers first
' look each value up in the supplied literal symbols before parsing it as a number. They report
' problems by raising an error, which Compile catches and turns into ErrorText. Successful rows
' are flattened row by row into DataValues.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.DebugOutput
Imports MiveNex.Utilities.GlobalState

Namespace MiveNex.FractalTools

Public Class DataTable
    Implements ICloneable

#Region " Private data "

    ''' <summary>
    ''' Holds one name=value pair from the header row, with the value already resolved to a complex
    ''' number.
    ''' </summary>
    Public Class HeaderField
        Public Name As String
        Public Data As ComplexNumber
        Public Sub New(ByVal name As String, ByVal data As ComplexNumber)
            Me.Name = name
            Me.Data = data
        End Sub
    End Class

#End Region

#Region " DataTable specification "

    Public Title As String
    ''' <summary>
    ''' Raw table text with lines split on LF; a CR left at a line end is removed when Compile trims
    ''' each line.
    ''' </summary>
    Public Data As String
    ''' <summary>
    ''' Expected values per row. Zero means the first data row decides, and ProcessRow then stores
    ''' that count here, so a later Compile treats it as fixed.
    ''' </summary>
    Public Columns As Integer
    Public Header As Boolean

    ''' <summary>
    ''' HeaderFields, DataValues, Rows and ErrorText are outputs of Compile and are reset at its
    ''' start.
    ''' </summary>
    Public HeaderFields As ArrayList
    ''' <summary>
    ''' Row-major layout: the value in row r, column c (both from zero) sits at r * Columns + c;
    ''' with Columns 3, row 1 column 2 is index 5.
    ''' </summary>
    Public DataValues() As ComplexNumber
    Public Rows As Integer
    Public ErrorText As String

    ' Construction
    Public Sub New(ByVal source As DataTable)
        Copy(source)
    End Sub
    Public Sub New(ByVal title As String, ByVal data As String, ByVal columns As Integer, ByVal header As Boolean)
        Me.Title = title
        Me.Data = data
        Me.Columns = columns
        Me.Header = header
    End Sub
    Public Overrides Function ToString() As String
        Return Title
    End Function

    ' Copy
    Public Sub Copy(ByVal source As DataTable)
        ' Copy instance variables
        Me.Title = source.Title
        ' Only the four specification fields are copied; HeaderFields, DataValues, Rows and
        ' ErrorText of this instance keep their current values.
        Me.Data = source.Data
        Me.Columns = source.Columns
        Me.Header = source.Header
    End Sub
    ''' <summary>
    ''' Compares only the four specification fields, so tables with equal text and settings count as
    ''' equal whatever their compiled results; this overloads rather than overrides Object.Equals.
    ''' </summary>
    Public Function Equals(ByVal target As DataTable) As Boolean
        If Title <> target.Title Then Return False
        If Data <> target.Data Then Return False
        If Columns <> target.Columns Then Return False
        If Header <> target.Header Then Return False
        Return True
    End Function

    ' ICloneable
    Public Overloads Function Clone() As DataTable
        Clone = New DataTable(Me)
    End Function
    Private Overloads Function ICloneable_Clone() As Object Implements ICloneable.Clone
        ' Routes the interface call to the typed Clone, so both return a new table built by the
        ' copy constructor.
        ICloneable_Clone = Clone()
    End Function

    ' Compile
    Public Function Compile(ByVal literals As ArrayList) As Boolean
        ' Each entry is the ComplexNumber array returned by ProcessRow for one data row, in input
        ' order.
        Dim listData As ArrayList = New ArrayList(128)

        ' Clearing the outputs first means a failed compile leaves no data from an earlier run.
        HeaderFields = Nothing
        DataValues = Nothing
        ErrorText = ""
        Rows = 0

        Try
            ' Extract and compile data fields
            Dim lines() As String = Split(Data, vbLf)

            ' Extract and compile each data row
            Dim i As Integer
            For i = 0 To lines.Length - 1
                Dim row As String = lines(i)

                ' Strip off comments
                Dim j As Integer = row.IndexOf(";")
                ' Example: the line '1 2 ; note' becomes '1 2' after the comment is cut and the
                ' line trimmed; a line holding only a comment ends up blank and is skipped.
                If j >= 0 Then
                    row = row.Substring(0, j)
                End If

                ' Trim the row
                row = row.Trim

                ' Skip blank lines
                If row.Length = 0 Then
                    Continue For
                End If

                ' See if this is the header row
                If Header AndAlso HeaderFields Is Nothing Then
                    ' HeaderFields is Nothing only until the first non-blank line, so exactly that
                    ' line is taken as the header and all later lines as data.
                    Me.HeaderFields = ProcessHeader(row, literals)
                Else
                    Rows += 1
                    ' Rows is incremented before the call, so error messages number data rows from
                    ' 1, counting neither the header nor blank lines.
                    listData.Add(ProcessRow(row, Rows, literals))
                End If
            Next

            ' Make sure we got all required data
            If Header AndAlso HeaderFields Is Nothing Then
                ErrorText = "Missing data header"
                Return False
            End If
            If Rows = 0 Then
                ErrorText = "Missing data values"
                Return False
            End If

            ' Convert accumulated data into flattened array
            ReDim DataValues(Rows * Columns - 1)
            ' Each stored row has exactly Columns values because ProcessRow rejects any other
            ' count, so each copy fills one whole stripe; 2 rows of 3 give 6 values, with the
            ' second row starting at index 3.
            For i = 0 To Rows - 1
                Dim row() As ComplexNumber = CType(listData.Item(i), ComplexNumber())
                System.Array.Copy(row, 0, DataValues, i * Columns, Columns)
            Next

            ' Done
            Return True

        Catch
            ' ProcessHeader and ProcessRow signal errors through Err.Raise, and their message text
            ' lands here, as does the message of any other exception raised while parsing.
            ErrorText = Err.Description
            Return False
        End Try
    End Function
    Private Function ProcessHeader(ByVal s As String, ByVal literals As ArrayList) As ArrayList
        Dim listFields As ArrayList = New ArrayList(128)

        ' Example: 'a = 1, b=x' splits into 'a = 1' and ' b=x', and the name and value are trimmed
        ' below; a trailing comma yields an empty field, which has no '=' and is rejected.
        Dim splits() As String = SplitHeader(s)
        Dim errorText As String = ""
        Dim i As Integer
        For i = 0 To splits.Length - 1
            Dim field As String = splits(i)

            ' Constant assignment:  FieldName=Constant
            Dim j As Integer = field.IndexOf("="c)
            If j < 0 Then
                errorText = String.Format("Unable to parse field {0} '{1}'.", i + 1, field)
                GoTo BadHeader
            End If
            ' Splitting at the first '=' keeps any further '=' inside the value text.
            Dim name As String = field.Substring(0, j).Trim
            Dim value As String = field.Substring(j + 1).Trim
            If name.Length = 0 OrElse value.Length = 0 Then
                errorText = String.Format("Unable to parse field {0} '{1}'.", i + 1, field)
                GoTo BadHeader
            End If

            ' Check identifier name
            If Not CompilerTools.IsValidIdentifierName(name) Then
                errorText = String.Format("Badly formed field {0} ('{1}' is not a valid identifier).", i + 1, name)
                GoTo BadHeader
            End If

            ' Check data value
            Dim c As ComplexExpr.ComplexSymbol = LookupLiteral(value, literals)
            Dim cn As ComplexNumber
            ' A literal is used only when it is not an array; otherwise the text is parsed as a
            ' number, so an array name that is not also a number fails here.
            If c Is Nothing OrElse c.IsArray Then
                If Not CompilerTools.ParseComplexNumber(value, cn) Then
                    errorText = String.Format("Unable to parse field {0} '{1}'.", i + 1, field)
                    GoTo BadHeader
                End If
            Else
                cn = c.Data
            End If

            ' Remember this header field
            listFields.Add(New HeaderField(name, cn))
        Next

        ' Done
        Return listFields

        ' Handle errors
BadHeader:
        Dim text As String
        text = "Badly formed header in DataTable '" & Title & "':" & vbCrLf & _
               "    " & s & vbCrLf & _
               "Header row must contain keyword assignments separated by commas."
        If errorText.Length <> 0 Then
            text = text & vbCrLf & errorText
        End If
        ' Err.Raise throws, so control returns to the Catch in Compile with this text as the error
        ' description.
        Err.Raise(999, "DataHeader", text)
        Return Nothing
    End Function
    Private Function ProcessRow(ByVal s As String, ByVal row As Integer, ByVal literals As ArrayList) As ComplexNumber()
        Dim splits() As String = SplitRow(s)
        Dim errorText As String = ""
        ' The first data row fixes the column count when none was given, and later rows must match
        ' it.
        If Columns = 0 Then
            Columns = splits.Length
        End If
        ' A count mismatch jumps to BadRow with no field detail; for example, with Columns 3 the
        ' row '1 2' gives two fields and is rejected.
        If splits.Length = Columns Then
            Dim cn(Columns - 1) As ComplexNumber
            Dim i As Integer
            For i = 0 To Columns - 1
                Dim field As String = splits(i)
                Dim c As ComplexExpr.ComplexSymbol = LookupLiteral(field, literals)
                If c Is Nothing OrElse c.IsArray Then
                    ' Same resolution as header values: a non-array literal wins, otherwise the
                    ' field is parsed as a number.
                    If Not CompilerTools.ParseComplexNumber(field, cn(i)) Then
                        errorText = String.Format("Unable to parse field {0} '{1}'.", i + 1, field)
                        GoTo BadRow
                    End If
                Else
                    cn(i) = c.Data
                End If
            Next
            Return cn
        End If

        ' Handle errors
BadRow:
        Dim text As String
        text = "Badly formed row (" & row.ToString & ") in DataTable '" & Title & "':" & vbCrLf & _
               "    " & s & vbCrLf & _
               "Each row must contain exactly " & Columns.ToString & " values separated by spaces."
        If errorText.Length <> 0 Then
            text = text & vbCrLf & errorText
        End If
        Err.Raise(999, "DataTable", text)
        Return Nothing
    End Function

    ' Split data row
    Private Function SplitRow(ByVal s As String) As String()
        Dim listFields As ArrayList = New ArrayList(128)
        Dim i, j As Integer

        ' Parse data into fields.  A space always delimits a field
        j = 0
        ' Only spaces split fields, and runs of spaces give no empty fields, so '1  2 ' yields '1'
        ' and '2'; tabs are not delimiters here.
        For i = 0 To s.Length - 1
            If s.Chars(i) = " "c Then
                If i <> j Then
                    listFields.Add(s.Substring(j, i - j))
                End If
                j = i + 1
            End If
        Next
        ' Adds the last field when the text does not end in a space.
        If j < s.Length Then
            listFields.Add(s.Substring(j, s.Length - j))
        End If

        ' Done
        Dim result(listFields.Count - 1) As String
        System.Array.Copy(listFields.ToArray, result, listFields.Count)
        Return result
    End Function

    ' Split header
    Private Function SplitHeader(ByVal s As String) As String()
        ' Empty fields are kept and nothing is trimmed here; ProcessHeader does the trimming.
        Dim splits() As String

        ' Fields are comma delimited
        splits = Split(s, ",")
        Return splits
    End Function

    ' LookupSymbol
    Private Function LookupLiteral(ByVal name As String, ByVal literals As ArrayList) As ComplexExpr.ComplexSymbol
        ' Searches the literals in order and returns the first whose name StringMatch accepts. It
        ' returns Nothing when the name is empty or nothing matches. Each entry must be a
        ' ComplexSymbol for the cast to succeed.
        If String.IsNullOrEmpty(name) Then Return Nothing

        Dim i As Integer
        For i = 0 To literals.Count - 1
            Dim c As ComplexExpr.ComplexSymbol = CType(literals.Item(i), ComplexExpr.ComplexSymbol)
            If StringMatch(name, c.Name) Then
                Return c
            End If
        Next

        ' Not found
        Return Nothing
    End Function

#End Region

End Class

End Namespace
