' Shared helpers for reading and writing XML settings files, plus reader and writer subclasses
' with typed attribute access. Loading opens a reader with no resolver, skips to the root element
' and hands it to a caller's delegate; once the delegate returns, the reader is closed. Saving
' writes through a delegate into a temporary file, swaps it in and keeps the previous file as a
' backup. Attributes equal to their default are left out on save and filled back in from that
' default on load, so both sides need matching defaults.
Imports System.IO
Imports System.Xml

Public Class XMLTools

    ''' <summary>
    ''' Returns the root element's name. It returns Nothing, after an alert, when the file cannot be
    ''' opened or parsed or when its first content node is not an element. The Finally block closes
    ''' the reader on both paths.
    ''' </summary>
    Public Shared Function LoadDocumentElement(ByVal fileName As String) As String
        Dim reader As XmlTextReader = Nothing

        Try
            reader = New XmlTextReader(New StreamReader(fileName))
            ' With no resolver, external DTDs and entities referenced by the file are not fetched.
            reader.XmlResolver = Nothing
            reader.WhitespaceHandling = WhitespaceHandling.None
            ' MoveToContent skips the XML declaration, comments, processing instructions and
            ' whitespace, and stops on the root element in a well-formed file.
            reader.MoveToContent()

            If reader.NodeType = XmlNodeType.Element Then
                Return reader.Name
            Else
                Throw New Exception("bad file format")
            End If

        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading XML file '{0}' ({1}).", fileName, ex.Message))
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' On success the reader is returned still open and positioned on the root element, so the
    ''' caller owns it and must close it. Only the failure path closes it here, which is why there
    ''' is no Finally block.
    ''' </summary>
    Public Shared Function LoadToContent(ByVal fileName As String) As XmlTextReaderEx
        Dim reader As XmlTextReaderEx = Nothing

        Try
            reader = New XmlTextReaderEx(New StreamReader(fileName))
            reader.WhitespaceHandling = WhitespaceHandling.None
            reader.MoveToContent()

            If reader.NodeType = XmlNodeType.Element Then
                Return reader
            Else
                Throw New Exception("bad file format")
            End If

        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading XML file '{0}' ({1}).", fileName, ex.Message))
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try

        Return Nothing
    End Function


    Public Delegate Sub LoadElementAndUpdatePath(ByVal xtr As XmlTextReaderEx, ByVal path As String)
    ''' <summary>
    ''' A missing file gives False with no alert, whether the existence check fails or the open
    ''' throws FileNotFoundException. Any other failure, including an exception from the callback,
    ''' is alerted and also gives False.
    ''' </summary>
    Public Shared Function Load(ByVal type As String, ByVal fileName As String, ByVal LoadElement As LoadElementAndUpdatePath) As Boolean
        Dim xtr As XmlTextReaderEx = Nothing

        Try
            If CommonTools.FileExists(fileName) Then
                xtr = New XmlTextReaderEx(New StreamReader(fileName))
            Else
                Return False
            End If

            xtr.WhitespaceHandling = WhitespaceHandling.None
            xtr.MoveToContent()

            ' The callback gets the reader on the root element plus the file name, and must finish
            ' reading before it returns, because the reader is closed right after.
            LoadElement(xtr, fileName)

            Return True

        Catch ex As FileNotFoundException
            Return False
        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading {0} file '{1}' ({2}).", type, fileName, ex.Message))
            Return False
        Finally
            If Not xtr Is Nothing Then
                xtr.Close()
            End If
        End Try
    End Function

    Public Delegate Sub LoadElement(ByVal xtr As XmlTextReaderEx)
    ''' <summary>
    ''' When a stream is given it is read instead of the file, and fileName then only labels the
    ''' alert message. A Nothing stream falls back to the file, with the same missing-file rule as
    ''' the other overload.
    ''' </summary>
    Public Shared Function Load(ByVal type As String, ByVal fileName As String, ByVal stream As IO.Stream, ByVal LoadElement As LoadElement) As Boolean
        Dim xtr As XmlTextReaderEx = Nothing

        Try
            If stream Is Nothing Then
                If CommonTools.FileExists(fileName) Then
                    xtr = New XmlTextReaderEx(New StreamReader(fileName))
                Else
                    Return False
                End If
            Else
                xtr = New XmlTextReaderEx(stream)
            End If

            xtr.WhitespaceHandling = WhitespaceHandling.None
            xtr.MoveToContent()

            LoadElement(xtr)

            Return True

        Catch ex As FileNotFoundException
            Return False
        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading {0} file '{1}' ({2}).", type, fileName, ex.Message))
            Return False
        Finally
            If Not xtr Is Nothing Then
                xtr.Close()
            End If
        End Try
    End Function

    Public Delegate Sub SaveElement(ByVal xtw As XmlTextWriterEx)
    ''' <summary>
    ''' Writes to a sibling .tmp file first, so a callback failure leaves the existing file
    ''' untouched. Once the document is complete it rotates the files: for settings.xml the old
    ''' settings.bak is removed, settings.xml becomes settings.bak, and settings.tmp becomes
    ''' settings.xml.
    ''' </summary>
    Public Shared Function Save(ByVal type As String, ByVal filename As String, ByVal SaveElement As SaveElement) As Boolean
        Dim xtw As XmlTextWriterEx = Nothing

        Try
            Dim tempFile As String = System.IO.Path.ChangeExtension(filename, "tmp")
            Dim backupFile As String = System.IO.Path.ChangeExtension(filename, "bak")

            If File.Exists(tempFile) Then
                File.Delete(tempFile)
            End If
            xtw = New XmlTextWriterEx(tempFile)
            xtw.Formatting = System.Xml.Formatting.Indented
            xtw.Indentation = 2
            xtw.QuoteChar = Convert.ToChar(34)
            xtw.WriteStartDocument(True)

            SaveElement(xtw)

            xtw.WriteEndDocument()
            xtw.Close()
            ' Clearing the variable keeps the Finally block from closing the writer a second time.
            xtw = Nothing

            If File.Exists(backupFile) Then
                File.Delete(backupFile)
            End If
            If File.Exists(filename) Then
                File.Move(filename, backupFile)
            End If
            File.Move(tempFile, filename)

            Return True

        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while saving {0} file '{1}' ({2}).", type, filename, ex.Message))
            Return False
        Finally
            If Not xtw Is Nothing Then
                xtw.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' All three constructors clear XmlResolver, so no reader made through this class resolves
    ''' external references.
    ''' </summary>
    Public Class XmlTextReaderEx
        Inherits XmlTextReader

        Public Sub New(ByVal stream As StreamReader)
            MyBase.New(stream)
            Me.XmlResolver = Nothing
        End Sub

        Public Sub New(ByVal stream As IO.Stream)
            MyBase.New(stream)
            Me.XmlResolver = Nothing
        End Sub

        Public Sub New(ByVal s As String)
            MyBase.New(New StringReader(s))
            Me.XmlResolver = Nothing
        End Sub

        ''' <summary>
        ''' Name is the qualified name, prefix included, and the comparison is case-sensitive; both
        ''' the name and the node type must match.
        ''' </summary>
        Public Function IsEndElement(ByVal name As String) As Boolean
            If Not Me.Name.Equals(name) OrElse Not NodeType = XmlNodeType.EndElement Then Return False
            Return True
        End Function

        Public Function IsElement(ByVal name As String) As Boolean
            If Not Me.Name.Equals(name) OrElse Not NodeType = XmlNodeType.Element Then Return False
            Return True
        End Function

        Public Function IsEndElement() As Boolean
            Return NodeType = XmlNodeType.EndElement
        End Function

        ''' <summary>
        ''' GetAttribute reads from the current element and returns Nothing only when the attribute
        ''' is absent, so a present but empty attribute yields an empty string rather than the
        ''' default.
        ''' </summary>
        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As String) As String
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Return value
        End Function

        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            ' The numeric and Boolean overloads throw FormatException on present but unparsable
            ' text. Single and Double parse with the invariant culture, just as SaveAttribute formats
            ' with it.
            Return Boolean.Parse(value)
        End Function

        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As Single) As Single
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Return Single.Parse(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As Double) As Double
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Return Double.Parse(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As Integer) As Integer
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Return Integer.Parse(value)
        End Function

        Public Function LoadAttribute(ByVal name As String, ByVal defaultValue As Short) As Short
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Return Short.Parse(value)
        End Function


        ''' <summary>
        ''' Unlike the other overloads, unparsable text falls back to the default instead of
        ''' throwing. Enum.Parse is case-sensitive here and accepts member names, numeric strings
        ''' and comma-separated flag names.
        ''' </summary>
        Public Function LoadAttribute(ByVal name As String, ByVal objectType As System.Type, ByVal defaultValue As Object) As Object
            Dim value As String = GetAttribute(name)
            If value Is Nothing Then Return defaultValue
            Dim obj As Object
            Try
                obj = System.Enum.Parse(objectType, value)
            Catch ex As Exception
                obj = defaultValue
            End Try
            Return obj
        End Function

        ''' <summary>
        ''' ReadString returns the concatenated text and CDATA content of the current element, and
        ''' stops at the first child element or end tag.
        ''' </summary>
        Public Function LoadCDATA() As String
            Return MyBase.ReadString
        End Function

    End Class

    Public Class XmlTextWriterEx
        Inherits XmlTextWriter

        Public Sub New(ByVal filename As String)
            MyBase.New(filename, System.Text.Encoding.UTF8)
        End Sub

        Public Sub New(ByVal builder As System.Text.StringBuilder)
            MyBase.New(New StringWriter(builder))
        End Sub

        ''' <summary>
        ''' Each overload writes the attribute only when the value differs from its default. For
        ''' example, a Double of 2.5 against a default of 1 writes "2.5", while 1 writes nothing. VB
        ''' string comparison treats Nothing and an empty string as equal.
        ''' </summary>
        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As String, ByVal defaultValue As String)
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue)
        End Sub

        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As Boolean, ByVal defaultValue As Boolean)
            ' Boolean text is "True" or "False", which Boolean.Parse reads back.
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue.ToString())
        End Sub

        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As Single, ByVal defaultValue As Single)
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub

        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As Double, ByVal defaultValue As Double)
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub

        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As Integer, ByVal defaultValue As Integer)
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue.ToString())
        End Sub

        Public Sub SaveAttribute(ByVal name As String, ByVal currentValue As Short, ByVal defaultValue As Short)
            If currentValue <> defaultValue Then WriteAttributeString(name, currentValue.ToString())
        End Sub

        Public Sub SaveCDATA(ByVal data As String)
            ' WriteCData throws ArgumentException if the text contains "]]>".
            WriteCData(data)
        End Sub

    End Class


End Class
